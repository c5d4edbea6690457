Imports Xunit

Public Class MultiplayerTests
    <Fact>
    Public Sub JoinedPlayersMoveAndChatReachTheirFrames()
        ' Handler works on the shared currentMap and chatLog, so both are reset before the player
        ' joins.
        currentMap = New Map(".$@", 3, 1)
        chatLog.Clear()
        ' Port 0 lets the system choose a free port, read back from LocalEndpoint.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim joining As New Net.Sockets.TcpClient
        joining.Connect(Net.IPAddress.Loopback, CType(listener.LocalEndpoint, Net.IPEndPoint).Port)
        ' The Handler gets the accepted server-side socket and runs its input and output loops on
        ' their own threads, as for a joined player.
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
        ' The first frame draws this player as X on the start cell, left of the box.
        Assert.Contains("X$@", ReadUntil(stream, "X$@"))
        Send(stream, "d")
        ' One right move pushes the box into the last cell, which completes the map and makes the
        ' server announce a restart.
        Assert.Contains("Map completed... restarting.", ReadUntil(stream, "Map completed... restarting."))
        ' A line that is not a move key comes back through the output thread.
        Send(stream, "bob: hi")
        Assert.Contains("bob: hi", ReadUntil(stream, "bob: hi"))

        ' Clearing running and shutting the socket lets InputThread end, and on leaving it must
        ' take its player off currentMap.playerList.
        player.running = False
        player.socket.Shutdown(Net.Sockets.SocketShutdown.Both)
        Assert.True(inputThread.Join(5000))
        Assert.Empty(currentMap.playerList)
        joining.Close()
        listener.Stop()
    End Sub

    <Fact>
    Public Sub PlayersMovingAtOnceKeepTheSharedMapWhole()
        ' Two players push one box at the same moment, many times over, and it must stay one box.
        ' One stands left of the box and pushes right, the other above it and pushes down.
        Dim level As Map = Nothing
        ' The two pushers and this thread meet twice a round: once after the new map is built, and
        ' once after both moves are done.
        Dim gate As New Threading.Barrier(3)
        ' Each array holds start X, start Y, step X, step Y: from (0, 1) pushing right and from
        ' (1, 0) pushing down, both at the box in the centre of the 3-by-3 map.
        For Each push As Integer() In {New Integer() {0, 1, 1, 0}, New Integer() {1, 0, 0, 1}}
            Dim pusher As New Threading.Thread(Sub()
                                                   For round As Integer = 1 To 10000
                                                       Dim walker As New Player With {.X = push(0), .Y = push(1)}
                                                       gate.SignalAndWait()
                                                       level.Move(walker, push(2), push(3))
                                                       gate.SignalAndWait()
                                                   Next
                                               End Sub)
            pusher.Start()
        Next
        Dim duplicated As Integer = 0
        For round As Integer = 1 To 10000
            ' level is shared with both lambdas and set before the first barrier, so each pusher
            ' moves on this round's map.
            level = New Map("....$....", 3, 3)
            gate.SignalAndWait()
            gate.SignalAndWait()
            ' After the second barrier both moves have finished, so more than one Box in entMap
            ' counts as a duplicate.
            If level.entMap.Cast(Of Entity)().Count(Function(e) TypeOf e Is Box) > 1 Then duplicated += 1
        Next
        Assert.Equal(0, duplicated)

        ' A player whose cell another player walked out of is still drawn in the frame.
        currentMap = New Map("......", 3, 2)
        Play(currentMap, "s")
        ' The first player stops at (0, 1); the second passes through that cell to (1, 1), so row
        ' 1 must show X twice.
        Play(currentMap, "sd")
        Assert.Equal("..." & vbNewLine & "XX." & vbNewLine, getMapArea())
    End Sub

    <Fact>
    Public Sub ClientsShowAMissingServerOrAHostThatLeft()
        Dim client As New Core_client
        ' Nothing listens, so startPoint prints a SocketException and leaves running False; the
        ' newline is the console input it reads.
        Assert.Contains("SocketException", RunConsole(vbNewLine, AddressOf client.startPoint))
        Assert.False(client.running)
        Dim hostsClient As New Core_client
        Assert.Contains("SocketException", RunConsole("", AddressOf hostsClient.serverStartPoint))

        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim joining As New Net.Sockets.TcpClient
        joining.Connect(Net.IPAddress.Loopback, CType(listener.LocalEndpoint, Net.IPEndPoint).Port)
        ' The server side is closed at once, so the client's reads meet a closed connection.
        listener.AcceptTcpClient().Close()
        listener.Stop()
        ' clientHandler gets only the socket; its InputThread must print "Host left..." and return
        ' within five seconds.
        Dim frames As New Core_client.clientHandler With {.socket = joining.Client}
        Dim reader As New Threading.Thread(AddressOf frames.InputThread)
        Dim ended As Boolean
        Dim shown As String = RunConsole("", Sub()
                                                 reader.Start(Nothing)
                                                 ended = reader.Join(5000)
                                             End Sub)
        ' running is cleared so the reader thread stops even if Join timed out.
        frames.running = False
        Assert.True(ended)
        Assert.Contains("Host left...", shown)
    End Sub

    Private Sub Send(ByVal stream As Net.Sockets.NetworkStream, ByVal message As String)
        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(message)
        stream.Write(bytes, 0, bytes.Length)
        ' Each send stays one block for the handler's Receive.
        Threading.Thread.Sleep(200)
    End Sub

    ''' <summary>
    ''' Each Read's bytes are appended as ASCII until the text appears or ten seconds pass; the
    ''' deadline is checked only between reads, so a Read that blocks can outlast it.
    ''' </summary>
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
