''' <summary>
''' Base for menu actions; each subclass puts its action in startPoint.
''' </summary>
Public MustInherit Class Gateway
    Public MustOverride Sub startPoint()
End Class
