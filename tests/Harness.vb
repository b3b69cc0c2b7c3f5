' Test helpers. Cable: a virtual serial cable (socat) whose far end the test plays as the
' Arduino. Session: Form1 shown as the program shows it, with a watcher that reads and closes
' every MessageBox the program opens.
Public Class Cable
    Implements IDisposable
    Public Const Port As String = "/dev/ttyACM9"
    Private ReadOnly socat As Process
    Private ReadOnly clock As Stopwatch = Stopwatch.StartNew()
    ' Each line the program sent, with the milliseconds since the cable was made.
    Public ReadOnly Lines As New List(Of KeyValuePair(Of String, Long))

    Public Sub New()
        socat = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & Port & " STDIO") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        AddHandler socat.OutputDataReceived, Sub(s, e)
                                                 If e.Data Is Nothing Then Exit Sub
                                                 SyncLock Lines
                                                     Lines.Add(New KeyValuePair(Of String, Long)(e.Data, clock.ElapsedMilliseconds))
                                                 End SyncLock
                                             End Sub
        socat.BeginOutputReadLine()
        Dim t = Stopwatch.StartNew()
        Do Until IO.File.Exists(Port) OrElse t.ElapsedMilliseconds > 5000
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ' Writes lines such as "S:100" and "M:60" to the program, as the Arduino does.
    Public Sub Send(ParamArray lines As String())
        socat.StandardInput.Write(String.Join(vbLf, lines) & vbLf)
        socat.StandardInput.Flush()
    End Sub

    Public Function Received() As String
        SyncLock Lines
            Return String.Join(",", Lines.Select(Function(l) l.Key))
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not socat.HasExited Then socat.Kill()
        socat.WaitForExit()
    End Sub
End Class

Public Class Session
    Implements IDisposable
    Public ReadOnly Cable As New Cable()
    Public ReadOnly Form As Form1
    Public ReadOnly Messages As New List(Of String)
    Private WithEvents Watcher As New Timer With {.Interval = 50}

    Public Sub New()
        Watcher.Start()
        Form = New Form1()
        Form.Show()
        Pump(300)
    End Sub

    ' Chooses the cable's end under "COM:" unless Form1 already opened it.
    Public Sub UseCable()
        Form.ComboBox1.SelectedIndex = Form.ComboBox1.Items.IndexOf(Cable.Port)
        Pump(100)
    End Sub

    Private Sub Watcher_Tick(sender As Object, e As EventArgs) Handles Watcher.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                f.Close()
            End If
        Next
    End Sub

    Public Shared Sub Pump(ms As Integer)
        WaitFor(Function() False, ms)
    End Sub

    Public Shared Function WaitFor(condition As Func(Of Boolean), ms As Integer) As Boolean
        Dim t = Stopwatch.StartNew()
        Do Until condition()
            If t.ElapsedMilliseconds > ms Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        Watcher.Dispose()
        Cable.Dispose()
    End Sub
End Class
