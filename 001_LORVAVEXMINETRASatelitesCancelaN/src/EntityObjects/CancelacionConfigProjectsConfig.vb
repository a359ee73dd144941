' One entry of the ProjectsConfig list, pairing an RFC with a project number. If either element is
' absent on load, the field initializers leave RFC empty and ProjectId 0.
Imports System.CodeDom.Compiler
Imports System.Xml.Serialization

Namespace EntityObjects
<Serializable()>
<GeneratedCodeAttribute("xsd", "4.0.30319.33440")>
<XmlTypeAttribute(AnonymousType:=True)>
<DebuggerStepThrough()>
Public Class CancelacionConfigProjectsConfig
    Inherits Object

    Private rFCField As String = String.Empty
    Private projectIdField As Integer = 0

    Public Property RFC() As String
        Get
            Return Me.rFCField
        End Get
        Set
            Me.rFCField = value
        End Set
    End Property

    ''' <summary>
    ''' DataType int serializes ProjectId as xs:int.
    ''' </summary>
    <XmlElementAttribute(DataType:="int")>
    Public Property ProjectId() As Integer
        Get
            Return projectIdField
        End Get
        Set
            Me.projectIdField = value
        End Set
    End Property
End Class
End Namespace
