Imports System.Text

Namespace EntityObjects

    Partial Public Class CLS_CancelacionConfig_Info

        ''' <summary>
        ''' LoadOrSaveFromFile for a file in the given folder (005 CLS_Cancelacion_BAL passes its
        ''' CurrentDirectory): a missing file is first written from this instance, then the file is
        ''' read back as a new instance. An empty folder means the application folder.
        ''' </summary>
        Public Function LoadOrSaveFromFile(ByVal directoryPath As String, ByVal fileName As String) As CLS_CancelacionConfig_Info
            If String.IsNullOrEmpty(directoryPath) Then Return LoadOrSaveFromFile(fileName)
            Dim filePath As String = IO.Path.Combine(directoryPath, fileName)
            If Not IO.File.Exists(filePath) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(filePath))
                IO.File.WriteAllText(filePath, Serialize(Encoding.UTF8), Encoding.UTF8)
            End If
            Return Deserialize(IO.File.ReadAllText(filePath, Encoding.UTF8))
        End Function

    End Class

End Namespace
