Imports Xunit

Public Class LevelTests
    <Fact>
    Public Sub BuiltInLevelsOpenUnderTheirNamesAndCanBeSolved()
        ' The three built-in levels come as resource values that Loader's private byteToMap turns
        ' into maps; they are read by index alongside the matching names and key strings.
        Dim levels = {Global.ZalneNor.My.Resources._default, Global.ZalneNor.My.Resources.warehouse, Global.ZalneNor.My.Resources.alignment}
        Dim names = {"Default level", "Warehouse", "Alignment"}
        Dim solutions = {"sdddsaaasddd", "ssddaawwdddssdddsssdsaadwwwwaaassswddaawwdddsssdsa", "dssssasddwawwwdddwdsssswwaaawasss"}
        For i As Integer = 0 To 2
            ' CallLoader reaches byteToMap by reflection, so renaming that private function breaks
            ' this test only at run time.
            Dim level As Map = CallLoader("byteToMap", levels(i))
            Assert.Equal(names(i), level.Name)
            ' The player is drawn at the start only once a game marks it.
            Assert.DoesNotContain(level.entMap.Cast(Of Entity)(), Function(e) e.Symbol = "X"c)
            ' Each level must start unsolved, or the check after Play would prove nothing about
            ' the key string.
            Assert.False(level.EvaluateObj())
            Play(level, solutions(i))
            Assert.True(level.EvaluateObj(), names(i))
        Next
    End Sub

    <Fact>
    Public Sub TextLevelLoadsByNameOrFullPathAndFallsBack()
        IO.Directory.CreateDirectory(LevelsFolder)
        ' The asserts below expect this three-by-two text to give a two-by-one map with the player
        ' marked at entMap(0, 0), one right move from solved.
        IO.File.WriteAllLines(IO.Path.Combine(LevelsFolder, "row.txt"), {".$@", "###"})
        ' A bare name is found in LevelsFolder, where the file was just written; a full path is
        ' used as given.
        Dim byName As Map = CallLoader("textFile", "row")
        Assert.Equal(2, byName.mapWidth)
        Assert.Equal(1, byName.mapHeight)
        Assert.Equal("X"c, byName.entMap(0, 0).Symbol)
        Play(byName, "d")
        Assert.True(byName.EvaluateObj())

        Dim fullPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "zalnenor-full.txt")
        IO.File.WriteAllLines(fullPath, {"..", "$@"})
        ' entMap is indexed row first, so (1, 0) is the first cell of the second text line.
        Assert.Equal("$"c, CallLoader("textFile", fullPath).entMap(1, 0).Symbol)

        ' An empty name falls back to the default built-in level.
        Assert.Equal("Default level", CallLoader("textFile", "").Name)
        ' A missing file prints the error and returns Nothing instead of throwing.
        Assert.Contains("Failed to open file", RunConsole("", Sub() Assert.Null(CallLoader("textFile", "missing"))))
    End Sub

    <Fact>
    Public Sub EditedMapSavesAsSokAndLoadsByNameOrFullPath()
        Dim edited As New Map("Edited", 3, 2, True)
        ' A box with a hole to its right on the top row, so one right move from the start solves
        ' the saved level after it reloads.
        edited.alterMapData(New Box, 1, 0)
        edited.alterMapData(New Hole, 2, 0)
        edited.alterMapData(New Wall, 1, 1)
        ' createSokFile reads the file name from console input, which the newline-ended "edited"
        ' supplies.
        Assert.Contains("Save successful!", RunConsole("edited" & vbNewLine, Sub() Creator.createSokFile(edited)))

        Dim byName As Map = CallLoader("sokFile", "edited")
        Assert.Equal("Edited", byName.Name)
        Assert.Equal("#"c, byName.worldmap(1, 1))
        Play(byName, "d")
        Assert.True(byName.EvaluateObj())
        Assert.Equal("Edited", CallLoader("sokFile", IO.Path.Combine(LevelsFolder, "edited.sok")).Name)

        Assert.Equal("Default level", CallLoader("sokFile", "").Name)
        ' sokFile reports a missing file with different words from textFile.
        Assert.Contains("File does not exist", RunConsole("", Sub() Assert.Null(CallLoader("sokFile", "missing"))))

        ' A name that cannot be a file name is refused, and the editor stays open.
        Assert.Contains("Error-400", RunConsole("missing/edited" & vbNewLine, Sub() Creator.createSokFile(edited)))
        ' A level from elsewhere may hold no types other than a map's.
        edited.playerList.Add(New Version(1, 0))
        ' Saving still succeeds with the Version in playerList; loading that file is what fails,
        ' printing an error and returning Nothing.
        RunConsole("foreign" & vbNewLine, Sub() Creator.createSokFile(edited))
        Assert.Contains("Failed to serialize", RunConsole("", Sub() Assert.Null(CallLoader("sokFile", "foreign"))))
    End Sub

    <Fact>
    Public Sub PushedBoxFillsTheHoleAndReloadRestoresTheLevel()
        ' Two right moves push the box from column 2 into column 3, where it shows as "%".
        Dim level As New Map("..$@", 4, 1)
        Dim walker As Player = Play(level, "dd")
        Assert.Equal("%"c, level.entMap(0, 3).Symbol)
        Assert.True(level.EvaluateObj())
        ' Reload also puts the Player created by Play back at x 0, so it resets that same object
        ' as well as the box.
        level.Reload()
        Assert.Equal(0, walker.X)
        Assert.Equal("$"c, level.entMap(0, 2).Symbol)
        Assert.False(level.EvaluateObj())
    End Sub

    <Fact>
    Public Sub WallsBoxesAndTheEdgeStopAMove()
        ' Row 0 is ".$#" and row 1 ".$$"; d is stopped by the box against the wall, s moves down,
        ' d is stopped by the box against a box, and a is stopped by the edge, leaving the walker
        ' at (0, 1).
        Dim level As New Map(".$#" & ".$$", 3, 2)
        Dim walker As Player = Play(level, "dsda")
        Assert.Equal(0, walker.X)
        Assert.Equal(1, walker.Y)
        Assert.Equal("$"c, level.entMap(0, 1).Symbol)
        Assert.Equal("$"c, level.entMap(1, 1).Symbol)
    End Sub

    <Fact>
    Public Sub WalkingIntoAFilledHolePushesItsBoxOut()
        ' Walking right from column 0 into the filled hole pushes its box to column 2 and leaves
        ' the hole unfilled.
        Dim level As New Map(".%.@", 4, 1)
        Dim walker As Player = Play(level, "d")
        Assert.Equal(1, walker.X)
        Assert.Equal("$"c, level.entMap(0, 2).Symbol)
        Assert.False(level.entMap(0, 1).isFilled)
        ' Two more right moves push the box on to column 3, filling it, while column 1 now shows
        ' the emptied hole's symbol.
        Play(level, "dd")
        Assert.True(level.entMap(0, 3).isFilled)
        Assert.Equal("@"c, level.entMap(0, 1).Symbol)
    End Sub
End Class
