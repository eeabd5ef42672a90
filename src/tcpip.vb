''' <summary>
''' Never shown: owns the one TCP link from ABComTCPe to the PLC.
''' </summary>
Friend Class tcpip
    Inherits System.Windows.Forms.Form

    Private client As System.Net.Sockets.TcpClient

    Public Sub clientConnect(ByVal ip As String, ByVal port As Integer)
        clientClose()
        client = New System.Net.Sockets.TcpClient
        client.Connect(ip, port)
    End Sub

    Public Sub clientClose()
        If client IsNot Nothing Then
            client.Close()
        End If
    End Sub

    Public Sub clientSendData(ByVal buffer() As Byte, ByVal count As Integer)
        client.GetStream().Write(buffer, 0, count)
    End Sub

    ' Waits 5 s, as the serial port does.
    Public Function clientReadSyncModConnection(ByVal buffer() As Byte, ByRef count As Short) As String
        Return clientReadSyncMod(buffer, count, 5000)
    End Function

    ' Reads one reply into buffer. Returns "", or the error's text with count 0 when nothing came.
    Public Function clientReadSyncMod(ByVal buffer() As Byte, ByRef count As Short, ByVal timeoutMs As Integer) As String
        count = 0
        Try
            Dim stream As System.Net.Sockets.NetworkStream = client.GetStream()
            stream.ReadTimeout = timeoutMs
            count = stream.Read(buffer, 0, buffer.Length)
            If count = 0 Then
                Return "Connection closed"
            End If
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Class
