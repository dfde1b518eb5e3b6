' Stand-in for OpenNETCF.IO.Serial, the serial port library of the Windows CE device. It opens the
' port name as a device file (a pseudo-terminal here, such as the fake phone's COM3), because Mono's
' SerialPort cannot drive a pseudo-terminal; the line settings stay the device's.
Imports System.IO
Imports System.Threading

Namespace OpenNETCF.IO.Serial

    Public Enum BaudRates
        CBR_56000 = 56000
        CBR_115200 = 115200
    End Enum

    Public Class DetailedPortSettings
        Public BaudRate As BaudRates = BaudRates.CBR_115200
    End Class

    Public Class Port
        Public PortName As String
        Public Settings As New DetailedPortSettings
        Public Event DataReceived()

        Private mReader As FileStream
        Private mWriter As FileStream
        Private mReceived As New MemoryStream

        Public Sub New(ByVal portName As String)
            Me.PortName = portName
        End Sub

        Public ReadOnly Property IsOpen() As Boolean
            Get
                Return mWriter IsNot Nothing
            End Get
        End Property

        Public Sub Open()
            mReader = New FileStream(PortName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
            mWriter = New FileStream(PortName, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
            Dim reader As New Thread(AddressOf ReadLoop)
            reader.IsBackground = True
            reader.Start(mReader)
        End Sub

        ' Each Open has its own reader; one left blocked by Close still hands on what it reads.
        Private Sub ReadLoop(ByVal stream As Object)
            Dim buffer(1023) As Byte
            Try
                Do
                    Dim count As Integer = CType(stream, FileStream).Read(buffer, 0, buffer.Length)
                    If count <= 0 Then Exit Do
                    SyncLock mReceived
                        mReceived.Write(buffer, 0, count)
                    End SyncLock
                    RaiseEvent DataReceived()
                Loop While stream Is mReader
            Catch ex As Exception
            End Try
        End Sub

        Public WriteOnly Property Output() As Byte()
            Set(ByVal value As Byte())
                If mWriter Is Nothing Then Throw New InvalidOperationException("Port not open")
                mWriter.Write(value, 0, value.Length)
                mWriter.Flush()
            End Set
        End Property

        Public ReadOnly Property Input() As Byte()
            Get
                SyncLock mReceived
                    Dim bytes() As Byte = mReceived.ToArray()
                    mReceived.SetLength(0)
                    Return bytes
                End SyncLock
            End Get
        End Property

        Public Sub Close()
            If mWriter Is Nothing Then Exit Sub
            mWriter.Close()
            mReader.Close()
            mWriter = Nothing
            mReader = Nothing
        End Sub
    End Class

End Namespace
