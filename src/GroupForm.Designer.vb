Partial Class GroupForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lstGroup As System.Windows.Forms.ListView
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.lstGroup = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        '
        'lstGroup
        '
        Me.lstGroup.CheckBoxes = True
        Me.lstGroup.Columns.Add(Me.ColumnHeader1)
        Me.lstGroup.Columns.Add(Me.ColumnHeader2)
        Me.lstGroup.Columns.Add(Me.ColumnHeader3)
        Me.lstGroup.Location = New System.Drawing.Point(4, 6)
        Me.lstGroup.Size = New System.Drawing.Size(233, 230)
        Me.lstGroup.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "#"
        Me.ColumnHeader1.Width = 42
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "姓名"
        Me.ColumnHeader2.Width = 71
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "号码"
        Me.ColumnHeader3.Width = 111
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(26, 242)
        Me.btnOK.Size = New System.Drawing.Size(74, 22)
        Me.btnOK.Text = "确定"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(126, 242)
        Me.btnCancel.Size = New System.Drawing.Size(74, 22)
        Me.btnCancel.Text = "取消"
        '
        'GroupForm
        '
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lstGroup)
        Me.Menu = Me.MainMenu1
        Me.Text = "Group"

    End Sub

End Class
