' Stand-in for the GSM phone on the serial line (a device this machine lacks). Run in the folder
' the program runs in as
'     mono FakePhone.exe COM3
' it starts socat with two linked pseudo-terminals, COM3 (the program's end, which the stand-in
' Port opens by that name) and COM3.phone (this end), and answers the AT commands PhoneController
' sends, with a fixed identity of its own, a message store and a SIM phonebook, until its standard
' input ends. Lines on standard input: "deliver <PDU>" stores a received, unread message and
' announces +CMTI; "report <PDU>" stores a status report and announces +CDSI. It prints each
' command it gets and each PDU sent or stored.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Text
Imports System.Threading

Module FakePhone
    Private Const Maker As String = "FakePhone"
    Private Const Model As String = "FP-1"
    Private Const IMSI As String = "460001234567890"
    Private Const OwnNumber As String = "13800000000"
    Private Const Battery As Integer = 80
    Private Const Signal As Integer = 20
    Private Const ServiceCentre As String = "+8613800100500"

    ''' <summary>
    ''' Stored messages by index, each with its stat (0 unread, 1 read, 2 unsent, 3 sent) and PDU.
    ''' </summary>
    Private messages As New SortedDictionary(Of Integer, KeyValuePair(Of Integer, String))
    ''' <summary>
    ''' SIM entries by index, each kept as sent: "number",type,"name".
    ''' </summary>
    Private phonebook As New SortedDictionary(Of Integer, String)
    Private writer As FileStream
    Private reference As Integer
    ''' <summary>
    ''' The AT+CMGS or AT+CMGW command whose PDU is being received, or Nothing.
    ''' </summary>
    Private pending As String

    Sub Main(ByVal args() As String)
        Dim name As String = "COM3"
        If args.Length > 0 Then name = args(0)
        File.Delete(name)
        File.Delete(name & ".phone")
        Dim socat As Process = Process.Start("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={0}.phone", name))
        While Not (File.Exists(name) And File.Exists(name & ".phone"))
            Thread.Sleep(50)
        End While
        Dim reader As New FileStream(name & ".phone", FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
        writer = New FileStream(name & ".phone", FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        Dim listener As New Thread(AddressOf Listen)
        listener.IsBackground = True
        listener.Start(reader)
        Console.WriteLine("fake phone on " & name)

        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            Dim words() As String = line.Trim().Split(" "c)
            SyncLock messages
                If words(0) = "deliver" Then
                    Send(vbCrLf & "+CMTI: ""SM""," & Store(0, words(1)) & vbCrLf)
                ElseIf words(0) = "report" Then
                    Send(vbCrLf & "+CDSI: ""SM""," & Store(0, words(1)) & vbCrLf)
                End If
            End SyncLock
            line = Console.ReadLine()
        End While
        socat.Kill()
    End Sub

    Private Sub Listen(ByVal reader As Object)
        Dim line As New StringBuilder
        Try
            Do
                Dim b As Integer = CType(reader, FileStream).ReadByte()
                If b < 0 Then Exit Do
                SyncLock messages
                    If pending IsNot Nothing And b = &H1A Then
                        ReceivePDU(line.ToString.Trim)
                        line.Length = 0
                    ElseIf pending Is Nothing And b = 13 Then
                        If line.ToString.Trim <> "" Then Command(line.ToString.Trim)
                        line.Length = 0
                    ElseIf b <> 10 Then
                        line.Append(ChrW(b))
                    End If
                End SyncLock
            Loop
        Catch ex As IOException
        End Try
    End Sub

    Private Sub Command(ByVal cmd As String)
        Console.WriteLine(cmd)
        Dim args As String = cmd.Substring(cmd.IndexOf("=") + 1)
        If cmd = "AT+CGMI" Then
            Reply(Maker)
        ElseIf cmd = "AT+CGMM" Then
            Reply(Model)
        ElseIf cmd = "AT+CIMI" Then
            Reply(IMSI)
        ElseIf cmd = "AT+CNUM" Then
            Reply("+CNUM: """",""" & OwnNumber & """,129")
        ElseIf cmd = "AT+CBC" Then
            Reply("+CBC: 0," & Battery)
        ElseIf cmd = "AT+CSQ" Then
            Reply("+CSQ: " & Signal & ",99")
        ElseIf cmd = "AT+CSCA?" Then
            Dim hex As New StringBuilder
            For Each c As Char In ServiceCentre
                hex.Append(AscW(c).ToString("X4"))
            Next
            Reply("+CSCA: """ & hex.ToString & """,145")
        ElseIf cmd = "AT+CPBS?" Then
            Reply("+CPBS: ""SM""," & phonebook.Count & ",250")
        ElseIf cmd.StartsWith("AT+CMGS=") Or cmd.StartsWith("AT+CMGW=") Then
            pending = cmd
            Send(vbCrLf & "> ")
        ElseIf cmd.StartsWith("AT+CMGR=") Then
            Dim index As Integer = CInt(args)
            If messages.ContainsKey(index) Then
                Dim message As KeyValuePair(Of Integer, String) = messages(index)
                If message.Key = 0 Then messages(index) = New KeyValuePair(Of Integer, String)(1, message.Value)
                Reply("+CMGR: " & message.Key & ",," & Length(message.Value), message.Value)
            Else
                Reply("+CMGR: 0,,0")
            End If
        ElseIf cmd.StartsWith("AT+CMGL=") Then
            Dim lines As New List(Of String)
            For Each message As KeyValuePair(Of Integer, KeyValuePair(Of Integer, String)) In messages
                If args = "4" Or CStr(message.Value.Key) = args Then
                    lines.Add("+CMGL: " & message.Key & "," & message.Value.Key & ",," & Length(message.Value.Value))
                    lines.Add(message.Value.Value)
                End If
            Next
            Reply(lines.ToArray)
        ElseIf cmd.StartsWith("AT+CMGD=") Then
            messages.Remove(CInt(args))
            Reply()
        ElseIf cmd.StartsWith("AT+CPBR=") Then
            If phonebook.ContainsKey(CInt(args)) Then
                Reply("+CPBR: " & args & "," & phonebook(CInt(args)))
            Else
                Reply()
            End If
        ElseIf cmd.StartsWith("AT+CPBW=") Then
            ' With only an index the slot is erased.
            Dim comma As Integer = args.IndexOf(",")
            If comma < 0 Then
                phonebook.Remove(CInt(args))
            Else
                phonebook(CInt(args.Substring(0, comma))) = args.Substring(comma + 1)
            End If
            Reply()
        ElseIf cmd = "ATE0" Or cmd = "AT+CMEE=1" Or cmd.StartsWith("AT+CNMI=") Or cmd.StartsWith("AT+CSCS=") _
            Or cmd.StartsWith("AT+CPMS=") Or cmd.StartsWith("AT+CPBS=") Then
            Reply()
        Else
            Send(vbCrLf & "ERROR" & vbCrLf)
        End If
    End Sub

    Private Sub ReceivePDU(ByVal pdu As String)
        If pending.StartsWith("AT+CMGS=") Then
            Console.WriteLine("sent " & pdu)
            ' The destination's length octet follows the centre, the first octet and TP-MR.
            If pdu.Substring((Convert.ToInt32(pdu.Substring(0, 2), 16) + 3) * 2, 2) = "00" Then
                Send(vbCrLf & "+CMS ERROR: 304" & vbCrLf)
            Else
                reference += 1
                Reply("+CMGS: " & reference)
            End If
        Else
            ' AT+CMGW=<length>,<stat>; without a stat the message is stored unsent.
            Dim fields() As String = pending.Split(","c)
            Dim stat As Integer = 2
            If fields.Length > 1 Then stat = CInt(fields(1))
            Dim index As Integer = Store(stat, pdu)
            Console.WriteLine("stored " & index & " " & pdu)
            Reply("+CMGW: " & index)
        End If
        pending = Nothing
    End Sub

    Private Function Store(ByVal stat As Integer, ByVal pdu As String) As Integer
        Dim index As Integer = 1
        While messages.ContainsKey(index)
            index += 1
        End While
        messages(index) = New KeyValuePair(Of Integer, String)(stat, pdu)
        Return index
    End Function

    ''' <summary>
    ''' The PDU's length in octets without the service centre part, as +CMGR and +CMGL give it.
    ''' </summary>
    Private Function Length(ByVal pdu As String) As Integer
        Return pdu.Length \ 2 - 1 - Convert.ToInt32(pdu.Substring(0, 2), 16)
    End Function

    Private Sub Reply(ByVal ParamArray lines() As String)
        Dim text As String = String.Empty
        If lines.Length > 0 Then text = vbCrLf & String.Join(vbCrLf, lines) & vbCrLf
        Send(text & vbCrLf & "OK" & vbCrLf)
    End Sub

    Private Sub Send(ByVal text As String)
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(text)
        writer.Write(bytes, 0, bytes.Length)
        writer.Flush()
    End Sub
End Module
