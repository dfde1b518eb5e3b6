Option Strict Off
Option Explicit On 

Imports System.IO
Imports System.Text

Public Class HistoryForm
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

    Private Sub HistoryForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dirInfo As New DirectoryInfo(dataPath)
        Dim fileList() As FileInfo = dirInfo.GetFiles("*.txt")
        For Each fileInfo As FileInfo In fileList
            cmbFile.Items.Add(fileInfo.Name)
        Next
    End Sub

    Private Sub cmbFile_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFile.SelectedIndexChanged
        ' SelectedIndex is -1 when nothing is selected, and then there is no file to open.
        If cmbFile.SelectedIndex < 0 Then Exit Sub  'this is essential
        ' Only names of .txt files in dataPath are listed, so the full path is rebuilt here; files
        ' are read as UTF-16.
        Dim sr As New StreamReader(dataPath & "\" & CStr(cmbFile.SelectedItem), Encoding.Unicode)
        txtHistory.Text = sr.ReadToEnd
        sr.Close()
    End Sub
End Class
