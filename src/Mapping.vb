''' <summary>
''' Map holds a level twice: worldmap, a grid of characters that forms the saved layout, and entMap,
''' a grid of entity objects built from it that gameplay changes. Both grids are indexed (row,
''' column), and mapWidth and mapHeight store the last index, one less than the size. Move,
''' EvaluateObj and Reload lock on the map, so calls from several threads apply one change at a
''' time. Reload rebuilds entMap from worldmap and sends each registered player back to the start
''' cell. Core_scores is a console menu that loops over the shared highScores table until its exit
''' key is pressed.
''' </summary>
<Serializable()> _
Public Class Map
    Public mapWidth As Integer
    Public mapHeight As Integer
    Public worldmap(,) As Char
    Public entMap(,) As Entity
    Public Name As String
    Public startX As Integer = 0
    Public startY As Integer = 0
    ''' <summary>
    ''' This one Floor instance fills every cell a player leaves, so all such cells hold the same
    ''' object.
    ''' </summary>
    Public defaultEmptyBlock As Floor = New Floor
    ''' <summary>
    ''' Players are added on their first Move, and only listed players are repositioned by Reload.
    ''' </summary>
    Public playerList As New ArrayList
    Public Sub New(ByVal text As String, ByVal width As Integer, ByVal height As Integer) '.txt
        ' For a text 5 wide and 3 high, both bounds become upper indexes (2, 4), giving 3 rows of
        ' 5, and cell (i, l) takes character l + i * 5 of the joined text.
        mapHeight = height - 1
        mapWidth = width - 1
        Dim chars() As Char = text.ToCharArray()
        Name = "Unnamed text file"
        worldmap = New Char(mapHeight, mapWidth) {}
        For i As Integer = 0 To height - 1
            For l As Integer = 0 To width - 1
                worldmap(i, l) = chars(l + (i * width))
            Next
        Next
        generateEntityMap()
        ' Field initializers have already run, so the start cell is (0, 0) here and its entity is
        ' shown as X.
        entMap(startY, startX).Symbol = "X"c
    End Sub
    Public Sub New(ByVal text As String, ByVal width As Integer, ByVal height As Integer, ByVal newMap As Boolean)
        mapHeight = height - 1
        mapWidth = width - 1
        Name = text
        worldmap = New Char(mapHeight, mapWidth) {}
        For l As Integer = 0 To height - 1
            For i As Integer = 0 To width - 1
                worldmap(l, i) = "."c
            Next
        Next
        generateEntityMap()
        entMap(startY, startX).Symbol = "X"c
    End Sub
    Public Sub New(ByVal data(,) As Char, ByVal width As Integer, ByVal height As Integer)
        mapHeight = height - 1
        mapWidth = width - 1
        Name = "Unnamed text file"
        ' The array is kept as given rather than copied, so later alterMapData calls also change
        ' the caller's array.
        worldmap = data
        generateEntityMap()
    End Sub
    Private Sub generateEntityMap()
        ' The entity grid is sized from the stored bounds but filled over the character grid's own
        ' lengths.
        entMap = New Entity(mapHeight, mapWidth) {}

        For i As Integer = 0 To worldmap.GetLength(0) - 1
            For l As Integer = 0 To worldmap.GetLength(1) - 1
                entMap(i, l) = mapToObject(worldmap(i, l))
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns Nothing for any character not listed, including the X player mark, so such cells
    ''' hold no entity.
    ''' </summary>
    Public Function mapToObject(ByVal c As Char)
        Dim filledHole As Hole
        Select Case c
            Case "."c
                Return New Floor()
            Case "#"c
                Return New Wall()
            Case "@"c
                Return New Hole()
            Case "$"c
                Return New Box()
            Case "%"c
                filledHole = New Hole
                filledHole.isFilled = True
                filledHole.Symbol = "%"c
                Return filledHole
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Holes take precedence: a hole gets @ and the method stops; otherwise only empty entities are
    ''' reset to '.', and every other entity keeps its symbol.
    ''' </summary>
    Public Sub fixSymbol(ByVal c As Entity)
        If c.isHole = True Then
            c.Symbol = "@"c
            Exit Sub
        End If
        If c.isEmpty = True Then
            c.Symbol = "."c
        End If
    End Sub
    ''' <summary>
    ''' x and y are the step, such as (1, 0) for one cell right. The order of checks decides the
    ''' outcome: bounds, then an empty target, then a pushable box, then a hole. Any other target,
    ''' such as a wall, falls through every branch and leaves the map unchanged.
    ''' </summary>
    Public Sub Move(ByRef player As Player, ByVal x As Integer, ByVal y As Integer)
        SyncLock Me
            ' Registering here is how a player becomes known to Reload.
            If playerList.Contains(player) = False Then
                playerList.Add(player)
            End If
            Dim plusX As Integer = player.X + x
            Dim plusY As Integer = player.Y + y

            If (player.X + x < 0) Or _
            (player.X + x > mapWidth) Or _
            (player.Y + y < 0) Or _
            (player.Y + y > mapHeight) Then
                Console.WriteLine("Move denied...")
                Exit Sub
            End If

            If entMap(plusY, plusX).isEmpty = True Then 'player moves into an empty block
                movePlayer(player, x, y)
                Exit Sub
            End If
            ' A box moves only if the cell beyond it is in bounds and either empty or an unfilled
            ' hole; a player at (2,2) stepping x=1 into a box at (3,2) needs (4,2). The box object
            ' itself moves to an empty cell, while a box pushed into a hole vanishes and the hole
            ' becomes filled.
            If entMap(plusY, plusX).isMoveable = True Then 'player walks into a box
                If (plusY + y >= 0 And _
                    plusY + y <= mapHeight) And _
                (plusX + x >= 0 And _
                plusX + x <= mapWidth) Then
                    If entMap(plusY + y, plusX + x).isEmpty Then
                        entMap(plusY + y, plusX + x) = entMap(plusY, plusX)
                        movePlayer(player, x, y)
                        Exit Sub
                    End If
                    If entMap(plusY + y, plusX + x).isHole = True Then
                        If entMap(plusY + y, plusX + x).isFilled = False Then
                            entMap(plusY + y, plusX + x).isFilled = True
                            entMap(plusY + y, plusX + x).Symbol = "%"c
                            movePlayer(player, x, y)
                            Exit Sub
                        End If
                    End If
                End If
                ' A blocked push ends here with nothing changed.
                Exit Sub
            End If
            ' A filled hole acts like a box on a hole: pushing it out puts a new Box beyond (or
            ' fills the next hole), and the player stands on the emptied hole. An unfilled hole is
            ' simply entered.
            If entMap(plusY, plusX).isHole = True Then 'player walks into a hole
                If entMap(plusY, plusX).isFilled Then
                    If (plusY + y >= 0 And _
                    plusY + y <= mapHeight) And _
                    (plusX + x >= 0 And _
                    plusX + x <= mapWidth) Then
                        If entMap(plusY + y, plusX + x).isEmpty Then
                            entMap(plusY + y, plusX + x) = New Box
                            moveOntoHole(player, x, y)
                            Exit Sub
                        End If
                        If entMap(plusY + y, plusX + x).isHole = True Then
                            If entMap(plusY + y, plusX + x).isFilled = False Then
                                entMap(plusY + y, plusX + x).isFilled = True
                                entMap(plusY + y, plusX + x).Symbol = "%"c
                                moveOntoHole(player, x, y)
                                Exit Sub
                            End If
                        End If
                    End If
                    Exit Sub
                End If
                moveOntoHole(player, x, y)
                Exit Sub
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' The cell left behind keeps its entity if it is a hole, only redrawn as @; otherwise it
    ''' becomes the shared floor. The player object is then stored in the target cell, replacing its
    ''' entity.
    ''' </summary>
    Public Sub movePlayer(ByRef player As Player, ByVal x As Integer, ByVal y As Integer)
        If entMap(player.Y, player.X).isHole Then
            entMap(player.Y, player.X).Symbol = "@"c
        Else
            entMap(player.Y, player.X) = defaultEmptyBlock
        End If

        player.X += x
        player.Y += y

        entMap(player.Y, player.X) = player
    End Sub
    ''' <summary>
    ''' Unlike movePlayer, this keeps the hole entity in the target cell: only its symbol becomes X
    ''' and it is marked unfilled, which empties a filled hole whose box was just pushed on.
    ''' </summary>
    Public Sub moveOntoHole(ByRef player As Player, ByVal x As Integer, ByVal y As Integer)
        If entMap(player.Y, player.X).isHole Then
            entMap(player.Y, player.X).Symbol = "@"c
        Else
            entMap(player.Y, player.X) = defaultEmptyBlock
        End If

        player.X += x
        player.Y += y

        entMap(player.Y, player.X).Symbol = "X"c
        entMap(player.Y, player.X).isFilled = False
    End Sub
    ''' <summary>
    ''' Each cell is printed as a space plus its symbol, so column x starts at text column 2x+1 and
    ''' row y at line y+1 below the name line; overLay relies on this layout. A cell with no entity
    ''' throws and is printed as '.'.
    ''' </summary>
    Public Sub Render()
        Clear()
        Console.WriteLine("Map: " + Name)
        Dim output As String = ""
        For y As Integer = 0 To mapHeight
            For x As Integer = 0 To mapWidth
                If (x < 0) Or _
                (y < 0) Or _
                (x > mapWidth) Or _
                (y > mapHeight) Then
                    output += " |"
                Else
                    Try
                        output += " " + entMap(y, x).Symbol
                    Catch ex As Exception
                        output += " ."
                    End Try
                End If
            Next
            output += vbNewLine
        Next
        Console.WriteLine(output)
    End Sub
    Public Sub overLay(ByVal color As ConsoleColor, ByVal X As Integer, ByVal Y As Integer)
        Console.SetCursorPosition((X * 2) + 1, Y + 1)
        Console.ForegroundColor = color
        Console.Write(entMap(Y, X).Symbol)
        Console.ForegroundColor = ConsoleColor.White
        Console.SetCursorPosition(0, mapHeight + 2)
    End Sub
    ''' <summary>
    ''' True only when no hole in the grid is unfilled, so a map without holes counts as solved;
    ''' every cell must hold an entity, or reading it throws.
    ''' </summary>
    Public Function EvaluateObj() As Boolean
        SyncLock Me
            Dim result As Boolean = True
            For y As Integer = 0 To mapHeight

                For x As Integer = 0 To mapWidth

                    If entMap(y, x).isHole And Not entMap(y, x).isFilled Then
                        result = False
                    End If
                Next
            Next
            Return result
        End SyncLock
    End Function
    ''' <summary>
    ''' Entities are rebuilt from worldmap, so gameplay changes are discarded while edits made
    ''' through alterMapData are kept.
    ''' </summary>
    Public Sub Reload()
        SyncLock Me
            For i As Integer = 0 To worldmap.GetLength(0) - 1
                For l As Integer = 0 To worldmap.GetLength(1) - 1
                    entMap(i, l) = mapToObject(worldmap(i, l))
                Next
            Next
            For Each p As Player In playerList
                p.X = startX
                p.Y = startY
            Next
            entMap(startY, startX).Symbol = "X"c
        End SyncLock
    End Sub
    ''' <summary>
    ''' Writes both grids so a later Reload or save keeps the change; the stored character is the
    ''' entity's current symbol.
    ''' </summary>
    Public Sub alterMapData(ByVal ent As Entity, ByVal x As Integer, ByVal y As Integer)
        entMap(y, x) = ent
        worldmap(y, x) = ent.Symbol
    End Sub
End Class
Public Class Core_scores
    Inherits Gateway
    Private running As Boolean = True
    Public Overrides Sub startPoint()
        running = True
        Do While running
            Clear()
            Console.WriteLine("1. view highscores" +
                          vbNewLine +
                          "2. Remove highscore" +
                          vbNewLine +
                          "3. View personal highscore" +
                          vbNewLine +
                          "4. Exit")
            Dim keyInfo As ConsoleKeyInfo = Read()

            ' Each option hands off to a method of the shared Scores table, and any other key just
            ' redraws the menu.
            Select Case keyInfo.KeyChar
                Case "1"
                    highScores.printScores()
                Case "2"
                    highScores.removeUser()
                Case "3"
                    highScores.printMe()
                Case "4"
                    running = False
            End Select
        Loop
    End Sub
End Class
