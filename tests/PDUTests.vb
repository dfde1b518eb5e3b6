Imports PocketSMS.SMS

Public Class PDUTests

    ''' <summary>
    ''' Fills in an instance the caller supplies, so plain and concatenated messages share one
    ''' setup. TP-MR stays 0 and no status report is requested unless set afterwards.
    ''' </summary>
    Private Shared Function NewSMS(ByVal sms As Encoder.SMS, ByVal centre As String, ByVal number As String, _
                                   ByVal coding As Encoder.SMS.ENUM_TP_DCS, ByVal text As String) As Encoder.SMS
        sms.ServiceCenterNumber = centre
        sms.TP_Destination_Address = number
        sms.TP_Data_Coding_Scheme = coding
        sms.TP_Validity_Period = Encoder.SMS.ENUM_TP_VALID_PERIOD.Maximum
        sms.TP_User_Data = text
        Return sms
    End Function

    <Fact>
    Public Sub EncodesSevenBitAndUCS2()
        ' Reading the PDU: 08 91 plus the swapped centre, first octet 11 (SUBMIT, relative
        ' validity), TP-MR 00, 0B digits, type 81, 3119325476F8, PID 00, DCS 00, validity FF, then
        ' 5 septets packed into the 5 octets C8329BFD06.
        Assert.Equal("0891683108100005F011000B813119325476F80000FF05C8329BFD06", _
            NewSMS(New Encoder.SMS, "+8613800100500", "13912345678", Encoder.SMS.ENUM_TP_DCS.DefaultAlphabet, "Hello").GetSMSPDUCode())
        Dim ucs2 As Encoder.SMS = NewSMS(New Encoder.SMS, "+8613800100500", "+8613912345678", Encoder.SMS.ENUM_TP_DCS.UCS2, "你好")
        ucs2.TP_Status_Report_Request = Encoder.SMS.ENUM_TP_SRI.Request_SMS_Report
        ' The status report request makes the first octet 11 | 20 = 31. The destination has 13
        ' digits (0D) and type 91, DCS is 08, and UDL 04 counts two characters at two octets each.
        Assert.Equal("0891683108100005F031000D91683119325476F80008FF044F60597D", ucs2.GetSMSPDUCode())
    End Sub

    <Fact>
    Public Sub CutsLongTextIntoConcatenatedParts()
        Dim sms As New Encoder.ConcatenatedShortMessage
        NewSMS(sms, "", "13912345678", Encoder.SMS.ENUM_TP_DCS.DefaultAlphabet, New String("A"c, 200))
        Dim parts() As String = sms.GetEMSPDUCode()
        Assert.Equal(2, parts.Length)
        ' A0 = 160 septets: the 7-octet header takes (56 + 6) \ 7 = 8 septets, plus 152
        ' characters. The second part has 8 + 48 = 56 = 38 hex.
        Assert.StartsWith("0051000B813119325476F80000FFA0060804", parts(0))
        Assert.StartsWith("0051000B813119325476F80000FF38060804", parts(1))
        ' Hex offset 36 is octet 18, the 16-bit reference just after 060804. The next four digits
        ' are the total and the sequence number.
        Assert.Equal(parts(0).Substring(36, 4), parts(1).Substring(36, 4))
        Assert.Equal("0201", parts(0).Substring(40, 4))
        Assert.Equal("0202", parts(1).Substring(40, 4))
        ' The parts read back as the text, and the next message takes another reference.
        Assert.Equal(New String("A"c, 152), Decoder.PDUDecoder.Decode(parts(0)).Text)
        ' Each call advances the shared reference by one, so the next message's parts carry a
        ' different one.
        Assert.NotEqual(parts(0).Substring(36, 4), sms.GetEMSPDUCode()(0).Substring(36, 4))
    End Sub

    <Fact>
    Public Sub DecodesDeliverReportAndSubmit()
        ' The first octet 04 masks to DELIVER. The time stamp digits are swapped per octet, the
        ' year gets 2000 added, the zone octet is skipped, and 0C means 12 septets of text.
        Dim info As Decoder.PDUDecoder.BaseInfo = Decoder.PDUDecoder.Decode("07911326040000F0040B911346610089F60000208062917314080CC8F71D14969741F977FD07")
        Assert.Equal(Decoder.SMSBase.SMSType.SMS_DELIVER, info.Type)
        Assert.Equal("+31641600986", info.SourceNumber)
        Assert.Equal(New Date(2002, 8, 26, 19, 37, 41), info.ReceivedDate)
        Assert.Equal("How are you?", info.Text)

        ' DCS 08 selects UCS2, so the four user data octets read as two big-endian characters.
        info = Decoder.PDUDecoder.Decode("0891683108100005F0040D91683119325476F8000862216110345123044F60597D")
        Assert.Equal("+8613912345678", info.SourceNumber)
        Assert.Equal(New Date(2026, 12, 16, 1, 43, 15), info.ReceivedDate)
        Assert.Equal("你好", info.Text)

        ' First octet 06 masks to 2. The status 00 after the discharge time leaves
        ' StatusFromReport at its default of Success, and the decoder returns before any user
        ' data, so Text keeps its empty default.
        info = Decoder.PDUDecoder.Decode("0006050B813119325476F8622161103451236221611035512300")
        Assert.Equal(Decoder.SMSBase.SMSType.SMS_STATUS_REPORT, info.Type)
        Assert.Equal("13912345678", info.SourceNumber)
        Assert.Equal(Decoder.SMS_STATUS_REPORT.EnumStatus.Success, info.StatusFromReport)
        Assert.Equal(String.Empty, info.Text)

        ' First octet 44 sets UDHI. The header 05 00 03 CC 02 01 gives total 02 and part 01, and
        ' the text starts at septet (48 + 6) \ 7 = 7, leaving septets 7 to 14 for eight
        ' characters.
        info = Decoder.PDUDecoder.Decode("00440B813119325476F80000622161103451230F050003CC0201A061391DF4769701")
        Assert.Equal(2, info.EMSTotalPiece)
        Assert.Equal(1, info.EMSCurrentPiece)
        Assert.Equal("Part one", info.Text)

        ' For SUBMIT the decoder skips TP-MR, and the validity format (11 >> 3) And 3 = 2 skips
        ' one octet.
        info = Decoder.PDUDecoder.Decode("0891683108100005F011000B813119325476F80000FF05C8329BFD06")
        Assert.Equal(Decoder.SMSBase.SMSType.SMS_SUBMIT, info.Type)
        Assert.Equal("13912345678", info.DestinationNumber)
        Assert.Equal("Hello", info.Text)
    End Sub

    <Fact>
    Public Sub ReadsStatusReportOutcomes()
        ' 30 lies in 20-3F, so the result is Trying; 41 is at least 40, so the result is NotSend.
        Assert.Equal(Decoder.SMS_STATUS_REPORT.EnumStatus.Trying, _
            Decoder.PDUDecoder.Decode("0006050B813119325476F8622161103451236221611035512330").StatusFromReport)
        Assert.Equal(Decoder.SMS_STATUS_REPORT.EnumStatus.NotSend, _
            Decoder.PDUDecoder.Decode("0006050B813119325476F8622161103451236221611035512341").StatusFromReport)
    End Sub

    <Fact>
    Public Sub SendsCharactersOutsideTheAlphabetAsQuestionMark()
        ' Neither € nor { appears in the basic table string, so each one packs as the septet of
        ' "?".
        Dim sms As Encoder.SMS = NewSMS(New Encoder.SMS, "", "1", Encoder.SMS.ENUM_TP_DCS.DefaultAlphabet, "a€{")
        Assert.Equal("a??", Decoder.PDUDecoder.Decode(sms.GetSMSPDUCode()).Text)
    End Sub
End Class
