Imports System.Reflection

' The tests share the program's modules (highScores, currentMap, chatLog, the console), so they
' run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestHelpers
    Public ReadOnly LevelsFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Custom Sokoban levels")

    ''' <summary>
    ''' Calls one of Loader's private functions, as its menus do once a key has chosen it.
    ''' </summary>
    Public Function CallLoader(ByVal name As String, ByVal argument As Object) As Map
        Dim loaderModule As Type = GetType(Map).Assembly.GetType("ZalneNor.Loader")
        Return loaderModule.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {argument})
    End Function

    ''' <summary>
    ''' Moves a player from the map's start as the w a s d and r keys of a level do.
    ''' </summary>
    Public Function Play(ByVal level As Map, ByVal keys As String) As Player
        Dim walker As New Player With {.X = level.startX, .Y = level.startY}
        For Each key As Char In keys
            Select Case key
                Case "w"c : level.Move(walker, 0, -1)
                Case "a"c : level.Move(walker, -1, 0)
                Case "s"c : level.Move(walker, 0, 1)
                Case "d"c : level.Move(walker, 1, 0)
                Case "r"c : level.Reload()
            End Select
        Next
        Return walker
    End Function

    ''' <summary>
    ''' Runs an action with the given console input and returns what it wrote.
    ''' </summary>
    Public Function RunConsole(ByVal input As String, ByVal action As Action) As String
        Dim written As New IO.StringWriter
        Dim standardOut As IO.TextWriter = Console.Out
        Console.SetIn(New IO.StringReader(input))
        Console.SetOut(written)
        Try
            action()
        Finally
            Console.SetOut(standardOut)
        End Try
        Return written.ToString()
    End Function
End Module
