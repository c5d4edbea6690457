''' <summary>
''' Menu pairs numbered text lines inherited from TextGraphics with a dictionary mapping choice
''' numbers to Gateway screens. Choose wraps the chosen screen's startPoint in a new thread that is
''' not yet started. Menu_Main registers its seven screens under keys 1 to 7.
''' </summary>
Public MustInherit Class Menu
    Inherits TextGraphics
    Protected Choices As Dictionary(Of Integer, Gateway)
    Public Sub New()
        Choices = New Dictionary(Of Integer, Gateway)
    End Sub
    Public Function Choose(ByVal key As Integer) As Threading.Thread
        Try
            ' A key with no entry throws KeyNotFoundException, which becomes Nothing, so callers
            ' must test the result.
            Return New Threading.Thread(AddressOf Choices(key).startPoint)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
Public Class Menu_Main
    Inherits Menu
    Public Sub New()
        Text.Add("1. Singleplayer game")
        Choices.Add(1, New Core_singleplayer)
        Text.Add("2. Host multiplayer server")
        Choices.Add(2, New Core_server)
        Text.Add("3. Join multiplayer server")
        Choices.Add(3, New Core_client)
        Text.Add("4. Launch map editor")
        Choices.Add(4, New Core_mapeditor)
        Text.Add("5. View highscores")
        Choices.Add(5, New Core_scores)
        Text.Add("6. FAQ")
        Choices.Add(6, New Core_faq)
        Text.Add("7. Exit")
        Choices.Add(7, New Core_exit)
    End Sub
End Class
