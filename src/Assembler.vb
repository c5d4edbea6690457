Module Assembler
    Dim Title As New SobokanTitle
    Dim menu As New Menu_Main

    Sub Main()
        ' High scores must be loaded here before initUser runs, because checkUser is called on
        ' them there.
        initConsole()
        initUser()
        MenuSelect() 'starts MenuSelect Method which kickstarts the programs loop
    End Sub
    Private Sub initUser()
        Title.Draw()
        Console.Write("Username: ")
        Username = Console.ReadLine()
        highScores.checkUser(Username)

        ' This runs after checkUser, so the user check is included when userData.dat is rewritten.
        Creator.createUserDataFile()
    End Sub
    Private Sub MenuSelect()
        Dim currentThread As Threading.Thread = Nothing

        While programRunning 'loops until player gives termination command. On the next loop the while will fail and the program close

            ' A new key is read only when no thread exists or the last one has finished and did not
            ' end the program. While a thread runs, this loop reads no keys.
            If IsNothing(currentThread) Then 'check if a thread is active and if the user has made his choice
                Clear()
                Title.Draw()
                menu.Draw()
                ' Val turns a non-digit key into 0. If Choose returns Nothing, the next pass
                ' redraws the menu and reads again.
                currentThread = menu.Choose(Val(Read.KeyChar))
                If Not IsNothing(currentThread) Then currentThread.Start()
            ElseIf Not currentThread.IsAlive AndAlso programRunning Then
                Clear()
                Title.Draw()
                menu.Draw()
                currentThread = menu.Choose(Val(Read.KeyChar))
                If Not IsNothing(currentThread) Then currentThread.Start()
            End If
        End While
    End Sub

    Private Sub initConsole()
        Console.Title = "Talrotec - Sobokan"
        Console.CursorVisible = False
        highScores = Loader.loadHighScore()
    End Sub
End Module
