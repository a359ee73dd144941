Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

Namespace BusinessLayer

    ''' <summary>XML helpers: object (de)serialization and attribute look-up.</summary>
    Public Class CLS_Xml

        ''' <summary>The object as XML (XmlSerializer, UTF-8 declaration).</summary>
        Public Shared Function SerializeObjectIntoXml(obj As Object) As String
            If obj Is Nothing Then Throw New ArgumentNullException(NameOf(obj))
            Dim serializer As New XmlSerializer(obj.GetType())
            Using stream As New MemoryStream()
                Using writer = XmlWriter.Create(stream, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False), .Indent = True})
                    serializer.Serialize(writer, obj)
                End Using
                Return Encoding.UTF8.GetString(stream.ToArray())
            End Using
        End Function

        ''' <summary>An object of the given type read back from XML made by SerializeObjectIntoXml.</summary>
        Public Shared Function DeserializeXmlIntoObject(xml As String, objectType As Type) As Object
            Dim serializer As New XmlSerializer(objectType)
            Using reader As New StringReader(xml)
                Return serializer.Deserialize(reader)
            End Using
        End Function

        ''' <summary>
        ''' The value of an attribute of the first element with that name (prefix included, e.g.
        ''' "cfdi:Comprobante"); an empty text when the element or attribute is missing.
        ''' </summary>
        Public Function GetAttributeFromNode(document As XmlDocument, nodeName As String, attributeName As String) As String
            Dim nodes = document.GetElementsByTagName(nodeName)
            If nodes.Count = 0 Then Return String.Empty
            Dim attribute = nodes(0).Attributes?(attributeName)
            Return If(attribute Is Nothing, String.Empty, attribute.Value)
        End Function

    End Class

End Namespace
