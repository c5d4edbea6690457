''' <summary>
''' Serves one connected player on the host. InputThread applies the player's keys to the shared
''' currentMap and files chat messages, while OutputThread keeps sending the rendered map and recent
''' chat. Both threads loop on the same running flag.
''' </summary>
Class Handler
    Public socket As System.Net.Sockets.Socket
    Public tcpSocket As System.Net.Sockets.TcpClient
    Public playerName As String
    Private playerInfo As New Player
    Public running As Boolean = True
    Public Sub InputThread(ByVal sock As System.Net.Sockets.Socket)
        playerInfo.X = currentMap.startX
        playerInfo.Y = currentMap.startY
        Console.WriteLine("Input ready...")
        Dim bytes() As Byte
        Dim data As String
        bytes = New Byte(225) {}
        ' The first message is read before the loop and is not matched as a command.
        socket.Receive(bytes, bytes.Length, 0)
        data = Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length)
        data = data.Trim(ChrW(0))
        While (running)
            bytes = New Byte(999) {}
            Try
                ' A failed receive clears running, but the pass still finishes. The buffer is then
                ' all zeros, trims to an empty string and matches no case.
                socket.Receive(bytes, bytes.Length, 0)
            Catch e As Net.Sockets.SocketException
                running = False
            End Try
            data = System.Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length)
            data = data.Trim(ChrW(0))
            Console.Title = data
            ' Only an exact single letter acts as a command. Any text containing ":" goes into the
            ' shared chat log.
            Select Case data
                Case "w"
                    currentMap.Move(playerInfo, 0, -1)
                    check()
                Case "d"
                    currentMap.Move(playerInfo, 1, 0)
                    check()
                Case "s"
                    currentMap.Move(playerInfo, 0, 1)
                    check()
                Case "a"
                    currentMap.Move(playerInfo, -1, 0)
                    check()
                Case "r"
                    currentMap.Reload()
            End Select
            If data.Contains(":") Then
                chatLog.Add(data)
            End If
        End While
        ' playerDisconnection restores the player's map cell and drops the player from the map's
        ' list.
        socket.Close()
        playerDisconnection(playerInfo)
        Console.WriteLine("Client disconnect...")
    End Sub

    Private Sub check()
        If currentMap.EvaluateObj Then
            currentMap.Reload()
            chatLog.Add("Map completed... restarting.")
        End If
    End Sub
    ''' <summary>
    ''' Sends a full frame, pausing wait(0.01) between sends, until a send throws or running is
    ''' cleared.
    ''' </summary>
    Public Sub OutputThread(ByVal sock As System.Net.Sockets.Socket)
        While (running)
            Try
                Dim data = Text.Encoding.ASCII.GetBytes(getMapArea() & getRecentChat())
                socket.Send(data)
                Array.Clear(data, 0, data.Length - 1)
            Catch e As Exception
                running = False
            End Try
            wait(0.01)
        End While
    End Sub
End Class
