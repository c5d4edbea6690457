Imports Xunit

Public Class MultiplayerTests
    <Fact>
    Public Sub JoinedPlayersMoveAndChatReachTheirFrames()
        currentMap = New Map(".$@", 3, 1)
        chatLog.Clear()
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim joining As New Net.Sockets.TcpClient
        joining.Connect(Net.IPAddress.Loopback, CType(listener.LocalEndpoint, Net.IPEndPoint).Port)
        Dim player As New Handler
        player.tcpSocket = listener.AcceptTcpClient()
        player.socket = player.tcpSocket.Client
        Dim inputThread As New Threading.Thread(AddressOf player.InputThread)
        inputThread.Start(player.socket)
        Dim outputThread As New Threading.Thread(AddressOf player.OutputThread)
        outputThread.Start(player.socket)
        Dim stream As Net.Sockets.NetworkStream = joining.GetStream()

        ' As the client does, the first send is the key nobody pressed.
        Send(stream, ChrW(0))
        Assert.Contains("X$@", ReadUntil(stream, "X$@"))
        Send(stream, "d")
        Assert.Contains("Map completed... restarting.", ReadUntil(stream, "Map completed... restarting."))
        Send(stream, "bob: hi")
        Assert.Contains("bob: hi", ReadUntil(stream, "bob: hi"))

        player.running = False
        player.socket.Shutdown(Net.Sockets.SocketShutdown.Both)
        Assert.True(inputThread.Join(5000))
        Assert.Empty(currentMap.playerList)
        joining.Close()
        listener.Stop()
    End Sub

    <Fact>
    Public Sub JoiningWithNoServerShowsTheError()
        Dim client As New Core_client
        Assert.Contains("SocketException", RunConsole(vbNewLine, AddressOf client.startPoint))
        Assert.False(client.running)
    End Sub

    Private Sub Send(ByVal stream As Net.Sockets.NetworkStream, ByVal message As String)
        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(message)
        stream.Write(bytes, 0, bytes.Length)
        ' Each send stays one block for the handler's Receive.
        Threading.Thread.Sleep(200)
    End Sub

    Private Function ReadUntil(ByVal stream As Net.Sockets.NetworkStream, ByVal expected As String) As String
        Dim seen As String = ""
        Dim buffer(999) As Byte
        Dim deadline As DateTime = Now.AddSeconds(10)
        Do Until seen.Contains(expected) OrElse Now > deadline
            seen &= Text.Encoding.ASCII.GetString(buffer, 0, stream.Read(buffer, 0, buffer.Length))
        Loop
        Return seen
    End Function
End Class
