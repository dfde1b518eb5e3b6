Partial Class HistoryForm
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		MyBase.Dispose(Disposing)
	End Sub

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    Friend WithEvents txtHistory As System.Windows.Forms.TextBox
    Friend WithEvents cmbFile As System.Windows.Forms.ComboBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.cmbFile = New System.Windows.Forms.ComboBox
        Me.txtHistory = New System.Windows.Forms.TextBox
        '
        'cmbFile
        '
        Me.cmbFile.Location = New System.Drawing.Point(3, 4)
        Me.cmbFile.Size = New System.Drawing.Size(234, 22)
        '
        'txtHistory
        '
        Me.txtHistory.Location = New System.Drawing.Point(3, 32)
        Me.txtHistory.Multiline = True
        Me.txtHistory.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtHistory.Size = New System.Drawing.Size(233, 233)
        '
        'HistoryForm
        '
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.txtHistory)
        Me.Controls.Add(Me.cmbFile)
        Me.Menu = Me.MainMenu1
        Me.Text = "History"

    End Sub
End Class
