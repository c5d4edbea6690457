''' <summary>
''' Keeps a serializable score table as two parallel ArrayLists in which a name and its score share
''' an index, and every add or remove changes both lists together. printMe and addScore find the
''' current user through Username, so checkUser must have registered that name first.
''' </summary>
<Serializable()> _
Public Class Scores
    Public Names As New ArrayList
    Public scores As New ArrayList
    Public Sub New()

    End Sub
    Public Sub checkUser(ByVal Username As String)
        If Names.Contains(Username) Then
            Exit Sub
        End If
        Names.Add(Username)
        ' A new user starts at zero; a name already present keeps its score.
        scores.Add(0)
    End Sub
    Public Sub printScores()
        Clear()
        For i As Integer = 0 To Names.Count - 1
            Console.WriteLine(CStr(i + 1) + ". " + Names(i))
            Console.WriteLine("Score: " & scores(i))
        Next
        Console.ReadKey()
    End Sub
    Public Sub removeUser(ByVal name As String)
        If Names.Contains(name) = False Then
            Console.WriteLine("User not found..")
            wait(1)
            Exit Sub
        Else
            Dim index As Integer = Names.IndexOf(name)
            ' Removing the same index from both lists keeps names and scores aligned.
            Names.RemoveAt(index)
            scores.RemoveAt(index)
            Console.WriteLine("User deleted..")
            wait(1)
        End If
    End Sub
    Public Sub removeUser()
        Clear()
        Console.WriteLine("Enter name of user to delete.")
        Dim name As String = Console.ReadLine()
        removeUser(name)
    End Sub
    Public Sub printMe()
        Clear()
        Console.WriteLine(Username)
        Console.WriteLine("Score: " & scores(Names.IndexOf(Username)))
        Console.ReadKey()
    End Sub
    Public Sub addScore(ByVal points As Integer)
        scores(Names.IndexOf(Username)) += points
    End Sub
End Class
