''' <summary>
''' Menu action that shows a series of messages. Each message is typed out character by character on
''' a cleared screen, and the next one appears only after a key is pressed.
''' </summary>
Public Class Core_faq
    Inherits Gateway
    Public Overrides Sub startPoint()
        typewriteToConsole("The only current known bug is the glitchy multiplayer, this is caused by several tradeoffs during the integration of the chat in the server/client.")
        typewriteToConsole("To remedy this, try using serialization to send the data as a whole packet and then unpack it in the client.")
        typewriteToConsole("This should also fix the multiple sends in one read bug, see Loader or Creator for the code.")
        typewriteToConsole("I thought scrolling text would look cool, I was obviously wrong ^^.")
        typewriteToConsole("Programmed by Sam Example (Talrotec)" & vbNewLine & "Last modification: 13/03/2012 21:24")
    End Sub
End Class
