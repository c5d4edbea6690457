' Saves data with BinaryFormatter under a "Custom Sokoban levels" folder in the user's Documents
' directory, and creates that folder first if it is absent. createSokFile asks for a name and
' writes a map to a .sok file, reporting success or an error code before waiting for a key.
' createUserDataFile writes the shared score table to userData.dat and runs at start-up once the
' user has been checked.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Public Module Creator

    Public Sub createSokFile(ByVal map As Map)

        If Not My.Computer.FileSystem.DirectoryExists(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Custom Sokoban levels") Then
            My.Computer.FileSystem.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Custom Sokoban levels")
        End If
        Clear()
        Console.WriteLine("Enter new filename:")
        Dim filename As String = Console.ReadLine()
        ' Example: typing level1 gives ...\Custom Sokoban levels\level1.sok. FileMode.Create
        ' replaces an existing file with that name.
        filename = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Custom Sokoban levels\" & filename & ".sok"
        Dim fs As FileStream = Nothing
        Dim f As New BinaryFormatter
        Try
            fs = New FileStream(filename, FileMode.Create)
            f.Serialize(fs, map)
            Console.WriteLine("Save successful!")
            fs.Flush()
        Catch ex As ArgumentNullException
            Console.WriteLine("Error-404: No map to save!")
        Catch e As Runtime.Serialization.SerializationException
            Console.WriteLine("Error-405: Failed to serialize!")
        Catch ex As Exception
            ' A name that is not a valid file name, or a folder that cannot be written.
            Console.WriteLine("Error-400: " + ex.Message)
        Finally
            ' The stream is closed on success and after any caught error.
            If Not IsNothing(fs) Then fs.Close()
        End Try
        Console.ReadKey()
    End Sub
    Public Sub createUserDataFile()
        If Not My.Computer.FileSystem.DirectoryExists(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Custom Sokoban levels") Then
            My.Computer.FileSystem.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Custom Sokoban levels")
        End If
        Dim filename As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Custom Sokoban levels\userData.dat"
        ' FileMode.Create truncates the file, so each call replaces the saved scores with the
        ' current table.
        Dim fs As New FileStream(filename, FileMode.Create)
        Dim f As New BinaryFormatter
        Try
            f.Serialize(fs, highScores)
            fs.Flush()
        Catch ex As ArgumentNullException
            Console.WriteLine("Error-404: No scores to save!")
        Catch e As Runtime.Serialization.SerializationException
            Console.WriteLine("Error-405: Failed to serialize!")
        Finally
            fs.Close()
        End Try
    End Sub
End Module
