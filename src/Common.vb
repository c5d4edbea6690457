''' <summary>
''' Holds the state the program's modules share: the current user name, the score table loaded at
''' start-up, and the flag whose clearing ends the main menu loop. It also provides console helpers.
''' Both wait overloads spin on the clock rather than sleeping, so they keep the processor busy
''' until they return. typewriteToConsole builds on the Double overload to print text one character
''' at a time.
''' </summary>
Module Common

    Public Username As String
    Public highScores As Scores
    Public programRunning As Boolean = True

    Public Sub Clear()
        Console.Clear()
    End Sub
    Public Function Read() As ConsoleKeyInfo
        Return Console.ReadKey(True)
    End Function
    ''' <summary>
    ''' This busy loop returns once the given number of seconds has passed. For example, wait(1)
    ''' returns after one second.
    ''' </summary>
    Public Sub wait(ByVal seconds As Integer)
        Dim startTime As DateTime = Now
        Dim currentTime As DateTime = Now
        Dim difference As TimeSpan
        Dim loopExecute As Boolean = True

        While loopExecute
            currentTime = Now
            difference = currentTime.Subtract(startTime)
            If difference.TotalSeconds >= seconds Then
                loopExecute = False
            End If
        End While

    End Sub
    Public Sub wait(ByVal seconds As Double)
        Dim startTime As DateTime = Now
        Dim currentTime As DateTime = Now
        Dim difference As TimeSpan
        Dim loopExecute As Boolean = True

        While loopExecute
            currentTime = Now
            difference = currentTime.Subtract(startTime)
            ' Example: wait(0.01) keeps looping until the elapsed seconds-and-milliseconds count
            ' passes 10, so it ends at the 11th millisecond.
            If (difference.Seconds * 1000 + difference.Milliseconds) > (seconds * 1000) Then
                loopExecute = False
            End If
        End While

    End Sub
    Public Sub typewriteToConsole(ByVal text As String)
        Clear()
        For Each c In text
            Console.Write(c)
            ' Each character waits about 10 ms, so a 100-character message takes roughly a second
            ' to appear.
            wait(0.01)
        Next
        ' The text stays on screen until any key is pressed. This ReadKey echoes the key, unlike
        ' Read.
        Console.ReadKey()
    End Sub
End Module
