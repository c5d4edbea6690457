''' <summary>
''' Holds the map and chat log shared by every Handler thread and builds the text frames sent to
''' clients.
''' </summary>
Module ServerInfo
    Public currentMap As Map
    Public chatLog As New ArrayList
    Public Function getMapArea() As String
        Dim result As String = ""
        Dim row As Integer
        Dim col As Integer
        ' Each row holds mapWidth + 1 symbols plus a two-character vbNewLine. So with mapWidth 9,
        ' a player at x 3, y 2 sits at offset 3 + 2 * 12 = 27.
        For row = 0 To currentMap.mapHeight
            For col = 0 To currentMap.mapWidth
                result = result & currentMap.entMap(row, col).Symbol
            Next
            result = result & vbNewLine
        Next
        ' Held against a player's move, which can add to the list while it is read.
        SyncLock currentMap
            For Each character In currentMap.playerList
                result = result.Remove((character.x + (character.y * (currentMap.mapWidth + 1 + vbNewLine.Length))), 1)
                result = result.Insert((character.x + (character.y * (currentMap.mapWidth + 1 + vbNewLine.Length))), "X")
            Next
        End SyncLock
        Return result
    End Function
    Public Sub playerDisconnection(ByVal p As Player)
        currentMap.fixSymbol(currentMap.entMap(p.Y, p.X))
        currentMap.playerList.Remove(p)
    End Sub
    Public Function getRecentChat() As String
        Dim buffer As String = "########CHAT########" & vbNewLine
        For Each c In chatLog
            buffer = buffer & c & vbNewLine
        Next
        ' The trim happens after the buffer is built and removes one entry per call, so the log
        ' shrinks back toward six.
        If chatLog.Count > 6 Then
            chatLog.RemoveAt(0)
        End If
        Return buffer
    End Function
End Module
