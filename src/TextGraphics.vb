''' <summary>
''' Holds lines of menu text that subclasses fill; Draw prints them one per line.
''' </summary>
Public MustInherit Class TextGraphics
    Protected Text As ArrayList
    Public Sub New()
        Text = New ArrayList
    End Sub
    Public Sub Draw()
        For Each item In Text
            Console.WriteLine(item)
        Next
    End Sub
End Class
