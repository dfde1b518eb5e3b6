Partial Class PhonebookForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuPDA As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPhone As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents cmenuPB As System.Windows.Forms.ContextMenu
    Friend WithEvents cmnuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents cmnuDelThis As System.Windows.Forms.MenuItem
    Friend WithEvents cmnuDelSelected As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSendMsg As System.Windows.Forms.MenuItem
    Friend WithEvents cmnuMsgHistory As System.Windows.Forms.MenuItem
    Friend WithEvents cmnuModify As System.Windows.Forms.MenuItem
    Friend WithEvents lstPB As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents MainMenu2 As System.Windows.Forms.MainMenu
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    Private Sub InitializeComponent()
        Me.MainMenu2 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuRefresh = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.mnuPhone = New System.Windows.Forms.MenuItem
        Me.mnuPDA = New System.Windows.Forms.MenuItem
        Me.cmenuPB = New System.Windows.Forms.ContextMenu
        Me.cmnuAdd = New System.Windows.Forms.MenuItem
        Me.cmnuModify = New System.Windows.Forms.MenuItem
        Me.cmnuDelThis = New System.Windows.Forms.MenuItem
        Me.cmnuDelSelected = New System.Windows.Forms.MenuItem
        Me.mnuSendMsg = New System.Windows.Forms.MenuItem
        Me.cmnuMsgHistory = New System.Windows.Forms.MenuItem
        Me.lstPB = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        '
        'MainMenu2
        '
        Me.MainMenu2.MenuItems.Add(Me.MenuItem1)
        Me.MainMenu2.MenuItems.Add(Me.MenuItem2)
        Me.MainMenu2.MenuItems.Add(Me.MenuItem6)
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.mnuExit)
        Me.MenuItem1.Text = "菜单"
        '
        'mnuExit
        '
        Me.mnuExit.Text = "退出"
        '
        'MenuItem2
        '
        Me.MenuItem2.MenuItems.Add(Me.mnuRefresh)
        Me.MenuItem2.Text = "操作"
        '
        'mnuRefresh
        '
        Me.mnuRefresh.Text = "刷新"
        '
        'MenuItem6
        '
        Me.MenuItem6.MenuItems.Add(Me.mnuPhone)
        Me.MenuItem6.MenuItems.Add(Me.mnuPDA)
        Me.MenuItem6.Text = "设备"
        '
        'mnuPhone
        '
        Me.mnuPhone.Text = "手机"
        '
        'mnuPDA
        '
        Me.mnuPDA.Text = "PDA"
        '
        'cmenuPB
        '
        Me.cmenuPB.MenuItems.Add(Me.cmnuAdd)
        Me.cmenuPB.MenuItems.Add(Me.cmnuModify)
        Me.cmenuPB.MenuItems.Add(Me.cmnuDelThis)
        Me.cmenuPB.MenuItems.Add(Me.cmnuDelSelected)
        Me.cmenuPB.MenuItems.Add(Me.mnuSendMsg)
        Me.cmenuPB.MenuItems.Add(Me.cmnuMsgHistory)
        '
        'cmnuAdd
        '
        Me.cmnuAdd.Enabled = False
        Me.cmnuAdd.Text = "添加"
        '
        'cmnuModify
        '
        Me.cmnuModify.Enabled = False
        Me.cmnuModify.Text = "修改"
        '
        'cmnuDelThis
        '
        Me.cmnuDelThis.Enabled = False
        Me.cmnuDelThis.Text = "删除本项"
        '
        'cmnuDelSelected
        '
        Me.cmnuDelSelected.Enabled = False
        Me.cmnuDelSelected.Text = "删除选定"
        '
        'mnuSendMsg
        '
        Me.mnuSendMsg.Text = "发送短信"
        '
        'cmnuMsgHistory
        '
        Me.cmnuMsgHistory.Text = "短信历史"
        '
        'lstPB
        '
        Me.lstPB.CheckBoxes = True
        Me.lstPB.Columns.Add(Me.ColumnHeader1)
        Me.lstPB.Columns.Add(Me.ColumnHeader2)
        Me.lstPB.Columns.Add(Me.ColumnHeader3)
        Me.lstPB.ContextMenu = Me.cmenuPB
        Me.lstPB.FullRowSelect = True
        Me.lstPB.Location = New System.Drawing.Point(3, 3)
        Me.lstPB.Size = New System.Drawing.Size(234, 263)
        Me.lstPB.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "ID"
        Me.ColumnHeader1.Width = 46
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "姓名"
        Me.ColumnHeader2.Width = 78
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "电话"
        Me.ColumnHeader3.Width = 103
        '
        'PhonebookForm
        '
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.lstPB)
        Me.Menu = Me.MainMenu2
        Me.Text = "Phonebook"

    End Sub
End Class
