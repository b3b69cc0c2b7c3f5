<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Form1Tests
    <Fact>
    Public Sub StartListsThePortsAndOpensTheLastOne()
        Using s As New Session()
            Dim ports = s.Form.ComboBox1.Items
            Assert.Contains(Cable.Port, ports.Cast(Of String)())
            Assert.True(s.Form.SerialPort1.IsOpen)
            Assert.Equal(ports(ports.Count - 1), s.Form.SerialPort1.PortName)
            Assert.Empty(s.Messages)
        End Using
    End Sub
End Class
