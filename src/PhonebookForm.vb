' Shows a phonebook in a list view and edits it on either the phone's SIM or a PDA store.
' SwitchDevice binds the four delegates in pb to one backend, and every add, delete, modify and
' refresh then goes through those delegates. The list view is the working copy: RefreshData fills
' it from an entry array and RefreshGlobalData writes it back to globalData.PhonebookEntry on
' exit, which the next load reads. The context menu's edit commands stay disabled until a refresh
' has read the list from the device.
Option Strict Off
Option Explicit On 
Public Class PhonebookForm
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' pb carries the delegate fields; pbSIM and pbPDA are the two backends whose methods get bound
    ''' into them.
    ''' </summary>
    Private pb As New Phonebook
    Private pbSIM As New Phonebook.SIM
    Private pbPDA As New Phonebook.PDA
    ''' <summary>
    ''' Highest ID seen by RefreshData or issued by cmnuAdd; loading IDs 3, 7 and 5 leaves 7, so the
    ''' next add uses 8.
    ''' </summary>
    Private largestID As Integer
    ''' <summary>
    ''' Only a successful refresh sets this; cmenuPB_Popup reads it to enable or disable every edit
    ''' command.
    ''' </summary>
    Private synced As Boolean = False
    ''' <summary>
    ''' 0 means the SIM backend, 1 the PDA; only SwitchDevice assigns it.
    ''' </summary>
    Private currentDevice As Integer

    ''' <summary>
    ''' Any value other than 0 selects the PDA backend.
    ''' </summary>
    Private Sub SwitchDevice(ByVal device As Integer)
        currentDevice = device
        If device = 0 Then
            pb.AddEntry = AddressOf pbSIM.AddEntry
            pb.DelEntry = AddressOf pbSIM.DelEntry
            pb.GetEntry = AddressOf pbSIM.GetEntry
            pb.GetAllEntry = AddressOf pbSIM.GetAllEntry
        Else
            pb.AddEntry = AddressOf pbPDA.AddEntry
            pb.DelEntry = AddressOf pbPDA.DelEntry
            pb.GetEntry = AddressOf pbPDA.GetEntry
            pb.GetAllEntry = AddressOf pbPDA.GetAllEntry
        End If
    End Sub

    Private Sub mnuPhone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPhone.Click
        ' When the phone cannot be initialised, the menu checks and the bound backend stay as they
        ' were.
        If globalDatas.InitPhone() = False Then Exit Sub
        mnuPhone.Checked = True
        mnuPDA.Checked = False
        SwitchDevice(0)
        mnuRefresh_Click(Nothing, Nothing)
    End Sub

    Private Sub PhonebookForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Show()
        SwitchDevice(0)
        ' The cached entries are shown without reading the device, so synced stays false and
        ' editing waits for a refresh.
        If globalData.PhonebookEntry IsNot Nothing Then RefreshData(globalData.PhonebookEntry)
        synced = False
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        RefreshGlobalData()
        Me.Close()
        Exit Sub
    End Sub

    Private Sub mnuPDA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPDA.Click
        mnuPhone.Checked = False
        mnuPDA.Checked = True
        SwitchDevice(1)
        mnuRefresh_Click(Nothing, Nothing)
    End Sub

    Private Sub mnuRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click
        ' As in mnuPhone_Click, a phone that cannot be initialised leaves the list as it was.
        If currentDevice = 0 AndAlso globalDatas.InitPhone() = False Then Exit Sub

        Dim entries() As Phonebook.Entry
        ' Calls whichever backend SwitchDevice last bound.
        entries = pb.GetAllEntry.Invoke

        RefreshData(entries) '将电话簿数据更新到列表中
        synced = True
    End Sub

    Private Sub cmnuAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnuAdd.Click
        Dim lvwItem As ListViewItem

        largestID = largestID + 1

        Dim pbName As String = InputBox("请输入姓名")

        Dim pbNumber As String = InputBox("请输入号码")

        ' Or evaluates both sides; a cancelled InputBox returns an empty string, so cancelling
        ' either prompt counts as invalid input.
        If pbName.Length = 0 Or pbNumber.Length = 0 Then
            MsgBox("输入无效!")
            Exit Sub
        End If

        pb.AddEntry.Invoke(largestID, pbName, pbNumber)

        lvwItem = New ListViewItem
        lvwItem.Text = largestID
        lvwItem.SubItems.Add(pbName)
        lvwItem.SubItems.Add(pbNumber)

        lstPB.Items.Add(lvwItem)

        ' On the PDA the list is reloaded from the store after the change; on the SIM the row
        ' built above stays as shown.
        If currentDevice = 1 Then mnuRefresh_Click(Nothing, Nothing)
    End Sub

    Private Sub RefreshData(ByVal data() As Phonebook.Entry)
        Dim lvwItem As ListViewItem

        lstPB.BeginUpdate()
        lstPB.Items.Clear()

        ' An empty array adds no rows; a Nothing array would throw on Length, which is why the
        ' load handler checks first.
        For i As Integer = 0 To data.Length - 1
            lvwItem = New ListViewItem
            If data(i).ID > largestID Then largestID = data(i).ID
            lvwItem.Text = data(i).ID
            lvwItem.SubItems.Add(data(i).Name)
            lvwItem.SubItems.Add(data(i).Phone)
            lstPB.Items.Add(lvwItem)
        Next
        lstPB.EndUpdate()
    End Sub

    Private Sub RefreshGlobalData()
        With globalData
            Dim limit As Integer = lstPB.Items.Count - 1
            ' With an empty list limit is -1, giving a zero-length array and skipping the loop.
            ReDim .PhonebookEntry(limit)
            For i As Integer = 0 To limit
                ' The ID text was written from an Integer by RefreshData or cmnuAdd, so CInt reads
                ' it back.
                .PhonebookEntry(i).ID = CInt(lstPB.Items(i).Text)
                .PhonebookEntry(i).Name = lstPB.Items(i).SubItems(1).Text
                .PhonebookEntry(i).Phone = lstPB.Items(i).SubItems(2).Text
            Next i
        End With
    End Sub

    Private Sub cmenuPB_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmenuPB.Popup
        If synced Then
            cmnuAdd.Enabled = True
            cmnuDelSelected.Enabled = True
            cmnuDelThis.Enabled = True
            cmnuMsgHistory.Enabled = True
            cmnuModify.Enabled = True
        Else
            cmnuAdd.Enabled = False
            cmnuDelSelected.Enabled = False
            cmnuDelThis.Enabled = False
            cmnuMsgHistory.Enabled = False
            cmnuModify.Enabled = False
        End If
    End Sub

    Private Sub cmnuDelSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnuDelSelected.Click
        If MsgBox("确认删除？", vbYesNo) = vbNo Then Exit Sub
        WaitForm.Show()
        WaitForm.lblStatus.Text = "删除中，请稍后"
        Dim total As Integer = lstPB.Items.Count
        lstPB.BeginUpdate()
        ' Walking backwards keeps the indices of unvisited items valid while checked rows are
        ' removed.
        For i As Integer = total - 1 To 0 Step -1
            If lstPB.Items(i).Checked = True Then
                ' Option Strict Off lets the item's text pass where the delegate expects an ID.
                pb.DelEntry.Invoke(lstPB.Items(i).Text)
                lstPB.Items.Remove(lstPB.Items(i))
                Application.DoEvents()
            End If
            ' Progress counts visited rows, not deletions: with total 4, i = 3 gives 25 and i = 0
            ' gives 100.
            WaitForm.prgBar.Value = (total - i) / total * 100
        Next i
        lstPB.EndUpdate()
        WaitForm.Hide()
        If currentDevice = 1 Then mnuRefresh_Click(Nothing, Nothing)
    End Sub

    Private Sub cmnuModify_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnuModify.Click
        Dim pbID As Integer
        Dim selectedIndex As Integer

        If lstPB.SelectedIndices.Count = 0 Then Exit Sub
        selectedIndex = lstPB.SelectedIndices(0)

        pbID = CInt(lstPB.Items(selectedIndex).Text)

        Dim pbName As String = lstPB.Items(selectedIndex).SubItems(1).Text
        pbName = InputBox("请输入姓名", , pbName)

        Dim pbNumber As String = lstPB.Items(selectedIndex).SubItems(2).Text
        pbNumber = InputBox("请输入号码", , pbNumber)

        If pbName.Length = 0 Or pbNumber.Length = 0 Then
            MsgBox("输入无效!")
            Exit Sub
        End If

        ' The existing ID is passed to AddEntry, the only write call the delegates offer, with the
        ' edited name and number.
        pb.AddEntry.Invoke(pbID, pbName, pbNumber)

        lstPB.Items(selectedIndex).SubItems(1).Text = pbName
        lstPB.Items(selectedIndex).SubItems(2).Text = pbNumber

        If currentDevice = 1 Then mnuRefresh_Click(Nothing, Nothing)
    End Sub

    Private Sub cmnuDelThis_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnuDelThis.Click
        If lstPB.SelectedIndices.Count = 0 Then Exit Sub
        If MsgBox("确认删除？", vbYesNo) = vbNo Then Exit Sub
        Dim pbID As Integer
        Dim selectedIndex As Integer

        selectedIndex = lstPB.SelectedIndices(0)

        pbID = CInt(lstPB.Items(selectedIndex).Text)

        pb.DelEntry.Invoke(pbID)

        lstPB.Items.Remove(lstPB.Items(selectedIndex))

        If currentDevice = 1 Then mnuRefresh_Click(Nothing, Nothing)
    End Sub

    Private Sub cmnuMsgHistory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnuMsgHistory.Click
        Dim hf As New HistoryForm
        hf.ShowDialog()
    End Sub

    Private Sub mnuSendMsg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSendMsg.Click
        ' Uses the focused item rather than the checked or selected ones; its third column holds
        ' the number.
        If lstPB.FocusedItem Is Nothing Then Exit Sub
        Dim sendFrm As New SendSMSForm()
        sendFrm.txtNumber.Text = lstPB.FocusedItem.SubItems(2).Text
        sendFrm.ShowDialog()
        ' A form shown with ShowDialog is not disposed when closed, so it is released here.
        sendFrm.Dispose()
    End Sub
End Class
