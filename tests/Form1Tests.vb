<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' One test a job of Form1, as the user drives it.
Public Class JobTests
    <Fact>
    Public Sub StartListsThePortsAndOpensTheLastOne()
        Using s As New Session()
            ' Controls belong to the UI thread, so the item list is copied there through Invoke
            ' before the test reads it.
            Dim ports = s.Get(Function() s.Form.ComboBox1.Items.Cast(Of String)().ToList())
            Assert.Contains(s.Cable.Port, ports)
            Assert.True(s.Form.SerialPort1.IsOpen)
            ' At start Form1 opens the last listed port, and with no other device present that is
            ' the cable's end.
            Assert.Equal(ports.Last(), s.Form.SerialPort1.PortName)
            Assert.Empty(s.Messages())
        End Using
    End Sub

    <Fact>
    Public Sub NameIsUpperCaseAndAnEditAsksForTheSampleAgain()
        Using s = Session.OnCable()
            s.Press("key", "F1")
            s.Press("type", "e")
            Assert.Equal("E", s.Get(Function() s.Form.TextBox1.Text))
            ' Sampling and then editing the name voids the sample, so F3 afterwards is refused
            ' with the same text it gives before any sample.
            s.Sample()
            s.Press("key", "F1")
            s.Press("type", "t")
            Assert.Equal("お手本表示を先に済ませてください。", s.Says("F3"))
        End Using
    End Sub

    <Fact>
    Public Sub SampleKeysTheNameAndShowsItsLetters()
        Using s = Session.Sampled("ET")
            ' Each Morse element sends "a" then "b"; E and T have one element each, so the pair
            ' appears twice.
            Assert.Equal("abab", s.Cable.Received())
            Assert.Equal("E", s.Get(Function() s.Form.Label6.Text))
            Assert.Equal("T", s.Get(Function() s.Form.Label7.Text))
        End Using
    End Sub

    <Fact>
    Public Sub PracticeDecodesTheKeyingInBlack()
        Using s = Session.Sampled("TE")
            s.Press("key", "F3")
            ' A dash (held 180 ms), then a dot, waiting after each letter until RichTextBox1
            ' changes.
            s.Key("- .")
            ' Decoded wraps red letters in brackets, so a plain "TE" means both letters were drawn
            ' in the ordinary colour.
            Assert.Equal("TE", s.Decoded())
        End Using
    End Sub

    <Fact>
    Public Sub StartRunKeyedRightOpensForm2AndPlaysTheFanfare()
        Using s = Session.Sampled("E")
            s.Press("key", "F4")
            s.Key(".")
            Assert.True(Session.WaitFor(Function() s.Get(Function() Application.OpenForms.OfType(Of Form2)().FirstOrDefault()) IsNot Nothing, 3000))
            Assert.Equal("Eさん　よくできました。！", s.Get(Function() Application.OpenForms.OfType(Of Form2)().First().Label1.Text))
            ' The sample's "ab" is followed by eleven "c"/"b" pairs of the fanfare; keying during
            ' the run adds nothing to the cable.
            Assert.True(Session.WaitFor(Function() s.Cable.Received() = "ab" & "cbcbcbcbcbcbcbcbcbcbcb", 5000), s.Cable.Received())
        End Using
    End Sub

    <Fact>
    Public Sub SpeedKeysSetTheSampleUnitAndADashIsThreeUnits()
        Using s = Session.OnCable()
            s.SetName("A")
            For i = 1 To 10
                s.Press("key", "F6")
            Next
            ' Ten F6 presses must end at a speed of 100.
            Assert.Equal(100D, s.Get(Function() s.Form.NumericUpDown1.Value))
            s.Sample()
            ' For A (.-) the four lines give three gaps: the dot's tone, the silence between
            ' elements and the dash's tone.
            Dim gaps = s.Cable.Gaps()
            Assert.InRange(gaps(0), 40L, 110L)
            ' A dash is three units; the wide ranges allow for the UI timer running late.
            Assert.InRange(gaps(2), 150L, 300L)
        End Using
    End Sub

    <Fact>
    Public Sub PortChoiceOpensTheChosenPortOrSaysWhyNot()
        ' The cable is made before the Session so that its port is listed, then disposed so that
        ' opening it fails.
        Dim unplugged As New Cable("/dev/ttyACM8")
        Using s As New Session()
            unplugged.Dispose()
            ' A name is set so that F2 gets past the empty-name refusal and reaches the port
            ' check.
            s.SetName("E")
            s.ChoosePort(unplugged.Port)
            Assert.StartsWith("COMポートを開けませんでした。", s.Messages().Last())
            Assert.Equal("COMポートがまだ選択されていません。", s.Says("F2"))
            s.ChoosePort(s.Cable.Port)
            Assert.True(s.Form.SerialPort1.IsOpen)
            s.Sample()
            ' Only E's "ab": the failed port received nothing, and the newly chosen one carried
            ' the sample.
            Assert.Equal("ab", s.Cable.Received())
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheWindowClosesThePort()
        Using s = Session.OnCable()
            ' Close runs on the UI thread; the port must be shut by the time Invoke returns.
            s.Do(Sub() s.Form.Close())
            Assert.False(s.Form.SerialPort1.IsOpen)
        End Using
    End Sub
End Class
