' The rules and error paths that the jobs rest on.
Public Class SampleRules
    ''' <summary>
    ''' Runs once per InlineData row, once with katakana and once with hiragana.
    ''' </summary>
    <Theory>
    <InlineData("ガッ", "カ゛ツ")>
    <InlineData("がっ", "か゛つ")>
    Public Sub SmallAndVoicedKanaArePlayedAsTheBaseKanaAndTheMark(name As String, played As String)
        Using s = Session.Sampled(name)
            ' Sampling rewrites the name itself: the small ッ becomes ツ, and ガ is split into カ plus
            ' a separate ゛.
            Assert.Equal(played, s.Get(Function() s.Form.TextBox1.Text))
            ' One label shows each played character, so three characters fill Label6 to Label8.
            Assert.Equal(played, s.Get(Function() s.Form.Label6.Text & s.Form.Label7.Text & s.Form.Label8.Text))
            ' カ and か are .-.., ゛ is .., ツ and つ are .--., each letter closed by a "b".
            Assert.Equal("abababab" & "abab" & "abababab", s.Cable.Received())
        End Using
    End Sub

    <Fact>
    Public Sub BadNamesAndRunsBeforeTheSampleAreRefusedAndNothingIsSent()
        Using s = Session.OnCable()
            ' F3 and F4 are both refused until a sample has been played.
            Assert.Equal("お手本表示を先に済ませてください。", s.Says("F3"))
            Assert.Equal("お手本表示を先に済ませてください。", s.Says("F4"))
            Assert.Equal("お名前を書き込んでください。", s.Says("F2"))
            s.SetName("@")
            ' A bad first character gives a different message from a bad character later in the
            ' name.
            Assert.Equal("お名前先頭に不明な文字が含まれています。", s.Says("F2"))
            s.SetName("A@")
            Assert.Equal("お名前に不明な文字が含まれています。", s.Says("F2"))
            ' None of the refusals sent anything on the cable.
            Assert.Equal("", s.Cable.Received())
        End Using
    End Sub
End Class

Public Class DecodingRules
    <Theory>
    <InlineData("A")>
    <InlineData("い")>
    <InlineData("イ")>
    Public Sub TheSamplesScriptDecodesTheKeying(name As String)
        Using s = Session.Sampled(name)
            s.Press("key", "F3")
            ' The same keying decodes as A, い or イ, depending on the script of the sampled name.
            s.Key(".-")
            Assert.Equal(name, s.Decoded())
        End Using
    End Sub

    <Fact>
    Public Sub AMarkLongerThanTheSpeedsUnitIsADash()
        Using s = Session.Sampled("T")
            s.Press("key", "F3")
            ' At the starting speed a 90 ms mark reads as a dot, giving E, which is shown red
            ' against the sample T.
            s.Key(".", dot:=90)
            For i = 1 To 10
                s.Press("key", "F6")
            Next
            ' At speed 100 the same 90 ms mark is longer than the unit and reads as a dash, T.
            s.Key(".", dot:=90)
            Assert.Equal("(E)T", s.Decoded())
        End Using
    End Sub

    <Fact>
    Public Sub EightDotsGiveDollarAndMoreGiveStar()
        Using s = Session.Sampled("E")
            s.Press("key", "F3")
            ' Eight dots decode as $ and nine as *; both are red because neither matches E.
            s.Key("........ .........")
            Assert.Equal("($)(*)", s.Decoded())
        End Using
    End Sub
End Class

Public Class RunEndRules
    <Fact>
    Public Sub AStartRunTimesOutAfterThreeRows()
        Using s = Session.Sampled("T")
            s.Press("key", "F4")
            s.Key(".")
            ' Three rows of PictureBox1 at 2 px a tick.
            s.Tick(3 * s.Get(Function() s.Form.PictureBox1.Width) \ 2 + 100)
            ' Exactly one message is shown, the timeout.
            Assert.Equal({"タイムアウトです。　もう一度挑戦しましょう。"}, s.Messages())
            ' Button2 is enabled again so that another run can start.
            Assert.True(s.Get(Function() s.Form.Button2.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub OneMinuteWithoutKeyingEndsPractice()
        Using s = Session.Sampled("T")
            s.Press("key", "F3")
            s.Key(".")
            ' At 10 ms a tick, 6010 ticks are just over sixty seconds without keying.
            s.Tick(6010)
            Assert.Equal({"１分間入力が有りませんでした。　最初からやり直ししましょう。"}, s.Messages())
            Assert.True(s.Get(Function() s.Form.Button3.Enabled))
        End Using
    End Sub
End Class

Public Class NameRules
    <Fact>
    Public Sub ANameOverTenCharactersIsCutToTen()
        Using s = Session.OnCable()
            s.SetName("ABCDEFGHIJK")
            Assert.Equal({"お名前は10文字以内です。"}, s.Messages())
            ' Eleven characters raise one message, and only the first ten are kept.
            Assert.Equal("ABCDEFGHIJ", s.Get(Function() s.Form.TextBox1.Text))
        End Using
    End Sub
End Class
