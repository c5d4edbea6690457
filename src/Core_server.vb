Public Class Core_server : Inherits Gateway
    Public index As Integer = 1
    Public running As Boolean
    Private personalClient As Core_client
    Private handlerList As ArrayList
End Class
