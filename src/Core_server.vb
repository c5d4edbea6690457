Public Class Core_server : Inherits Gateway
    Public index As Integer = 1
    Public running As Boolean
    Private personalClient As Core_client
    Private handlerList As ArrayList
    ''' <summary>
    ''' Accepts players on port 8585 until the host's own client leaves; its last connection is
    ''' the signal to stop.
    ''' </summary>
    Public Overrides Sub startPoint()
        currentMap = Loader.Load
        If IsNothing(currentMap) Then Exit Sub
        currentMap.entMap(currentMap.startY, currentMap.startX).Symbol = "X"
        handlerList = New ArrayList
        Dim inputThreads As New ArrayList
        Dim listener As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Any, 8585)
        listener.Start()
        running = True
        personalClient = New Core_client
        Dim hostThread As New Threading.Thread(AddressOf personalClient.serverStartPoint)
        hostThread.Start()
        While running
            Dim client As System.Net.Sockets.TcpClient = listener.AcceptTcpClient()
            If Not personalClient.running Then
                running = False
                client.Close()
            Else
                Dim playerHandler As New Handler
                playerHandler.tcpSocket = client
                playerHandler.socket = client.Client
                playerHandler.playerName = "Player " & index
                index += 1
                handlerList.Add(playerHandler)
                Dim inputThread As New Threading.Thread(AddressOf playerHandler.InputThread)
                inputThread.Start(client.Client)
                inputThreads.Add(inputThread)
                Dim outputThread As New Threading.Thread(AddressOf playerHandler.OutputThread)
                outputThread.Start(client.Client)
            End If
        End While
        ' The host's client reads one more frame and ends before the handlers stop. Shutdown wakes
        ' each handler's blocked Receive with no data, and the handler's Close then ends the
        ' connection, so that joined players see "Host left...".
        wait(0.1)
        For Each playerHandler As Handler In handlerList
            playerHandler.running = False
            Try
                playerHandler.socket.Shutdown(System.Net.Sockets.SocketShutdown.Receive)
            Catch ex As Exception
            End Try
        Next
        For Each inputThread As Threading.Thread In inputThreads
            inputThread.Join()
        Next
        listener.Stop()
    End Sub
End Class
