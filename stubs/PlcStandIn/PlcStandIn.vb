''' <summary>
''' Stand-in for the Allen-Bradley PLC, which can't be had here. Listens on 127.0.0.1, one client at
''' a time, and answers the frames of shared/pccc-frames.md: the session request, and the AA typed
''' and AB bit writes, which change its data table. Each change is printed on its own line.
''' </summary>
Public Class PlcStandIn
    ' Letters of each PCCC file type
    Private Shared ReadOnly FileTypes As New Dictionary(Of Integer, String) From {
        {&H8B, "O"}, {&H8C, "I"}, {&H84, "S"}, {&H85, "B"}, {&H86, "T"}, {&H87, "C"},
        {&H88, "R"}, {&H89, "N"}, {&H8A, "F"}, {&H8E, "A"}, {&H8F, "BCD"}, {&H8D, "ST"}}

    ' A 16-bit word for each element ("N7:0"); an F element holds its two words, the low word in the low half.
    Public ReadOnly Table As New Dictionary(Of String, Integer)
    Public ReadOnly Port As Integer
    Public Connected As Boolean
    Private ReadOnly Listener As System.Net.Sockets.TcpListener
    Private ReadOnly SessionHandle(3) As Byte

    Public Shared Sub Main(ByVal args() As String)
        Dim plc As New PlcStandIn(If(args.Length > 0, CInt(args(0)), 2222))
        Console.WriteLine("PLC stand-in listening on 127.0.0.1:" & plc.Port)
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
    End Sub

    ' Port 0 takes a free port.
    Public Sub New(ByVal port As Integer)
        Listener = New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, port)
        Listener.Start()
        Me.Port = CType(Listener.LocalEndpoint, System.Net.IPEndPoint).Port
        Dim server As New System.Threading.Thread(AddressOf Serve)
        server.IsBackground = True
        server.Start()
    End Sub

    Private Sub Serve()
        Dim frame(500) As Byte
        Dim reply() As Byte
        Do
            Using client As System.Net.Sockets.TcpClient = Listener.AcceptTcpClient()
                Dim stream As System.Net.Sockets.NetworkStream = client.GetStream()
                Connected = True
                Try
                    Do While stream.Read(frame, 0, frame.Length) > 0
                        reply = Answer(frame)
                        stream.Write(reply, 0, reply.Length)
                    Loop
                Catch ex As System.IO.IOException
                End Try
                Connected = False
            End Using
        Loop
    End Sub

    Private Function Answer(ByVal frame() As Byte) As Byte()
        Dim reply(27) As Byte
        reply(0) = 1
        If frame(1) = 1 Then
            ' Session request: reply with a new handle, not all zero
            reply(1) = 2
            Dim random As New Random
            random.NextBytes(SessionHandle)
            SessionHandle(0) = SessionHandle(0) Or 1
            Array.Copy(SessionHandle, 0, reply, 4, 4)
            Return reply
        End If
        ReDim Preserve reply(31)
        reply(1) = 7
        Array.Copy(SessionHandle, 0, reply, 4, 4)
        reply(12) = frame(12)
        reply(13) = frame(13)
        reply(28) = &H4F
        reply(29) = Apply(frame)
        reply(30) = frame(65)
        reply(31) = frame(66)
        Return reply
    End Function

    ' Carries out a write frame; returns its status byte.
    Private Function Apply(ByVal frame() As Byte) As Byte
        Dim pos As Integer = 69
        Dim fileNum, fileType, element, k As Integer
        Dim letters As String
        For k = 0 To 3
            If frame(4 + k) <> SessionHandle(k) Then
                Return &H10
            End If
        Next
        If frame(67) <> &HAA And frame(67) <> &HAB Then
            Return &H10
        End If
        fileNum = Field(frame, pos)
        fileType = Field(frame, pos)
        element = Field(frame, pos)
        Field(frame, pos)
        If Not FileTypes.ContainsKey(fileType) Then
            Return &H50
        End If
        letters = FileTypes(fileType) & fileNum & ":"
        SyncLock Table
            If frame(67) = &HAB Then
                ' Set mask, then reset mask
                Store(letters & element, (Word(letters & element) Or Word(frame, pos)) And Not Word(frame, pos + 2))
            ElseIf letters.StartsWith("F") Then
                For k = 0 To frame(68) \ 4 - 1
                    Store(letters & (element + k), Word(frame, pos + 4 * k) Or (Word(frame, pos + 4 * k + 2) << 16))
                Next
            Else
                For k = 0 To frame(68) \ 2 - 1
                    Store(letters & (element + k), Word(frame, pos + 2 * k))
                Next
            End If
        End SyncLock
        Return 0
    End Function

    ' One address field: a byte below 255, else &HFF then low byte, high byte.
    Private Shared Function Field(ByVal frame() As Byte, ByRef pos As Integer) As Integer
        If frame(pos) < 255 Then
            pos = pos + 1
            Return frame(pos - 1)
        End If
        pos = pos + 3
        Return frame(pos - 2) Or (CInt(frame(pos - 1)) << 8)
    End Function

    Private Shared Function Word(ByVal frame() As Byte, ByVal pos As Integer) As Integer
        Return frame(pos) Or (CInt(frame(pos + 1)) << 8)
    End Function

    Private Function Word(ByVal key As String) As Integer
        Dim value As Integer
        Table.TryGetValue(key, value)
        Return value
    End Function

    Private Sub Store(ByVal key As String, ByVal value As Integer)
        Table(key) = value
        If key.StartsWith("N") Then
            Console.WriteLine(key & " = " & If(value > 32767, value - 65536, value))
        ElseIf key.StartsWith("F") Then
            Console.WriteLine(key & " = " & BitConverter.ToSingle(BitConverter.GetBytes(value), 0).ToString(Globalization.CultureInfo.InvariantCulture))
        Else
            Console.WriteLine(key & " = " & value)
        End If
    End Sub
End Class
