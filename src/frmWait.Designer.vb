Partial Public Class frmWait
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents prgBar As System.Windows.Forms.ProgressBar
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.prgBar = New System.Windows.Forms.ProgressBar()
        Me.lblStatus = New System.Windows.Forms.Label()
        '
        'prgBar
        '
        Me.prgBar.Location = New System.Drawing.Point(6, 29)
        Me.prgBar.Size = New System.Drawing.Size(200, 16)
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.Snow
        Me.lblStatus.Location = New System.Drawing.Point(6, 7)
        Me.lblStatus.Size = New System.Drawing.Size(200, 16)
        Me.lblStatus.Text = "Please wait..."
        '
        'frmWait
        '
        Me.BackColor = System.Drawing.Color.PapayaWhip
        Me.ClientSize = New System.Drawing.Size(212, 53)
        Me.ControlBox = False
        Me.Controls.Add(Me.prgBar)
        Me.Controls.Add(Me.lblStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MinimizeBox = False

    End Sub

End Class
