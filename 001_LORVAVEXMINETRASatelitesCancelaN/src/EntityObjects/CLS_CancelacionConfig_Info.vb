' Holds the whole cancellation settings document and moves it between objects, XML text and a file
' under the application directory. The four properties hold one general block, one email block and
' two repeated lists, all created on construction, so a fresh instance serializes to a complete
' default document. Serialize and Deserialize convert through one shared XmlSerializer, and
' SaveToFile and LoadFromFile wrap them with file I/O. Each throwing form has Boolean overloads
' that catch the exception and hand it back ByRef. LoadOrSaveFromFile writes the current instance
' only when the file is missing, then always reads the file back.
Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Namespace EntityObjects
<Serializable()>
<XmlTypeAttribute(AnonymousType:=True)>
<XmlRootAttribute([Namespace]:="", IsNullable:=False)>
<GeneratedCodeAttribute("xsd", "4.0.30319.33440")>
<DebuggerStepThrough()>
Public Class CLS_CancelacionConfig_Info

#Region "Properties"

    Public Property GeneralConfig As New CancelacionConfigGeneralConfig
    ''' <summary>
    ''' XmlElement on a list makes each item a repeated DailyHours element directly under the root,
    ''' with no wrapping collection element; ProjectsConfig works the same way.
    ''' </summary>
    <XmlElementAttribute("DailyHours")>
    Public Property DailyHours As New List(Of CancelacionConfigDailyHours)
    Public Property EmailConfig As New CancelacionConfigEmailConfig
    <XmlElementAttribute("ProjectsConfig")>
    Public Property ProjectsConfig As New List(Of CancelacionConfigProjectsConfig)

#End Region


