Imports System.Text

Namespace SMS.Encoder

    ''' <summary>
    ''' One SMS-SUBMIT (GSM 03.40) as the hex PDU that AT+CMGS and AT+CMGW take.
    ''' </summary>
    Public Class SMS
        Public Enum ENUM_TP_DCS
            DefaultAlphabet = 0
            UCS2 = 8
        End Enum

        Public Enum ENUM_TP_SRI
            No_SMS_Report = 0
            Request_SMS_Report = &H20
        End Enum

        Public Enum ENUM_TP_VALID_PERIOD
            Maximum = &HFF
        End Enum

        ''' <summary>
        ''' The GSM 03.38 default alphabet's basic table: each character's index is its septet.
        ''' </summary>
        Friend Const GsmAlphabet As String = "@£$¥èéùìòÇ" & vbLf & "Øø" & vbCr & "ÅåΔ_ΦΓΛΩΠΨΣΘΞ" & ChrW(27) & _
            "ÆæßÉ !""#¤%&'()*+,-./0123456789:;<=>?¡ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÑÜ§¿abcdefghijklmnopqrstuvwxyzäöñüà"

        Public Property ServiceCenterNumber As String
        Public Property TP_Status_Report_Request As ENUM_TP_SRI
        Public Property TP_Destination_Address As String
        Public Property TP_Data_Coding_Scheme As ENUM_TP_DCS
        Public Property TP_Message_Reference As Integer
        Public Property TP_Validity_Period As ENUM_TP_VALID_PERIOD
        Public Property TP_User_Data As String

        Public Function GetSMSPDUCode() As String
            Return GetPDU(&H11, String.Empty, TP_User_Data)
        End Function

        ''' <summary>
        ''' Builds one PDU; header is the user data header in hex with its length octet, or empty.
        ''' </summary>
        Protected Function GetPDU(ByVal firstOctet As Integer, ByVal header As String, ByVal text As String) As String
            Dim sb As New StringBuilder
            If String.IsNullOrEmpty(ServiceCenterNumber) Then
                ' An empty centre leaves the phone to use its own.
                sb.Append("00")
            Else
                Dim sca As String = SemiOctets(ServiceCenterNumber)
                sb.Append((sca.Length \ 2 + 1).ToString("X2") & AddressType(ServiceCenterNumber) & sca)
            End If
            sb.Append((firstOctet Or TP_Status_Report_Request).ToString("X2"))
            sb.Append(TP_Message_Reference.ToString("X2"))
            sb.Append(TP_Destination_Address.TrimStart("+"c).Length.ToString("X2"))
            sb.Append(AddressType(TP_Destination_Address) & SemiOctets(TP_Destination_Address))
            ' TP-PID 00, then the coding scheme and a relative validity period.
            sb.Append("00" & CInt(TP_Data_Coding_Scheme).ToString("X2") & CInt(TP_Validity_Period).ToString("X2"))

            Dim headerOctets As Integer = header.Length \ 2
            If TP_Data_Coding_Scheme = ENUM_TP_DCS.UCS2 Then
                sb.Append((headerOctets + text.Length * 2).ToString("X2") & header & EncodeUnicode(text))
            Else
                ' In 7-bit the length counts septets, and the text starts on the septet boundary
                ' after the header.
                Dim headerSeptets As Integer = (headerOctets * 8 + 6) \ 7
                sb.Append((headerSeptets + text.Length).ToString("X2") & header)
                sb.Append(PackSeptets(text, headerSeptets * 7 - headerOctets * 8))
            End If
            Return sb.ToString
        End Function

        Private Shared Function AddressType(ByVal number As String) As String
            If number.StartsWith("+") Then Return "91"
            Return "81"
        End Function

        ''' <summary>
        ''' Digits in swapped pairs, padded with F: "13912" gives "3119F2".
        ''' </summary>
        Friend Shared Function SemiOctets(ByVal number As String) As String
            Dim digits As String = number.TrimStart("+"c)
            If digits.Length Mod 2 = 1 Then digits &= "F"
            Dim sb As New StringBuilder
            For i As Integer = 0 To digits.Length - 2 Step 2
                sb.Append(digits.Chars(i + 1)).Append(digits.Chars(i))
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Packs the text's septets into octets, after fillBits zero bits; a character outside the
        ''' alphabet goes as "?".
        ''' </summary>
        Private Shared Function PackSeptets(ByVal text As String, ByVal fillBits As Integer) As String
            Dim sb As New StringBuilder
            Dim bits As Integer = 0
            Dim count As Integer = fillBits
            For Each c As Char In text
                Dim septet As Integer = GsmAlphabet.IndexOf(c)
                If septet < 0 Then septet = GsmAlphabet.IndexOf("?"c)
                bits = bits Or (septet << count)
                count += 7
                While count >= 8
                    sb.Append((bits And &HFF).ToString("X2"))
                    bits >>= 8
                    count -= 8
                End While
            Next
            If count > 0 Then sb.Append((bits And &HFF).ToString("X2"))
            Return sb.ToString
        End Function
    End Class

    ''' <summary>
    ''' A long text cut into parts of 152 (7-bit) or 66 (UCS2) characters, each with a
    ''' concatenation header that carries a 16-bit reference, the total and its sequence number.
    ''' </summary>
    Public Class ConcatenatedShortMessage
        Inherits SMS

        Private Shared mReference As Integer = Environment.TickCount And &HFFFF

        Public Function GetEMSPDUCode() As String()
            Dim size As Integer = 152
            If TP_Data_Coding_Scheme = ENUM_TP_DCS.UCS2 Then size = 66
            Dim total As Integer = (TP_User_Data.Length + size - 1) \ size
            mReference = (mReference + 1) And &HFFFF
            Dim pdus(total - 1) As String
            For i As Integer = 0 To total - 1
                Dim part As String = TP_User_Data.Substring(i * size, Math.Min(size, TP_User_Data.Length - i * size))
                ' UDHL 06, IEI 08 (16-bit reference) of length 04. First octet gets UDHI (&H40).
                pdus(i) = GetPDU(&H51, "060804" & mReference.ToString("X4") & total.ToString("X2") & (i + 1).ToString("X2"), part)
            Next
            Return pdus
        End Function
    End Class

End Namespace
