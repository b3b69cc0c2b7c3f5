' Test helpers. Cable: a virtual serial cable (socat) whose far end the test plays as the
' Arduino. Session: Form1 run as the program runs it, on a UI thread of its own, driven from
' the test through its controls, real key presses (xdotool) and the cable; a watcher on the UI
' thread reads and closes every MessageBox the program opens.
Public Class Cable
    Implements IDisposable
    Public ReadOnly Port As String
    Private ReadOnly socat As Process
    Private ReadOnly clock As Stopwatch = Stopwatch.StartNew()
    Private ReadOnly lines As New List(Of KeyValuePair(Of String, Long))

    Public Sub New(Optional port As String = "/dev/ttyACM9")
        Me.Port = port
        IO.File.Delete(port)
        socat = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & port & " STDIO") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        AddHandler socat.OutputDataReceived,
            Sub(sender, e)
                If e.Data Is Nothing Then Exit Sub
                SyncLock lines
                    lines.Add(New KeyValuePair(Of String, Long)(e.Data, clock.ElapsedMilliseconds))
                End SyncLock
            End Sub
        socat.BeginOutputReadLine()
        Session.WaitFor(Function() IO.File.Exists(port), 5000)
    End Sub

    ' Writes lines such as "S:100" (key down) and "M:60" (key up) to the program.
    Public Sub Send(ParamArray text As String())
        socat.StandardInput.Write(String.Join(vbLf, text) & vbLf)
        socat.StandardInput.Flush()
    End Sub

    ' The lines the program sent, and the milliseconds from each one to the next.
    Public Function Received() As String
        SyncLock lines
            Return String.Concat(lines.Select(Function(l) l.Key))
        End SyncLock
    End Function

    Public Function Gaps() As Long()
        SyncLock lines
            Return lines.Skip(1).Select(Function(l, i) l.Value - lines(i).Value).ToArray()
        End SyncLock
    End Function

    Public Function Quiet(ms As Integer) As Boolean
        SyncLock lines
            Return lines.Count > 0 AndAlso clock.ElapsedMilliseconds - lines.Last().Value > ms
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        socat.StandardInput.Close()
        If Not socat.WaitForExit(3000) Then socat.Kill()
    End Sub
End Class

Public Class Session
    Implements IDisposable
    Public ReadOnly Cable As Cable
    Public Form As Form1
    Private ReadOnly ui As Threading.Thread
    Private ReadOnly shown As New List(Of String)

    Public Sub New(Optional cable As Cable = Nothing)
        Me.Cable = If(cable, New Cable())
        Dim ready As New Threading.ManualResetEventSlim()
        ui = New Threading.Thread(
            Sub()
                Dim watcher As New Timer With {.Interval = 50, .Enabled = True}
                AddHandler watcher.Tick, AddressOf CloseMessageBoxes
                Form = New Form1()
                AddHandler Form.Shown, Sub() ready.Set()
                Application.Run(Form)
                watcher.Dispose()
            End Sub)
        ui.SetApartmentState(Threading.ApartmentState.STA)
        ui.Start()
        Assert.True(ready.Wait(30000), "Form1 did not open")
    End Sub

    ' A session on the cable's end, chosen under "COM:" as a user does.
    Public Shared Function OnCable() As Session
        Dim s As New Session()
        s.ChoosePort(s.Cable.Port)
        Return s
    End Function

    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                SyncLock shown
                    shown.Add(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                End SyncLock
                f.Close()
            End If
        Next
    End Sub

    ' The MessageBox texts shown so far, each closed by the watcher.
    Public Function Messages() As String()
        SyncLock shown
            Return shown.ToArray()
        End SyncLock
    End Function

    Public Sub [Do](action As Action)
        Form.Invoke(action)
    End Sub

    Public Function [Get](Of T)(f As Func(Of T)) As T
        Return CType(Form.Invoke(f), T)
    End Function

    Public Sub ChoosePort(port As String)
        [Do](Sub() Form.ComboBox1.SelectedIndex = Form.ComboBox1.Items.IndexOf(port))
    End Sub

    Public Sub SetName(name As String)
        [Do](Sub() Form.TextBox1.Text = name)
    End Sub

    ' Presses keys on the window as a user does: "F2", or "type" and the text to type.
    Public Sub Press(ParamArray keys As String())
        [Do](Sub() Form.Activate())
        WaitFor(Function() [Get](Function() Form.ActiveForm Is Form), 3000)
        Process.Start("xdotool", String.Join(" ", keys)).WaitForExit()
        Threading.Thread.Sleep(200)
    End Sub

    ' F2, then waits until the sample has been keyed to the end.
    Public Sub Sample()
        Press("key", "F2")
        Assert.True(WaitFor(Function() Cable.Quiet(1200), 20000), "no sample was sent")
    End Sub

    ' Keys letters on the cable as the Arduino does, "." a dot (60 ms) and "-" a dash (180 ms),
    ' a space between letters, and waits after each letter until the program has read it.
    Public Sub Key(code As String)
        For Each letter In code.Split(" "c)
            Dim before As String = Decoded()
            For Each c In letter
                Dim held As Integer = If(c = "."c, 60, 180)
                Cable.Send("S:60")
                Threading.Thread.Sleep(held)
                Cable.Send("M:" & held)
                Threading.Thread.Sleep(60)
            Next
            Assert.True(WaitFor(Function() Decoded() <> before, 5000), "nothing decoded for " & letter)
        Next
    End Sub

    ' RichTextBox1's letters without spaces, each red one in brackets.
    Public Function Decoded() As String
        Return [Get](Function()
                         Dim r = Form.RichTextBox1, text As String = ""
                         For i = 0 To r.TextLength - 1
                             r.Select(i, 1)
                             If r.SelectedText = " " Then Continue For
                             text &= If(r.SelectionColor.ToArgb() = Color.Red.ToArgb(), "(" & r.SelectedText & ")", r.SelectedText)
                         Next
                         Return text
                     End Function)
    End Function

    ' Runs the program's own Timer1 tick that many times, as that many 10 ms would.
    Public Sub Tick(count As Integer)
        [Do](Sub()
                 For i = 1 To count
                     Form.Timer1_Tick(Form.Timer1, EventArgs.Empty)
                 Next
             End Sub)
    End Sub

    Public Shared Function WaitFor(condition As Func(Of Boolean), ms As Integer) As Boolean
        Dim t = Stopwatch.StartNew()
        Do Until condition()
            If t.ElapsedMilliseconds > ms Then Return False
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If ui.IsAlive AndAlso Form.IsHandleCreated Then [Do](Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        f.Close()
                                    Next
                                End Sub)
        ui.Join(10000)
        Cable.Dispose()
    End Sub
End Class
