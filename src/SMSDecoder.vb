Imports System.Text

Namespace SMS.Decoder

    Public Class SMSBase
        ''' <summary>
        ''' The TP-MTI, the low two bits of the first octet.
        ''' </summary>
        Public Enum SMSType
            SMS_DELIVER = 0
            SMS_SUBMIT = 1
            SMS_STATUS_REPORT = 2
        End Enum
    End Class

    Public Class SMS_STATUS_REPORT
        ''' <summary>
        ''' TP-ST 00-1F is done, 20-3F still being tried, 40 and above failed.
        ''' </summary>
        Public Enum EnumStatus
            Success
            Trying
            NotSend
        End Enum
    End Class

    ''' <summary>
    ''' Reads a hex PDU (GSM 03.40) as the phone gives it, service centre first.
    ''' </summary>
    Public Class PDUDecoder

        Public Class BaseInfo
            Public SourceNumber As String
            Public DestinationNumber As String
            Public Text As String = String.Empty
            Public Type As SMSBase.SMSType
            Public StatusFromReport As SMS_STATUS_REPORT.EnumStatus
            Public ReceivedDate As Date
            Public EMSTotalPiece As Integer
            Public EMSCurrentPiece As Integer
        End Class

        Public Shared Function Decode(ByVal PDU As String) As BaseInfo
            Dim info As New BaseInfo
            ' pos counts octets; the first gives the length of the service centre part.
            Dim pos As Integer = 1 + Octet(PDU, 0)
            Dim first As Integer = Octet(PDU, pos)
            pos += 1
            info.Type = CType(first And 3, SMSBase.SMSType)
            Select Case info.Type
                Case SMSBase.SMSType.SMS_DELIVER
                    info.SourceNumber = ReadAddress(PDU, pos)
                Case SMSBase.SMSType.SMS_SUBMIT
                    pos += 1
                    info.DestinationNumber = ReadAddress(PDU, pos)
                Case SMSBase.SMSType.SMS_STATUS_REPORT
                    ' The recipient follows TP-MR; the report names it as sender and destination.
                    pos += 1
                    info.SourceNumber = ReadAddress(PDU, pos)
                    info.DestinationNumber = info.SourceNumber
                    info.ReceivedDate = ReadDate(PDU, pos)
                    ' The status follows the discharge time.
                    Dim status As Integer = Octet(PDU, pos + 7)
                    If status >= &H40 Then
                        info.StatusFromReport = SMS_STATUS_REPORT.EnumStatus.NotSend
                    ElseIf status >= &H20 Then
                        info.StatusFromReport = SMS_STATUS_REPORT.EnumStatus.Trying
                    End If
                    Return info
            End Select

            Dim dcs As Integer = Octet(PDU, pos + 1)
            pos += 2
            If info.Type = SMSBase.SMSType.SMS_DELIVER Then
                info.ReceivedDate = ReadDate(PDU, pos)
            Else
                ' TP-VPF: none, enhanced (7 octets), relative (1) or absolute (7).
                pos += New Integer() {0, 7, 1, 7}((first >> 3) And 3)
            End If
            Dim udl As Integer = Octet(PDU, pos)
            Dim ud((PDU.Length \ 2) - pos - 2) As Byte
            For i As Integer = 0 To ud.Length - 1
                ud(i) = CByte(Octet(PDU, pos + 1 + i))
            Next

            Dim headerOctets As Integer = 0
            If (first And &H40) <> 0 Then
                headerOctets = ud(0) + 1
                Dim i As Integer = 1
                While i < headerOctets
                    ' IEI 00 has an 8-bit reference, 08 a 16-bit one; total and sequence are the
                    ' element's last two octets.
                    If ud(i) = 0 Or ud(i) = 8 Then
                        info.EMSTotalPiece = ud(i + ud(i + 1))
                        info.EMSCurrentPiece = ud(i + ud(i + 1) + 1)
                    End If
                    i += 2 + ud(i + 1)
                End While
            End If

            Select Case (dcs >> 2) And 3
                Case 2
                    info.Text = Encoding.BigEndianUnicode.GetString(ud, headerOctets, udl - headerOctets)
                Case 1
                    info.Text = Encoding.GetEncoding(28591).GetString(ud, headerOctets, udl - headerOctets)
                Case Else
                    Dim sb As New StringBuilder
                    For septet As Integer = (headerOctets * 8 + 6) \ 7 To udl - 1
                        Dim bit As Integer = septet * 7
                        Dim value As Integer = ud(bit \ 8) >> (bit Mod 8)
                        If bit Mod 8 > 1 Then value = value Or (CInt(ud(bit \ 8 + 1)) << (8 - bit Mod 8))
                        sb.Append(Encoder.SMS.GsmAlphabet.Chars(value And &H7F))
                    Next
                    info.Text = sb.ToString
            End Select
            Return info
        End Function

        Private Shared Function Octet(ByVal PDU As String, ByVal index As Integer) As Integer
            Return Convert.ToInt32(PDU.Substring(index * 2, 2), 16)
        End Function

        ''' <summary>
        ''' Swaps the digits of each octet and drops the F filler: "3119F2" gives "13912".
        ''' </summary>
        Private Shared Function Swapped(ByVal PDU As String, ByVal index As Integer, ByVal octets As Integer) As String
            Return Encoder.SMS.SemiOctets(PDU.Substring(index * 2, octets * 2)).TrimEnd("F"c)
        End Function

        ''' <summary>
        ''' Reads the address at pos (length in digits, type, digits) and moves pos past it.
        ''' </summary>
        Private Shared Function ReadAddress(ByVal PDU As String, ByRef pos As Integer) As String
            Dim octets As Integer = (Octet(PDU, pos) + 1) \ 2
            Dim number As String = Swapped(PDU, pos + 2, octets)
            If Octet(PDU, pos + 1) = &H91 Then number = "+" & number
            pos += 2 + octets
            Return number
        End Function

        ''' <summary>
        ''' Reads a time stamp (year, month, day, hour, minute, second, zone) and moves pos past it.
        ''' </summary>
        Private Shared Function ReadDate(ByVal PDU As String, ByRef pos As Integer) As Date
            Dim s As String = Swapped(PDU, pos, 6)
            pos += 7
            Return New Date(2000 + CInt(s.Substring(0, 2)), CInt(s.Substring(2, 2)), CInt(s.Substring(4, 2)), _
                            CInt(s.Substring(6, 2)), CInt(s.Substring(8, 2)), CInt(s.Substring(10, 2)))
        End Function
    End Class

End Namespace
