''' <summary>
''' Runs a local single-player game. It loads a map and puts Player1 on the start cell, marked "X",
''' then renders, reads one key and checks the objective until the player quits or completes the
''' level. gameLoop returns only once Running is False, so each startPoint call loads one map.
''' </summary>
Public Class Core_singleplayer : Inherits Gateway
    Private Running As Boolean
    Private currentMap As Map
    Private Player1 As New Player
    Public Sub New()
    End Sub
    Public Overrides Sub startPoint()
        Running = True
        While Running
            currentMap = ZalneNor.Loader.Load
            If IsNothing(currentMap) Then
                'Nothing is returned. A problem has occured.
                Running = False
            Else
                'Files were properly imported. currentMap was returned, and is now a working map.
                Player1.X = currentMap.startX
                Player1.Y = currentMap.startY
                currentMap.entMap(currentMap.startY, currentMap.startX).Symbol = "X"
                gameLoop()
            End If
        End While
    End Sub
    Private Sub gameLoop()

        'Sub acts as input loop
        While Running
            currentMap.Render()
            Console.WriteLine("'1' to exit, 'r' reloads, use 'wasd' to move")
            processInput()
            If currentMap.EvaluateObj Then
                ZalneNor.Clear()
                Console.WriteLine("Level complete!")
                ' On completion the score is recorded and the user data file is written before the
                ' loop stops.
                highScores.addScore(1)
                ZalneNor.Creator.createUserDataFile()
                Console.ReadKey()
                Running = False
            End If
        End While
    End Sub
    Private Sub processInput()
        'Take user input
        Dim Key As ConsoleKeyInfo = ZalneNor.Read()
        ' Keys are matched by character, so only lower-case letters act. Offsets are (dx, dy) with
        ' y growing downward, so w moves by (0, -1).
        Select Case Key.KeyChar
            Case "w"
                'UP
                currentMap.Move(Player1, 0, -1)
            Case "d"
                'RIGHT
                currentMap.Move(Player1, 1, 0)
            Case "s"
                'DOWN
                currentMap.Move(Player1, 0, 1)
            Case "a"
                'LEFT
                currentMap.Move(Player1, -1, 0)
            Case "r"
                currentMap.Reload()
            Case "1"
                Running = False
        End Select
    End Sub

End Class
