''' <summary>
''' Runs a console map editor. A menu either builds a blank map of a size the user enters or loads
''' one through Load. An edit loop then renders the map, colours the start cell green and the cursor
''' red, and reads one key per pass. Keys move the cursor, stamp an entity at the cursor, save
''' through Creator.createSokFile, set the start cell, or stop. The Running flag is shared by the
''' menu loop and the edit loop, so the stop key ends both and returns from startPoint.
''' </summary>
Public Class Core_mapeditor
    Inherits Gateway
    Private Running As Boolean
    Private editMap As Map = Nothing
    Private currentX As Integer
    Private currentY As Integer

    Public Overrides Sub startPoint()
        Running = True
        ' startPoint can be entered again after an earlier session stopped, so the flag and the
        ' cursor are reset here; creating or loading a map does not reset the cursor.
        currentX = 0
        currentY = 0
        Do While Running
            Clear()
            Console.WriteLine("1. New" +
                          vbNewLine +
                          "2. Load" +
                          vbNewLine +
                          "3. Exit")
            Dim keyInfo As ConsoleKeyInfo = Read()

            Select Case keyInfo.KeyChar
                Case "1"
                    createNewMap()
                    editorLoop()
                Case "2"
                    editMap = Load()
                    If Not IsNothing(editMap) Then
                        editorLoop()
                    End If
                Case "3"
                    Running = False
            End Select

        Loop
    End Sub

    Private Sub createNewMap()
        Clear()
        Console.WriteLine("Enter map name")
        Dim name As String = Console.ReadLine()
        Console.WriteLine("Enter width")
        ' Val reads the leading number of the input and gives 0 when there is none; the Double is
        ' narrowed to the Integer parameter of the Map constructor, so 7.5 becomes 8.
        Dim width As Double = Val(Console.ReadLine())
        Console.WriteLine("Enter height")
        Dim height As Double = Val(Console.ReadLine())
        ' The four-argument constructor fills every cell with floor and marks the start cell with
        ' X.
        editMap = New Map(name, width, height, True)
    End Sub
    Private Sub editorLoop()
        Do While Running
            ' The overlays overwrite the rendered text by cursor position, so they must follow
            ' Render; the cursor is drawn after the start cell, so it shows when both share a
            ' cell.
            editMap.Render()
            editMap.overLay(ConsoleColor.Green,
                        editMap.startX,
                        editMap.startY)
            editMap.overLay(ConsoleColor.Red,
                        currentX,
                        currentY)
            Console.WriteLine("Hit '1' to save, '2' to discard and exit, or 'e' to set the start position")
            processInput()
        Loop
    End Sub
    Private Sub processInput()
        Dim filledHole As Hole
        Dim keyInfo As ConsoleKeyInfo = Read()
        Select Case keyInfo.KeyChar
            Case "w"
                If currentY - 1 >= 0 Then
                    currentY -= 1
                End If
            Case "a"
                If currentX - 1 >= 0 Then
                    currentX -= 1
                End If
            Case "s"
                ' mapHeight and mapWidth hold the last valid index (size minus one), so the cursor
                ' can reach the bottom row and right column but not beyond them.
                If currentY + 1 <= editMap.mapHeight Then
                    currentY += 1
                End If
            Case "d"
                If currentX + 1 <= editMap.mapWidth Then
                    currentX += 1
                End If
            Case "@"
                editMap.alterMapData(New Hole, currentX, currentY)
            Case "#"
                editMap.alterMapData(New Wall, currentX, currentY)
            Case "%"
                ' A filled hole is a Hole with isFilled set and the % symbol, the same entity
                ' Map.mapToObject builds for %, so the saved character reloads as an equal entity.
                filledHole = New Hole
                filledHole.isFilled = True
                filledHole.Symbol = "%"c
                editMap.alterMapData(filledHole, currentX, currentY)
            Case "."
                editMap.alterMapData(New Floor, currentX, currentY)
            Case "$"
                editMap.alterMapData(New Box, currentX, currentY)
            Case "1"
                Creator.createSokFile(editMap)
            Case "2"
                Running = False
            Case "e"
                ' The start cell is stored on the map itself, so it is saved with the map.
                editMap.startX = currentX
                editMap.startY = currentY
        End Select
    End Sub
End Class
