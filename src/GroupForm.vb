' Lets the user choose recipients from the global phonebook for a semicolon-separated number box.
' On load it lists each entry with a checkbox, pre-checking those whose phone appears within any
' number already in SendSMSNumber; OK rewrites that box from the checked rows. The caller must
' assign SendSMSNumber before the form loads, since Load reads its Text.
Imports Microsoft.WindowsCE.Forms

Public Class GroupForm

    ''' <summary>
    ''' Caller-supplied text box that this form both reads on load and overwrites on OK.
    ''' </summary>
    Public SendSMSNumber As System.Windows.Forms.TextBox

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub GroupForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Show()
        If globalData.PhonebookEntry Is Nothing Then Exit Sub

        Dim i As Integer
        Dim j As Integer
        Dim sSendNumbers As String() = {String.Empty}

        ' For example "123;456" becomes two parts; an empty box leaves a single empty element.
        If SendSMSNumber.Text <> "" Then sSendNumbers = SendSMSNumber.Text.Split(";"c)

        lstGroup.BeginUpdate()
        For i = 0 To globalData.PhonebookEntry.Length - 1
            With globalData
                Dim lvItem As New ListViewItem()
                lvItem.Text = CStr(.PhonebookEntry(i).ID)
                lvItem.SubItems.Add(.PhonebookEntry(i).Name)
                lvItem.SubItems.Add(.PhonebookEntry(i).Phone)
                For j = 0 To sSendNumbers.Length - 1
                    ' This is a substring test, so phone "123" also matches a listed "0123".
                    If (sSendNumbers(j).IndexOf(.PhonebookEntry(i).Phone) >= 0) Then lvItem.Checked = True
                Next
                lstGroup.Items.Add(lvItem)
            End With
        Next
        lstGroup.EndUpdate()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim i As Integer
        SendSMSNumber.Text = ""
        For i = 0 To lstGroup.Items.Count - 1
            If lstGroup.Items(i).Checked Then
                ' SubItems(2) is the phone column added in Load.
                SendSMSNumber.Text = SendSMSNumber.Text + lstGroup.Items(i).SubItems(2).Text + ";"
            End If
        Next
        ' Drops the trailing separator, so no checked rows leaves the box empty.
        SendSMSNumber.Text = SendSMSNumber.Text.TrimEnd(";"c)
        Me.Close()
    End Sub

End Class
