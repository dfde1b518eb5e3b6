''' <summary>
''' Checks the program's phone features against the fake phone, driving real forms by their controls
''' and calling the shared controller pc directly. Most tests open a PhoneSession, act, and then
''' check several things: form text, lines the fake phone printed, messages it stores, and the day
''' history file. Two tests use no phone at all and check that failure paths keep earlier settings
''' or lists. One test builds its own serial link with socat so it can script replies to AT+CSQ. The
''' "Startup" collection makes the tests share one StartupFixture and run one at a time, since all
''' of them change Startup's shared state.
''' </summary>
<Collection("Startup")>
Public Class PhoneTests

    <Fact>
    Public Sub ConnectionTestListsThePhone()
        ' False starts the phone without opening the line, so the connect button must open the
        ' port itself.
        Using phone As New PhoneSession(False)
            Dim form As New ConnectForm
            form.Show()
            form.cmbPort.Text = "COM8"
            form.cmbBaudRate.Text = "115200"
            form.btnConnect.PerformClick()
            ' Each status line ends in CRLF, so after the replacement the expected text has a
            ' trailing bar.
            Assert.Equal("端口已打开|初始化手机....|取得基本信息:|厂商:FakePhone|型号:FP-1|IMSI:460001234567890|" & _
                "短信中心:+8613800100500|信号:-73|本机号码:13800000000|电量:80|", form.txtStatus.Text.Replace(vbCrLf, "|"))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionTestWithBadSpeedCannotOpenThePortAndKeepsTheSettings()
        ' The port is set to COM3 before the form is given COM8, so the last assertion shows the
        ' failed connect did not save COM8.
        globalData.Port = "COM3"
        Dim form As New ConnectForm
        form.Show()
        form.cmbPort.Text = "COM8"
        form.cmbBaudRate.Text = "fast"
        form.btnConnect.PerformClick()
        Assert.StartsWith("无法打开端口", form.txtStatus.Text)
        form.btnClose.PerformClick()
        Assert.Equal("COM3", globalData.Port)
    End Sub

    <Fact>
    Public Sub CommandsFromTwoThreadsEachGetTheirReply()
        Using phone As New PhoneSession()
            Dim threads As Integer = Process.GetCurrentProcess().Threads.Count
            Dim senders() As Threading.Tasks.Task(Of String()) = Enumerable.Range(0, 2).Select(Function(t) Threading.Tasks.Task.Run( _
                Function() Enumerable.Range(0, 20).Select(Function(i) pc.GetIMSI()).ToArray())).ToArray()
            ' Commands in quick succession leave one receive thread running at a time.
            Dim most As Integer
            ' The loop busy-polls while the tasks run, recording the highest thread count seen.
            While Not senders.All(Function(t) t.IsCompleted)
                most = Math.Max(most, Process.GetCurrentProcess().Threads.Count)
            End While
            ' All 40 replies must be the IMSI, so no reply reached the wrong caller.
            Assert.All(senders.SelectMany(Function(t) t.Result), Sub(imsi) Assert.Equal("460001234567890", imsi))
            Assert.InRange(most, 0, threads + 6)
        End Using
    End Sub

    <Fact>
    Public Sub SendsToEachNumberAndKeepsACopy()
        Using phone As New PhoneSession()
            ' With no phonebook, the numbers are used exactly as typed.
            globalData.PhonebookEntry = Nothing
            Dim form As New SendSMSForm
            form.Show()
            form.txtNumber.Text = "13900000011;13900000012"
            form.txtMsg.Text = "Hello"
            form.btnSend.PerformClick()
            ' The two numbers are separated by ';', so the phone should print one "sent " line for
            ' each.
            Assert.Equal(2, phone.Printed("sent "))
            Dim stored() As PhoneController.OneSMS = pc.GetSMS(PhoneController.AT_SMSStatus.STO_SENT)
            Assert.Equal(New String() {"13900000011", "13900000012"}, stored.Select(Function(sms) sms.DestinationNumber))
            Dim history As String = File.ReadAllText(PhoneSession.DayFile)
            Assert.Contains("-> 13900000011  ", history)
            Assert.Contains("-> 13900000012  ", history)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ReceivedMessageReachesHistoryAndMainWindow()
        Using phone As New PhoneSession()
            ' A one-entry phonebook lets the history line show the sender's name instead of the
            ' number.
            globalData.PhonebookEntry = New Phonebook.Entry(0) {}
            globalData.PhonebookEntry(0).Name = "张三"
            globalData.PhonebookEntry(0).Phone = "13912345678"
            phone.Type("deliver 0891683108100005F0040D91683119325476F8000862216110345123044F60597D")
            ' The message arrives asynchronously on the fixture's UI thread, so the test polls
            ' instead of reading the box at once.
            PhoneSession.WaitFor(Function() Startup.SendSMSForm.txtSource.Text = "你好")
            Assert.Equal("+8613912345678", Startup.SendSMSForm.txtNumber.Text)
            Assert.Contains("<- 张三  " & New Date(2026, 12, 16, 1, 43, 15).ToLongTimeString & Environment.NewLine & "你好", _
                File.ReadAllText(PhoneSession.DayFile))
        End Using
    End Sub

    <Fact>
    Public Sub StatusReportShowsOutcomeAndLeavesThePhone()
        Using phone As New PhoneSession()
            phone.Type("report 0006050B813119325476F8622161103451236221611035512300")
            PhoneSession.WaitFor(Function() Startup.SendSMSForm.txtSource.Text = "发送成功")
            Assert.Equal("13912345678", Startup.SendSMSForm.txtNumber.Text)
            ' Reading ALL and getting an empty list shows the report was not left stored on the
            ' phone.
            Assert.Empty(pc.GetSMS(PhoneController.AT_SMSStatus.ALL))
        End Using
    End Sub

    <Fact>
    Public Sub MapsSignalReadingsToDBm()
        ' A line of the test's own, answering AT+CSQ with each reading in turn.
        File.Delete("COM9")
        File.Delete("COM9.phone")
        Dim socat As Process = Process.Start("socat", "pty,raw,echo=0,link=COM9 pty,raw,echo=0,link=COM9.phone")
        PhoneSession.WaitFor(Function() File.Exists("COM9") And File.Exists("COM9.phone"))
        ' A buffer size of 1 stops FileStream from buffering, so each byte is read or written as
        ' it comes.
        Dim commands As New FileStream("COM9.phone", FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
        Dim replies As New FileStream("COM9.phone", FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        lt.Port = "COM9"
        lt.Open()
        pc.LineTerm = lt
        ' The scripted reply ends in OK, and this is set as the line's end marker.
        lt.RxTerminalChar = New String() {"OK"}
        ' Each pair is a reading and its expected dBm. Readings 0, 2, 30 and 31 give -113 + 2 ×
        ' reading (for example 2 gives -109), and 99 gives 0.
        For Each reading() As Integer In New Integer()() {New Integer() {0, -113}, New Integer() {2, -109}, _
                New Integer() {30, -53}, New Integer() {31, -51}, New Integer() {99, 0}}
            ' The responder starts before the query so the reply can follow the command.
            Dim answer As Threading.Tasks.Task = Threading.Tasks.Task.Run( _
                Sub()
                    ' Byte 13, a carriage return, ends the AT command, so everything up to it is
                    ' thrown away.
                    While commands.ReadByte() <> 13
                    End While
                    Dim reply() As Byte = Text.Encoding.ASCII.GetBytes(vbCrLf & "+CSQ: " & reading(0) & ",99" & vbCrLf & vbCrLf & "OK" & vbCrLf)
                    replies.Write(reply, 0, reply.Length)
                    replies.Flush()
                End Sub)
            Assert.Equal(reading(1), pc.GetQualityOfService())
            ' Waiting here keeps the next round's responder from reading this round's bytes.
            answer.Wait()
        Next
        lt.Close()
        socat.Kill()
    End Sub

    <Fact>
    Public Sub SendsLongTextAsParts()
        Using phone As New PhoneSession()
            ' 200 characters give a result with two entries and two sends on the phone.
            Assert.Equal(2, pc.SendSMS("13912345678", True, New String("A"c, 200)).Length)
            Assert.Equal(2, phone.Printed("sent "))
        End Using
    End Sub

    <Fact>
    Public Sub RefusedSendGivesMinusOneAndLastError()
        Using phone As New PhoneSession()
            Assert.Equal(New Integer() {-1}, pc.SendSMS("", False, "x"))
            ' The error code is polled, since it may be set after SendSMS returns.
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
            ' This menu item loads the SIM phonebook into the list: subitem 1 holds the name and
            ' subitem 2 the number.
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
    Public Sub PhonebookRefreshKeepsTheListWhenThePhoneCannotStart()
        ' A phonebook already in memory and a port with no phone make the refresh fail after the
        ' list has been filled.
        globalData.PhonebookEntry = New Phonebook.Entry(0) {}
        globalData.PhonebookEntry(0).Name = "张三"
        globalData.Port = "COM7"
        lt.Close()
        Dim form As New PhonebookForm
        form.Show()
        ' The error box is answered, and the Setup form that follows closed, as a user would.
        Dim user As New Timer With {.Interval = 100, .Enabled = True}
        ' The modal box runs its own message loop, so this timer still ticks and closes it.
        AddHandler user.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList.ForEach(Sub(f) f.Close())
        form.mnuRefresh.PerformClick()
        user.Dispose()
        ' Any ConnectForm left open by the failed start is closed so it cannot affect later tests.
        Application.OpenForms.OfType(Of ConnectForm).ToList.ForEach(Sub(f) f.Close())
        Assert.Equal("张三", form.lstPB.Items(0).SubItems(1).Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub ListsAndDeletesStoredMessages()
        Using phone As New PhoneSession()
            ' 1 is the expected result of each write; the second message is stored as unsent.
            Assert.Equal(1, pc.WriteSMS("13900000031", False, "one"))
            Assert.Equal(1, pc.WriteSMS("13900000032", False, "你好", PhoneController.AT_SMSStatus.STO_UNSENT))
            Dim list() As PhoneController.OneSMS = pc.GetSMS(PhoneController.AT_SMSStatus.ALL)
            Assert.Equal(New String() {"one", "你好"}, list.Select(Function(sms) sms.Text))
            ' The message is deleted by the index the phone reported, not by its place in the
            ' list.
            Assert.True(pc.DelSMS(list(0).Index))
            Assert.Single(pc.GetSMS(PhoneController.AT_SMSStatus.ALL))
        End Using
    End Sub
End Class
