' Stand-in for the Arduino (Morse key and buzzer) at the far end of a virtual serial cable.
' Usage: mono Arduino.exe PORT [UNIT_MS]. It prints every line the program sends ("a" tone on,
' "b" tone off, "c" the fanfare's tone) with the milliseconds since the one before, and keys
' what is typed: "." a dot (one unit), "-" a dash (three units), a space a pause between
' letters. At key-down it sends "S:<ms of silence before>", at key-up "M:<ms held>".
' The default unit of 60 ms decodes at the program's default speed of 50 (SigAve 120 ms).
Imports System.Threading

Module Arduino
    Sub Main(args As String())
        Dim unit As Integer = If(args.Length > 1, CInt(args(1)), 60)
        Dim port As New IO.Ports.SerialPort(New ComponentModel.Container()) With {.PortName = args(0)}
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Dim lastLine As Long = 0
        Dim pending As String = ""
        AddHandler port.DataReceived,
            Sub(sender, e)
                Dim buf(port.BytesToRead - 1) As Byte
                port.Read(buf, 0, buf.Length)
                pending &= Text.Encoding.ASCII.GetString(buf)
                Dim lf As Integer = pending.IndexOf(vbLf)
                Do While lf >= 0
                    Dim now As Long = clock.ElapsedMilliseconds
                    Console.WriteLine("{0,-4} +{1} ms", pending.Substring(0, lf).Trim(), now - lastLine)
                    lastLine = now
                    pending = pending.Substring(lf + 1)
                    lf = pending.IndexOf(vbLf)
                Loop
            End Sub
        port.Open()
        Console.WriteLine("Arduino stand-in on {0}, unit {1} ms. Type . - and spaces, then Enter, to key.", port.PortName, unit)

        ' Read as a plain stream, so that the terminal keeps its line editing, Ctrl+D and Ctrl+C.
        Dim input As New IO.StreamReader(Console.OpenStandardInput())
        Dim keyUp As Long = clock.ElapsedMilliseconds
        Dim ch As Integer = input.Read()
        Do While ch >= 0
            Select Case ChrW(ch)
                Case "."c, "-"c
                    Dim keyDown As Long = clock.ElapsedMilliseconds
                    port.WriteLine("S:" & Math.Max(1, keyDown - keyUp))
                    Thread.Sleep(If(ch = AscW("."c), unit, 3 * unit))
                    keyUp = clock.ElapsedMilliseconds
                    port.WriteLine("M:" & Math.Max(1, keyUp - keyDown))
                    Thread.Sleep(unit)
                Case " "c
                    ' With the unit after each element, ten units: the program reads a letter
                    ' after twice its SigAve of silence, counted in Timer1 ticks that run late.
                    Thread.Sleep(9 * unit)
            End Select
            ch = input.Read()
        Loop
        port.Close()
    End Sub
End Module
