' Reads and writes records of the WebServiceConfig book, whose physical header table is looked up
' through CLS_MAESTRA before each query. GetEntityObject finds a record by numeric Id or by its
' Clave text and maps the first matching row into a CLS_WebServiceConfig_Info through
' LoadFromReader. Insert and Update pass the Clave, URL and XMLNS values built by GetFields to the
' shared book functions, and the update is keyed on the object's Id. Every method depends on the
' ConnectionString property, which is taken from the global configuration when that holds a value.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.Common
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports System.Linq

Namespace DataLayer
Public Class CLS_WebServiceConfig_DAL

#Region "Constantes"
    ''' <summary>
    ''' Logical book name passed to GetHeaderTableName and to the shared insert and update
    ''' functions.
    ''' </summary>
    Public Const BookName As String = "WebServiceConfig"
#End Region

#Region "Propiedades"
	Private _ConnectionString As String
	Public Property ConnectionString() As String
		Get
			Return _ConnectionString
		End Get
		Set(ByVal value As String)
			_ConnectionString = value
		End Set
	End Property
#End Region

#Region "Constructor"
	Public Sub New()
        ' If the global configuration is absent or has an empty connection string,
        ' ConnectionString remains Nothing until a caller assigns it.
        If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
			ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
		End If
	End Sub
#End Region

