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

    ' Pumps the form's messages for two seconds, so the control's timers (500 ms) run.
    Private Shared Sub Pump()
        Dim until As Date = Now.AddSeconds(2)
        Do While Now < until
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    <Fact>
    Public Sub WritesWordInSessionAndReportsComplete()
        Dim ctl As ABComTCPe = Connected()
        Dim reports As New List(Of Object())
        AddHandler ctl.CommCompleteEx, Sub(data, func, quan, errorText, status) reports.Add({data(0), func, errorText, status})
        Assert.Equal(-1S, ctl.WritePLC("N7:0", -2))
        Pump()
        ctl.TCPClose()
        Assert.Equal(&HFFFE, Plc.Table("N7:0"))
        Assert.Equal(1, reports.Count)
        Assert.Equal(New Object() {65534, &HAA, "", -1S}, reports(0))
        Assert.False(ctl.DataCommBusy)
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
    Public Sub WriteBeforeConnectFailsAndReportsError()
        Dim ctl As ABComTCPe = ControlTests.Hosted()
        Dim statuses As New List(Of Short)
        AddHandler ctl.CommCompleteEx, Sub(data, func, quan, errorText, status) statuses.Add(status)
        ' The failed write must end at once, not wait for Timer1 to give it up.
        ctl.CommWaitTimeout = 60000
        Assert.Equal(0S, ctl.WritePLC("N7:0", 1))
        Assert.NotEmpty(ctl.ReadErrors())
        Pump()
        Assert.Equal({98S}, statuses)
        Assert.False(ctl.DataCommBusy)
    End Sub

    <Fact>
    Public Sub SendRecMessageEvents()
        Dim ctl As ABComTCPe = ControlTests.Hosted()
        Dim sent As New List(Of Byte())
        Dim received As New List(Of Byte())
        AddHandler ctl.CommSendBytes, Sub(frame, count) sent.Add(frame)
        AddHandler ctl.CommRecBytes, Sub(frame, count) received.Add(frame)
        ctl.TriggerSendRecMessageEvent = True
        ctl.IPaddress = "127.0.0.1"
        ctl.TCPport = Plc.Port
        ctl.TCPconnect()
        ctl.WritePLC("N7:0", 5)
        Assert.Equal(2, sent.Count)
        Assert.Equal(2, received.Count)
        Assert.Equal(&HAA, sent(1)(67))
        Assert.Equal(&H4F, received(1)(28))

        ctl.TriggerSendRecMessageEvent = False
        ctl.WritePLC("N7:0", 6)
        ctl.TCPClose()
        Assert.Equal(2, sent.Count)
        Assert.Equal(2, received.Count)
    End Sub

    <Fact>
    Public Sub UnknownTagAndClose()
        Dim ctl As ABComTCPe = Connected()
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
