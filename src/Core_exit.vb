''' <summary>
''' Menu action that clears programRunning so the main menu loop ends.
''' </summary>
Public Class Core_exit
    Inherits Gateway
    Public Overrides Sub startPoint()
        programRunning = False
    End Sub
End Class
