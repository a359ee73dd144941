' Reads and writes records of the ComprobantesACancelar book, whose physical header table name is
' looked up at run time through CLS_MAESTRA before every query. Lookups by Id or UUID load the
' first matching row into a CLS_ComprobantesACancelar_Info through LoadFromReader. GetVigentes and
' GetAcuses instead return raw DataTables filtered by cancellation flag or by the presence of an
' Acuse. Insert and Update turn an info object into a CLS_FieldValues list with GetFields and hand
' it to the shared book functions. The ConnectionString property is the only state shared by all
' methods.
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
Public Class CLS_ComprobantesACancelar_DAL

#Region "Constantes"
    ''' <summary>
    ''' Logical book name. Every method passes it to GetHeaderTableName or to the shared insert and
    ''' update functions instead of using a fixed table name.
    ''' </summary>
    Public Const BookName As String = "ComprobantesACancelar"
#End Region

#Region "Propiedades"
	Private _ConnectionString As String
	''' <summary>
	''' Every method builds a new CLS_MAESTRA with this value and also runs its own SQL against it.
	''' </summary>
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
        ' When the global configuration is missing or its connection string is empty, the property
        ' stays Nothing, and callers must assign it before any query.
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
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ComprobantesACancelar_Info
        Dim WhereSQL As String
        Dim DT As DataTable
        Dim RowT As DataRow

        Try
            'obtener tabla de encabezado
            Dim ObjMaestra As CLS_MAESTRA
            Dim HeaderTable As String
            ' A fresh CLS_MAESTRA resolves the book's table on each call. A blank or whitespace
            ' name means the book is not registered, and the error thrown for it is rewrapped by
            ' the Catch below.
            ObjMaestra = New CLS_MAESTRA
            ObjMaestra.ConnectionString = ConnectionString
            HeaderTable = ObjMaestra.GetHeaderTableName(BookName)
            If String.IsNullOrWhiteSpace(HeaderTable) Then
                Throw New Exception(String.Format("El libro {0} no existe.", BookName))
            End If

            ' Id is an Integer, so it is formatted straight into the SQL: Id 15 on table T gives
            ' SELECT * FROM T WHERE Id = 15.
            WhereSQL = String.Format("SELECT * FROM {0} WHERE Id = {1}",
                                    HeaderTable,
                                    Id)

            DT = SqlHelper.ExecuteDatatable(WhereSQL, ConnectionString)
            ' Only the first row is used. A Nothing table or an empty result yields Nothing rather
            ' than an error.
            If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                RowT = DT.Rows(0)
                GetEntityObject = LoadFromReader(RowT)
            Else
                GetEntityObject = Nothing
            End If
        Catch ex As Exception
            ' Any failure, including the missing-book error, reaches the caller as a plain
            ' Exception whose message embeds the inner message. The inner exception object itself
            ' is not attached.
            Throw New Exception(String.Format("Error al cargar el objeto de datos. Error:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Selecciona un registro por UUID
    ''' </summary>
    ''' <param name="UUID">UUID del Registro</param>
    ''' <returns>Objeto de datos</returns>
    Public Function GetEntityObject(ByVal UUID As String) As CLS_ComprobantesACancelar_Info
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

            ' The enum member name formats as the column name. Single quotes are doubled so the
            ' value stays inside the literal, so ab'c becomes 'ab''c'. A Nothing UUID is searched
            ' as an empty string.
            WhereSQL = String.Format("SELECT * FROM {0} WHERE {1} = '{2}'",
                                    HeaderTable,
                                    CLS_ComprobantesACancelar_Info.InfoEnum.UUID,
                                    If(UUID, String.Empty).Replace("'", "''"))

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
    ''' Selecciona un Id por el UUID
    ''' </summary>
    ''' <param name="UUID">UUID del Registro</param>
    ''' <returns>Objeto de datos</returns>
    Public Function GetId(ByVal UUID As String) As Integer
        Dim WhereSQL As String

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

            WhereSQL = String.Format("SELECT Id FROM {0} WHERE {1} = '{2}'",
                                    HeaderTable,
                                    CLS_ComprobantesACancelar_Info.InfoEnum.UUID,
                                    If(UUID, String.Empty).Replace("'", "''"))

            ' The scalar result is converted implicitly to Integer, which Option Strict Off
            ' permits.
            GetId = SqlHelper.ExecuteScalar(WhereSQL, ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error al obtener el id. Error:{0}", ex.Message))
        End Try
	End Function
	''' <summary>
	''' Selecciona los Comprobantes vigentes
	''' </summary>
	Public Function GetVigentes() As DataTable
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

			' Returns every column of the rows whose Cancelado flag is 0, as a DataTable rather
			' than as info objects.
			Dim SQL = $"
				SELECT
					* 
				FROM {HeaderTable}
				WHERE {CLS_ComprobantesACancelar_Info.InfoEnum.Cancelado} = 0
			"
			Return SqlHelper.ExecuteDatatable(SQL, ConnectionString)
		Catch ex As Exception
			Throw New Exception(String.Format("Error al obtener los comprobantes. Error:{0}", ex.Message))
		End Try
	End Function
	''' <summary>
	''' Selecciona los comprobantes por acuse de cancelacion
	''' </summary>
	Public Function GetAcuses() As DataTable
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

			' ISNULL maps NULL to an empty string, so only rows whose Acuse holds some text are
			' returned.
			Dim SQL = $"
				SELECT
					* 
				FROM {HeaderTable}
				WHERE ISNULL({CLS_ComprobantesACancelar_Info.InfoEnum.Acuse}, '') <> ''
			"
			Return SqlHelper.ExecuteDatatable(SQL, ConnectionString)
		Catch ex As Exception
			Throw New Exception(String.Format("Error al obtener los comprobantes. Error:{0}", ex.Message))
		End Try
	End Function
	''' <summary>
	''' Genera el objeto de datos a partir del resultado de una consulta
	''' </summary>
    ''' <param name="dr">Registro que se retorno de una consulta</param>
    ''' <returns>Objeto de datos</returns>
    Private Function LoadFromReader(ByVal dr As DataRow) As CLS_ComprobantesACancelar_Info
        ' Copies each column into the matching property. A DBNull column is skipped so the
        ' property keeps its default, and Option Strict Off lets the Object values convert
        ' implicitly to the property types.
        Try
            Dim objCONFIG As CancelacionConfigDailyHours
            Dim entityObject As CLS_ComprobantesACancelar_Info
            objCONFIG = New CancelacionConfigDailyHours()
            If dr Is Nothing Then Return Nothing
            entityObject = New CLS_ComprobantesACancelar_Info
            With entityObject
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.Id)) Then .Id = dr(CLS_ComprobantesACancelar_Info.InfoEnum.Id)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.FechaEmision)) Then .FechaEmision = dr(CLS_ComprobantesACancelar_Info.InfoEnum.FechaEmision)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.FechaTimbrado)) Then .FechaTimbrado = dr(CLS_ComprobantesACancelar_Info.InfoEnum.FechaTimbrado)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.Serie)) Then .Serie = dr(CLS_ComprobantesACancelar_Info.InfoEnum.Serie)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.Folio)) Then .Folio = dr(CLS_ComprobantesACancelar_Info.InfoEnum.Folio)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.RFCEmisor)) Then .RFCEmisor = dr(CLS_ComprobantesACancelar_Info.InfoEnum.RFCEmisor)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.RFCReceptor)) Then .RFCReceptor = dr(CLS_ComprobantesACancelar_Info.InfoEnum.RFCReceptor)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.UUID)) Then .UUID = dr(CLS_ComprobantesACancelar_Info.InfoEnum.UUID)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.Total)) Then .Total = dr(CLS_ComprobantesACancelar_Info.InfoEnum.Total)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.Cancelado)) Then .Cancelado = dr(CLS_ComprobantesACancelar_Info.InfoEnum.Cancelado)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.Estatus)) Then .Estatus = dr(CLS_ComprobantesACancelar_Info.InfoEnum.Estatus)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.EsCancelable)) Then .EsCancelable = dr(CLS_ComprobantesACancelar_Info.InfoEnum.EsCancelable)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.EstatusCancelacion)) Then .EstatusCancelacion = dr(CLS_ComprobantesACancelar_Info.InfoEnum.EstatusCancelacion)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.Acuse)) Then .Acuse = dr(CLS_ComprobantesACancelar_Info.InfoEnum.Acuse)
                If Not IsDBNull(dr(CLS_ComprobantesACancelar_Info.InfoEnum.Observaciones)) Then .Observaciones = dr(CLS_ComprobantesACancelar_Info.InfoEnum.Observaciones)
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
    Public Function Insert(ByVal EntityObject As CLS_ComprobantesACancelar_Info) As Integer
        Try
            ' Rejecting Nothing here gives a clear message instead of a failure inside the With
            ' block of GetFields.
            If EntityObject Is Nothing Then Throw New Exception("El objeto de datos está vacio.")
            ' GetFields supplies no Id, so the insert writes no Id from the object. The integer
            ' returned by the shared function is passed back unchanged.
            Insert = Functions.InsertinBook(BookName, GetFields(EntityObject), Nothing, ConnectionString)
            Return Insert
        Catch ex As Exception
            Dim errorMessage = String.Format("Error al insertar en CancelaNet. Error:{0}", ex.Message)
            ' The message is written to the console before being rethrown, so it is visible even
            ' if the caller discards the exception.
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
    Public Function Update(ByVal EntityObject As CLS_ComprobantesACancelar_Info) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("El objeto de datos está vacio.")
            ' EntityObject.Id selects the row, so the object must carry the Id of an existing
            ' record, as one loaded by GetEntityObject does. The Id itself is not among the fields
            ' sent.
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
	Private Function GetFields(ByVal infoObject As CLS_ComprobantesACancelar_Info) As List(Of CLS_FieldValues)
		Try
			Dim Fields As List(Of CLS_FieldValues)
			Fields = New List(Of CLS_FieldValues)
			' Dates before 1/1/1753, the lower bound of the SQL Server datetime type, are left
			' out. An unset Date is 1/1/0001, so an object with no FechaTimbrado yet omits that
			' column instead of sending an out-of-range value.
			Dim fechamin As Date = #1/1/1753#
			With infoObject
				If .FechaEmision >= fechamin Then Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.FechaEmision, .FechaEmision, ModEnums.FieldType.Fecha))
				If .FechaTimbrado >= fechamin Then Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.FechaTimbrado, .FechaTimbrado, ModEnums.FieldType.Fecha))
				' Every field from here on is added unconditionally, so Insert and Update pass
				' these values even when they are empty or unset.
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.Serie, .Serie))
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.Folio, .Folio))
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.RFCEmisor, .RFCEmisor))
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.RFCReceptor, .RFCReceptor))
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.UUID, .UUID, ModEnums.FieldType.Unico))
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.Total, .Total, ModEnums.FieldType.Decimales))
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.Cancelado, .Cancelado, ModEnums.FieldType.YesNo))
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.Estatus, .Estatus))
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.EsCancelable, .EsCancelable))
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.EstatusCancelacion, .EstatusCancelacion))
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.Acuse, .Acuse))
				Fields.Add(New CLS_FieldValues(CLS_ComprobantesACancelar_Info.InfoEnum.Observaciones, .Observaciones))
			End With
			Return Fields
		Catch ex As Exception
			Throw New Exception(String.Format("Error al obtener los campos del objeto de datos. Error:{0}", ex.Message))
		End Try
	End Function
#End Region

End Class
End Namespace