#Region "cXML"

    ''' <summary>
    ''' Created on the first Serializer read, then reused by every later Serialize and Deserialize
    ''' call.
    ''' </summary>
    Private Shared sSerializer As XmlSerializer

    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            If (sSerializer Is Nothing) Then
                sSerializer = New XmlSerializer(GetType(CLS_CancelacionConfig_Info))
            End If
            Return sSerializer
        End Get
    End Property


    ''' <summary>
    ''' Serializes into a MemoryStream whose bytes use the given encoding, which also appears in the
    ''' XML declaration, then rewinds and decodes those same bytes with that encoding into the
    ''' returned string.
    ''' </summary>
    Public Overridable Function Serialize(ByVal encoding As System.Text.Encoding) As String
        Dim xmlDocument As StreamReader = Nothing
        Dim stream As MemoryStream = Nothing
        Try
            stream = New MemoryStream
            Dim settings As New XmlWriterSettings()
            settings.Encoding = encoding
            Dim writer As XmlWriter = XmlWriter.Create(stream, settings)
            Serializer.Serialize(writer, Me)
            ' Rewinding is required: without it the reader starts at the end of the written data
            ' and returns an empty string.
            stream.Seek(0, SeekOrigin.Begin)
            xmlDocument = New StreamReader(stream, encoding)
            Return xmlDocument.ReadToEnd()
        Finally
            If (Not xmlDocument Is Nothing) Then
                xmlDocument.Dispose()
            End If
            If (Not stream Is Nothing) Then
                stream.Dispose()
            End If

        End Try
    End Function

    Public Overridable Function Serialize() As String
        Return Serialize(Encoding.UTF8)
    End Function

    ''' <summary>
    ''' Never throws for bad XML. On any failure obj stays Nothing, the exception is returned ByRef
    ''' and the result is False.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As CLS_CancelacionConfig_Info,
                                       ByRef exception As Exception) As Boolean
        exception = Nothing
        obj = Nothing
        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try

    End Function

    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As CLS_CancelacionConfig_Info) As Boolean
        ' Passing Nothing to the ByRef exception argument discards the caught exception, so the
        ' caller sees only the Boolean.
        Return Deserialize(xml, obj, Nothing)
    End Function


    Public Shared Function Deserialize(ByVal xml As String) As CLS_CancelacionConfig_Info
        Dim reader As StringReader = Nothing
        Try
            reader = New StringReader(xml)
            Return CType(Serializer.Deserialize(XmlReader.Create(reader)), CLS_CancelacionConfig_Info)
        Finally
            If (Not reader Is Nothing) Then
                reader.Dispose()
            End If
        End Try
    End Function

    ' ---
    ' --- SaveToFile
    ' ---

    Public Overridable Function SaveToFile(ByVal fileName As String, ByVal encoding As System.Text.Encoding,
                                           ByRef exception As Exception) As Boolean
        exception = Nothing
        Try
            SaveToFile(fileName, encoding)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function


    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef exception As Exception) As Boolean
        Return SaveToFile(fileName, Encoding.UTF8, exception)
    End Function

    Public Overridable Sub SaveToFile(ByVal fileName As String)
        SaveToFile(fileName, Encoding.UTF8)
    End Sub

    Public Overridable Sub SaveToFile(ByVal fileName As String, ByVal encoding As System.Text.Encoding)

        Dim writer As StreamWriter = Nothing
        Try
            ' Only the Settings subfolder is created. fileName is joined to the application
            ' directory, so a name such as Settings\x.xml lands there, while any other missing
            ' subfolder makes the StreamWriter throw.
            If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\Settings\") = False Then IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Settings\")

            Dim xmlString As String = Serialize(encoding)
            ' Passing False for append truncates any existing file, and WriteLine adds a trailing
            ' line break after the XML.
            writer = New StreamWriter(My.Application.Info.DirectoryPath & "\" & fileName, False, encoding)
            writer.WriteLine(xmlString)
            writer.Close()

        Finally
            If (Not writer Is Nothing) Then
                writer.Dispose()
            End If
        End Try
    End Sub

    ' ---
    ' --- LoadFromFile
    ' ---

    Public Shared Function LoadFromFile(ByVal fileName As String, ByVal encoding As System.Text.Encoding,
                                        ByRef obj As CLS_CancelacionConfig_Info, ByRef exception As Exception) As Boolean
        exception = Nothing
        obj = Nothing
        Try
            obj = LoadFromFile(fileName, encoding)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As CLS_CancelacionConfig_Info,
                                        ByRef exception As Exception) As Boolean
        Return LoadFromFile(fileName, Encoding.UTF8, obj, exception)
    End Function


    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As CLS_CancelacionConfig_Info) As Boolean
        Return LoadFromFile(fileName, obj, Nothing)
    End Function


    Public Shared Function LoadFromFile(ByVal fileName As String) As CLS_CancelacionConfig_Info
        Return LoadFromFile(fileName, Encoding.UTF8)
    End Function

    Public Function LoadOrSaveFromFile(ByVal fileName As String) As CLS_CancelacionConfig_Info
        ' Example: with no file present, a new instance writes its defaults (TimeAttemp 15,
        ' Attemps 3, empty lists) and the freshly read copy is returned, not Me. When the file
        ' already exists, Me is not used at all.
        If IO.File.Exists(My.Application.Info.DirectoryPath & "\" & fileName) = False Then
            Me.SaveToFile(fileName)
        End If
        Return LoadFromFile(fileName, Encoding.UTF8)
    End Function


    Public Shared Function LoadFromFile(ByVal fileName As String, ByVal encoding As System.Text.Encoding) As CLS_CancelacionConfig_Info
        Dim inputFile As FileStream = Nothing
        Dim sr As StreamReader = Nothing
        Try
            If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\Settings\") = False Then IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Settings\")

            ' FileMode.Open throws FileNotFoundException when the file is missing; the Boolean
            ' overloads turn that into False.
            inputFile = New FileStream(My.Application.Info.DirectoryPath & "\" & fileName, FileMode.Open, FileAccess.Read)
            sr = New StreamReader(inputFile, encoding)
            Dim xmlString As String = sr.ReadToEnd()
            sr.Close()
            inputFile.Close()

            Return Deserialize(xmlString)
        Finally
            If (Not inputFile Is Nothing) Then
                inputFile.Dispose()
            End If
            If (Not sr Is Nothing) Then
                sr.Dispose()
            End If
        End Try
    End Function

#End Region

End Class
End Namespace
