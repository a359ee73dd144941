Imports System.IO

''' <summary>
''' Reads a plain settings file of "Key=Value" lines named after the configuration
''' (e.g. Lorvavex.ini). Blank lines and lines starting with # or ; are skipped; keys are
''' case-insensitive and values are trimmed.
''' </summary>
Friend Module SettingsFile

    Friend Const Extension As String = ".ini"

    Friend Function ReadValues(name As String, folder As String) As Dictionary(Of String, String)
        Dim filePath As String = Path.Combine(If(folder, String.Empty), name & Extension)
        If Not File.Exists(filePath) Then
            Throw New FileNotFoundException(String.Format("No se encontró el archivo de configuración {0}", filePath), filePath)
        End If
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each rawLine As String In File.ReadAllLines(filePath)
            Dim line As String = rawLine.Trim()
            If line.Length = 0 OrElse line.StartsWith("#") OrElse line.StartsWith(";") Then Continue For
            Dim pos As Integer = line.IndexOf("="c)
            If pos <= 0 Then
                Throw New FormatException(String.Format("Línea inválida en {0}: {1}", filePath, rawLine))
            End If
            values(line.Substring(0, pos).Trim()) = line.Substring(pos + 1).Trim()
        Next
        Return values
    End Function

    Friend Function GetValue(values As Dictionary(Of String, String), key As String, Optional defaultValue As String = "") As String
        Dim value As String = Nothing
        If values.TryGetValue(key, value) AndAlso value.Length > 0 Then Return value
        Return defaultValue
    End Function

End Module
