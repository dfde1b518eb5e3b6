''' <summary>
''' Touching the Startup module starts LineTerminal's foreground monitor thread; the fixture ends
''' it, or the runner never exits. The tests share Startup's state, so they run one at a time.
''' </summary>
Public Class StartupFixture
    Implements IDisposable

    Public Sub New()
        Directory.CreateDirectory(Startup.dataPath)
        ' The main window runs on a UI thread of its own, as Startup.main runs it.
        Dim ui As New Threading.Thread(Sub() Application.Run(Startup.SendSMSForm))
        ui.IsBackground = True
        ui.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Startup.lt.StopMonitor()
    End Sub
End Class

<CollectionDefinition("Startup")>
Public Class StartupCollection
    Implements ICollectionFixture(Of StartupFixture)
End Class
