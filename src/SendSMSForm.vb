' Composes and sends SMS messages from a Windows CE form. As the user types, the form caption
' shows the character count, the per-part limit and how many parts the message needs. Sending goes
' through the shared Startup.pc controller to each semicolon-separated number. A wait form shows
' progress, and each successful send is written to history. Callers set ReplyNumber and
' ReplyContent before calling RefreshReplyInfo to prefill a reply.
Imports Microsoft.WindowsCE.Forms
Public Class SendSMSForm

    Public ReplyNumber As String
    Public ReplyContent As String

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' ReplyContent must not be Nothing, or Replace throws; bare LF line breaks are widened to CRLF
    ''' so the multiline box shows them.
    ''' </summary>
    Public Sub RefreshReplyInfo(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.txtNumber.Text = ReplyNumber
        Me.txtSource.Text = ReplyContent.Replace(vbLf, vbCrLf)
        Me.txtMsg.SelectAll()
    End Sub

    Private Sub SendSMSForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Show()
    End Sub

    Private Sub InputPanel1_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles InputPanel1.EnabledChanged
        If Me.InputPanel1.Enabled And (Not Me.txtMsg Is Nothing) Then
            ' Shrinks the message box so its bottom stays 5 pixels above the soft input panel, and
            ' never grows it here.
            Dim iTmpHeight As Integer = Me.InputPanel1.Bounds.Top - Me.txtMsg.Top - 5
            If iTmpHeight < Me.txtMsg.Height Then Me.txtMsg.Height = iTmpHeight
        Else
            ' With the panel hidden, the box again extends to 5 pixels above the status-report
            ' checkbox.
            Me.txtMsg.Height = Me.chkStatusReport.Top - 5 - Me.txtMsg.Top
        End If
    End Sub

    Private Sub txtMsg_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMsg.TextChanged
        Dim iNum, i As Integer
        Dim bIsUCS2 As Integer
        Dim strContent As String
        strContent = Me.txtMsg.Text
        ' Any character whose Asc value is negative switches counting to the smaller UCS2 limits.
        For i = 0 To strContent.Length - 1
            If Asc(strContent.Chars(i)) < 0 Then
                bIsUCS2 = 1
                Exit For
            End If
        Next
        iNum = Me.txtMsg.TextLength

        Dim iSplit As Integer
        Me.Text = iNum
        If bIsUCS2 = 0 Then
            If iNum <= 160 Then
                iSplit = 1
                Me.Text += "/160"
            Else
                ' CInt(True) is -1, so this is ceiling division: 304 gives 2+(-1)+1 = 2 parts, 305
                ' gives 2+0+1 = 3.
                iSplit = iNum \ 152 + CInt(iNum Mod 152 = 0) + 1
                Me.Text += "/152"
            End If
        End If

        If bIsUCS2 = 1 Then
            If iNum <= 70 Then
                iSplit = 1
                Me.Text += "/70"
            Else
                iSplit = iNum \ 66 + CInt(iNum Mod 66 = 0) + 1
                Me.Text += "/66"
            End If
        End If
        Me.Text += ",分" & iSplit & "条发送"

    End Sub

    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSend.Click
        If globalDatas.InitPhone() = False Then Exit Sub

        ' The service centre number is copied into the controller before each batch.
        Startup.pc.ServiceCenterNumber = Startup.globalData.ServiceCenter

        Dim astrNumber() As String
        ' A trailing semicolon yields an empty entry that the loop also visits.
        astrNumber = Me.txtNumber.Text.Split(New Char() {";"c})

        Dim iCounter As Integer

        Startup.WaitForm.Show()
        Startup.WaitForm.prgBar.Value = 0
        For iCounter = 0 To astrNumber.Length - 1
            Startup.WaitForm.lblStatus.Text = "正在发送到" & astrNumber(iCounter)
            ' Floating division then rounds to Integer: with 3 numbers the second sets 2/3*100 ≈
            ' 67.
            Startup.WaitForm.prgBar.Value = ((iCounter + 1) / astrNumber.Length) * 100
            Application.DoEvents()
            If Me.chkSave.Checked Then
                Startup.pc.WriteSMS(astrNumber(iCounter), Me.chkStatusReport.Checked, Me.txtMsg.Text, PocketSMS.PhoneController.AT_SMSStatus.STO_SENT)
            End If
            ' The first element of SendSMS's result being -1 marks failure; only successes reach
            ' history.
            If Startup.pc.SendSMS(astrNumber(iCounter), Me.chkStatusReport.Checked, Me.txtMsg.Text)(0) = -1 Then
                If MsgBox("出错，重试？", MsgBoxStyle.RetryCancel) = MsgBoxResult.Retry Then
                    ' Stepping back one makes Next revisit the same number, retrying it.
                    iCounter -= 1
                End If
            Else
                globalDatas.WriteHistory(PhoneController.AT_SMSStatus.STO_SENT, astrNumber(iCounter), Now, Me.txtMsg.Text)
            End If
        Next
        Startup.WaitForm.Hide()
    End Sub

    Private Sub btnGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGroup.Click
        Dim gf As New GroupForm
        ' The number TextBox itself is handed over, not a copy of its text.
        gf.SendSMSNumber = Me.txtNumber
        gf.ShowDialog()
    End Sub

    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Me.txtMsg.Text = ""
    End Sub

    Private Sub MenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExit.Click
        Me.Close()
    End Sub

    Private Sub txtMsg_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMsg.GotFocus
        Me.InputPanel1.Enabled = True
    End Sub

    Private Sub MenuPhonebook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPhonebook.Click
        Dim pf As New PhonebookForm
        pf.ShowDialog()
    End Sub

    Private Sub MenuSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetup.Click
        Dim cf As New ConnectForm
        cf.Show()
    End Sub

    Private Sub txtNumber_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumber.GotFocus
        Me.InputPanel1.Enabled = True
    End Sub

    Private Sub MenuHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHistory.Click
        Dim hf As New HistoryForm
        hf.ShowDialog()
    End Sub
End Class
