Imports ABComTCPNete
Imports Xunit

' TCPconnect, WritePLC and TCPClose against the PLC stand-in on 127.0.0.1.
Public Class TcpTests
    Private ReadOnly Plc As New PlcStandIn.PlcStandIn(0)

    Private Function Connected() As ABComTCPe
        Dim ctl As ABComTCPe = ControlTests.Hosted()
        ctl.IPaddress = "127.0.0.1"
        ctl.TCPport = Plc.Port
        ctl.TCPconnect()
        Return ctl
    End Function

    <Fact>
    Public Sub WritesWordInSession()
        Dim ctl As ABComTCPe = Connected()
        Assert.Equal(-1S, ctl.WritePLC("N7:0", -2))
        ctl.TCPClose()
        Assert.Equal(&HFFFE, Plc.Table("N7:0"))
    End Sub

    <Fact>
    Public Sub WritesFloatBitAndArray()
        Dim ctl As ABComTCPe = Connected()
        Assert.Equal(-1S, ctl.WritePLC("F8:1", 2.5))
        Plc.Table("B3:0") = &H101
        ctl.WritePLC("B3:0/5", 1)
        Dim afterSet As Integer = Plc.Table("B3:0")
        ctl.WritePLC("B3:0/5", 0)
        Dim values() As Object = {0, 1, -2, 300}
        Assert.Equal(-1S, ctl.WritePLC("N7:10", values, 3))
        ctl.TCPClose()
        Assert.Equal(BitConverter.ToInt32(BitConverter.GetBytes(2.5!), 0), Plc.Table("F8:1"))
        Assert.Equal(&H121, afterSet)
        Assert.Equal(&H101, Plc.Table("B3:0"))
        Assert.Equal({1, &HFFFE, 300}, {Plc.Table("N7:10"), Plc.Table("N7:11"), Plc.Table("N7:12")})
    End Sub

    <Fact>
    Public Sub ErrorPaths()
        Dim ctl As ABComTCPe = ControlTests.Hosted()
        Assert.Equal(0S, ctl.WritePLC("N7:0", 1))
        Assert.False(Plc.Table.ContainsKey("N7:0"))

        ctl = Connected()
        Assert.Equal(0S, ctl.WritePLC("NoSuchTag", 1))
        Assert.True(Plc.Connected)
        ctl.TCPClose()
        Dim until As Date = Now.AddSeconds(5)
        Do While Plc.Connected And Now < until
            Threading.Thread.Sleep(10)
        Loop
        Assert.False(Plc.Connected)
    End Sub
End Class
