Imports System.IO

Namespace BusinessLayer

    ''' <summary>File writes and moves used across the program.</summary>
    Public Class CLS_FileAccess

        ''' <summary>Writes the bytes to the file, creating its folder; an existing file is replaced.</summary>
        Public Shared Sub WriteFile(filePath As String, data As Byte())
            Dim folder = Path.GetDirectoryName(Path.GetFullPath(filePath))
            If Not String.IsNullOrEmpty(folder) AndAlso Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            File.WriteAllBytes(filePath, If(data, New Byte() {}))
        End Sub

        ''' <summary>
        ''' Moves the file into the folder (created when missing), keeping its name; a file of the
        ''' same name there is replaced. Returns the new path.
        ''' </summary>
        Public Shared Function MoveToDirectory(filePath As String, directoryPath As String) As String
            If Not File.Exists(filePath) Then Throw New FileNotFoundException("No se encontró el archivo.", filePath)
            If Not Directory.Exists(directoryPath) Then Directory.CreateDirectory(directoryPath)
            Dim target = Path.Combine(directoryPath, Path.GetFileName(filePath))
            If String.Equals(Path.GetFullPath(target), Path.GetFullPath(filePath), StringComparison.OrdinalIgnoreCase) Then Return target
            If File.Exists(target) Then File.Delete(target)
            File.Move(filePath, target)
            Return target
        End Function

        ''' <summary>The file's contents.</summary>
        Public Shared Function GetFileAsByteArray(filePath As String) As Byte()
            Return File.ReadAllBytes(filePath)
        End Function

    End Class

End Namespace
