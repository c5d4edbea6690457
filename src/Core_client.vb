''' <summary>
''' Runs the console client for the networked game. It connects to a server on TCP port 8585 and
''' starts a clientHandler thread that draws each frame the server sends, while the calling thread
''' reads keys and writes them to the same connection. Movement keys go out one character at a time,
''' and Enter toggles a chat mode whose text is sent as a single "name: text" message. Both loops
''' check this object's running flag and the handler's, so a stop on either side ends the session.
''' serverStartPoint is the host's variant: it always connects to localhost and, on Escape, opens
''' one last connection to wake the server's accept loop.
''' </summary>
Public Class Core_client : Inherits Gateway
    ''' <summary>
    ''' Receives server frames on its own thread. The socket field must be set before InputThread
    ''' starts, as both start methods do.
    ''' </summary>
    Class clientHandler
        Public textLog As String = ""
        Public running As Boolean = True
        Public Sub New()
            running = True
        End Sub
        Private howToPlay As String = "Use WASD to move, r to reload and ESC to exit."
        Private backBufferMap As String = ""
        Public socket As System.Net.Sockets.Socket
        ''' <summary>
        ''' Each receive takes up to 1000 bytes as one frame and trims the zero padding. The console
        ''' is redrawn only when the text differs from the last frame drawn, which is held in
        ''' backBufferMap. Any SocketException, including the one raised for a zero-byte receive,
        ''' prints "Host left..." and ends the loop. The key loop in the outer class then stops too,
        ''' because it also checks this running flag.
        ''' </summary>
        Public Sub InputThread(ByVal sock As System.Net.Sockets.Socket)
            running = True
            Console.WriteLine("Input ready...")
            Dim bytes() As Byte
            Dim data As String = ""
            While (running)
                Try
                    bytes = New Byte(999) {}
                    ' A receive of no bytes means that the host closed the connection.
                    If socket.Receive(bytes, bytes.Length, 0) = 0 Then
                        Throw New System.Net.Sockets.SocketException(System.Net.Sockets.SocketError.Disconnecting)
                    End If
                    data = System.Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length)
                    data = data.Trim(ChrW(0))
                    textLog = "Connected..." & vbNewLine & data
                    Console.SetCursorPosition(0, 0)
                    Console.WriteLine(vbNewLine)
                    If Not backBufferMap.Equals(textLog) Then
                        Console.Clear()
                        Console.WriteLine(textLog)
                        Console.WriteLine(howToPlay)
                        backBufferMap = textLog
                    End If
                Catch c As System.Net.Sockets.SocketException
                    Console.WriteLine("Host left...")
                    wait(1)
                    running = False
                End Try
            End While

        End Sub
    End Class
    ''' <summary>
    ''' Handle is Nothing until a connection succeeds, which is why the cleanup paths guard or catch
    ''' around it.
    ''' </summary>
    Dim Handle As clientHandler
    Public serverStream As System.IO.Stream
    ''' <summary>
    ''' Chatting is True while keys are collected into the chat buffer instead of being sent as
    ''' moves. It is not reset when a session starts.
    ''' </summary>
    Dim Chatting As Boolean = False
    Public running As Boolean = True
    Public Overrides Sub startPoint()
        Try
            Dim KeyPressed As ConsoleKeyInfo
            Dim chatBuffer As String = ""
            running = True
            Console.WriteLine("Enter IP or leave blank for local...")
            Dim LAddr = Console.ReadLine
            Dim tcpClient As System.Net.Sockets.TcpClient
            ' Nothing, an empty string or a single space all mean a local game. Anything else is
            ' passed to TcpClient as a host name or address.
            If (LAddr = Nothing) Or (LAddr = "") Or (LAddr = " ") Then
                'Connect to localhost
                tcpClient = New System.Net.Sockets.TcpClient("localhost", 8585)
            Else
                tcpClient = New System.Net.Sockets.TcpClient(LAddr, 8585)
            End If
            'Connect to server
            serverStream = tcpClient.GetStream()
            tcpClient.SendBufferSize = 256
            Handle = New clientHandler
            Handle.socket = tcpClient.Client
            Console.WriteLine("Input Lines:")
            Dim inputThread As System.Threading.Thread = New Threading.Thread(AddressOf Handle.InputThread)
            inputThread.Start(tcpClient.Client)
            ' A key read in one pass is sent at the top of the next pass, after the chat and
            ' Enter/Escape checks have run. So Enter, when it switches into chat mode, is not sent
            ' as a move. Example: pressing w leaves Chatting False, the loop returns at once, and
            ' "w" is written before ReadKey blocks again.
            While (running And Handle.running)
                If Not Chatting Then
                    Dim sendBytes = Text.Encoding.ASCII.GetBytes(KeyPressed.KeyChar)
                    serverStream.Write(sendBytes, 0, sendBytes.Length)
                    serverStream.Flush()
                End If
                KeyPressed = Console.ReadKey(True)
                If Chatting Then
                    ' In chat mode every key, Enter included, is appended to the buffer, and the
                    ' whole buffer is echoed on the console's bottom row.
                    chatBuffer = chatBuffer & KeyPressed.KeyChar
                    Console.SetCursorPosition(0, Console.WindowHeight - 1)
                    Console.WriteLine(chatBuffer)
                End If
                If KeyPressed.Key = ConsoleKey.Enter Then
                    If Chatting Then
                        'send
                        Dim bufferText As String = Username & ": " & chatBuffer
                        Dim sendBytes = Text.Encoding.ASCII.GetBytes(bufferText)
                        serverStream.Write(sendBytes, 0, sendBytes.Length)
                        serverStream.Flush()
                        Chatting = False
                        chatBuffer = ""
                    Else
                        Chatting = True
                    End If
                ElseIf KeyPressed.Key = ConsoleKey.Escape Then
                    ' Both flags are cleared so the receive thread stops too, though only after
                    ' its blocked Receive returns.
                    running = False
                    Handle.running = False
                End If
            End While
        Catch c As Exception
            ' Failures such as an unreachable host land here. Handle may still be Nothing then, so
            ' clearing its flag is wrapped in its own Try.
            Console.WriteLine("Exception: " & c.ToString())
            running = False
            Try
                Handle.running = False
            Catch g As Exception
            End Try
        End Try
        Try
            ' This runs after either exit path, so the receive thread is told to stop in both
            ' cases.
            Handle.running = False
        Catch f As Exception
        End Try
    End Sub

    Public Sub serverStartPoint()
        Dim KeyPressed As ConsoleKeyInfo
        Dim chatBuffer As String = ""
        Try
            running = True
            ' The host plays through its own server, so this always connects to the local
            ' listener.
            Dim tcpClient As New System.Net.Sockets.TcpClient("localhost", 8585)
            'Connect to server
            serverStream = tcpClient.GetStream()
            tcpClient.SendBufferSize = 512
            Handle = New clientHandler
            Handle.socket = tcpClient.Client
            Console.WriteLine("Input Lines:")
            Dim inputThread As System.Threading.Thread = New Threading.Thread(AddressOf Handle.InputThread)
            inputThread.Start(tcpClient.Client)
            While (running And Handle.running)
                If Not Chatting Then
                    Dim sendBytes = Text.Encoding.ASCII.GetBytes(KeyPressed.KeyChar)
                    serverStream.Write(sendBytes, 0, sendBytes.Length)
                    serverStream.Flush()
                End If
                KeyPressed = Console.ReadKey(True)
                If Chatting Then
                    chatBuffer = chatBuffer & KeyPressed.KeyChar
                    Console.SetCursorPosition(0, Console.WindowHeight - 1)
                    Console.WriteLine(chatBuffer)
                End If
                If KeyPressed.Key = ConsoleKey.Escape Then
                    running = False
                    Handle.running = False
                    ' This extra connection wakes the server's blocked AcceptTcpClient. The server
                    ' sees that this client's running flag is False, closes that connection and
                    ' begins shutting down.
                    tcpClient = New System.Net.Sockets.TcpClient("localhost", 8585)
                End If
                If KeyPressed.Key = ConsoleKey.Enter Then
                    If Chatting Then
                        'send
                        Dim bufferText As String = Username & ": " & chatBuffer
                        Dim sendBytes = Text.Encoding.ASCII.GetBytes(bufferText)
                        serverStream.Write(sendBytes, 0, sendBytes.Length)
                        serverStream.Flush()
                        Chatting = False
                        chatBuffer = ""
                    Else
                        Chatting = True
                    End If
                End If
            End While
        Catch c As Exception
            Console.WriteLine("Exception: " & c.ToString())
            running = False
            ' Handle is Nothing if the connection failed before the handler was created.
            If Not IsNothing(Handle) Then Handle.running = False
        End Try

        If Not IsNothing(Handle) Then Handle.running = False
    End Sub
End Class
