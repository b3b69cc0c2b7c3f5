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
    Public ReadOnly Cable As New Cable()
    Public Form As Form1
    Private ReadOnly ui As Threading.Thread
    Private ReadOnly shown As New List(Of String)
    ' Form1's X window, found by its title at the first key press.
    Private window As String

    Public Sub New()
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

    ' A session on the cable whose name has been set and played as the sample.
    Public Shared Function Sampled(name As String) As Session
        Dim s = OnCable()
        Try
            s.SetName(name)
            s.Sample()
        Catch
            ' Closed here, so that a failed sample leaves no window open for the next test.
            s.Dispose()
            Throw
        End Try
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
        If window Is Nothing Then window = Xdotool("search --name ""^" & [Get](Function() Form.Text) & "$""")
        WaitFor(Function()
                    If Xdotool("getactivewindow") = window AndAlso [Get](Function() Form.ActiveForm Is Form AndAlso Form.ContainsFocus) Then Return True
                    Xdotool("windowactivate " & window)
                    ' Mono can leave the keyboard focus nowhere after a MessageBox closes: put it back,
                    ' as a click into the window does.
                    [Do](Sub() CType(If(Form.ActiveControl, Form), Control).Focus())
                    Return False
                End Function, 3000)
        Xdotool(String.Join(" ", keys))
        Threading.Thread.Sleep(200)
    End Sub

    Private Shared Function Xdotool(args As String) As String
        Dim p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim output As String = p.StandardOutput.ReadToEnd().Trim()
        p.WaitForExit()
        Return output
    End Function

    ' Presses a key that should open a MessageBox, and returns its text once it is closed.
    Public Function Says(key As String) As String
        Dim before As Integer = Messages().Length
        Press("key", key)
        Assert.True(WaitFor(Function() Messages().Length > before, 5000), key & " showed no message")
        Return Messages().Last()
    End Function

    ' F2, then waits until the sample has been keyed to the end.
    Public Sub Sample()
        Press("key", "F2")
        Assert.True(WaitFor(Function() Cable.Quiet(1200), 20000), "no sample was sent")
    End Sub

    ' Keys letters on the cable as the Arduino does, "." a dot (60 ms unless said) and "-" a dash (180 ms),
    ' a space between letters, and waits after each letter until the program has read it.
    Public Sub Key(code As String, Optional dot As Integer = 60)
        For Each letter In code.Split(" "c)
            Dim before As String = [Get](Function() Form.RichTextBox1.Text.Trim())
            For Each c In letter
                Dim held As Integer = If(c = "."c, dot, 180)
                Cable.Send("S:60")
                Threading.Thread.Sleep(held)
                Cable.Send("M:" & held)
                Threading.Thread.Sleep(60)
            Next
            Assert.True(WaitFor(Function() [Get](Function() Form.RichTextBox1.Text.Trim()) <> before, 5000), "nothing decoded for " & letter)
        Next
    End Sub

    ' RichTextBox1's letters without spaces, each red one in brackets, read from the runs of
    ' colour that Mono's RichTextBox draws: its SelectionColor can report the run before.
    Public Function Decoded() As String
        Return [Get](Function()
                         Dim text As String = Form.RichTextBox1.Text, decodedText As String = ""
                         Dim doc = Member(Form.RichTextBox1, "document")
                         Dim tag = Member(doc.GetType().GetMethod("GetLine", flags).Invoke(doc, {1}), "tags")
                         Do While tag IsNot Nothing
                             Dim run As String = text.Substring(Member(tag, "Start") - 1, Member(tag, "Length")).Replace(" ", "")
                             Dim red As Boolean = CType(Member(tag, "Color"), Color).ToArgb() = Color.Red.ToArgb()
                             decodedText &= String.Concat(run.Select(Function(c) If(red, "(" & c & ")", c.ToString())))
                             tag = Member(tag, "Next")
                         Loop
                         Return decodedText
                     End Function)
    End Function

    Private Const flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance

    Private Shared Function Member(o As Object, name As String) As Object
        Dim t As Type = o.GetType()
        Do Until t.GetField(name, flags) IsNot Nothing OrElse t.GetProperty(name, flags) IsNot Nothing
            t = t.BaseType
        Loop
        Return If(t.GetField(name, flags)?.GetValue(o), t.GetProperty(name, flags)?.GetValue(o))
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
