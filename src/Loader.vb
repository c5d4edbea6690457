''' <summary>
''' Builds Map objects from the user's choice: a plain text grid, a serialized .sok file, or one of
''' the serialized levels embedded as resources; it also reads the saved score table. Relative names
''' are resolved under a Custom Sokoban levels folder in the user's Personal folder and given the
''' expected extension, and an empty name falls back to the embedded default level. Load returns
''' Nothing when the user exits, presses an unlisted key or a file fails to load, so callers must
''' test the result. Deserialization of .sok files goes through MapBinder, which limits the types
''' the stream may name.
''' </summary>
Module Loader
    Public Function Load() As Map
        Clear()

        Console.WriteLine("1. Load textfile" +
                          vbNewLine +
                          "2. Load .sok file" +
                          vbNewLine +
                          "3. Select a default level" +
                          vbNewLine +
                          "4. Exit")
        Dim keyInfo As ConsoleKeyInfo = Read()

        Select Case keyInfo.KeyChar
            Case "1"
                Return textFile(getPath())
            Case "2"
                Return sokFile(getPath())
            Case "3"
                Return includedFile()
            Case "4"
                Return Nothing
        End Select
        ' Any key outside 1 to 4 ends up here and also gives Nothing.
        Return Nothing

    End Function
    Private Function textFile(ByVal Path As String) As Map
        ' An empty path is not treated as an error: it loads the embedded default level instead.
        If badPath(Path) Then Return byteToMap(My.Resources._default)
        ' For example, the entry level1 becomes the Personal folder plus \Custom Sokoban
        ' levels\level1.txt, while a rooted path is kept as typed and only gets the extension.
        If System.IO.Path.IsPathRooted(Path) = False Then
            Dim userPath As String = Environment.GetFolderPath(
                Environment.SpecialFolder.Personal) +
                "\Custom Sokoban levels\" +
                Path
            Path = userPath
        End If
        ' The comparison is case-sensitive, so a name ending in .TXT gets a second extension.
        If Path.EndsWith(".txt") = False Then
            Path = Path + ".txt"
        End If

        Dim reader As System.IO.StreamReader = Nothing

        Console.WriteLine(Path)

        Try
            reader = New System.IO.StreamReader(Path)
            ' The length of the first line sets the width for every row, because the lines are
            ' joined with no separator and cut back into rows by width alone; the file is then
            ' reopened so that the first line is read again as part of the grid.
            Dim mapWidth As Integer = reader.ReadLine.Length
            reader.Close()
            reader = New System.IO.StreamReader(Path)
            Dim mapString As String = ""
            Do While reader.EndOfStream = False
                mapString += reader.ReadLine
            Loop
            ' The height is the joined length over the width: three lines of five characters give
            ' 15 / 5 = 3, a Double that is narrowed to the Integer parameter.
            Return New Map(mapString, mapWidth, mapString.Length / mapWidth)
        Catch ex As Exception
            Console.WriteLine("Failed to open file")
        Finally
            ' Finally runs before the Return inside Try completes, so the reader is closed on
            ' success as well as on failure.
            If Not IsNothing(reader) Then reader.Close()
        End Try
        Console.ReadKey()
        Return Nothing

    End Function
    Private Function sokFile(ByVal Path As String) As Map
        If badPath(Path) Then Return byteToMap(My.Resources._default)
        If System.IO.Path.IsPathRooted(Path) = False Then
            Dim userPath As String = Environment.GetFolderPath(
                Environment.SpecialFolder.Personal) +
                "\Custom Sokoban levels\" +
                Path
            Path = userPath
        End If
        If Path.EndsWith(".sok") = False Then
            Path = Path + ".sok"
        End If
        Dim userFile As System.IO.FileStream = Nothing
        Dim loadedMap As Map = Nothing

        Try
            userFile = New System.IO.FileStream(Path, IO.FileMode.Open)
            userFile.Position = 0
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' The binder is asked to resolve each type named in the stream; types it rejects raise
            ' SerializationException, which the handler below reports.
            formatter.Binder = New MapBinder
            ' Deserialize returns Object, and the implicit conversion to Map throws if the stream
            ' holds another type; the general handler below reports that case.
            loadedMap = formatter.Deserialize(userFile)
        Catch ex As ArgumentNullException
            Console.WriteLine("File does not exist")
            Console.ReadKey()
        Catch ex As System.Runtime.Serialization.SerializationException
            Console.WriteLine("Failed to serialize")
            Console.ReadKey()
        Catch ex As Exception
            Console.WriteLine("File does not exist")
            Console.ReadKey()
        Finally
            ' userFile is still Nothing when the FileStream constructor failed, so Close gets its
            ' own Try to absorb that error.
            Try
                userFile.Close()
            Catch ex As Exception

            End Try
        End Try

        ' The result is Nothing after any failure, since loadedMap is set only by a successful
        ' Deserialize.
        Return loadedMap
    End Function
    Private Function getPath() As String
        Console.WriteLine("Enter file path: " +
                          vbNewLine +
                          "- Enter a full path" +
                          vbNewLine +
                          "- Enter only the name for files saved by the map editor" +
                          vbNewLine +
                          "- Leave empty for a default map:")
        ' An empty line passes through to badPath in the loaders and selects the embedded default
        ' map.
        Return Console.ReadLine()
    End Function
    Private Function badPath(ByVal Path As String) As Boolean
        ' In Visual Basic, Nothing also compares equal to "", so end of input counts as empty; a
        ' name made of spaces is passed on as a file name.
        If Path = "" Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Function includedFile() As Map
        Clear()

        Console.WriteLine("1. Default level" +
                          vbNewLine +
                          "2. Warehouse" +
                          vbNewLine +
                          "3. Alignment" +
                          vbNewLine +
                          "4. Exit")
        Dim keyInfo As ConsoleKeyInfo = Read()

        Select Case keyInfo.KeyChar
            Case "1"
                ' Each resource is a byte array holding a serialized Map.
                Return byteToMap(My.Resources._default)
            Case "2"
                Return byteToMap(My.Resources.warehouse)
            Case "3"
                Return byteToMap(My.Resources.alignment)
            Case "4"
                Return Nothing
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Copies the bytes into a memory stream and rewinds it, because Write leaves the position at
    ''' the end and Deserialize reads from the current position.
    ''' </summary>
    Private Function byteToMap(ByVal array() As Byte)
        Dim ms As New System.IO.MemoryStream
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

        ms.Write(array, 0, array.Length)
        ms.Seek(0, System.IO.SeekOrigin.Begin)
        Return formatter.Deserialize(ms)
    End Function
    Public Function loadHighScore()
        ' A missing score file yields an empty Scores table instead of an error.
        If My.Computer.FileSystem.FileExists(Environment.GetFolderPath(
                Environment.SpecialFolder.Personal) +
                "\Custom Sokoban levels\userData.dat") = False Then
            Return New Scores
        End If
        Dim userFile As System.IO.FileStream = Nothing
        Try
            userFile = New System.IO.FileStream(Environment.GetFolderPath(
                Environment.SpecialFolder.Personal) +
                "\Custom Sokoban levels\" +
                "userData.dat",
                IO.FileMode.Open)
            userFile.Position = 0
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim loadedScores As Scores = formatter.Deserialize(userFile)
            userFile.Close()
            Return loadedScores

        Catch ex As Exception
            Console.WriteLine("Failed to load scores, using a new file.")
            wait(1.1)
            If Not IsNothing(userFile) Then userFile.Close()
            Return New Scores
        End Try

    End Function
    ''' <summary>
    ''' Lets a .sok file hold only this program's types and the ArrayList of a map's players.
    ''' </summary>
    Private Class MapBinder : Inherits System.Runtime.Serialization.SerializationBinder
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' The assembly name arrives as a full display name, so only the part before the first
            ' comma is compared with this program's own assembly name.
            If assemblyName.Split(","c)(0) = GetType(Map).Assembly.GetName().Name Then Return GetType(Map).Assembly.GetType(typeName)
            ' ArrayList is the only outside type accepted, and it is matched by full type name
            ' whatever assembly is named.
            If typeName = GetType(ArrayList).FullName Then Return GetType(ArrayList)
            Throw New System.Runtime.Serialization.SerializationException("Type not allowed in a level: " + typeName)
        End Function
    End Class
End Module
