''' <summary>
''' Drives the forms by setting controls and clicking buttons in code. The tests cover SendSMSForm's
''' title and clear button, its message box against the soft keyboard, HistoryForm's list of day
''' files, GroupForm's ticked numbers and PhonebookForm's PDA contacts. Each test first puts its
''' data into globalData, the history file or the PDA contacts, then shows the form and reads its
''' controls.
''' </summary>
<Collection("Startup")>
Public Class FormTests

    <Fact>
    Public Sub TitleCountsCharactersAndParts()
        Dim form As New SendSMSForm
        form.txtMsg.Text = New String("a"c, 160)
        ' The title reads count/limit and then the number of parts. 160 seven-bit characters still
        ' fit one message, so the limit is 160.
        Assert.Equal("160/160,分1条发送", form.Text)
        form.txtMsg.Text = New String("a"c, 161)
        ' Past one message the limit drops to 152 per part: (161 + 151) \ 152 gives 2 parts.
        Assert.Equal("161/152,分2条发送", form.Text)
        form.txtMsg.Text = New String("你"c, 70)
        Assert.Equal("70/70,分1条发送", form.Text)
        form.txtMsg.Text = New String("你"c, 71)
        ' UCS2 allows 70 characters in one message and 66 per part, so 71 characters go as (71 +
        ' 65) \ 66 = 2 parts.
        Assert.Equal("71/66,分2条发送", form.Text)
        form.Show()
        form.btnClear.PerformClick()
        Assert.Equal("", form.txtMsg.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub InputPanelRisesAndMessageBoxStaysAboveIt()
        Dim form As New SendSMSForm
        form.Show()
        ' The box is made tall enough to reach under the panel, so the test shows that the form
        ' shrinks it. With the stub's panel top at 188, the bottom must end at 183.
        form.txtMsg.Height = 200
        form.txtMsg.Focus()
        ' Lets the focus handlers run before the panel is checked.
        Application.DoEvents()
        Assert.True(form.InputPanel1.Enabled)
        Assert.Equal(form.InputPanel1.Bounds.Top - 5, form.txtMsg.Bottom)
        form.Close()
    End Sub

    <Fact>
    Public Sub HistoryWindowShowsTheDayFile()
        Global.PocketSMS.globalDatas.WriteHistory(PhoneController.AT_SMSStatus.STO_SENT, "13900000041", Now, "history text")
        Dim form As New HistoryForm
        form.Show()
        Dim day As String = Path.GetFileName(PhoneSession.DayFile)
        Assert.Contains(day, form.cmbFile.Items.Cast(Of String))
        form.cmbFile.SelectedItem = day
        Assert.Contains("history text", form.txtHistory.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub GroupPickTicksEnteredNumbersAndWritesTicked()
        globalData.PhonebookEntry = New Phonebook.Entry(1) {}
        globalData.PhonebookEntry(0).Phone = "13900000001"
        globalData.PhonebookEntry(1).Phone = "13900000002"
        Dim numberBox As New TextBox
        numberBox.Text = "13900000002"
        Dim group As New GroupForm
        group.SendSMSNumber = numberBox
        group.Show()
        ' When the form opens, only numbers already in the number box are ticked. OK writes every
        ' ticked number in list order, joined by ";".
        Assert.False(group.lstGroup.Items(0).Checked)
        Assert.True(group.lstGroup.Items(1).Checked)
        group.lstGroup.Items(0).Checked = True
        group.btnOK.PerformClick()
        Assert.Equal("13900000001;13900000002", numberBox.Text)
    End Sub

    <Fact>
    Public Sub PhonebookListsPDAContacts()
        Dim pda As New Phonebook.PDA
        pda.AddEntry(Integer.MaxValue, "Alice", "13900000003")
        Dim form As New PhonebookForm
        form.Show()
        form.mnuPDA.PerformClick()
        ' The contact added above is expected as the last row once the PDA menu has run.
        Dim item As ListViewItem = form.lstPB.Items(form.lstPB.Items.Count - 1)
        Assert.Equal("Alice", item.SubItems(1).Text)
        Assert.Equal("13900000003", item.SubItems(2).Text)
        form.Close()
    End Sub
End Class
