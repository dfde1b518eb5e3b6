' Shared helpers: opening the phone connection once, converting text to and from hex UTF-16
' big-endian, finding the program folder, and appending messages to a per-day history file.
' InitPhone opens the line terminal with the saved port and baud rate, hands it to the phone
' controller and configures it while the wait form shows progress. Once it succeeds, phoneInited
' makes later calls return at once. On a failure it opens the connect form and leaves phoneInited
' False, so the next call tries again.
Imports System.Text, System.IO

Public Module globalDatas
    Public Function InitPhone() As Boolean
        If phoneInited = True Then Return True

        WaitForm.Show()
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        WaitForm.lblStatus.Text = "初始化手机，请稍候..."
        WaitForm.prgBar.Value = 10

        Try
            ' The port is opened and the controller set up only when the terminal is closed;
            ' SetStandard runs again on both paths.
            If lt.IsOpen = False Then
                lt.Port = globalData.Port
                lt.BaudRate = globalData.Baudrate
                lt.Open()
                pc.LineTerm = lt
                pc.ServiceCenterNumber = globalData.ServiceCenter
                pc.SetStandard()
                pc.SetIncomingMsgReport(True)
            End If
            WaitForm.prgBar.Value = 20
            Application.DoEvents()
            pc.SetStandard()
            WaitForm.prgBar.Value = 100
            WaitForm.Hide()
        Catch ex As Exception
            Cursor.Current = System.Windows.Forms.Cursors.Default
            MsgBox("初始化手机错误，请重新设置")
            Dim cf As New ConnectForm
            cf.Show()
            WaitForm.Hide()
            phoneInited = False
            Return False
        End Try
        Cursor.Current = System.Windows.Forms.Cursors.Default
        phoneInited = True
        Return True
    End Function

    ''' <summary>
    ''' Each UTF-16 code unit becomes two bytes, high byte first, each written as two hex digits, so
    ''' "A" gives "0041".
    ''' </summary>
    Public Function EncodeUnicode(ByVal str As String) As String
        Dim bytUnicode() As Byte = System.Text.Encoding.BigEndianUnicode.GetBytes(str)
        Dim sb As New StringBuilder
        For i As Integer = 0 To bytUnicode.Length - 1
            sb.Append(String.Format("{0:X2}", bytUnicode(i)))
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Takes four hex digits per character, so "00410042" gives "AB"; a trailing group shorter than
    ''' four digits is dropped.
    ''' </summary>
    Public Function DecodeUnicode(ByVal strUnicode As String) As String
        Dim sb As New StringBuilder
        For i As Integer = 0 To strUnicode.Length - 4 Step 4
            Dim s As String = strUnicode.Substring(i, 4)
            sb.Append(ChrW(Val("&H" & s)))
        Next
        Return sb.ToString
    End Function

    Public Function GetApplicationStartupDirectory() As String
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Public Sub WriteHistory(ByVal status As PhoneController.AT_SMSStatus, _
                            ByVal number As String, ByVal time As Date, ByVal content As String)
        ' The file name follows the device's short date format, with "-" for "/", so each day gets
        ' a new file.
        Dim path As String = dataPath + "\" + Now.Date.ToShortDateString.Replace("/", "-") + ".txt"

        ' Opened for appending in Unicode, so each call adds to that day's file.
        Dim writer As New StreamWriter(path, True, System.Text.Encoding.Unicode)
        Dim str As String
        Dim tmp As String = globalData.SearchName(number)
        If tmp = String.Empty Then
            str = number + "  " + time.ToLongTimeString
        Else
            str = tmp + "  " + time.ToLongTimeString
        End If
        ' Received messages get "<- " and sent ones "-> "; any other status gets no marker.
        Select Case status
            Case PhoneController.AT_SMSStatus.REC_READ
                str = "<- " + str
            Case PhoneController.AT_SMSStatus.STO_SENT
                str = "-> " + str
        End Select
        writer.WriteLine(str)
        writer.WriteLine(content)
        ' Writing a line break through WriteLine leaves a blank line between entries.
        writer.WriteLine(ControlChars.NewLine)

        writer.Close()
    End Sub
End Module
