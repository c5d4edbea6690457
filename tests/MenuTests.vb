Imports Xunit

Public Class MenuTests
    <Fact>
    Public Sub FaqTypesItsFiveMessages()
        Dim shown As String = RunConsole("", AddressOf New Core_faq().startPoint)
        Assert.Contains("The only current known bug", shown)
        Assert.Contains("To remedy this", shown)
        Assert.Contains("This should also fix", shown)
        Assert.Contains("I thought scrolling text", shown)
        Assert.Contains("Programmed by", shown)
    End Sub

    <Fact>
    Public Sub ExitChosenInTheMenuEndsTheMenuLoop()
        Dim mainMenu As New Menu_Main
        ' Choose returns Nothing for 0, and for 7 an unstarted thread that clears the shared
        ' programRunning flag once run.
        Assert.Null(mainMenu.Choose(0))
        Dim exitThread As Threading.Thread = mainMenu.Choose(7)
        exitThread.Start()
        exitThread.Join()
        Assert.False(programRunning)
        ' The flag is set back so later tests see the program running.
        programRunning = True
    End Sub
End Class
