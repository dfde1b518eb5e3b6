''' <summary>
''' Starts the fake phone from stubs/ on COM8 in the working folder, opens the program's line to it
''' as InitPhone does after set-up, and on Dispose closes the line and stops the phone.
''' </summary>
Public Class PhoneSession
    Implements IDisposable

    Private ReadOnly phone As Process
    Private ReadOnly output As New System.Text.StringBuilder

    Public Sub New(Optional ByVal connect As Boolean = True)
        Dim info As New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FakePhone.exe") & " COM8")
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        phone = Process.Start(info)
        AddHandler phone.OutputDataReceived, AddressOf PhonePrinted
        phone.BeginOutputReadLine()
        WaitFor(Function() Printed("fake phone on") = 1)
        If Not connect Then Exit Sub
        globalData.Port = "COM8"
        globalData.Baudrate = OpenNETCF.IO.Serial.BaudRates.CBR_115200
        phoneInited = False
        Assert.True(InitPhone())
    End Sub

    Private Sub PhonePrinted(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
        SyncLock output
            output.AppendLine(e.Data)
        End SyncLock
    End Sub

    ''' <summary>
    ''' How many lines the phone has printed that start with the text.
    ''' </summary>
    Public Function Printed(ByVal start As String) As Integer
        SyncLock output
            Return output.ToString.Split(ControlChars.Lf).Count(Function(line) line.StartsWith(start))
        End SyncLock
    End Function

    Public Shared Function DayFile() As String
        Return Path.Combine(dataPath, Now.Date.ToShortDateString.Replace("/", "-") & ".txt")
    End Function

    Public Sub Type(ByVal line As String)
        phone.StandardInput.WriteLine(line)
    End Sub

    ''' <summary>
    ''' Waits up to five seconds for the condition, letting the forms run meanwhile.
    ''' </summary>
    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Now.AddSeconds(5)
        While Not condition() And Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Assert.True(condition())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        lt.Close()
        phoneInited = False
        phone.StandardInput.Close()
        phone.WaitForExit(5000)
    End Sub
End Class
