Partial Class ConnectForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmbBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPort As System.Windows.Forms.ComboBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbPort = New System.Windows.Forms.ComboBox
        Me.cmbBaudRate = New System.Windows.Forms.ComboBox
        Me.btnConnect = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtStatus = New System.Windows.Forms.TextBox
        Me.btnClose = New System.Windows.Forms.Button
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(48, 9)
        Me.Label1.Size = New System.Drawing.Size(140, 24)
        Me.Label1.Text = "PPC SMS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(23, 43)
        Me.Label2.Size = New System.Drawing.Size(50, 20)
        Me.Label2.Text = "端口"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(23, 76)
        Me.Label3.Size = New System.Drawing.Size(50, 20)
        Me.Label3.Text = "速度"
        '
        'cmbPort
        '
        Me.cmbPort.Location = New System.Drawing.Point(80, 41)
        Me.cmbPort.Size = New System.Drawing.Size(144, 22)
        '
        'cmbBaudRate
        '
        Me.cmbBaudRate.Location = New System.Drawing.Point(79, 74)
        Me.cmbBaudRate.Size = New System.Drawing.Size(144, 22)
        '
        'btnConnect
        '
        Me.btnConnect.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.btnConnect.Location = New System.Drawing.Point(23, 259)
        Me.btnConnect.Size = New System.Drawing.Size(88, 26)
        Me.btnConnect.Text = "连接测试"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(23, 103)
        Me.Label4.Size = New System.Drawing.Size(96, 19)
        Me.Label4.Text = "状态"
        '
        'txtStatus
        '
        Me.txtStatus.Location = New System.Drawing.Point(17, 125)
        Me.txtStatus.Multiline = True
        Me.txtStatus.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtStatus.Size = New System.Drawing.Size(206, 128)
        Me.txtStatus.WordWrap = False
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.btnClose.Location = New System.Drawing.Point(126, 260)
        Me.btnClose.Size = New System.Drawing.Size(88, 25)
        Me.btnClose.Text = "确认"
        '
        'ConnectForm
        '
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.cmbBaudRate)
        Me.Controls.Add(Me.cmbPort)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MinimizeBox = False
        Me.Text = "Setup"
    End Sub

End Class
