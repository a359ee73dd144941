Namespace EntityObjects
''' <summary>
''' Class CLS_WebServiceConfig_Info.
''' </summary>
Public Class CLS_WebServiceConfig_Info
#Region "Propiedades de la Clase"
    ''' <summary>
    ''' Leaves every field at its default: Id is 0, and Clave, URL and XMLNS are Nothing until set.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Property ID.
    ''' </summary>
    ''' <value>Mapea el campo del SQL NUM_DOC</value>
    Public Property Id() As Int32
        Get
            Return Me._Id
        End Get
        Set(ByVal value As Int32)
            Me._Id = value
        End Set
    End Property
    ''' <summary>
    ''' Fields ID.
    ''' </summary>
    Private _Id As Int32

    ''' <summary>
    ''' Property Clave.
    ''' </summary>
    ''' <value>Mapea el campo del SQL Clave</value>
    Public Property Clave() As String
        Get
            Return Me._Clave
        End Get
        Set(ByVal value As String)
            Me._Clave = value
        End Set
    End Property
    ''' <summary>
    ''' Fields Clave.
    ''' </summary>
    Private _Clave As String

    ''' <summary>
    ''' Property URL.
    ''' </summary>
    ''' <value>Mapea el campo del SQL URL</value>
    Public Property URL() As String
        Get
            Return Me._URL
        End Get
        Set(ByVal value As String)
            Me._URL = value
        End Set
    End Property
    ''' <summary>
    ''' Fields URL.
    ''' </summary>
    Private _URL As String

    ''' <summary>
    ''' Property XMLNS.
    ''' </summary>
    ''' <value>Mapea el campo del SQL XMLNS</value>
    Public Property XMLNS() As String
        Get
            Return Me._XMLNS
        End Get
        Set(ByVal value As String)
            Me._XMLNS = value
        End Set
    End Property
    ''' <summary>
    ''' Fields XMLNS.
    ''' </summary>
    Private _XMLNS As String

#End Region

#Region "Class Fields"
    ''' <summary>
    ''' Constants holding the SQL column name behind each property of the same name.
    ''' </summary>
    Public Class FieldName
        ''' <summary>
        ''' Id is stored under NUM_DOC, not a column called Id, so match this when reading or
        ''' writing rows.
        ''' </summary>
        Public Const Id As String = "NUM_DOC"
        ''' <summary>
        ''' Clave, URL and XMLNS use their property names as column names.
        ''' </summary>
        Public Const Clave As String = "Clave"
        Public Const URL As String = "URL"
        Public Const XMLNS As String = "XMLNS"
    End Class
    Public Class InfoEnum : Inherits FieldName : End Class
#End Region

End Class

End Namespace
