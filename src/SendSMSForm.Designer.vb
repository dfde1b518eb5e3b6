Partial Class SendSMSForm
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnGroup As System.Windows.Forms.Button
    Public WithEvents txtNumber As System.Windows.Forms.TextBox
    Public WithEvents txtMsg As System.Windows.Forms.TextBox
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel

    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuExit = New System.Windows.Forms.MenuItem()
        Me.MenuPhonebook = New System.Windows.Forms.MenuItem()
        Me.MenuSetup = New System.Windows.Forms.MenuItem()
        Me.MenuHistory = New System.Windows.Forms.MenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnGroup = New System.Windows.Forms.Button()
        Me.txtNumber = New System.Windows.Forms.TextBox()
        Me.txtMsg = New System.Windows.Forms.TextBox()
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel()
        Me.chkStatusReport = New System.Windows.Forms.CheckBox()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.txtSource = New System.Windows.Forms.TextBox()
        Me.chkSave = New System.Windows.Forms.CheckBox()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuExit)
        Me.MainMenu1.MenuItems.Add(Me.MenuPhonebook)
        Me.MainMenu1.MenuItems.Add(Me.MenuSetup)
        Me.MainMenu1.MenuItems.Add(Me.MenuHistory)
        '
        'MenuExit
        '
        Me.MenuExit.Text = "退出"
        '
        'MenuPhonebook
        '
        Me.MenuPhonebook.Text = "通讯薄"
        '
        'MenuSetup
        '
        Me.MenuSetup.Text = "设置"
        '
        'MenuHistory
        '
        Me.MenuHistory.Text = "短信历史"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 9)
        Me.Label1.Size = New System.Drawing.Size(52, 17)
        Me.Label1.Text = "发送到:"
        '
        'btnGroup
        '
        Me.btnGroup.Location = New System.Drawing.Point(206, 6)
        Me.btnGroup.Size = New System.Drawing.Size(31, 23)
        Me.btnGroup.Text = "群"
        '
        'txtNumber
        '
        Me.txtNumber.Location = New System.Drawing.Point(52, 7)
        Me.txtNumber.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtNumber.Size = New System.Drawing.Size(147, 21)
        '
        'txtMsg
        '
        Me.txtMsg.AcceptsReturn = True
        Me.txtMsg.AcceptsTab = True
        Me.txtMsg.Location = New System.Drawing.Point(6, 38)
        Me.txtMsg.Multiline = True
        Me.txtMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMsg.Size = New System.Drawing.Size(230, 94)
        '
        'chkStatusReport
        '
        Me.chkStatusReport.Checked = True
        Me.chkStatusReport.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStatusReport.Location = New System.Drawing.Point(1, 138)
        Me.chkStatusReport.Size = New System.Drawing.Size(83, 19)
        Me.chkStatusReport.Text = "状态报告"
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(140, 138)
        Me.btnClear.Size = New System.Drawing.Size(46, 21)
        Me.btnClear.Text = "清除"
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(192, 138)
        Me.btnSend.Size = New System.Drawing.Size(44, 21)
        Me.btnSend.Text = "发送"
        '
        'txtSource
        '
        Me.txtSource.AcceptsReturn = True
        Me.txtSource.AcceptsTab = True
        Me.txtSource.Location = New System.Drawing.Point(6, 166)
        Me.txtSource.Multiline = True
        Me.txtSource.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSource.Size = New System.Drawing.Size(230, 99)
        '
        'chkSave
        '
        Me.chkSave.Checked = True
        Me.chkSave.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSave.Location = New System.Drawing.Point(76, 138)
        Me.chkSave.Size = New System.Drawing.Size(58, 17)
        Me.chkSave.Text = "保存"
        '
        'SendSMSForm
        '
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.chkSave)
        Me.Controls.Add(Me.txtSource)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.chkStatusReport)
        Me.Controls.Add(Me.txtMsg)
        Me.Controls.Add(Me.btnGroup)
        Me.Controls.Add(Me.txtNumber)
        Me.Controls.Add(Me.Label1)
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "发送短信"

    End Sub
    Private WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents chkStatusReport As System.Windows.Forms.CheckBox
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents MenuExit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPhonebook As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents txtSource As System.Windows.Forms.TextBox
    Friend WithEvents chkSave As System.Windows.Forms.CheckBox
    Friend WithEvents MenuHistory As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSetup As System.Windows.Forms.MenuItem

End Class
