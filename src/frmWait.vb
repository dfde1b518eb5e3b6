Imports System.ComponentModel
Imports System.Windows.Forms

Public Class frmWait

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' The wait cursor shows only while this form is active. Deactivate restores the normal cursor.
    ''' </summary>
    Private Sub frmWait_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Cursor.Current = Cursors.WaitCursor
    End Sub

    Private Sub frmWait_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Cursor.Current = Cursors.Default
    End Sub

End Class
