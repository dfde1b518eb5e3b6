' Turns a serial port into a line-based command link. SendCmd writes a command as bytes, and the
' port's DataReceived handler appends incoming ASCII text to a shared buffer under a lock. A
' receive thread started by each call scans that buffer for a terminator or an awaited string and
' sets flags that SendCmd polls until they appear or TimeOut milliseconds pass. A monitor thread,
' started in the constructor and running until StopMonitor, checks the same buffer every 500 ms
' and raises StringNotify for listed strings. A mutex lets only one SendCmd run at a time.
Option Strict On
Option Explicit On 

Imports System
Imports System.Text

Imports OpenNETCF.IO.Serial

Public Class LineTerminal

    Inherits OpenNETCF.IO.Serial.Port

    ''' <summary>
    ''' Gets the matched notify string and a snapshot of the whole input buffer at the time of the
    ''' match.
    ''' </summary>
    Public Delegate Sub StringNotifyEventHandler(ByVal StrToNotify As String, ByVal InputBuffer As String)

    ' Event
    Public Event StringNotify As StringNotifyEventHandler

    ' Field
    Private mInputBuffer As New System.Text.StringBuilder
    Private mBufferLock As New Object
    ''' <summary>
    ''' Each of these three lists starts with one empty string, and that default never matches:
    ''' IndexOf of an empty string returns 0, and a match needs an index above 0.
    ''' </summary>
    Private mRxTermStr() As String = New String() {String.Empty}
    Private mCertainStr() As String = New String() {String.Empty}
    Private mStrToNotify() As String = New String() {String.Empty}

    Private thReceive As System.Threading.Thread
    Private thStrToNotify As New System.Threading.Thread(AddressOf ThreadStrMonitor)

    Private bClose As Boolean = False
    Private bMonitorClose As Boolean = False

    ''' <summary>
    ''' Set by the receive thread and polled by SendCmd; eventRxDone means a terminator was seen,
    ''' and eventStrAppear means an awaited string was seen.
    ''' </summary>
    Private eventRxDone As Boolean
    Private eventStrAppear As Boolean

    ''' <summary>
    ''' Milliseconds SendCmd waits in each phase, 10000 by default.
    ''' </summary>
    Private mTimeOut As Integer = 10000
    Private mPort As String
    Private mBaudRate As BaudRates

    Private MyPhone As New System.Threading.Mutex

    ' Property (Set)
    Public Property RxTerminalChar() As String()
        Get
            Return mRxTermStr
        End Get
        Set(ByVal value As String())
            mRxTermStr = value
        End Set
    End Property

    Public Property WaitCertainString() As String()
        Get
            Return mCertainStr
        End Get
        Set(ByVal value As String())
            mCertainStr = value
        End Set
    End Property

    Public Property StringToNotify() As String()
        Get
            Return mStrToNotify
        End Get
        Set(ByVal value As String())
            mStrToNotify = value
        End Set
    End Property

    Public Property TimeOut() As Integer
        Get
            Return mTimeOut
        End Get
        Set(ByVal Value As Integer)
            mTimeOut = Value
        End Set
    End Property

    Public Property Port() As String
        Get
            Return mPort
        End Get
        Set(ByVal Value As String)
            mPort = Value
            ' Also renames the underlying port, so the next Open uses this name.
            MyBase.PortName = mPort
        End Set
    End Property

    Public Property BaudRate() As BaudRates
        Get
            Return mBaudRate
        End Get
        Set(ByVal Value As BaudRates)
            ' Writes the rate into the base port's Settings and also keeps a copy for the getter.
            Settings.BaudRate = Value
            mBaudRate = Value
        End Set
    End Property

    ' Method
    Sub New()
        MyBase.New("COM3:")
        ' The monitor thread starts with the object, so it polls the buffer until StopMonitor is
        ' called.
        thStrToNotify.Start()
        thStrToNotify.Priority = Threading.ThreadPriority.AboveNormal
    End Sub

    Public Function SendCmd(ByVal Cmd As String) As String
        ' Passing Nothing skips the wait-then-send phase, so only the terminator wait runs.
        Return SendCmd(Cmd, Nothing)
    End Function

    ''' <summary>
    ''' Sends Cmd followed by CR LF. It may then wait for one of WaitCertainString and send
    ''' CmdAfterWait as is, with no line end added. Finally it waits for a terminator and returns
    ''' all text received since the buffer was reset, or throws on either timeout.
    ''' </summary>
    Public Function SendCmd(ByVal Cmd As String, ByVal CmdAfterWait As String) As String
        ' The line is taken before the receive thread starts, so a call from another thread cannot
        ' end this call's receive thread or start its own in its place.
        MyPhone.WaitOne()
        ' Each call starts its own receive thread, which ends when the Finally sets bClose or when
        ' the next call's thread takes its place.
        bClose = False
        thReceive = New System.Threading.Thread(AddressOf ThreadReceive)
        thReceive.Priority = System.Threading.ThreadPriority.AboveNormal
        thReceive.Start()
        Try
            Cmd &= vbCrLf
            ' A fresh buffer makes the returned text hold only this command's reply.
            mInputBuffer = New System.Text.StringBuilder
            ' Both flags are cleared before sending, so a reply that comes at once still counts.
            eventStrAppear = False
            eventRxDone = False

            Dim sData As Char() = Cmd.ToCharArray
            Dim bData(sData.Length - 1) As Byte
            Dim iC1 As Integer, iC2 As Integer

            For iC1 = 0 To sData.Length - 1
                ' Convert.ToByte throws for characters above 255, so commands must be single-byte
                ' text.
                bData(iC1) = Convert.ToByte(sData(iC1))
            Next
            Output = bData

            Dim T0 As DateTime = Now

            ' For a String, VB treats Nothing and an empty string as equal, so either one skips
            ' this phase.
            If Not mCertainStr Is Nothing And CmdAfterWait <> Nothing Then
                Do While True
                    System.Threading.Thread.Sleep(1)
                    If eventStrAppear Then Exit Do
                    ' With TimeOut at 10000, this gives up after about ten seconds of 1 ms sleeps.
                    If Now.Subtract(T0).TotalMilliseconds >= mTimeOut Then
                        Throw New System.Exception("Wait for certain string timeout!")
                    End If
                Loop

                sData = CmdAfterWait.ToCharArray
                ReDim bData(sData.Length - 1)

                For iC2 = 0 To sData.Length - 1
                    bData(iC2) = Convert.ToByte(sData(iC2))
                Next
                Output = bData

            End If

            ' The terminator wait gets its own full TimeOut, counted from the end of the previous
            ' phase.
            T0 = Now

            Do While True
                System.Threading.Thread.Sleep(10)
                If eventRxDone Then Exit Do
                If Now.Subtract(T0).TotalMilliseconds >= mTimeOut Then
                    Throw New System.Exception("Wait for term char timeout!")
                End If
            Loop

            ' Returns the whole buffer, including the terminator that ended the wait.
            Return BufferText()
        Finally
            bClose = True
            ' Released on a timeout or a closed port too, or the monitor thread's next command
            ' would wait for it forever.
            MyPhone.ReleaseMutex()
        End Try

    End Function

    Private Function BufferText() As String
        SyncLock mBufferLock
            Return mInputBuffer.ToString
        End SyncLock
    End Function

    Private Sub ThreadReceive()
        Dim CmpBuffer As String = String.Empty

        ' Stops when bClose is set or when a newer SendCmd has replaced thReceive, so an older
        ' thread stops setting flags for the next command.
        Do While Not bClose And thReceive Is System.Threading.Thread.CurrentThread
            System.Threading.Thread.Sleep(1)
            ' Rescans only when the text has changed since the last pass.
            If Not (CmpBuffer = BufferText()) Then
                CmpBuffer = BufferText()
                For Each OneRxTerminal As String In mRxTermStr
                    ' A match counts only past index 0. For example, with "OK" in the list, the
                    ' buffer "AT" CR LF "OK" matches at index 4, but an "OK" at the very start is
                    ' not seen.
                    If CmpBuffer.IndexOf(OneRxTerminal) > 0 Then
                        eventRxDone = True
                    End If
                Next
                For Each OneCertainString As String In mCertainStr
                    If CmpBuffer.IndexOf(OneCertainString) > 0 Then
                        eventStrAppear = True
                    End If
                Next
            End If
        Loop
    End Sub

    Private Sub ThreadStrMonitor()
        Dim CmpBuffer As String = String.Empty

        Do While Not bMonitorClose
            ' Notification can lag new data by up to 500 ms, and a string that stays in the buffer
            ' is reported again after each change.
            System.Threading.Thread.Sleep(500)
            If Not (CmpBuffer = BufferText()) Then
                CmpBuffer = BufferText()
                For Each OneStrToNotify As String In mStrToNotify
                    If CmpBuffer.IndexOf(OneStrToNotify) > 0 Then
                        ' The event runs on the monitor thread, not on the thread that called
                        ' SendCmd.
                        RaiseEvent StringNotify(OneStrToNotify, CmpBuffer)
                    End If
                Next
            End If
        Loop
    End Sub


    ''' <summary>
    ''' Returns False for String.Empty or for text holding "ERROR" after its first character, and
    ''' True otherwise.
    ''' </summary>
    Public Function CheckError(ByVal InputBuffer As String) As Boolean
        If InputBuffer Is String.Empty Then
            Return False
        ElseIf InputBuffer.IndexOf("ERROR") > 0 Then
            Return False
        Else
            Return True
        End If
    End Function


    Private Sub LineTerminal_DataReceived() Handles MyBase.DataReceived
        Dim byData() As Byte = Input

        If byData.Length > 0 Then
            ' ASCII decoding turns each byte above 127 into a question mark.
            Dim strPortData As String = System.Text.Encoding.ASCII. _
                            GetString(byData, 0, byData.Length)
            ' Appended on the port's receive path while the watcher threads read the same buffer,
            ' so both take its lock.
            SyncLock mBufferLock
                mInputBuffer.Append(strPortData)
            End SyncLock
        End If

    End Sub

    Public Sub Close()
        bClose = True
        ' Clearing thReceive makes a running receive thread's identity check fail, so it exits.
        thReceive = Nothing
        thStrToNotify = Nothing
        MyBase.Close()
    End Sub

    Public Sub StopMonitor()
        ' Lets ThreadStrMonitor end after its current sleep; nothing in this class starts it
        ' again.
        bMonitorClose = True
    End Sub

End Class
