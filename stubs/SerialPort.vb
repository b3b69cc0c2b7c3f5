' Replacement for System.IO.Ports.SerialPort, built only where the build is not on Windows.
' Mono's SerialPort can't open a pseudo-terminal (it sets DTR) and never raises DataReceived,
' so this one opens the port as a device file through libc and reads it on a thread of its
' own. Only the members that Form1 uses are here. The line settings are kept, not applied: the
' device is taken as it is set up (socat's cable is raw).
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace Global.System.IO.Ports
    Friend Class SerialPort
        Inherits Component

        Private Const O_RDWR As Integer = 2, O_NOCTTY As Integer = &H100, O_NONBLOCK As Integer = &H800
        Private Declare Function open Lib "libc" (path As String, flags As Integer) As Integer
        Private Declare Function read Lib "libc" (fd As Integer, buf As Byte(), count As IntPtr) As IntPtr
        Private Declare Function write Lib "libc" (fd As Integer, buf As Byte(), count As IntPtr) As IntPtr
        Private Declare Function close Lib "libc" (fd As Integer) As Integer

        Private fd As Integer = -1
        Private reader As Thread
        Private ReadOnly received As New List(Of Byte)

        Public Event DataReceived As SerialDataReceivedEventHandler

        Public Property PortName As String = "COM1"
        Public Property BaudRate As Integer = 9600
        Public Property DataBits As Integer = 8
        Public Property Parity As Parity = Parity.None
        Public Property StopBits As StopBits = StopBits.One
        Public Property Handshake As Handshake = Handshake.None
        Public Property ReadBufferSize As Integer = 4096
        Public Property WriteBufferSize As Integer = 2048

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return fd >= 0
            End Get
        End Property

        Public Sub Open()
            If IsOpen Then Throw New InvalidOperationException("The port is already open.")
            Dim f As Integer = open(PortName, O_RDWR Or O_NOCTTY Or O_NONBLOCK)
            If f < 0 Then Throw New IOException("Could not open " & PortName & " (errno " & Marshal.GetLastWin32Error() & ").")
            fd = f
            reader = New Thread(AddressOf ReadLoop) With {.IsBackground = True}
            reader.Start(f)
        End Sub

        ' Polls the non-blocking device until Close sets fd to -1, then closes the file itself.
        Private Sub ReadLoop(state As Object)
            Dim f As Integer = CInt(state)
            Dim buf(255) As Byte
            Do While fd = f
                Dim n As Integer = read(f, buf, New IntPtr(buf.Length)).ToInt32()
                If n > 0 Then
                    SyncLock received
                        received.AddRange(buf.Take(n))
                    End SyncLock
                    RaiseEvent DataReceived(Me, Nothing)
                Else
                    Thread.Sleep(5)
                End If
            Loop
            close(f)
        End Sub

        Public Sub Close()
            If Not IsOpen Then Exit Sub
            fd = -1
            If reader IsNot Thread.CurrentThread Then reader.Join()
        End Sub

        Public Sub WriteLine(text As String)
            Dim bytes As Byte() = Global.System.Text.Encoding.ASCII.GetBytes(text & vbLf)
            If write(fd, bytes, New IntPtr(bytes.Length)).ToInt64() < 0 Then Throw New IOException("Could not write to " & PortName & ".")
        End Sub

        Public ReadOnly Property BytesToRead As Integer
            Get
                SyncLock received
                    Return received.Count
                End SyncLock
            End Get
        End Property

        Public Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
            SyncLock received
                count = Math.Min(count, received.Count)
                received.CopyTo(0, buffer, offset, count)
                received.RemoveRange(0, count)
            End SyncLock
            Return count
        End Function

        Public Sub DiscardInBuffer()
            SyncLock received
                received.Clear()
            End SyncLock
        End Sub

        ' Writes go straight to the device, so nothing waits in an output buffer.
        Public Sub DiscardOutBuffer()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            Close()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