#Region "Select"


	''' <summary>
	''' Selecciona un registro por Id
	''' </summary>
    ''' <param name="Id">Id del Registro</param>
    ''' <returns>Objeto de datos</returns>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_WebServiceConfig_Info
        Dim WhereSQL As String
        Dim DT As DataTable
        Dim RowT As DataRow

        Try
            'obtener tabla de encabezado
            Dim ObjMaestra As CLS_MAESTRA
            Dim HeaderTable As String
            ' Each call builds its own CLS_MAESTRA with the same connection string. An empty or
            ' whitespace table name aborts the lookup with a missing-book error.
            ObjMaestra = New CLS_MAESTRA
            ObjMaestra.ConnectionString = ConnectionString
            HeaderTable = ObjMaestra.GetHeaderTableName(BookName)
            If String.IsNullOrWhiteSpace(HeaderTable) Then
                Throw New Exception(String.Format("El libro {0} no existe.", BookName))
            End If

            ' The Integer Id is written directly into the SQL, so Id 3 gives WHERE Id = 3.
            WhereSQL = String.Format("SELECT * FROM {0} WHERE Id = {1}",
                                    HeaderTable,
                                    Id)

            DT = SqlHelper.ExecuteDatatable(WhereSQL, ConnectionString)
            ' Only the first row counts. When nothing matches, the method returns Nothing, so
            ' callers must check for it.
            If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                RowT = DT.Rows(0)
                GetEntityObject = LoadFromReader(RowT)
            Else
                GetEntityObject = Nothing
            End If
        Catch ex As Exception
            ' The caller receives a new Exception that carries only the inner message text.
            Throw New Exception(String.Format("Error al cargar el objeto de datos. Error:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Selecciona un registro por Clave
    ''' </summary>
    ''' <param name="Clave">Clave del Registro</param>
    ''' <returns>Objeto de datos</returns>
    Public Function GetEntityObject(ByVal Clave As String) As CLS_WebServiceConfig_Info
        Dim WhereSQL As String
        Dim DT As DataTable
        Dim RowT As DataRow

        Try
            'obtener tabla de encabezado
            Dim ObjMaestra As CLS_MAESTRA
            Dim HeaderTable As String
            ObjMaestra = New CLS_MAESTRA
            ObjMaestra.ConnectionString = ConnectionString
            HeaderTable = ObjMaestra.GetHeaderTableName(BookName)
            If String.IsNullOrWhiteSpace(HeaderTable) Then
                Throw New Exception(String.Format("El libro {0} no existe.", BookName))
            End If

            ' The column name comes from the Clave enum member, and quotes in the key are doubled,
            ' so a Clave of o'k is searched as 'o''k'. A Nothing key is searched as an empty
            ' string.
            WhereSQL = String.Format("SELECT * FROM {0} WHERE {1} = '{2}'",
                                    HeaderTable,
                                    CLS_WebServiceConfig_Info.InfoEnum.Clave,
                                    If(Clave, String.Empty).Replace("'", "''"))

            DT = SqlHelper.ExecuteDatatable(WhereSQL, ConnectionString)
            If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                RowT = DT.Rows(0)
                GetEntityObject = LoadFromReader(RowT)
            Else
                GetEntityObject = Nothing
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("Error al cargar el objeto de datos. Error:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Genera el objeto de datos a partir del resultado de una consulta
    ''' </summary>
    ''' <param name="dr">Registro que se retorno de una consulta</param>
    ''' <returns>Objeto de datos</returns>
    Private Function LoadFromReader(ByVal dr As DataRow) As CLS_WebServiceConfig_Info
        Try
            Dim entityObject As CLS_WebServiceConfig_Info
            ' Columns holding DBNull are skipped, leaving the property at its default. Other
            ' values convert implicitly because Option Strict Off is in effect.
            If dr Is Nothing Then Return Nothing
            entityObject = New CLS_WebServiceConfig_Info
            With entityObject
                If Not IsDBNull(dr(CLS_WebServiceConfig_Info.InfoEnum.Id)) Then .Id = dr(CLS_WebServiceConfig_Info.InfoEnum.Id)
                If Not IsDBNull(dr(CLS_WebServiceConfig_Info.InfoEnum.Clave)) Then .Clave = dr(CLS_WebServiceConfig_Info.InfoEnum.Clave)
                If Not IsDBNull(dr(CLS_WebServiceConfig_Info.InfoEnum.URL)) Then .URL = dr(CLS_WebServiceConfig_Info.InfoEnum.URL)
                If Not IsDBNull(dr(CLS_WebServiceConfig_Info.InfoEnum.XMLNS)) Then .XMLNS = dr(CLS_WebServiceConfig_Info.InfoEnum.XMLNS)
            End With
            Return entityObject
        Catch ex As Exception
            Throw New Exception(String.Format("Error al cargar objeto de datos en LoadFromReader. Error:{0}", ex.Message))
        End Try
    End Function
#End Region

#Region "Insert"
    ''' <summary>
    ''' Inserta un registro agregando todos los libros hijos
    ''' </summary>
    ''' <param name="EntityObject">Objeto a insertar</param>
    ''' <returns>1 si se inserto</returns>
    Public Function Insert(ByVal EntityObject As CLS_WebServiceConfig_Info) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("El objeto de datos está vacio.")
            ' GetFields carries no Id, so the insert writes no Id from the object. The shared
            ' function's integer result is returned as is.
            Insert = Functions.InsertinBook(BookName, GetFields(EntityObject), Nothing, ConnectionString)
            Return Insert
        Catch ex As Exception
            Dim errorMessage = String.Format("Error al insertar en CancelaNet. Error:{0}", ex.Message)
            ' The message is logged to the console before the wrapped exception is thrown.
            System.Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
    End Function
#End Region

#Region "Update"
    ''' <summary>
    ''' Actualiza un registro agregando todos los libros hijos
    ''' </summary>
    ''' <param name="EntityObject">Objeto a actualizar</param>
    ''' <returns>1 si se actualizó</returns>
    Public Function Update(ByVal EntityObject As CLS_WebServiceConfig_Info) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("El objeto de datos está vacio.")
            ' The object's Id selects the row to change, so it must hold the Id of an existing
            ' record. Clave, URL and XMLNS are the only values sent.
            Update = Functions.UpdateinBook(BookName, GetFields(EntityObject), Nothing, EntityObject.Id, ConnectionString)
            Return Update
        Catch ex As Exception
            Dim errorMessage = String.Format("Error al actualizar en CancelaNet. Error:{0}", ex.Message)
            System.Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
	End Function
#End Region

#Region "Funciones de apoyo"
	''' <summary>
	''' Prepara el objeto de datos a pasar a un arreglo
	''' </summary>
	''' <param name="infoObject">Objeto de datos a insertar</param>
	Private Function GetFields(ByVal infoObject As CLS_WebServiceConfig_Info) As List(Of CLS_FieldValues)
		Try
			Dim Fields As List(Of CLS_FieldValues)
			Fields = New List(Of CLS_FieldValues)
			Dim fechamin As Date = #1/1/1753#
			With infoObject
				' Clave is the only field passed with FieldType.Unico, while URL and XMLNS are
				' passed without a field type.
				Fields.Add(New CLS_FieldValues(CLS_WebServiceConfig_Info.InfoEnum.Clave, .Clave, ModEnums.FieldType.Unico))
				Fields.Add(New CLS_FieldValues(CLS_WebServiceConfig_Info.InfoEnum.URL, .URL))
				Fields.Add(New CLS_FieldValues(CLS_WebServiceConfig_Info.InfoEnum.XMLNS, .XMLNS))
			End With
			Return Fields
		Catch ex As Exception
			Throw New Exception(String.Format("Error al obtener los campos del objeto de datos. Error:{0}", ex.Message))
		End Try
	End Function
#End Region

End Class
End Namespace
