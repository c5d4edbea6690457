Imports Xunit

Public Class ScoreTests
    ''' <summary>
    ''' The score file sits in the same LevelsFolder that the level loaders use.
    ''' </summary>
    Private ReadOnly userData As String = IO.Path.Combine(LevelsFolder, "userData.dat")

    <Fact>
    Public Sub LoginAddsTheUserOnceAndACompletedLevelIsSaved()
        ' With the file gone, loadHighScore starts from no saved users.
        IO.File.Delete(userData)
        highScores = Loader.loadHighScore()
        Username = "alice"
        highScores.checkUser(Username)
        ' A second checkUser for the same name adds nothing, so the saved list holds "alice" once,
        ' scored 0.
        highScores.checkUser(Username)
        Creator.createUserDataFile()
        Dim loaded As Scores = Loader.loadHighScore()
        Assert.Equal({"alice"}, loaded.Names.Cast(Of String)())
        Assert.Equal(0, loaded.scores(0))

        ' addScore adds to the score of the current Username.
        highScores.addScore(1)
        Creator.createUserDataFile()
        Assert.Equal(1, Loader.loadHighScore().scores(0))
    End Sub

    <Fact>
    Public Sub UnreadableUserDataGivesEmptyScores()
        IO.Directory.CreateDirectory(LevelsFolder)
        ' Text that does not read as scores makes loadHighScore print an error and return empty
        ' Scores.
        IO.File.WriteAllText(userData, "not scores")
        Dim loaded As Scores = Nothing
        Assert.Contains("Failed to load scores", RunConsole("", Sub() loaded = Loader.loadHighScore()))
        Assert.Empty(loaded.Names)
        ' An exclusive lock makes the file unreadable, and loading fails with the same message.
        Using locked As New IO.FileStream(userData, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
            Assert.Contains("Failed to load scores", RunConsole("", Sub() loaded = Loader.loadHighScore()))
        End Using
    End Sub

    <Fact>
    Public Sub HighScoresListShowOwnScoreAndRemoveByName()
        highScores = New Scores
        highScores.checkUser("alice")
        highScores.checkUser("bob")
        Username = "bob"
        highScores.addScore(2)
        ' printScores numbers its entries, so bob, added second, is "2.".
        Assert.Contains("2. bob" & Environment.NewLine & "Score: 2", RunConsole("", AddressOf highScores.printScores))
        Assert.Equal("bob" & Environment.NewLine & "Score: 2" & Environment.NewLine, RunConsole("", AddressOf highScores.printMe))

        ' removeUser reads the name from console input and leaves the lists unchanged when the
        ' name is unknown.
        Assert.Contains("User not found..", RunConsole("carol" & vbNewLine, AddressOf highScores.removeUser))
        Assert.Contains("User deleted..", RunConsole("alice" & vbNewLine, AddressOf highScores.removeUser))
        Assert.Equal({"bob"}, highScores.Names.Cast(Of String)())
        Assert.Equal({2}, highScores.scores.Cast(Of Integer)())
    End Sub
End Class
