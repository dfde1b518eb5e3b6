' Drives a GSM phone or modem through AT commands sent over a LineTerminal, covering text
' messages, phonebook storage and a few device queries. Outgoing text becomes one or more PDU
' strings in ProduceSMS, which SendSMS or WriteSMS then pass part by part to AT+CMGS or AT+CMGW.
' Replies from AT+CMGR or AT+CMGL are parsed into index and PDU pairs, and DecodeSMS turns each
' pair into a OneSMS. SetStandard prepares the link: it sets the terminal's reply and notify
' strings, turns echo off, picks storage and UCS2, and enables new-message indications. Two
' handlers of the terminal's StringNotify event record the latest +CMS ERROR code and raise
' NewIncomingMsg for +CMTI and +CDSI indications.
Imports System.Text.RegularExpressions
Imports PocketSMS.SMS.Decoder

Public Class PhoneController

    ''' <summary>
    ''' Holds one stored message as it was read from the phone, before decoding: its storage index,
    ''' its status and its hex PDU text.
    ''' </summary>
    Public Structure AT_SMS_Response
        Dim Status As AT_SMSStatus
        Dim PDUCode As String
        Dim Index As Integer
    End Structure
    ''' <summary>
    ''' Decoded message handed to callers; the three status-report fields are filled only when the
    ''' PDU is a status report.
    ''' </summary>
    Public Class OneSMS
        Public Index As Integer
        Public SourceNumber As String
        Public DestinationNumber As String
        Public ReceivedDate As Date

        Public Text As String
        Public Type As SMSBase.SMSType

        ''' <summary>
        ''' Concatenated-message part count and part number, copied as they are from the decoder's
        ''' BaseInfo.
        ''' </summary>
        Public EMSTotalPiece As Integer
        Public EMSCurrentPiece As Integer

        Public IsStatusReport As Boolean
        Public StatusFromReport As SMS_STATUS_REPORT.EnumStatus
        Public DestinationReceivedDate As Date
    End Class

    ''' <summary>
    ''' The values match the numeric stat codes that AT+CMGL and AT+CMGW take in PDU mode; ALL (4)
    ''' is used only as a list filter.
    ''' </summary>
    Public Enum AT_SMSStatus As Byte
        REC_UNREAD = 0
        REC_READ = 1
        STO_UNSENT = 2
        STO_SENT = 3
        ALL = 4
    End Enum

    ''' <summary>
    ''' Message storage names that SetStore writes as quoted strings in AT+CPMS.
    ''' </summary>
    Public Enum enumStore
        SM
        [ME]
        MT
    End Enum

    Public Structure PhonebookEntry
        Dim Index As Integer
        Dim Number As String
        Dim Type As Integer
        Dim Name As String
    End Structure


    ''' <summary>
    ''' SelectPhonebook maps each member to a two-letter AT+CPBS storage code.
    ''' </summary>
    Public Enum PhoneBook As Integer
        FixDialing
        SIM
        ME_LastDialed
        ME_OwnNumber
        SIM_LastDialing
        ME_MissedCall
        ME_ReceivedCall
    End Enum

    Public Structure PhonebookStatus
        Dim Used As Integer
        Dim Capacity As Integer
    End Structure

    ''' <summary>
    ''' Declared WithEvents so that GetLastError and NewIncomingMessageHandle can both handle its
    ''' StringNotify event.
    ''' </summary>
    Dim WithEvents mLineTerm As LineTerminal
    Public Property LineTerm() As LineTerminal
        Get
            Return mLineTerm
        End Get
        Set(ByVal Value As LineTerminal)
            mLineTerm = Value
        End Set
    End Property

    Private mSCNum As String
    Public Property ServiceCenterNumber() As String
        Get
            Return mSCNum
        End Get
        Set(ByVal Value As String)
            mSCNum = Value
        End Set
    End Property


    ''' <summary>
    ''' Written only by GetLastError and never cleared, so LastError keeps returning the latest code
    ''' even after later commands succeed.
    ''' </summary>
    Private mLastErrorCode As Integer
    ''' <summary>
    ''' Returns one message reference per PDU part sent, or {-1} as soon as any part fails; parts
    ''' that were sent before the failure are not reported.
    ''' </summary>
    Public Function SendSMS(ByVal DestNum As String, ByVal RequireStatusReport As Boolean, ByVal Text As String) As Integer()
        Dim oneSMS() As String = ProduceSMS(DestNum, RequireStatusReport, Text)

        Dim Index As Integer
        Dim PDULen As Integer
        Dim result As String

        With mLineTerm
            ' Sets the terminal's wait string to ">", the prompt a modem sends after AT+CMGS
            ' before it accepts the PDU.
            .WaitCertainString = New String() {">"}
            Dim Indexs(oneSMS.Length - 1) As Integer
            For Each a As String In oneSMS
                ' AT+CMGS wants the length in octets without the service-centre block, whose octet
                ' count is the first hex byte. Example: 60 hex chars starting with "07" gives (60
                ' - 14 - 2) / 2 = 22.
                PDULen = CInt((a.Length - Val("&H" & Mid(a, 1, 2)) * 2 - 2) / 2)
                ' The PDU goes out as the second argument, ended by Ctrl-Z (&H1A), which tells the
                ' modem the PDU is complete.
                result = mLineTerm.SendCmd("AT+CMGS=" & PDULen, a + Chr(&H1A))
                If mLineTerm.CheckError(result) = False Then
                    Return New Integer() {-1}
                Else
                    Dim m As Match = regexCMGSW.Match(result)
                    Indexs(Index) = CInt(m.Groups("Index").Value)
                    Index += 1
                End If
            Next

            Return Indexs
        End With
    End Function

    ''' <summary>
    ''' Reads the stat and length fields of a +CMGR header, where the empty middle field is the
    ''' alpha field, and then the PDU on the next line.
    ''' </summary>
    Dim regexCMGR As New Regex("^\+CMGR:\s*(?<stat>\d*),,(?<length>\d*)\r\n\s*(?<PDU>\w*)", RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)
    ''' <summary>
    ''' Matches both +CMGS and +CMGW replies and captures the number that follows.
    ''' </summary>
    Dim regexCMGSW As New Regex("^\+CMG(S|W):\s*(?<Index>\d+)", RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)
    Public Function GetSMS(ByVal Index As Integer) As OneSMS()
        Dim result As String = mLineTerm.SendCmd("AT+CMGR=" & Index)
        Dim match As Match = regexCMGR.Match(result)
        Dim replySMS As AT_SMS_Response
        With replySMS
            ' A length of "0" returns an empty array rather than a decoded message.
            If match.Groups("length").Value = "0" Then
                Return New OneSMS() {}
            End If
            .Index = Index
            ' A stat outside 0 to 3 leaves Status at its default, REC_UNREAD.
            Select Case CInt(match.Groups("stat").Value)
                Case 0
                    .Status = AT_SMSStatus.REC_UNREAD
                Case 1
                    .Status = AT_SMSStatus.REC_READ
                Case 2
                    .Status = AT_SMSStatus.STO_UNSENT
                Case 3
                    .Status = AT_SMSStatus.STO_SENT
            End Select
            .PDUCode = match.Groups("PDU").Value
        End With
        Return New OneSMS() {DecodeSMS(replySMS.Index, replySMS.PDUCode)}
    End Function

    Public Function GetSMS(ByVal Status As AT_SMSStatus) As OneSMS()
        ' Concatenating the enum passes its number, 0 to 4, which is the form that PDU-mode
        ' AT+CMGL accepts.
        Dim result As String = mLineTerm.SendCmd("AT+CMGL=" & Status)
        Dim resultArray() As String = result.Split(Chr(13))
        ' Each message takes two CR-split pieces: a header and its PDU. Four pieces are overhead.
        ' Example: "\r\n+CMGL: 1,…\r\nPDU\r\n+CMGL: 2,…\r\nPDU\r\n\r\nOK\r\n" splits into 8
        ' pieces, and (8-4)/2-1 = 1 gives two messages. A bare "\r\nOK\r\n" gives 3 pieces, and
        ' CInt(-0.5) - 1 = -1 gives none.
        Dim len As Integer = CInt((resultArray.Length - 4) / 2) - 1
        Dim replySMS(len) As AT_SMS_Response
        Dim arrayIndex As Integer
        For arrayIndex = 0 To len
            With replySMS(arrayIndex)
                ' Substring(7) skips the leading line feed and "+CMGL:", and CInt accepts the
                ' space left before the index.
                Dim field() As String = resultArray(arrayIndex * 2 + 1).Substring(7).Split(","c)
                .Index = CInt(field(0))
                Select Case CInt(field(1))
                    Case 0
                        .Status = AT_SMSStatus.REC_UNREAD
                    Case 1
                        .Status = AT_SMSStatus.REC_READ
                    Case 2
                        .Status = AT_SMSStatus.STO_UNSENT
                    Case 3
                        .Status = AT_SMSStatus.STO_SENT
                End Select

                ' Each piece after the first starts with the line feed left over from the CR
                ' split, so it is stripped before the PDU is used.
                .PDUCode = resultArray(arrayIndex * 2 + 2).TrimStart(Chr(10))
            End With
        Next
        ReDim Preserve replySMS(arrayIndex - 1)

        Dim OneSMSs(replySMS.Length - 1) As OneSMS
        For arrayIndex = 0 To OneSMSs.Length - 1
            OneSMSs(arrayIndex) = DecodeSMS(replySMS(arrayIndex).Index, replySMS(arrayIndex).PDUCode)
        Next
        Return OneSMSs
    End Function

    Public Function DelSMS(ByVal index As Integer) As Boolean
        Dim result As String = mLineTerm.SendCmd("AT+CMGD=" & index)
        Return mLineTerm.CheckError(result)
    End Function

    ''' <summary>
    ''' Returns one PDU string for text that fits in a single message, or the concatenated-message
    ''' parts produced by ConcatenatedShortMessage otherwise.
    ''' </summary>
    Private Function ProduceSMS(ByVal Number As String, ByVal RequireStatusReport As Boolean, ByVal Content As String) As String()
        Dim SMSObj As New SMS.Encoder.SMS
        Dim ConsSMSObj As New SMS.Encoder.ConcatenatedShortMessage

        Dim EnableAssemblePDU As Boolean
        Dim cs As Integer
        Dim enumCoding As SMS.Encoder.SMS.ENUM_TP_DCS

        For cs = 0 To Content.Length - 1
            'Chinese
            If Asc(Content.Chars(cs)) < 0 Then
                enumCoding = SMS.Encoder.SMS.ENUM_TP_DCS.UCS2
                Exit For
            End If
        Next

        ' The limits are 160 characters in the default alphabet and 70 in UCS2. Example: 100
        ' Chinese characters exceed 70, so the text is split into parts.
        Select Case enumCoding
            Case SMS.Encoder.SMS.ENUM_TP_DCS.DefaultAlphabet
                If Content.Length > 160 Then
                    EnableAssemblePDU = True
                End If
            Case SMS.Encoder.SMS.ENUM_TP_DCS.UCS2
                If Content.Length > 70 Then
                    EnableAssemblePDU = True
                End If
        End Select

        If EnableAssemblePDU = False Then
            With SMSObj
                .ServiceCenterNumber = ServiceCenterNumber
                If RequireStatusReport = True Then
                    .TP_Status_Report_Request = SMS.Encoder.SMS.ENUM_TP_SRI.Request_SMS_Report
                Else
                    .TP_Status_Report_Request = SMS.Encoder.SMS.ENUM_TP_SRI.No_SMS_Report
                End If
                .TP_Destination_Address = Number
                .TP_Data_Coding_Scheme = enumCoding
                ' The message reference is always 0, and the validity period always uses the
                ' encoder's maximum value.
                .TP_Message_Reference = 0

                .TP_Validity_Period = SMS.Encoder.SMS.ENUM_TP_VALID_PERIOD.Maximum
                .TP_User_Data = Content
            End With

            Return New String() {SMSObj.GetSMSPDUCode}
        Else
            With ConsSMSObj
                .ServiceCenterNumber = ServiceCenterNumber
                If RequireStatusReport = True Then
                    .TP_Status_Report_Request = SMS.Encoder.SMS.ENUM_TP_SRI.Request_SMS_Report
                Else
                    .TP_Status_Report_Request = SMS.Encoder.SMS.ENUM_TP_SRI.No_SMS_Report
                End If

                .TP_Destination_Address = Number
                .TP_Data_Coding_Scheme = enumCoding
                .TP_Message_Reference = 0

                .TP_Validity_Period = SMS.Encoder.SMS.ENUM_TP_VALID_PERIOD.Maximum
                .TP_User_Data = Content
            End With

            Return ConsSMSObj.GetEMSPDUCode
        End If
    End Function

    ''' <summary>
    ''' Copies the decoder's fields into a new OneSMS; IsStatusReport and StatusFromReport are set
    ''' only for the SMS_STATUS_REPORT type.
    ''' </summary>
    Private Function DecodeSMS(ByVal Index As Integer, ByVal PDUCode As String) As OneSMS
        Dim BaseInfo As PDUDecoder.BaseInfo = PDUDecoder.Decode(PDUCode)

        Dim OneSMS As New OneSMS
        OneSMS.Index = Index
        OneSMS.SourceNumber = BaseInfo.SourceNumber
        OneSMS.DestinationNumber = BaseInfo.DestinationNumber
        OneSMS.Text = BaseInfo.Text
        If BaseInfo.Type = SMSBase.SMSType.SMS_STATUS_REPORT Then
            OneSMS.IsStatusReport = True
            OneSMS.StatusFromReport = BaseInfo.StatusFromReport
        End If
        OneSMS.ReceivedDate = BaseInfo.ReceivedDate
        OneSMS.Type = BaseInfo.Type

        OneSMS.EMSTotalPiece = BaseInfo.EMSTotalPiece
        OneSMS.EMSCurrentPiece = BaseInfo.EMSCurrentPiece
        Return OneSMS
    End Function

    ''' <summary>
    ''' Builds a command such as AT+CPMS="MT","MT","MT", with commas after the first two storages
    ''' only.
    ''' </summary>
    Public Function SetStore(ByVal mem1 As enumStore, ByVal mem2 As enumStore, ByVal mem3 As enumStore) As Boolean
        Dim cmd As String = "AT+CPMS="
        Select Case mem1
            Case enumStore.ME
                cmd = cmd + """ME"","
            Case enumStore.MT
                cmd = cmd + """MT"","
            Case enumStore.SM
                cmd = cmd + """SM"","
        End Select

        Select Case mem2
            Case enumStore.ME
                cmd = cmd + """ME"","
            Case enumStore.MT
                cmd = cmd + """MT"","
            Case enumStore.SM
                cmd = cmd + """SM"","
        End Select

        Select Case mem3
            Case enumStore.ME
                cmd = cmd + """ME"""
            Case enumStore.MT
                cmd = cmd + """MT"""
            Case enumStore.SM
                cmd = cmd + """SM"""
        End Select

        Return mLineTerm.CheckError(mLineTerm.SendCmd(cmd))
    End Function

    Public Function SetCharacterSet(ByVal CharSet As String) As Boolean
        Return mLineTerm.CheckError(mLineTerm.SendCmd("AT+CSCS=""" & CharSet & """"))
    End Function

    ''' <summary>
    ''' With Enable, mode 1 asks for +CMTI index indications for stored messages and (ds=2) +CDSI
    ''' indications for stored status reports, which NewIncomingMessageHandle acts on; 0,0,0,0,0
    ''' turns indications off.
    ''' </summary>
    Public Function SetIncomingMsgReport(ByVal Enable As Boolean) As Boolean
        If Enable Then
            Return mLineTerm.CheckError(mLineTerm.SendCmd("AT+CNMI=1,1,0,2,1"))
        Else
            Return mLineTerm.CheckError(mLineTerm.SendCmd("AT+CNMI=0,0,0,0,0"))
        End If
    End Function

    ''' <summary>
    ''' RightToLeft makes the match find the last +CMS ERROR in the buffer, so the most recent code
    ''' wins.
    ''' </summary>
    Dim regexCMS As New Regex("\+CMS\s*ERROR:\s*(?<CODE>\d+)", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.RightToLeft)
    Private Sub GetLastError(ByVal StrToNotify As String, ByVal InputBuffer As String) Handles mLineTerm.StringNotify
        Dim result As Match = regexCMS.Match(InputBuffer)
        If result.Success Then
            mLastErrorCode = CInt(result.Groups("CODE").Value)
        End If
    End Sub

    Public Function LastError() As Integer
        Return mLastErrorCode
    End Function

    ''' <summary>
    ''' Order matters: echo is turned off before the other commands, so replies begin with the
    ''' response that the line-based parsers read at index 1.
    ''' </summary>
    Public Sub SetStandard()
        With mLineTerm
            .RxTerminalChar = New String() {"OK", "ERROR"}
            ' Of these notify strings, "+CMS ERROR" feeds GetLastError, and "+CMTI:" and "+CDSI:"
            ' are handled by NewIncomingMessageHandle.
            .StringToNotify = New String() {"+CMS ERROR", "+CMTI:", "+CMT:", "+CDS:", "+CDSI:"}
            .WaitCertainString = New String() {">"}
            .TimeOut = 10000
            .SendCmd("ATE0")
            SetStore(enumStore.MT, enumStore.MT, enumStore.MT)
            SetCharacterSet("UCS2")
            .SendCmd("AT+CMEE=1")
            SetIncomingMsgReport(True)
        End With
    End Sub

    Public Shadows Event NewIncomingMsg(ByVal ID As Integer, ByVal number As String, ByVal time As Date, ByVal IsStatusReport As Boolean, ByVal Content As String)

    ''' <summary>
    ''' Both branches take the storage index from a reply such as +CMTI: "MT",5 and read that
    ''' message through Startup.pc.
    ''' </summary>
    Sub NewIncomingMessageHandle(ByVal strToNotify As String, ByVal buffer As String) Handles mLineTerm.StringNotify

        Select Case strToNotify
            Case "+CMTI:"
                Dim indexRegex As New Regex("\+CMTI:\s""\w+"",(?<Index>\d+)")
                Dim result As Integer = CInt(indexRegex.Match(buffer).Groups("Index").Value)
                Dim sms As OneSMS = Startup.pc.GetSMS(result)(0)
                RaiseEvent NewIncomingMsg(result, sms.SourceNumber, sms.ReceivedDate, False, sms.Text)

            Case "+CDSI:"
                Dim indexRegex As New Regex("\+CDSI:\s""\w+"",(?<Index>\d+)")
                Dim result As Integer = CInt(indexRegex.Match(buffer).Groups("Index").Value)
                Dim sms As OneSMS = Startup.pc.GetSMS(result)(0)
                If sms.IsStatusReport Then
                    Select Case sms.StatusFromReport
                        Case SMS_STATUS_REPORT.EnumStatus.NotSend
                            ' The text of a status report is replaced with a fixed failure or
                            ' success message; other statuses keep the decoded text.
                            sms.Text = "发送失败"
                        Case SMS_STATUS_REPORT.EnumStatus.Success
                            sms.Text = "发送成功"
                    End Select
                End If
                ' Status reports are deleted from storage once they have been read, while messages
                ' from +CMTI are left in place.
                Startup.pc.DelSMS(result)
                RaiseEvent NewIncomingMsg(result, sms.SourceNumber, sms.ReceivedDate, True, sms.Text)

        End Select
    End Sub

    ''' <summary>
    ''' Stores the text in phone memory with the given stat code and returns the number of parts
    ''' written; a failed part or any exception returns 0.
    ''' </summary>
    Public Function WriteSMS(ByVal DestNum As String, ByVal RequireStatusReport As Boolean, ByVal Text As String, Optional ByVal Status As AT_SMSStatus = AT_SMSStatus.STO_SENT) As Integer
        Try
            Dim oneSMS() As String = ProduceSMS(DestNum, RequireStatusReport, Text)

            Dim PDULen As Integer

            With mLineTerm
                .WaitCertainString = New String() {">"}

                For Each a As String In oneSMS
                    ' Uses the same service-centre-free octet length as SendSMS.
                    PDULen = CInt((a.Length - Val("&H" & Mid(a, 1, 2)) * 2 - 2) / 2)

                    If Me.mLineTerm.CheckError(mLineTerm.SendCmd("AT+CMGW=" & PDULen & "," & CInt(Status), a + Chr(&H1A))) = False Then
                        Return 0
                    End If
                Next

                Return oneSMS.Length
            End With
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            Return 0
        End Try
    End Function

    Public Function SelectPhonebook(ByVal phoneBook As PhoneBook) As Boolean
        Dim pb As String = Nothing
        Select Case phoneBook
            Case PhoneBook.FixDialing
                pb = "FD"
            Case PhoneBook.ME_LastDialed
                pb = "DC"
            Case PhoneBook.ME_MissedCall
                pb = "MC"
            Case PhoneBook.ME_OwnNumber
                pb = "ON"
            Case PhoneBook.ME_ReceivedCall
                pb = "RC"
            Case PhoneBook.SIM
                pb = "SM"
            Case PhoneBook.SIM_LastDialing
                pb = "LD"
        End Select
        Return mLineTerm.CheckError(mLineTerm.SendCmd("AT+CPBS=" & """" & pb & """"))
    End Function

    Public Function GetPhonebookEntry(ByVal index As Integer) As PhonebookEntry
        Dim result As String = mLineTerm.SendCmd("AT+CPBR=" & index)
        If Not mLineTerm.CheckError(result) Then
            Throw New ApplicationException("Can't execute AT+CPBR=<index>")
        End If
        Try
            Dim oneRetArray() As String = result.Split(Chr(10))(1).Substring(7).Split(","c)
            Dim rnt As PhonebookEntry
            rnt.Index = CInt(oneRetArray(0))
            rnt.Number = oneRetArray(1).Replace("""", "")
            rnt.Type = CInt(oneRetArray(2))
            rnt.Name = oneRetArray(3).Replace("""", "").Replace(vbCr, "")
            Return rnt
        Catch ex As Exception
            Dim rnt As PhonebookEntry

            Return rnt
        End Try
    End Function

    Public Function GetCurrentPhoneBookStatus() As PhonebookStatus
        Dim result As String = mLineTerm.SendCmd("AT+CPBS?")
        If Not mLineTerm.CheckError(result) Then
            Throw New ApplicationException("Can't execute AT+CPBS?")
        End If

        ' A reply such as +CPBS: "SM",used,total gives the used count in field 1 and the capacity
        ' in field 2.
        Dim oneRetArray() As String = result.Split(Chr(10))(1).Substring(7).Split(","c)
        Dim rnt As PhonebookStatus
        rnt.Used = CInt(oneRetArray(1))
        rnt.Capacity = CInt(oneRetArray(2))
        Return rnt
    End Function

    ''' <summary>
    ''' Reads slots from 1 upward, skipping Index-0 results, until Used entries are collected.
    ''' Example: Used 3 with entries in slots 1, 4 and 7 reads slots 1 to 7. Used 0 returns an empty
    ''' array.
    ''' </summary>
    Public Function GetEntirePhonebook() As PhonebookEntry()
        Dim pbStatus As PhonebookStatus = GetCurrentPhoneBookStatus()
        Dim returnStructure(pbStatus.Used - 1) As PhonebookEntry

        Dim index As Integer = 1
        Dim i As Integer = 1
        While i <= pbStatus.Used
            Dim result As PhonebookEntry = GetPhonebookEntry(index)
            If result.Index <> 0 Then
                returnStructure(i - 1) = result
                i = i + 1
            End If
            index = index + 1
        End While

        Return returnStructure
    End Function

    Public Function AddPhonebookEntry(ByVal pbEntry As PhonebookEntry) As Boolean
        Dim cmd As String
        ' The number and name are placed inside quotes as given, and pbEntry.Index picks the slot
        ' that is written.
        cmd = "AT+CPBW=" & pbEntry.Index & ",""" & pbEntry.Number & """," & pbEntry.Type & ",""" & pbEntry.Name & """"

        Return mLineTerm.CheckError(mLineTerm.SendCmd(cmd))
    End Function

    Public Function DelPhonebookEntry(ByVal Index As Integer) As Boolean
        ' AT+CPBW with only an index and no other fields erases that slot.
        Dim result As String = mLineTerm.SendCmd("AT+CPBW=" & Index)
        Return mLineTerm.CheckError(result)
    End Function

    Public Function GetIMSI() As String
        Dim result As String = mLineTerm.SendCmd("AT+CIMI")
        ' Returns the second LF-separated line with CR removed; GetManufacturerID and GetModelID
        ' use the same layout.
        Return result.Split(Chr(10))(1).Replace(vbCr, "")
    End Function

    Public Function GetOwnNumber() As String
        Dim result As String = mLineTerm.SendCmd("AT+CNUM")
        ' Substring(7) skips "+CNUM: "; field 0 is the alpha field and field 1 the quoted number.
        Dim result2() As String = result.Split(Chr(10))(1).Substring(7).Split(","c)
        Return result2(1).Replace("""", "").Replace(vbCr, "")
    End Function

    Public Function GetBatteryCharge() As Integer
        Dim result As String = mLineTerm.SendCmd("AT+CBC")
        ' Substring(6) skips "+CBC: "; field 1 is the charge level, and the first field is
        ' ignored.
        Dim result2() As String = result.Split(Chr(10))(1).Substring(6).Split(","c)
        Return CInt(result2(1))
    End Function

    Public Function GetServiceCenterNumber() As String
        Dim result As String = mLineTerm.SendCmd("AT+CSCA?")
        ' Substring(7) skips "+CSCA: ". Field 0 is the quoted address, decoded by
        ' globalDatas.DecodeUnicode because SetStandard selects the UCS2 character set.
        Dim result2() As String = result.Split(Chr(10))(1).Substring(7).Split(","c)
        Return globalDatas.DecodeUnicode(result2(0).Replace("""", ""))
    End Function

    Public Function GetManufacturerID() As String
        Dim result As String = mLineTerm.SendCmd("AT+CGMI")
        Return result.Split(Chr(10))(1).Replace(vbCr, "")
    End Function

    Public Function GetModelID() As String
        Dim result As String = mLineTerm.SendCmd("AT+CGMM")
        Return result.Split(Chr(10))(1).Replace(vbCr, "")
    End Function

    Public Function GetQualityOfService() As Integer
        Dim result As String = mLineTerm.SendCmd("AT+CSQ")
        ' Substring(6) skips "+CSQ: "; only field 0, the signal reading, is used.
        Dim resultArray() As String = result.Split(Chr(10))(1).Substring(6).Split(","c)
        Dim rawValue As Integer = CInt(resultArray(0))
        ' Maps the raw reading to a negative level; 99 and unmapped values give 0. Example: 15
        ' gives -113 + 15 * 2 = -83.
        Select Case rawValue
            Case 0
                Return -113
            Case 1
                Return -111
            Case 2 To 30
                Return -113 + rawValue * 2
            Case 31
                Return -51
            Case 99
                Return 0
        End Select
        Return 0
    End Function


End Class
