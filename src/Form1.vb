' A Morse code trainer window. It plays a name through a serial device using on/off commands, then
' decodes the user's keying read back from the same port and checks it against that name. Bytes
' arrive on the serial event thread into receiveBuffer. AnalyzeData drains them every 10 ms on a
' timer thread and passes "M:" and "S:" lines to handlers that build a binary code in ReceiveSig
' and toggle KeyDownFlag. Timer1_Tick, on the UI thread, draws the key trace, counts silence and
' calls ReadLetter, which passes the code to DecodeLetter to append the letter to RichTextBox1.
' Button1 must run first to set otehonpass and EngJpn; Button2 then starts a timed test that
' RichTextBox1_TextChanged ends on success, and Button3 starts practice.
Imports System.IO.Ports

Public Class Form1
    ''' <summary>
    ''' True only after SigPort1 setup and Open finished without an exception; Button1, Button2 and
    ''' Button3 refuse to run while it is False.
    ''' </summary>
    Private hComSet As Boolean
    ''' <summary>
    ''' SigAve is both the mark length above which an element counts as a dash and the dot length in
    ''' milliseconds for playback; SpaceAve is always set equal to it and scales the silence
    ''' thresholds in Timer1_Tick.
    ''' </summary>
    Private SigAve, SpaceAve, SpaceC As Integer

    Dim TxRef As String
    ''' <summary>
    ''' One pattern per character of TxRef at the same index: '1' a dot mark, '3' a dash mark, '2' a
    ''' one-unit gap, '4' a word gap.
    ''' </summary>
    Dim Tx(40) As String
    ''' <summary>
    ''' Width weight per TxRef character, summed by Button1 to fit the drawing into PictureBox2.
    ''' </summary>
    Dim Txl(40) As Integer

    ''' <summary>
    ''' Latest mark and space lengths, stored at index SigCount, which HandleSignalLength keeps
    ''' between 1 and 30.
    ''' </summary>
    Dim SigLen(31) As Integer
    Dim Space(31), Space2(31) As Integer
    Dim Space30 As Boolean
    Dim SigCount, BlankCount As Integer
    Dim SpaceFlag As Boolean
    Dim mojiCount As Integer

    Dim x0, y0 As Integer
    ''' <summary>
    ''' Vertical centres of the three trace rows, at a quarter, half and three quarters of
    ''' PictureBox1's height to match the dotted grid; set by Button2 and Button3 and indexed by y0.
    ''' </summary>
    Dim y_High(3) As Integer
    Dim y_position As Integer = 40
    Dim y_positionMax As Integer = 200
    Dim gxk As Double = 0.2

    Dim startflag As Boolean = False

    Dim scale_x, scale_y As Integer
    Dim stage As Integer
    ''' <summary>
    ''' Code for the letter being keyed: it starts at 1, and each element doubles it and adds 1 for
    ''' a dash, so the leading 1 fixes the length. Example for R (dot dash dot): 1, 2, 5, 10, and
    ''' Rx(10) is R. Shared across threads under sigLock.
    ''' </summary>
    Dim ReceiveSig As Integer
    Dim KeyDownFlag As Boolean

    Dim str2 As String = ""
    Dim ReadFlag As Boolean
    Dim PreviousI As Integer
    ''' <summary>
    ''' Expected name characters at indexes 1 to its length, filled by Button2 and Button3;
    ''' NextCount points at the one DecodeLetter expects next.
    ''' </summary>
    Dim NextStr(11) As String
    Dim NextCount As Integer
    Dim PaintFlag As Boolean = False
    Dim sscl As String = ""
    Dim LessonFlag As Boolean = False
    Dim KaishiFlag As Boolean = False

    ''' <summary>
    ''' Decode tables indexed by the ReceiveSig code, 0 to 256: Rx holds Latin letters, digits and
    ''' signs, RXJ holds hiragana and RXK holds katakana.
    ''' </summary>
    Dim Rx(257), RXJ(257), RXK(257) As String
    ''' <summary>
    ''' tJ and tK list accepted hiragana and katakana in the same order, 0 to 61, so one found index
    ''' also selects the pattern in txsk and the weight in txj.
    ''' </summary>
    Dim tK(70), tJ(70), txsk(70) As String
    ''' <summary>
    ''' Set by Button1 from the name's first character: 0 for Latin, 1 for hiragana, 2 for katakana;
    ''' DecodeLetter picks its table by it.
    ''' </summary>
    Dim EngJpn As Integer = 0
    Dim txj(70) As Integer
    ''' <summary>
    ''' Set True only at the end of a completed Button1 run and cleared by every name edit; Button2
    ''' and Button3 require it.
    ''' </summary>
    Dim otehonpass As Boolean = False

    ''' <summary>
    ''' Raw bytes passed from the serial event thread to AnalyzeData; every access takes bufferLock.
    ''' </summary>
    Private receiveBuffer As New List(Of Byte)
    Private bufferLock As New Object
    Private sigLock As New Object
    ''' <summary>
    ''' Thread-pool timer calling AnalyzeData every 10 ms; it stays Nothing when Form1_Load fails
    ''' before creating it.
    ''' </summary>
    Private analyzeTimer As Threading.Timer
    ''' <summary>
    ''' Text after the last line break seen so far, carried into the next AnalyzeData pass so a line
    ''' split across reads is parsed whole.
    ''' </summary>
    Private partialLine As String = ""

    ''' <summary>
    ''' startflag stays False after Button2 or Button3 until the first S: line arrives, so the
    ''' cursor does not move and silence is not counted before the user keys.
    ''' </summary>
    Public Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim i As Integer
        Dim nn As Integer
        If startflag Then
            ' Two pixels per tick, so one row takes about scale_x / 2 ticks; past the right edge
            ' the cursor wraps to the start of the next row.
            x0 += 2
            If x0 > scale_x Then
                x0 = 1
                y0 += 1
                ' y0 has passed the third row. In a test this is the time limit, and the timer is
                ' stopped before the modal message so no ticks run under it. In practice the box
                ' is cleared, the grid redrawn, and the trace restarts on row 0.
                If y0 > 2 Then
                    If KaishiFlag Then
                        Timer1.Enabled = False
                        Button2.Enabled = True
                        MessageBox.Show("タイムアウトです。　もう一度挑戦しましょう。")
                        startflag = False
                        KaishiFlag = False
                        Exit Sub
                    End If
                    If LessonFlag Then
                        Dim g As Graphics = PictureBox1.CreateGraphics
                        g.FillRectangle(Brushes.Black, 0, 0, scale_x, scale_y) ' Black
                        Dim p As Pen = New Pen(Color.Green) With {.DashStyle = Drawing2D.DashStyle.Dot} ' Green
                        For yy = 1 To 3
                            Dim y As Integer = scale_y * yy / 4
                            g.DrawLine(p, 0, y, scale_x, y)
                        Next
                        x0 = 20
                        y0 = 0
                    End If
                End If
            End If

            ' While the key is down, silence counting restarts and both the letter and space
            ' latches reopen; the tick spans 7 pixels above and below the current row's centre.
            If KeyDownFlag Then
                BlankCount = 0
                SpaceFlag = False
                ReadFlag = False
                Dim g As Graphics = PictureBox1.CreateGraphics
                Dim p As New Pen(Color.Yellow, 2)
                nn = y_High(y0)
                g.DrawLine(p, x0, nn - 7, x0, nn + 7)
                p.Dispose()
                g.Dispose()
            Else
                BlankCount += 10
                ' After 2×SpaceAve of silence, the collected elements are decoded once as a
                ' letter. ReadFlag blocks a repeat until KeyDownFlag clears it. At the default 120 that
                ' means passing 240, i.e. 24 ticks.
                If BlankCount > SpaceAve * 2 And ReadFlag = False Then
                    ReadLetter()
                    SigCount = 0
                    ReadFlag = True
                End If
                ' A word gap: once BlankCount passes 3 × SpaceAve, one space is appended and
                ' SpaceFlag blocks more until the key goes down. At the default 120 this happens
                ' when BlankCount reaches 370, the 37th silent tick.
                If BlankCount > SpaceAve * 3 And SpaceFlag = False Then
                    i = RichTextBox1.Text.Length
                    RichTextBox1.SelectionStart = i
                    RichTextBox1.SelectionLength = 0
                    RichTextBox1.AppendText(" ")
                    SpaceFlag = True
                End If
                ' Idle cut-off after 6001 silent ticks. The running mode gets its start button
                ' back, all modes end, and the timer stops before the modal message.
                If BlankCount > 60000 Then
                    If LessonFlag Then
                        Button3.Enabled = True
                    End If
                    If KaishiFlag Then
                        Button2.Enabled = True
                    End If
                    LessonFlag = False
                    KaishiFlag = False
                    startflag = False
                    Timer1.Enabled = False
                    MessageBox.Show("１分間入力が有りませんでした。　最初からやり直ししましょう。")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Plays a fixed tune by walking the digit string: '1' and '3' send 'c', while '2', '4' and '5'
    ''' send 'b', the command Button1 uses to end a tone. The pause after each is 50 ms for '1' and
    ''' '2', 500 ms for '3', 150 ms for '4', and none for '5'.
    ''' </summary>
    Private Sub PlayFanFare()
        Dim melody As String = "1412123414141414121235"
        For Each ch As Char In melody
            Select Case ch
                Case "1"
                    SerialPort1.WriteLine("c")
                    System.Threading.Thread.Sleep(50)
                Case "2"
                    SerialPort1.WriteLine("b")
                    System.Threading.Thread.Sleep(50)
                Case "3"
                    SerialPort1.WriteLine("c")
                    System.Threading.Thread.Sleep(500)
                Case "4"
                    SerialPort1.WriteLine("b")
                    System.Threading.Thread.Sleep(150)
                Case "5"
                    SerialPort1.WriteLine("b")
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Shows the congratulation window with the name, then runs the tune on a thread-pool task
    ''' after 200 ms so its sleeps do not hold the UI thread.
    ''' </summary>
    Private Sub omedetou()
        Dim form2 As New Form2()
        form2.Label1.Text = TextBox1.Text & "さん　よくできました。！"

        form2.StartPosition = FormStartPosition.CenterScreen
        form2.Show()
        PictureBox2.Refresh()
        Task.Run(Sub()
                     Threading.Thread.Sleep(200)
                     PlayFanFare()
                 End Sub)

        Button2.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes a finished code as text at the end of RichTextBox1 and colours it by whether it is
    ''' the next expected name character. NewSig has no declared type, so it arrives as Object and
    ''' is converted where it is compared and used as an index.
    ''' </summary>
    Private Function DecodeLetter(NewSig) As Integer
        Dim i As Integer
        Dim str As String
        ' Only codes 2 to 256 are looked up. A code of 1 means no element arrived, and 257 or more
        ' covers every code of nine or more elements. A code in range with no table entry still
        ' prints '*'.
        If (NewSig > 1) And (NewSig < 257) Then
            If EngJpn = 0 Then
                str = Rx(NewSig)
            ElseIf EngJpn = 1 Then
                str = RXJ(NewSig)
            Else
                str = RXK(NewSig)
            End If
            i = RichTextBox1.Text.Length
            RichTextBox1.SelectionStart = i
            RichTextBox1.SelectionLength = 0
            ' A match prints black and advances NextCount; a miss prints red and restarts matching
            ' at the first character. Example for name AB keyed as AAB: A is black (NextCount 2),
            ' the second A is red against B (back to 1), then B is red against A.
            If str = NextStr(NextCount) Then
                RichTextBox1.SelectionColor = Color.Black
                NextCount += 1
            Else
                RichTextBox1.SelectionColor = Color.Red
                NextCount = 1
            End If
            ' Appending raises RichTextBox1_TextChanged, which during a test can end the session
            ' and open the congratulation window.
            RichTextBox1.AppendText(str)
            BlankCount = 0
            DecodeLetter = 0
        Else
            RichTextBox1.SelectionColor = Color.Red
            NextCount = 1
            RichTextBox1.AppendText("*")
            BlankCount = 0
            DecodeLetter = 1
        End If

    End Function

    ''' <summary>
    ''' Called by Timer1_Tick once a letter's silence has passed. Under sigLock it takes the code
    ''' and resets ReceiveSig to 1 and SigCount to 0, so elements that AnalyzeData delivers
    ''' afterwards start a new letter.
    ''' </summary>
    Public Sub ReadLetter()
        Dim NewSig As Integer
        SyncLock sigLock
            NewSig = ReceiveSig
            If ReceiveSig > 0 Then
                ReceiveSig = 1
                SigCount = 0
            End If
        End SyncLock
        ' Decoded outside the lock: DecodeLetter touches neither field, and its text change can
        ' open Form2, which HandleSignalLength need not wait for.
        If NewSig > 0 Then DecodeLetter(NewSig)
    End Sub
    ''' <summary>
    ''' Runs on the serial port's event thread and only copies the waiting bytes into receiveBuffer,
    ''' leaving parsing to AnalyzeData; exceptions are caught and ignored.
    ''' </summary>
    Private Sub DataReceivedHandler(sender As Object, e As SerialDataReceivedEventArgs)
        Try
            Dim bytesToRead As Integer = SerialPort1.BytesToRead
            If bytesToRead > 0 Then
                Dim buf(bytesToRead - 1) As Byte
                SerialPort1.Read(buf, 0, buf.Length)
                SyncLock bufferLock
                    receiveBuffer.AddRange(buf)
                End SyncLock
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Timer callback on a thread-pool thread. It takes and empties receiveBuffer in one locked
    ''' step, decodes the bytes as ASCII, and sends each complete line of the form M:&lt;n&gt; or
    ''' S:&lt;n&gt; to its handler.
    ''' </summary>
    Private Sub AnalyzeData(state As Object)
        Dim data() As Byte = Nothing
        SyncLock bufferLock
            If receiveBuffer.Count > 0 Then
                data = receiveBuffer.ToArray()
                receiveBuffer.Clear()
            End If
        End SyncLock
        ' Nothing arrived since the last pass; partialLine is kept as it is.
        If data Is Nothing OrElse data.Length = 0 Then Exit Sub
        ' Bytes above 127 become '?' under ASCII decoding.
        Dim combined As String = partialLine & System.Text.Encoding.ASCII.GetString(data)
        Dim lines() As String = combined.Split(New String() {vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' Empty pieces are dropped, so CR, LF and CRLF endings all work. Without a final break,
        ' the last piece is unfinished, so it is held in partialLine and cut from this pass.
        ' Example: "M:80\r\nS:4" processes M:80 and keeps "S:4".
        If combined.EndsWith(vbCr) OrElse combined.EndsWith(vbLf) Then
            partialLine = ""
        Else
            partialLine = lines(lines.Length - 1)
            ReDim Preserve lines(lines.Length - 2)
        End If
        For Each line As String In lines
            Dim Sl As String = line.Trim()
            ' A usable line needs a letter, a colon and a digit. The value is everything after the
            ' first colon, and only positive integers pass, so M:0, M:x and lines with other first
            ' letters are ignored.
            If Sl.Length < 3 Then Continue For
            Dim firstChar As Char = Sl(0)
            Dim idx As Integer = Sl.IndexOf(":"c)
            If idx < 0 Then Continue For
            Dim valStr As String = Sl.Substring(idx + 1)
            Dim n As Integer = 0
            If Integer.TryParse(valStr, n) AndAlso n > 0 Then
                If firstChar = "M"c Then
                    HandleSignalLength(n)
                ElseIf firstChar = "S"c Then
                    HandleSpaceLength(n)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The first S: line after Button2 or Button3 starts the session: the trace begins moving, the
    ''' key counts as down, and ReceiveSig restarts at 1. Its length is not stored.
    ''' </summary>
    Private Sub HandleSpaceLength(n As Integer)
        If startflag = False Then
            startflag = True
            KeyDownFlag = True
            ReceiveSig = 1
            Exit Sub
        End If
        Space(SigCount) = n
        ' KeyDownFlag is set by S: lines and cleared by M: lines. While it is set, Timer1_Tick draws a
        ' yellow tick and holds BlankCount at zero.
        KeyDownFlag = True
    End Sub
    ''' <summary>
    ''' Handles one keyed element of length n. Under sigLock it appends a bit to ReceiveSig,
    ''' restarts silence counting and stores n in SigLen.
    ''' </summary>
    Private Sub HandleSignalLength(n As Integer)
        SyncLock sigLock
            ReceiveSig *= 2
            ' Caps the code so repeated doubling cannot overflow during a long run of elements; a
            ' value this large already decodes as '*'.
            If ReceiveSig > 20000 Then
                ReceiveSig = 10000
            End If
            ' Example at SigAve 120: n = 100 is a dot and n = 300 a dash; n = 120 exactly still
            ' counts as a dot.
            If n > SigAve Then
                ReceiveSig += 1
            End If
            BlankCount = 0
            SigCount += 1
            ' Past 30, SigCount drops back to 20, keeping it within the 0 to 31 bounds of SigLen
            ' and Space.
            If SigCount > 30 Then
                SigCount = 20
            End If
            SigLen(SigCount) = n
            KeyDownFlag = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' Opens the last serial port found, starts the receive pipeline, and fills every lookup table
    ''' before any button can be used.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim s As String
        Dim ss As String = ""


        i = -1
        ' i ends as the index of the last port listed, or -1 when there is none. Items(-1) then
        ' throws inside the Try, so the error shows, hComSet stays False, and neither the handler
        ' nor analyzeTimer is set up.
        For Each s In My.Computer.Ports.SerialPortNames
            ComboBox1.Items.Add(s)
            i += 1
        Next


        Try
            ComboBox1.Text = ComboBox1.Items(i)
            SerialPort1.Close()
            SerialPort1.PortName = ComboBox1.Items(i)
            SerialPort1.BaudRate = 115200
            SerialPort1.DataBits = 8
            SerialPort1.Parity = Parity.None
            SerialPort1.StopBits = StopBits.One
            SerialPort1.WriteBufferSize = 1024
            SerialPort1.ReadBufferSize = 8192
            SerialPort1.Handshake = Handshake.None
            ' The handler and analyzeTimer are attached only here; they stay with SerialPort1 when
            ' ComboBox1 later changes its PortName.
            AddHandler SerialPort1.DataReceived, AddressOf DataReceivedHandler
            analyzeTimer = New Threading.Timer(AddressOf AnalyzeData, Nothing, 10, 10)
            SerialPort1.Open()
            hComSet = True
        Catch ex As Exception
            MessageBox.Show("COMポートを開けませんでした。" & vbCrLf & "エラー: " & ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            hComSet = False
            SerialPort1.Close()
        End Try

        ' Every slot from 0 to 256 starts as '*', so any code without an entry below decodes as
        ' '*'.
        For i = 0 To 256
            Rx(i) = "*"
            RXJ(i) = "*"
            RXK(i) = "*"
        Next
        ' Drop the code's leading 1 and read 0 as dot and 1 as dash. Example: 13 is binary 1101,
        ' so dash dot dash, which is K.
        Rx(2) = "E"
        Rx(3) = "T"
        Rx(4) = "I"
        Rx(5) = "A"
        Rx(6) = "N"
        Rx(7) = "M"
        Rx(8) = "S"
        Rx(9) = "U"
        Rx(10) = "R"
        Rx(11) = "W"
        Rx(12) = "D"
        Rx(13) = "K"
        Rx(14) = "G"
        Rx(15) = "O"
        Rx(16) = "H"
        Rx(17) = "V"
        Rx(18) = "F"
        Rx(20) = "L"
        Rx(22) = "P"
        Rx(23) = "J"
        Rx(24) = "B"
        Rx(25) = "X"
        Rx(26) = "C"
        Rx(27) = "Y"
        Rx(28) = "Z"
        Rx(29) = "Q"
        Rx(32) = "5"
        Rx(33) = "4"
        Rx(35) = "3"
        Rx(39) = "2"
        Rx(42) = "+"
        Rx(47) = "1"
        Rx(48) = "6"
        Rx(49) = "BT"
        Rx(50) = "/"
        Rx(56) = "7"
        Rx(60) = "8"
        Rx(62) = "9"
        Rx(63) = "0"
        Rx(76) = "?"
        Rx(256) = "$"


        ' The 41 characters map by position to Tx and Txl 0 to 40. A name is Latin when its first
        ' character appears here, so a lower-case first letter is rejected as unknown.
        TxRef = "ABCDEFGHIJKLMNOPQRSTUVWXYZ1234567890+=/? "
        ' Example: A is '123', a dot, a one-unit gap, then a dash; Tx(40), for the space, is the
        ' single word gap '4'.
        Tx(0) = "123"
        Tx(1) = "3212121"
        Tx(2) = "3212321"
        Tx(3) = "32121"
        Tx(4) = "1"
        Tx(5) = "1212321"
        Tx(6) = "32321"
        Tx(7) = "1212121"
        Tx(8) = "121"
        Tx(9) = "1232323"
        Tx(10) = "32123"
        Tx(11) = "1232121"
        Tx(12) = "323"
        Tx(13) = "321"
        Tx(14) = "32323"
        Tx(15) = "1232321"
        Tx(16) = "3232123"
        Tx(17) = "12321"
        Tx(18) = "12121"
        Tx(19) = "3"
        Tx(20) = "12123"
        Tx(21) = "1212123"
        Tx(22) = "12323"
        Tx(23) = "3212123"
        Tx(24) = "3212323"
        Tx(25) = "3232121"
        Tx(26) = "123232323"
        Tx(27) = "121232323"
        Tx(28) = "121212323"
        Tx(29) = "121212123"
        Tx(30) = "121212121"
        Tx(31) = "321212121"
        Tx(32) = "323212121"
        Tx(33) = "323232121"
        Tx(34) = "323232321"
        Tx(35) = "323232323"
        Tx(36) = "123212321"
        Tx(37) = "321212123"
        Tx(38) = "321212321"
        Tx(39) = "12123232121"
        Tx(40) = "4"

        Txl(0) = 12
        Txl(1) = 16
        Txl(2) = 18
        Txl(3) = 14
        Txl(4) = 8
        Txl(5) = 16
        Txl(6) = 16
        Txl(7) = 14
        Txl(8) = 10
        Txl(9) = 20
        Txl(10) = 16
        Txl(11) = 16
        Txl(12) = 14
        Txl(13) = 12
        Txl(14) = 18
        Txl(15) = 18
        Txl(16) = 20
        Txl(17) = 14
        Txl(18) = 12
        Txl(19) = 10
        Txl(20) = 14
        Txl(21) = 16
        Txl(22) = 16
        Txl(23) = 18
        Txl(24) = 20
        Txl(25) = 18
        Txl(26) = 24
        Txl(27) = 22
        Txl(28) = 20
        Txl(29) = 18
        Txl(30) = 16
        Txl(31) = 18
        Txl(32) = 20
        Txl(33) = 22
        Txl(34) = 24
        Txl(35) = 25
        Txl(36) = 20
        Txl(37) = 20
        Txl(38) = 19
        Txl(39) = 22
        Txl(40) = 8

        ' Same code indexes as Rx, so one keyed pattern yields different text by EngJpn: code 5
        ' (dot dash) gives A, い or イ. The voiced and semi-voiced marks have codes of their own,
        ' matching how Button1 splits them off.
        RXJ(2) = "へ"
        RXJ(3) = "む"
        RXJ(4) = "゛"
        RXJ(5) = "い"
        RXJ(6) = "た"
        RXJ(7) = "よ"
        RXJ(8) = "ら"
        RXJ(9) = "う"
        RXJ(10) = "な"
        RXJ(11) = "や"
        RXJ(12) = "ほ"
        RXJ(13) = "わ"
        RXJ(14) = "り"
        RXJ(15) = "れ"
        RXJ(16) = "ぬ"
        RXJ(17) = "く"
        RXJ(18) = "ち"
        RXJ(19) = "の"
        RXJ(20) = "か"
        RXJ(21) = "ろ"
        RXJ(22) = "つ"
        RXJ(23) = "を"
        RXJ(24) = "は"
        RXJ(25) = "ま"
        RXJ(26) = "に"
        RXJ(27) = "け"
        RXJ(28) = "ふ"
        RXJ(29) = "ね"
        RXJ(30) = "そ"
        RXJ(31) = "こ"
        RXJ(32) = "５"
        RXJ(33) = "４"
        RXJ(35) = "３"
        RXJ(36) = "と"
        RXJ(37) = "み"
        RXJ(38) = "゜"
        RXJ(39) = "２"
        RXJ(40) = "お"
        RXJ(41) = "ゐ"
        RXJ(42) = "ん"
        RXJ(43) = "て"
        RXJ(44) = "ゑ"
        RXJ(45) = "ー"
        RXJ(46) = "せ"
        RXJ(47) = "１"
        RXJ(48) = "６"
        RXJ(49) = "め"
        RXJ(50) = "も"
        RXJ(51) = "ゆ"
        RXJ(52) = "き"
        RXJ(53) = "さ"
        RXJ(54) = "る"
        RXJ(55) = "え"
        RXJ(56) = "７"
        RXJ(57) = "ひ"
        RXJ(58) = "し"
        RXJ(59) = "あ"
        RXJ(60) = "８"
        RXJ(61) = "す"
        RXJ(62) = "９"
        RXJ(63) = "０"
        RXJ(76) = "？"

        RXK(2) = "ヘ"
        RXK(3) = "ム"
        RXK(4) = "゛"
        RXK(5) = "イ"
        RXK(6) = "タ"
        RXK(7) = "ヨ"
        RXK(8) = "ラ"
        RXK(9) = "ウ"
        RXK(10) = "ナ"
        RXK(11) = "ヤ"
        RXK(12) = "ホ"
        RXK(13) = "ワ"
        RXK(14) = "リ"
        RXK(15) = "レ"
        RXK(16) = "ヌ"
        RXK(17) = "ク"
        RXK(18) = "チ"
        RXK(19) = "ノ"
        RXK(20) = "カ"
        RXK(21) = "ロ"
        RXK(22) = "ツ"
        RXK(23) = "ヲ"
        RXK(24) = "ハ"
        RXK(25) = "マ"
        RXK(26) = "ニ"
        RXK(27) = "ケ"
        RXK(28) = "フ"
        RXK(29) = "ネ"
        RXK(30) = "ソ"
        RXK(31) = "コ"
        RXK(32) = "５"
        RXK(33) = "４"
        RXK(35) = "３"
        RXK(36) = "ト"
        RXK(37) = "ミ"
        RXK(38) = "゜"
        RXK(39) = "２"
        RXK(40) = "オ"
        RXK(41) = "ヰ"
        RXK(42) = "ン"
        RXK(43) = "テ"
        RXK(44) = "ヱ"
        RXK(45) = "ー"
        RXK(46) = "セ"
        RXK(47) = "１"
        RXK(48) = "６"
        RXK(49) = "メ"
        RXK(50) = "モ"
        RXK(51) = "ユ"
        RXK(52) = "キ"
        RXK(53) = "サ"
        RXK(54) = "ル"
        RXK(55) = "エ"
        RXK(56) = "７"
        RXK(57) = "ヒ"
        RXK(58) = "シ"
        RXK(59) = "ア"
        RXK(60) = "８"
        RXK(61) = "ス"
        RXK(62) = "９"
        RXK(63) = "０"
        RXK(76) = "？"

        tK(0) = "ア"
        tK(1) = "イ"
        tK(2) = "ウ"
        tK(3) = "エ"
        tK(4) = "オ"
        tK(5) = "カ"
        tK(6) = "キ"
        tK(7) = "ク"
        tK(8) = "ケ"
        tK(9) = "コ"
        tK(10) = "サ"
        tK(11) = "シ"
        tK(12) = "ス"
        tK(13) = "セ"
        tK(14) = "ソ"
        tK(15) = "タ"
        tK(16) = "チ"
        tK(17) = "ツ"
        tK(18) = "テ"
        tK(19) = "ト"
        tK(20) = "ナ"
        tK(21) = "ニ"
        tK(22) = "ヌ"
        tK(23) = "ネ"
        tK(24) = "ノ"
        tK(25) = "ハ"
        tK(26) = "ヒ"
        tK(27) = "フ"
        tK(28) = "ヘ"
        tK(29) = "ホ"
        tK(30) = "マ"
        tK(31) = "ミ"
        tK(32) = "ム"
        tK(33) = "メ"
        tK(34) = "モ"
        tK(35) = "ヤ"
        tK(36) = "ユ"
        tK(37) = "ヨ"
        tK(38) = "ラ"
        tK(39) = "リ"
        tK(40) = "ル"
        tK(41) = "レ"
        tK(42) = "ロ"
        tK(43) = "ワ"
        tK(44) = "ヰ"
        tK(45) = "ヱ"
        tK(46) = "ヲ"
        tK(47) = "ン"
        tK(48) = "゛"
        tK(49) = "゜"
        tK(50) = "１"
        tK(51) = "２"
        tK(52) = "３"
        tK(53) = "４"
        tK(54) = "５"
        tK(55) = "６"
        tK(56) = "７"
        tK(57) = "８"
        tK(58) = "９"
        tK(59) = "０"
        tK(60) = "？"
        tK(61) = "ー"

        tJ(0) = "あ"
        tJ(1) = "い"
        tJ(2) = "う"
        tJ(3) = "え"
        tJ(4) = "お"
        tJ(5) = "か"
        tJ(6) = "き"
        tJ(7) = "く"
        tJ(8) = "け"
        tJ(9) = "こ"
        tJ(10) = "さ"
        tJ(11) = "し"
        tJ(12) = "す"
        tJ(13) = "せ"
        tJ(14) = "そ"
        tJ(15) = "た"
        tJ(16) = "ち"
        tJ(17) = "つ"
        tJ(18) = "て"
        tJ(19) = "と"
        tJ(20) = "な"
        tJ(21) = "に"
        tJ(22) = "ぬ"
        tJ(23) = "ね"
        tJ(24) = "の"
        tJ(25) = "は"
        tJ(26) = "ひ"
        tJ(27) = "ふ"
        tJ(28) = "へ"
        tJ(29) = "ほ"
        tJ(30) = "ま"
        tJ(31) = "み"
        tJ(32) = "む"
        tJ(33) = "め"
        tJ(34) = "も"
        tJ(35) = "や"
        tJ(36) = "ゆ"
        tJ(37) = "よ"
        tJ(38) = "ら"
        tJ(39) = "り"
        tJ(40) = "る"
        tJ(41) = "れ"
        tJ(42) = "ろ"
        tJ(43) = "わ"
        tJ(44) = "ゐ"
        tJ(45) = "ゑ"
        tJ(46) = "を"
        tJ(47) = "ん"
        tJ(48) = "゛"
        tJ(49) = "゜"
        tJ(50) = "１"
        tJ(51) = "２"
        tJ(52) = "３"
        tJ(53) = "４"
        tJ(54) = "５"
        tJ(55) = "６"
        tJ(56) = "７"
        tJ(57) = "８"
        tJ(58) = "９"
        tJ(59) = "０"
        tJ(60) = "？"
        tJ(61) = "ー"

        ' Kana patterns in the same notation as Tx. Example: txsk(1), for い, is '123', the same
        ' pattern as A.
        txsk(0) = "323212323"
        txsk(1) = "123"
        txsk(2) = "12123"
        txsk(3) = "321232323"
        txsk(4) = "123212121"
        txsk(5) = "1232121"
        txsk(6) = "321232121"
        txsk(7) = "1212123"
        txsk(8) = "3212323"
        txsk(9) = "3232323"
        txsk(10) = "321232123"
        txsk(11) = "323212321"
        txsk(12) = "323232123"
        txsk(13) = "123232321"
        txsk(14) = "3232321"
        txsk(15) = "321"
        txsk(16) = "1212321"
        txsk(17) = "1232321"
        txsk(18) = "123212323"
        txsk(19) = "121232121"
        txsk(20) = "12321"
        txsk(21) = "3212321"
        txsk(22) = "1212121"
        txsk(23) = "3232123"
        txsk(24) = "1212323"
        txsk(25) = "3212121"
        txsk(26) = "323212123"
        txsk(27) = "3232121"
        txsk(28) = "1"
        txsk(29) = "32121"
        txsk(30) = "3212123"
        txsk(31) = "121232123"
        txsk(32) = "3"
        txsk(33) = "321212123"
        txsk(34) = "321212321"
        txsk(35) = "12323"
        txsk(36) = "321212323"
        txsk(37) = "323"
        txsk(38) = "12121"
        txsk(39) = "32321"
        txsk(40) = "321232321"
        txsk(41) = "32323"
        txsk(42) = "1232123"
        txsk(43) = "32123"
        txsk(44) = "123212123"
        txsk(45) = "123232121"
        txsk(46) = "1232323"
        txsk(47) = "123212321"
        txsk(48) = "121"
        txsk(49) = "121232321"
        ' Kana-table digits 50 to 59 reuse Tx(26) to Tx(35), the Latin patterns for 1 to 9 and 0.
        txsk(50) = Tx(26)
        txsk(51) = Tx(27)
        txsk(52) = Tx(28)
        txsk(53) = Tx(29)
        txsk(54) = Tx(30)
        txsk(55) = Tx(31)
        txsk(56) = Tx(32)
        txsk(57) = Tx(33)
        txsk(58) = Tx(34)
        txsk(59) = Tx(35)
        txsk(60) = "12123232121"
        txsk(61) = "123232123"
        ' Width weights for tJ/tK entries 0 to 61, used the way Txl is for Latin names.
        txj(0) = 24
        txj(1) = 12
        txj(2) = 14
        txj(3) = 24
        txj(4) = 18
        txj(5) = 16
        txj(6) = 20
        txj(7) = 16
        txj(8) = 20
        txj(9) = 22
        txj(10) = 22
        txj(11) = 22
        txj(12) = 24
        txj(13) = 22
        txj(14) = 20
        txj(15) = 12
        txj(16) = 16
        txj(17) = 18
        txj(18) = 22
        txj(19) = 18
        txj(20) = 14
        txj(21) = 18
        txj(22) = 14
        txj(23) = 20
        txj(24) = 18
        txj(25) = 16
        txj(26) = 22
        txj(27) = 18
        txj(28) = 8
        txj(29) = 14
        txj(30) = 18
        txj(31) = 20
        txj(32) = 10
        txj(33) = 20
        txj(34) = 19
        txj(35) = 16
        txj(36) = 22
        txj(37) = 14
        txj(38) = 12
        txj(39) = 16
        txj(40) = 22
        txj(41) = 18
        txj(42) = 18
        txj(43) = 16
        txj(44) = 20
        txj(45) = 20
        txj(46) = 20
        txj(47) = 20
        txj(48) = 10
        txj(49) = 20
        txj(50) = 24
        txj(51) = 22
        txj(52) = 20
        txj(53) = 18
        txj(54) = 16
        txj(55) = 18
        txj(56) = 20
        txj(57) = 22
        txj(58) = 24
        txj(59) = 25
        txj(60) = 22
        txj(61) = 22

        ' Setting 50 raises ValueChanged only if the control held another value, so SigAve and
        ' SpaceAve are also set directly to 120, the value 50 yields.
        NumericUpDown1.Value = 50

        SigAve = 120
        SpaceAve = SigAve

        ReceiveSig = 1
        ' Every drawing and Button1's width fit use these two sizes read once here.
        scale_x = PictureBox1.Width
        scale_y = PictureBox1.Height

        ' The eleven name labels are emptied and parked at (1315, 128) until Button1 places them.
        s = ss
        Label6.Text = s
        Label6.Left = 1315
        Label6.Top = 128
        Label7.Text = s
        Label7.Left = 1315
        Label7.Top = 128
        Label8.Text = s
        Label8.Left = 1315
        Label8.Top = 128
        Label9.Text = s
        Label9.Left = 1315
        Label9.Top = 128
        Label10.Text = s
        Label10.Left = 1315
        Label10.Top = 128
        Label11.Text = s
        Label11.Left = 1315
        Label11.Top = 128
        Label12.Text = s
        Label12.Left = 1315
        Label12.Top = 128
        Label13.Text = s
        Label13.Left = 1315
        Label13.Top = 128
        Label14.Text = s
        Label14.Left = 1315
        Label14.Top = 128
        Label15.Text = s
        Label15.Left = 1315
        Label15.Top = 128
        Label16.Text = s
        Label16.Left = 1315
        Label16.Top = 128

        TextBox1.ImeMode = Windows.Forms.ImeMode.NoControl
        otehonpass = False



    End Sub
    ''' <summary>
    ''' SigAve = 60000 / (n × 10), rounded to Integer: 50 gives 120, 25 gives 240, 100 gives 60, and
    ''' 35 gives 171.43, stored as 171. A higher setting means shorter playback dots and a lower
    ''' dot/dash threshold.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged
        Dim n As Integer
        n = Convert.ToInt32(NumericUpDown1.Value)
        SigAve = 60000 / (n * 10)
        SpaceAve = SigAve
    End Sub
    ''' <summary>
    ''' Any name edit resets what depended on it: both boxes are blanked, the grid is redrawn, a
    ''' running test or practice stops, the decoded text and labels are cleared, and otehonpass
    ''' drops so the demonstration must be replayed.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        Dim s As String
        Dim ss As String
        ss = TextBox1.Text
        ' Truncating assigns Text again, which re-runs this handler with the 10-character value,
        ' so the reset below runs for both calls.
        If ss.Length > 10 Then
            MessageBox.Show("お名前は10文字以内です。")
            TextBox1.Text = ss.Substring(0, 10)
        End If


        Dim g As Graphics = PictureBox1.CreateGraphics
        g.FillRectangle(Brushes.Black, 0, 0, scale_x, scale_y) ' Black
        Dim p As Pen = New Pen(Color.Green) With {.DashStyle = Drawing2D.DashStyle.Dot} ' Green
        For yy = 1 To 3
            Dim y As Integer = scale_y * yy / 4
            g.DrawLine(p, 0, y, scale_x, y)
        Next


        Dim g1 As Graphics = PictureBox2.CreateGraphics
        g1.FillRectangle(Brushes.Black, 0, 0, scale_x, 60) ' Black

        Timer1.Enabled = False
        LessonFlag = False
        KaishiFlag = False
        startflag = False
        Button2.Enabled = True
        Button3.Enabled = True
        RichTextBox1.Text = sscl

        s = sscl
        Label6.Text = s
        Label6.Left = 1315
        Label6.Top = 128
        Label7.Text = s
        Label7.Left = 1315
        Label7.Top = 128
        Label8.Text = s
        Label8.Left = 1315
        Label8.Top = 128
        Label9.Text = s
        Label9.Left = 1315
        Label9.Top = 128
        Label10.Text = s
        Label10.Left = 1315
        Label10.Top = 128
        Label11.Text = s
        Label11.Left = 1315
        Label11.Top = 128
        Label12.Text = s
        Label12.Left = 1315
        Label12.Top = 128
        Label13.Text = s
        Label13.Left = 1315
        Label13.Top = 128
        Label14.Text = s
        Label14.Left = 1315
        Label14.Top = 128
        Label15.Text = s
        Label15.Left = 1315
        Label15.Top = 128
        Label16.Text = s
        Label16.Left = 1315
        Label16.Top = 128
        otehonpass = False
    End Sub

    ''' <summary>
    ''' F2, F3 and F4 press Button1, Button3 and Button2 by focusing them and sending Enter; F5 and
    ''' F6 step the speed by 5, kept within 25 to 100.
    ''' </summary>
    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                TextBox1.Focus()
            Case Keys.F2
                Button1.Focus()
                SendKeys.Send("{ENTER}")
            Case Keys.F3
                Button3.Focus()
                SendKeys.Send("{ENTER}")
            Case Keys.F4
                Button2.Focus()
                SendKeys.Send("{ENTER}")
            Case Keys.F5
                Dim n As Integer
                n = Convert.ToInt32(NumericUpDown1.Value)
                n -= 5
                If n < 25 Then n = 25
                NumericUpDown1.Value = n
            Case Keys.F6
                Dim n As Integer
                n = Convert.ToInt32(NumericUpDown1.Value)
                n += 5
                If n > 100 Then n = 100
                NumericUpDown1.Value = n
        End Select
    End Sub

    ''' <summary>
    ''' Until Button1, Button2 or Button3 sets PaintFlag, each form repaint blanks both picture
    ''' boxes and redraws the grid; after that, this handler no longer draws them.
    ''' </summary>
    Private Sub Form1_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        Dim y As Integer
        If PaintFlag = False Then
            Dim g As Graphics = PictureBox1.CreateGraphics
            g.FillRectangle(Brushes.Black, 0, 0, scale_x, scale_y) ' Black
            Dim p As Pen = New Pen(Color.Green) With {.DashStyle = Drawing2D.DashStyle.Dot} ' Green
            For yy = 1 To 3
                y = scale_y * yy / 4
                g.DrawLine(p, 0, y, scale_x, y)
            Next

            Dim g1 As Graphics = PictureBox2.CreateGraphics
            g1.FillRectangle(Brushes.Black, 0, 0, scale_x, 60) ' Black
        End If
    End Sub

    ''' <summary>
    ''' Normalises the name, picks the mode from its first character, checks every character, then
    ''' keys each one on the serial device. Meanwhile it draws the marks in PictureBox2 and shows
    ''' the character in a label. It runs on the UI thread with Sleep between elements, so the
    ''' window handles messages only at the DoEvents calls.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim ss, ss2, ss3 As String
        ' x0 here is a local that hides the field, so this drawing position is separate from
        ' Timer1_Tick's cursor.
        Dim i, n, EngJpnCount, unitWidth, TxIndex, Numb, dotMs, dashMs, x0 As Integer
        Dim g1 As Graphics
        Dim str, s As String
        PaintFlag = True

        If hComSet = False Then
            MessageBox.Show("COMポートがまだ選択されていません。")
            Exit Sub
        End If

        ss = TextBox1.Text
        n = ss.Length
        If n = 0 Then
            MessageBox.Show("お名前を書き込んでください。")
            Exit Sub
        End If
        ss3 = ""
        Dim kana As Boolean
        ' Small kana become full size, and each voiced or semi-voiced kana becomes its base kana
        ' followed by ゛ or ゜, because the tables hold only base kana and the two marks. Example:
        ' がっこう becomes か゛つこう. Other characters are copied unchanged.
        For i = 1 To n
            ss2 = Mid(ss, i, 1)
            kana = False

            If ss2 = "ャ" Then
                ss3 += "ヤ"
                kana = True
            End If
            If ss2 = "ゃ" Then
                ss3 += "や"
                kana = True
            End If
            If ss2 = "ュ" Then
                ss3 += "ユ"
                kana = True
            End If
            If ss2 = "ゅ" Then
                ss3 += "ゆ"
                kana = True
            End If
            If ss2 = "ョ" Then
                ss3 += "ヨ"
                kana = True
            End If
            If ss2 = "ょ" Then
                ss3 += "よ"
                kana = True
            End If
            If ss2 = "ァ" Then
                ss3 += "ア"
                kana = True
            End If
            If ss2 = "ぁ" Then
                ss3 += "あ"
                kana = True
            End If
            If ss2 = "ィ" Then
                ss3 += "イ"
                kana = True
            End If
            If ss2 = "ぃ" Then
                ss3 += "い"
                kana = True
            End If
            If ss2 = "ゥ" Then
                ss3 += "ウ"
                kana = True
            End If
            If ss2 = "ぅ" Then
                ss3 += "う"
                kana = True
            End If
            If ss2 = "ェ" Then
                ss3 += "エ"
                kana = True
            End If
            If ss2 = "ぇ" Then
                ss3 += "え"
                kana = True
            End If
            If ss2 = "ォ" Then
                ss3 += "オ"
                kana = True
            End If
            If ss2 = "ぉ" Then
                ss3 += "お"
                kana = True
            End If
            If ss2 = "ッ" Then
                ss3 += "ツ"
                kana = True
            End If
            If ss2 = "っ" Then
                ss3 += "つ"
                kana = True
            End If

            If ss2 = "ガ" Then
                ss3 += "カ゛"
                kana = True
            End If
            If ss2 = "が" Then
                ss3 += "か゛"
                kana = True
            End If
            If ss2 = "ギ" Then
                ss3 += "キ゛"
                kana = True
            End If
            If ss2 = "ぎ" Then
                ss3 += "き゛"
                kana = True
            End If
            If ss2 = "グ" Then
                ss3 += "ク゛"
                kana = True
            End If
            If ss2 = "ぐ" Then
                ss3 += "く゛"
                kana = True
            End If
            If ss2 = "ゲ" Then
                ss3 += "ケ゛"
                kana = True
            End If
            If ss2 = "げ" Then
                ss3 += "け゛"
                kana = True
            End If
            If ss2 = "ゴ" Then
                ss3 += "コ゛"
                kana = True
            End If
            If ss2 = "ご" Then
                ss3 += "こ゛"
                kana = True
            End If

            If ss2 = "ザ" Then
                ss3 += "サ゛"
                kana = True
            End If
            If ss2 = "ざ" Then
                ss3 += "さ゛"
                kana = True
            End If
            If ss2 = "ジ" Then
                ss3 += "シ゛"
                kana = True
            End If
            If ss2 = "じ" Then
                ss3 += "し゛"
                kana = True
            End If
            If ss2 = "ズ" Then
                ss3 += "ス゛"
                kana = True
            End If
            If ss2 = "ず" Then
                ss3 += "す゛"
                kana = True
            End If
            If ss2 = "ゼ" Then
                ss3 += "セ゛"
                kana = True
            End If
            If ss2 = "ぜ" Then
                ss3 += "せ゛"
                kana = True
            End If
            If ss2 = "ゾ" Then
                ss3 += "ソ゛"
                kana = True
            End If
            If ss2 = "ぞ" Then
                ss3 += "そ゛"
                kana = True
            End If

            If ss2 = "ダ" Then
                ss3 += "タ゛"
                kana = True
            End If
            If ss2 = "だ" Then
                ss3 += "た゛"
                kana = True
            End If
            If ss2 = "ヂ" Then
                ss3 += "チ゛"
                kana = True
            End If
            If ss2 = "ぢ" Then
                ss3 += "ち゛"
                kana = True
            End If
            If ss2 = "ヅ" Then
                ss3 += "ツ゛"
                kana = True
            End If
            If ss2 = "づ" Then
                ss3 += "つ゛"
                kana = True
            End If
            If ss2 = "デ" Then
                ss3 += "テ゛"
                kana = True
            End If
            If ss2 = "で" Then
                ss3 += "て゛"
                kana = True
            End If
            If ss2 = "ド" Then
                ss3 += "ト゛"
                kana = True
            End If
            If ss2 = "ど" Then
                ss3 += "と゛"
                kana = True
            End If

            If ss2 = "バ" Then
                ss3 += "ハ゛"
                kana = True
            End If
            If ss2 = "ば" Then
                ss3 += "は゛"
                kana = True
            End If
            If ss2 = "ビ" Then
                ss3 += "ヒ゛"
                kana = True
            End If
            If ss2 = "び" Then
                ss3 += "ひ゛"
                kana = True
            End If
            If ss2 = "ブ" Then
                ss3 += "フ゛"
                kana = True
            End If
            If ss2 = "ぶ" Then
                ss3 += "ふ゛"
                kana = True
            End If
            If ss2 = "ベ" Then
                ss3 += "ヘ゛"
                kana = True
            End If
            If ss2 = "べ" Then
                ss3 += "へ゛"
                kana = True
            End If
            If ss2 = "ボ" Then
                ss3 += "ホ゛"
                kana = True
            End If
            If ss2 = "ぼ" Then
                ss3 += "ほ゛"
                kana = True
            End If

            If ss2 = "パ" Then
                ss3 += "ハ゜"
                kana = True
            End If
            If ss2 = "ぱ" Then
                ss3 += "は゜"
                kana = True
            End If
            If ss2 = "ピ" Then
                ss3 += "ヒ゜"
                kana = True
            End If
            If ss2 = "ぴ" Then
                ss3 += "ひ゜"
                kana = True
            End If
            If ss2 = "プ" Then
                ss3 += "フ゜"
                kana = True
            End If
            If ss2 = "ぷ" Then
                ss3 += "ふ゜"
                kana = True
            End If
            If ss2 = "ペ" Then
                ss3 += "ヘ゜"
                kana = True
            End If
            If ss2 = "ぺ" Then
                ss3 += "へ゜"
                kana = True
            End If
            If ss2 = "ポ" Then
                ss3 += "ホ゜"
                kana = True
            End If
            If ss2 = "ぽ" Then
                ss3 += "ほ゜"
                kana = True
            End If

            If kana = False Then ss3 += ss2
        Next
        ss = ss3
        ' Assigning the name raises TextBox1_TextChanged, which resets the display and otehonpass;
        ' otehonpass is set again only at the end of this method. Splitting voiced kana can make
        ' the name longer than typed, and the 10-character limits apply to that longer text.
        TextBox1.Text = ss

        ss2 = Mid(ss, 1, 1)
        EngJpn = 3

        ' The first character alone fixes the mode: Latin if it is in TxRef, otherwise tJ and then
        ' tK are tried at each index. Later characters must belong to the same table, or the
        ' checks below stop with a message.
        If TxRef.Contains(ss2) Then
            EngJpn = 0

        Else
            Numb = 0
            Do
                If ss2 = tJ(Numb) Then
                    EngJpn = 1
                    Exit Do
                End If
                If ss2 = tK(Numb) Then
                    EngJpn = 2
                    Exit Do
                End If
                Numb += 1
            Loop Until Numb > 61
            If EngJpn = 3 Then
                MessageBox.Show("お名前先頭に不明な文字が含まれています。")
                Exit Sub
            End If
        End If

        g1 = PictureBox2.CreateGraphics
        g1.FillRectangle(Brushes.Black, 0, 0, scale_x, scale_y) ' Black

        ' The first pass validates every character and sums the weights before anything is drawn
        ' or sent, so an unknown character stops the method before playback.
        n = ss.Length
        unitWidth = 0
        For i = 1 To n
            ss2 = Mid(ss, i, 1)
            If EngJpn = 0 Then
                TxIndex = TxRef.IndexOf(ss2)
                If TxIndex < 0 Then
                    MessageBox.Show("お名前に不明な文字が含まれています。")
                    Exit Sub
                End If
                unitWidth += Txl(TxIndex)
            ElseIf EngJpn = 1 Then
                EngJpnCount = 0
                Numb = 0
                Do
                    If ss2 = tJ(Numb) Then
                        unitWidth += txj(Numb)
                        EngJpnCount += 1
                        Exit Do
                    End If
                    Numb += 1
                Loop Until Numb > 61
                If EngJpnCount = 0 Then
                    MessageBox.Show("お名前に不明な文字が含まれています。")
                    Exit Sub
                End If

            Else
                EngJpnCount = 0
                Numb = 0
                Do
                    If ss2 = tK(Numb) Then
                        unitWidth += txj(Numb)
                        EngJpnCount += 1
                        Exit Do
                    End If
                    Numb += 1
                Loop Until Numb > 61
                If EngJpnCount = 0 Then
                    MessageBox.Show("お名前に不明な文字が含まれています。")
                    Exit Sub
                End If

            End If
        Next
        ' unitWidth first holds the summed widths, then becomes pixels per unit. It is 30 px when
        ' everything fits in scale_x - 50; otherwise that width is shared out. Example: ABC sums
        ' 12+16+18 = 46. 46*30 = 1380 exceeds 1334-50 = 1284, so the unit is 1284/46 = 27.9,
        ' stored as 28.
        If unitWidth * 30 < scale_x - 50 Then
            unitWidth = 30
        Else
            unitWidth = (scale_x - 50) / unitWidth
        End If
        ' At the default 120, a dot is 120 ms and a dash 360 ms.
        dotMs = SigAve
        dashMs = dotMs * 3

        x0 = 20

        s = sscl
        Label6.Text = s
        Label6.Left = 1315
        Label6.Top = 128
        Label7.Text = s
        Label7.Left = 1315
        Label7.Top = 128
        Label8.Text = s
        Label8.Left = 1315
        Label8.Top = 128
        Label9.Text = s
        Label9.Left = 1315
        Label9.Top = 128
        Label10.Text = s
        Label10.Left = 1315
        Label10.Top = 128
        Label11.Text = s
        Label11.Left = 1315
        Label11.Top = 128
        Label12.Text = s
        Label12.Left = 1315
        Label12.Top = 128
        Label13.Text = s
        Label13.Left = 1315
        Label13.Top = 128
        Label14.Text = s
        Label14.Left = 1315
        Label14.Top = 128
        Label15.Text = s
        Label15.Left = 1315
        Label15.Top = 128
        Label16.Text = s
        Label16.Left = 1315
        Label16.Top = 128

        n = ss.Length
        For i = 1 To n
            ss2 = Mid(ss, i, 1)
            ' Characters 1 to 11 go into Label6 to Label16 at x0 + 20; DoEvents lets each label
            ' repaint before the sleeps of its pattern block the thread.
            If i = 1 Then
                Label6.Location = New Point(x0 + 20, 128)
                Label6.Text = ss2
                Application.DoEvents()
            End If
            If i = 2 Then
                Label7.Text = ss2
                Label7.Location = New Point(x0 + 20, 128)
                Application.DoEvents()
            End If
            If i = 3 Then
                Label8.Text = ss2
                Label8.Location = New Point(x0 + 20, 128)
                Application.DoEvents()
            End If
            If i = 4 Then
                Label9.Text = ss2
                Label9.Location = New Point(x0 + 20, 128)
                Application.DoEvents()
            End If
            If i = 5 Then
                Label10.Text = ss2
                Label10.Location = New Point(x0 + 20, 128)
                Application.DoEvents()
            End If
            If i = 6 Then
                Label11.Text = ss2
                Label11.Location = New Point(x0 + 20, 128)
                Application.DoEvents()
            End If
            If i = 7 Then
                Label12.Text = ss2
                Label12.Location = New Point(x0 + 20, 128)
                Application.DoEvents()
            End If
            If i = 8 Then
                Label13.Text = ss2
                Label13.Location = New Point(x0 + 20, 128)
                Application.DoEvents()
            End If
            If i = 9 Then
                Label14.Text = ss2
                Label14.Location = New Point(x0 + 20, 128)
                Application.DoEvents()
            End If
            If i = 10 Then
                Label15.Text = ss2
                Label15.Location = New Point(x0 + 20, 128)
                Application.DoEvents()
            End If
            If i = 11 Then
                Label16.Text = ss2
                Label16.Location = New Point(x0 + 20, 128)
                Application.DoEvents()
            End If

            ' The second lookup fetches this character's pattern from Tx or txsk, repeating the
            ' checks of the width pass.
            str = sscl
            If EngJpn = 0 Then
                TxIndex = TxRef.IndexOf(ss2)
                If TxIndex < 0 Then
                    MessageBox.Show("お名前に不明な文字が含まれています。")
                    Exit Sub
                End If
                str = Tx(TxIndex)
            ElseIf EngJpn = 1 Then
                EngJpnCount = 0
                Numb = 0
                Do
                    If ss2 = tJ(Numb) Then
                        str = txsk(Numb)
                        EngJpnCount += 1
                        Exit Do
                    End If
                    Numb += 1
                Loop Until Numb > 61
                If EngJpnCount = 0 Then
                    MessageBox.Show("お名前に不明な文字が含まれています。")
                    Exit Sub
                End If

            Else
                EngJpnCount = 0
                Numb = 0
                Do
                    If ss2 = tK(Numb) Then
                        str = txsk(Numb)
                        EngJpnCount += 1
                    End If
                    Numb += 1
                Loop Until Numb > 61
                If EngJpnCount = 0 Then
                    MessageBox.Show("お名前に不明な文字が含まれています。")
                    Exit Sub
                End If

            End If

            ' '1' and '3' draw a yellow bar one or three units wide, send 'a' and hold for a dot
            ' or a dash. '2' sends 'b', holds one dot and moves one unit; '4' sends 'b', holds two
            ' dashes and moves seven units. Each mark is therefore ended by the next 'b'.
            For n = 1 To str.Length
                ss3 = Mid(str, n, 1)
                If ss3 = "1" Then
                    g1.FillRectangle(Brushes.Yellow, x0, 22, unitWidth, 23)

                    x0 += unitWidth
                    SerialPort1.WriteLine("a")
                    System.Threading.Thread.Sleep(dotMs)
                End If
                If ss3 = "2" Then
                    SerialPort1.WriteLine("b")
                    System.Threading.Thread.Sleep(dotMs)
                    x0 += unitWidth
                End If
                If ss3 = "3" Then
                    g1.FillRectangle(Brushes.Yellow, x0, 22, unitWidth * 3, 23)

                    x0 += unitWidth * 3
                    SerialPort1.WriteLine("a")
                    System.Threading.Thread.Sleep(dashMs)
                End If
                If ss3 = "4" Then
                    SerialPort1.WriteLine("b")
                    System.Threading.Thread.Sleep(dashMs * 2)
                    x0 += unitWidth * 7
                End If
            Next
            ' After each character, 'b' ends its last mark, then the cursor moves five units and
            ' the method waits two dashes. Example at 120 for A ('123'): 120 + 120 + 360 + 720 =
            ' 1320 ms, and x0 advances 1 + 1 + 3 + 5 = 10 units.
            SerialPort1.WriteLine("b") 'OFF
            x0 += unitWidth * 5
            System.Threading.Thread.Sleep(dashMs * 2)
        Next
        ' Reached only when every character was played, which unlocks Button2 and Button3.
        otehonpass = True

    End Sub

    ''' <summary>
    ''' Starts a timed test. It needs a finished demonstration, an open port and a name of 1 to 10
    ''' characters; it then loads the expected characters, clears earlier input and arms Timer1. The
    ''' test ends on success in RichTextBox1_TextChanged, or on the three-row limit or the idle
    ''' cut-off in Timer1_Tick.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If otehonpass = False Then
            MessageBox.Show("お手本表示を先に済ませてください。")
            Exit Sub
        End If

        Button3.Enabled = True
        PaintFlag = True

        If hComSet = False Then
            MessageBox.Show("COMポートがまだ選択されていません。")
            Exit Sub
        End If

        Dim ss As String = TextBox1.Text
        Dim i As Integer
        Dim g As Graphics
        Dim p As Pen

        Dim n As Integer = ss.Length
        If n = 0 Then
            MessageBox.Show("お名前を書き込んでください。")
            Exit Sub
        End If
        If n > 10 Then
            MessageBox.Show("お名前は10文字以内です")
            Exit Sub
        End If
        ' NextStr has slots 0 to 11, so the 10-character limit keeps these writes in range.
        For i = 1 To n
            NextStr(i) = Mid(ss, i, 1)
        Next

        NextCount = 1

        g = PictureBox1.CreateGraphics
        g.FillRectangle(Brushes.Black, 0, 0, scale_x, scale_y) ' Black
        p = New Pen(Color.Green) With {.DashStyle = Drawing2D.DashStyle.Dot} ' Green
        For i = 1 To 3
            Dim y As Integer = scale_y * i / 4
            g.DrawLine(p, 0, y, scale_x, y)
        Next

        ' Earlier input is dropped at every stage (port buffers, receiveBuffer and partialLine),
        ' so lines from before the click are not decoded into this session.
        If SerialPort1.IsOpen Then
            SerialPort1.DiscardInBuffer()
            SerialPort1.DiscardOutBuffer()
        End If
        SyncLock bufferLock
            receiveBuffer.Clear()
        End SyncLock
        partialLine = ""
        SigCount = 0
        BlankCount = 0
        SpaceFlag = False
        RichTextBox1.Text = ""

        ' Button2 is enabled again by success, the time limit, the idle cut-off, a name edit or a
        ' Button3 click.
        Button2.Enabled = False
        ' Holds Timer1_Tick idle until HandleSpaceLength sees the first S: line.
        startflag = False
        ReadFlag = False
        Timer1.Enabled = True
        x0 = 20
        y0 = 0
        y_High(0) = scale_y / 4
        y_High(1) = 2 * scale_y / 4
        y_High(2) = 3 * scale_y / 4
        KaishiFlag = True
        LessonFlag = False

    End Sub

    ''' <summary>
    ''' Reopens SerialPort1 on the chosen port. hComSet is set before Open, so a failed Open is
    ''' caught, reported and sets it back to False; the DataReceived handler from Form1_Load stays
    ''' attached.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged

        Dim i As Integer = 0
        Try
            If hComSet = True Then
                SerialPort1.Close()
                hComSet = False
            End If

            i = ComboBox1.SelectedIndex
            SerialPort1.PortName = ComboBox1.Items(i)
            hComSet = True
            SerialPort1.Open()

        Catch ex As Exception
            MessageBox.Show("COMポートを開けませんでした。" & vbCrLf & "エラー: " & ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            hComSet = False
            SerialPort1.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Success check for a test, run on every text change. Spaces are stripped from the name and
    ''' the decoded text, so inserted word gaps do not matter, and the test passes once the name
    ''' appears anywhere, even after wrong letters. Example: name ABC and text "X A BC" become ABC
    ''' and XABC, which match.
    ''' </summary>
    Private Sub RichTextBox1_TextChanged(sender As Object, e As EventArgs) Handles RichTextBox1.TextChanged
        Dim i, k As Integer
        Dim str, ss, s0, s1 As String
        If KaishiFlag Then
            s0 = TextBox1.Text : k = s0.Length : ss = ""
            For i = 0 To k - 1
                str = s0.Substring(i, 1)
                If str <> " " Then ss += str
            Next : s0 = ss
            s1 = RichTextBox1.Text : k = s1.Length : ss = ""
            For i = 0 To k - 1
                str = s1.Substring(i, 1)
                If str <> " " Then ss += str
            Next : s1 = ss
            ' The timer stops and KaishiFlag clears, so no time limit or second success follows
            ' the congratulation.
            If s1.Contains(s0) And KaishiFlag Then
                Timer1.Enabled = False
                omedetou()
                Button2.Enabled = True
                KaishiFlag = False
                startflag = False
                TextBox1.Focus()

            End If
        End If
    End Sub
    ''' <summary>
    ''' analyzeTimer is disposed before the port closes so no further AnalyzeData pass starts; ?.
    ''' covers the case where Form1_Load never created it.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        analyzeTimer?.Dispose()
        If SerialPort1.IsOpen Then SerialPort1.Close()
    End Sub


    ''' <summary>
    ''' Starts untimed practice with the same checks and reset as Button2, but it sets LessonFlag,
    ''' so Timer1_Tick clears the trace after the third row and starts over instead of timing out.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If otehonpass = False Then
            MessageBox.Show("お手本表示を先に済ませてください。")
            Exit Sub
        End If


        Button2.Enabled = True
        PaintFlag = True

        If hComSet = False Then
            MessageBox.Show("COMポートがまだ選択されていません。")
            Exit Sub
        End If

        Dim ss As String = TextBox1.Text
        Dim i As Integer
        Dim g As Graphics
        Dim p As Pen

        Dim n As Integer = ss.Length
        If n = 0 Then
            MessageBox.Show("お名前を書き込んでください。")
            Exit Sub
        End If
        If n > 10 Then
            MessageBox.Show("お名前は10文字以内です")
            Exit Sub
        End If
        For i = 1 To n
            NextStr(i) = Mid(ss, i, 1)
        Next

        NextCount = 1

        g = PictureBox1.CreateGraphics
        g.FillRectangle(Brushes.Black, 0, 0, scale_x, scale_y) ' Black
        p = New Pen(Color.Green) With {.DashStyle = Drawing2D.DashStyle.Dot} ' Green
        For i = 1 To 3
            Dim y As Integer = scale_y * i / 4
            g.DrawLine(p, 0, y, scale_x, y)
        Next

        If SerialPort1.IsOpen Then
            SerialPort1.DiscardInBuffer()  'COMノッキングバッファクリア
            SerialPort1.DiscardOutBuffer() 'ライトバッファにたまったモールス符号もクリア
        End If
        SyncLock bufferLock
            receiveBuffer.Clear()
        End SyncLock
        partialLine = ""
        SigCount = 0
        BlankCount = 0
        SpaceFlag = False
        RichTextBox1.Text = ""

        ' Re-enabled by the idle cut-off, a name edit or a Button2 click.
        Button3.Enabled = False
        ReadFlag = False
        Timer1.Enabled = True
        x0 = 20
        y0 = 0
        y_High(0) = scale_y / 4
        y_High(1) = scale_y / 2
        y_High(2) = 3 * scale_y / 4
        LessonFlag = True
        startflag = False

    End Sub

End Class
