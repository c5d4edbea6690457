Namespace My.Resources
    ''' <summary>
    ''' The byte arrays of Resources.resx: the built-in levels, each a Map saved by the map editor.
    ''' </summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If IsNothing(resourceMan) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ZalneNor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property _default() As Byte()
            Get
                Return CType(ResourceManager.GetObject("default"), Byte())
            End Get
        End Property

        Friend ReadOnly Property warehouse() As Byte()
            Get
                Return CType(ResourceManager.GetObject("warehouse"), Byte())
            End Get
        End Property

        Friend ReadOnly Property alignment() As Byte()
            Get
                Return CType(ResourceManager.GetObject("alignment"), Byte())
            End Get
        End Property
    End Module
End Namespace
