Imports OpenNETCF.IO.Serial
''' <summary>
''' Phone Setup Form 
''' </summary>
Public Class ConnectForm

    Inherits System.Windows.Forms.Form

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


    ''' <summary>
    ''' Starts as a copy of the settings and holds the port, speed and phone details gathered by a
    ''' test; it replaces Startup.globalData only when the form is confirmed.
    ''' </summary>
    Dim phoneInfo As Startup.globalDatas = Startup.globalData.Clone()

    Private Sub ConnectForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For i As Integer = 1 To 9
            cmbPort.Items.Add("COM" & i)
        Next
        With cmbBaudRate.Items
            .Add("115200")
            .Add("56000")
        End With
        cmbPort.Text = Startup.globalData.Port
        ' The saved rate is shown as a plain number, the same form as the list entries such as
        ' 115200.
        cmbBaudRate.Text = CStr(CInt(Startup.globalData.Baudrate))
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            Startup.lt.Port = cmbPort.Text
            ' Speed text that is not a whole number makes CInt throw, and the catch then reports
            ' that the port could not be opened.
            Startup.lt.BaudRate = CType(CInt(cmbBaudRate.Text), BaudRates)

            ' Port and speed are stored before Open, so they are kept even when opening fails.
            phoneInfo.Port = Startup.lt.Port
            phoneInfo.Baudrate = Startup.lt.BaudRate

            Startup.lt.Open()

            txtStatus.Text = "端口已打开" & vbCrLf
        Catch ee As Exception
            txtStatus.Text = "无法打开端口" & vbCrLf
        End Try

        ' This runs even if opening failed; the first exception stops the remaining queries, adds
        ' one error line and keeps the lines already shown.
        Try
            Startup.pc.LineTerm = Startup.lt
            With txtStatus
                .Text &= "初始化手机...." & vbCrLf
                Startup.pc.SetStandard()
                .Text &= "取得基本信息:" & vbCrLf

                .Text &= "厂商:" & Startup.pc.GetManufacturerID() & vbCrLf

                phoneInfo.ModelID = Startup.pc.GetModelID()
                .Text &= "型号:" & phoneInfo.ModelID & vbCrLf

                phoneInfo.IMSI = Startup.pc.GetIMSI
                .Text &= "IMSI:" & phoneInfo.IMSI & vbCrLf

                phoneInfo.ServiceCenter = Startup.pc.GetServiceCenterNumber
                .Text &= "短信中心:" & phoneInfo.ServiceCenter & vbCrLf

                .Text &= "信号:" & Startup.pc.GetQualityOfService & vbCrLf

                phoneInfo.OwnNumber = Startup.pc.GetOwnNumber
                .Text &= "本机号码:" & phoneInfo.OwnNumber & vbCrLf

                .Text &= "电量:" & Startup.pc.GetBatteryCharge & vbCrLf

            End With
        Catch ee As Exception
            With txtStatus
                .Text &= "出现错误" & vbCrLf
            End With

        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub





    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Startup.lt.Close()

        ' Fields the test did not reach keep the settings held when this form was created.
        Startup.globalData = phoneInfo
        Startup.SaveSetting()
        ' Reloading straight after saving makes globalData match what was stored.
        Startup.LoadSetting()

        Me.Close()
    End Sub

End Class
