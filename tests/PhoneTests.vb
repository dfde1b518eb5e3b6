<Collection("Startup")>
Public Class PhoneTests

    <Fact>
    Public Sub ConnectionTestListsThePhone()
        Using phone As New PhoneSession(False)
            Dim form As New ConnectForm
            form.Show()
            form.cmbPort.Text = "COM8"
            form.cmbBaudRate.Text = "115200"
            form.btnConnect.PerformClick()
            Assert.Equal("端口已打开|初始化手机....|取得基本信息:|厂商:FakePhone|型号:FP-1|IMSI:460001234567890|" & _
                "短信中心:+8613800100500|信号:-69|本机号码:13800000000|电量:80|", form.txtStatus.Text.Replace(vbCrLf, "|"))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionTestWithBadSpeedCannotOpenThePort()
        Dim form As New ConnectForm
        form.Show()
        form.cmbPort.Text = "COM8"
        form.cmbBaudRate.Text = "fast"
        form.btnConnect.PerformClick()
        Assert.StartsWith("无法打开端口", form.txtStatus.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub SendsToEachNumberAndKeepsACopy()
        Using phone As New PhoneSession()
            globalData.PhonebookEntry = Nothing
            Dim form As New SendSMSForm
            form.Show()
            form.txtNumber.Text = "13900000011;13900000012"
            form.txtMsg.Text = "Hello"
            form.btnSend.PerformClick()
            Assert.Equal(2, phone.Printed("sent "))
            Dim stored() As PhoneController.OneSMS = pc.GetSMS(PhoneController.AT_SMSStatus.STO_SENT)
            Assert.Equal(New String() {"13900000011", "13900000012"}, stored.Select(Function(sms) sms.DestinationNumber))
            Dim history As String = File.ReadAllText(Path.Combine(dataPath, Now.Date.ToShortDateString.Replace("/", "-") & ".txt"))
            Assert.Contains("-> 13900000011  ", history)
            Assert.Contains("-> 13900000012  ", history)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SendsLongTextAsParts()
        Using phone As New PhoneSession()
            Assert.Equal(2, pc.SendSMS("13912345678", True, New String("A"c, 200)).Length)
            Assert.Equal(2, phone.Printed("sent "))
        End Using
    End Sub

    <Fact>
    Public Sub RefusedSendGivesMinusOneAndLastError()
        Using phone As New PhoneSession()
            Assert.Equal(New Integer() {-1}, pc.SendSMS("", False, "x"))
            PhoneSession.WaitFor(Function() pc.LastError() = 304)
        End Using
    End Sub

    <Fact>
    Public Sub SIMPhonebookAddsListsAndErases()
        Using phone As New PhoneSession()
            Dim sim As New Phonebook.SIM
            Assert.True(sim.AddEntry(1, "张三", "13900000021"))
            Dim form As New PhonebookForm
            form.Show()
            form.mnuPhone.PerformClick()
            Assert.Equal("张三", form.lstPB.Items(0).SubItems(1).Text)
            Assert.Equal("13900000021", form.lstPB.Items(0).SubItems(2).Text)
            Assert.True(pc.SelectPhonebook(PhoneController.PhoneBook.SIM))
            Assert.Single(pc.GetEntirePhonebook())
            Assert.True(sim.DelEntry(1))
            form.mnuRefresh.PerformClick()
            Assert.Empty(form.lstPB.Items)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ListsAndDeletesStoredMessages()
        Using phone As New PhoneSession()
            Assert.Equal(1, pc.WriteSMS("13900000031", False, "one"))
            Assert.Equal(1, pc.WriteSMS("13900000032", False, "你好", PhoneController.AT_SMSStatus.STO_UNSENT))
            Dim list() As PhoneController.OneSMS = pc.GetSMS(PhoneController.AT_SMSStatus.ALL)
            Assert.Equal(New String() {"one", "你好"}, list.Select(Function(sms) sms.Text))
            Assert.True(pc.DelSMS(list(0).Index))
            Assert.Single(pc.GetSMS(PhoneController.AT_SMSStatus.ALL))
        End Using
    End Sub
End Class
