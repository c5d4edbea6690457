''' <summary>
''' Defines the kinds of map cell: a base class with a display symbol and behaviour flags, and
''' subclasses whose constructors set those flags. Walls and boxes are solid, and only boxes are
''' moveable. All classes except Player carry the Serializable attribute, so maps built from them
''' can be saved with BinaryFormatter.
''' </summary>
<Serializable()> _
Public MustInherit Class Entity
    Public Symbol As Char
    Public isSolid As Boolean = False
    Public isMoveable As Boolean = False
    Public isEmpty As Boolean = True
    Public isHole As Boolean = False
    Public isFilled As Boolean = False
End Class

Public Class Player
    Inherits Entity
    Public X As Integer
    Public Y As Integer
    ''' <summary>
    ''' Player keeps the base default isEmpty = True, because only isSolid is changed here.
    ''' </summary>
    Public Sub New()
        isSolid = True
        Symbol = "X"
    End Sub

End Class

<Serializable()> _
Public Class Floor
    Inherits Entity
    Public Sub New()
        isEmpty = True
        Symbol = "."
    End Sub
End Class

<Serializable()> _
Public Class Hole
    Inherits Entity
    Public Sub New()
        isEmpty = False
        isSolid = False
        isHole = True
        isFilled = False
        Symbol = "@"
    End Sub
End Class

<Serializable()> _
Public Class Wall
    Inherits Entity
    Public Sub New()
        isEmpty = False
        isSolid = True
        Symbol = "#"
    End Sub
End Class

<Serializable()> _
Public Class Box
    Inherits Entity
    Public Sub New()
        isEmpty = False
        isSolid = True
        isMoveable = True
        Symbol = "$"
    End Sub
End Class
