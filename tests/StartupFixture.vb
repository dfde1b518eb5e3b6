''' <summary>
''' Touching the Startup module starts LineTerminal's foreground monitor thread; the fixture ends
''' it, or the runner never exits. The tests share Startup's state, so they run one at a time.
''' </summary>
Public Class StartupFixture
    Implements IDisposable

    Public Sub New()
        Directory.CreateDirectory(Startup.dataPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Startup.lt.StopMonitor()
    End Sub
End Class

<CollectionDefinition("Startup")>
Public Class StartupCollection
    Implements ICollectionFixture(Of StartupFixture)
End Class
