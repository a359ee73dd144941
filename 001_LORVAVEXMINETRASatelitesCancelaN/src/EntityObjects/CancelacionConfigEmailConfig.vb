' Holds the mail server block of the cancellation settings document: server, port, SSL flag, login
' and password, each a plain property over a backing field.
Imports System.CodeDom.Compiler
Imports System.Xml.Serialization

Namespace EntityObjects
<Serializable()>
<XmlTypeAttribute(AnonymousType:=True)>
<DebuggerStepThrough()>
<GeneratedCodeAttribute("xsd", "4.0.30319.33440")>
Public Class CancelacionConfigEmailConfig
    Inherits Object

    ''' <summary>
    ''' Strings start as empty rather than Nothing, so XmlSerializer writes an empty element for
    ''' each one instead of leaving it out, and a fresh default file lists every setting.
    ''' </summary>
    Private serverField As String = String.Empty
    Private portField As Integer = 0
    Private enableSSLField As Boolean = False
    Private loginField As String = String.Empty
    Private passwordField As String = String.Empty

    Public Property Server() As String
        Get
            Return Me.serverField
        End Get
        Set
            Me.serverField = value
        End Set
    End Property

    ''' <summary>
    ''' DataType int maps Port to xs:int, and the default of 0 is written as is.
    ''' </summary>
    <XmlElementAttribute(DataType:="int")>
    Public Property Port() As Integer
        Get
            Return Me.portField
        End Get
        Set
            Me.portField = value
        End Set
    End Property
    Public Property EnableSSL() As Boolean
        Get
            Return Me.enableSSLField
        End Get
        Set
            Me.enableSSLField = value
        End Set
    End Property
    Public Property Login() As String
        Get
            Return Me.loginField
        End Get
        Set
            Me.loginField = value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return Me.passwordField
        End Get
        Set
            Me.passwordField = value
        End Set
    End Property
End Class
End Namespace
