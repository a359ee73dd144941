Imports System.Reflection
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums

Namespace DataLayer

    ''' <summary>
    ''' Reads and writes the cancellation book (eFactCancelacion): one header per request, one detail
    ''' row per status query. Columns are named after the entity's properties.
    ''' </summary>
    Public Class CLS_FacturasCancelacion_DAL

        Public Const DefaultBookName As String = "eFactCancelacion"

        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString
        ''' <summary>
        ''' This property is read-only and set to DefaultBookName, so every instance works on
        ''' eFactCancelacion.
        ''' </summary>
        Public ReadOnly Property BookName As String = DefaultBookName

        Public ReadOnly Property HeaderTableName As String
            Get
                ' Both table names are looked up anew on every read, and either may be empty when
                ' the book has no such table.
                Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            End Get
        End Property

        Public ReadOnly Property DetailTableName As String
            Get
                Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetDetailTableName(BookName)
            End Get
        End Property

        Protected Function Header() As String
            Dim name As String = HeaderTableName
            ' Header throws on an unknown table, whereas an empty DetailTableName only makes
            ' GetDetails return no rows.
            If String.IsNullOrEmpty(name) Then Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>", BookName))
            Return "[" & name & "]"
        End Function

        ''' <summary>
        ''' One value per public property that holds data (not Id, not the details list). Enums go
        ''' as their number; dates before 1753 and empty nullable dates are left out.
        ''' </summary>
        Public Function GetFieldValues(EntityObject As Object) As List(Of CLS_FieldValues)
            Dim values As New List(Of CLS_FieldValues)
            For Each prop As PropertyInfo In EntityObject.GetType().GetProperties()
                ' Write-only properties, indexers and Id are skipped; the document number is
                ' passed to the book functions separately.
                If Not prop.CanRead OrElse prop.GetIndexParameters().Length > 0 OrElse prop.Name = "Id" Then Continue For
                ' A nullable property is handled as its underlying type.
                Dim type As Type = If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType)
                Dim value As Object = prop.GetValue(EntityObject, Nothing)
                If type.IsEnum Then
                    ' A Nothing held in a nullable enum is sent as 0, because CInt(Nothing) is 0.
                    values.Add(New CLS_FieldValues(prop.Name, CInt(value), FieldType.ftInt))
                ElseIf type Is GetType(Date) Then
                    ' 1753-01-01 is the lowest value SQL Server's datetime type accepts, so
                    ' Date.MinValue and null dates are not written.
                    If value IsNot Nothing AndAlso CDate(value) >= New Date(1753, 1, 1) Then values.Add(New CLS_FieldValues(prop.Name, value, FieldType.ftDate))
                ElseIf type Is GetType(String) OrElse type.IsPrimitive OrElse type Is GetType(Decimal) Then
                    ' Any other type, such as the Details list, produces no value.
                    values.Add(New CLS_FieldValues(prop.Name, value))
                End If
            Next
            Return values
        End Function

        ''' <summary>
        ''' Builds a T from a row by matching property names to columns, except that the Id property
        ''' is read from the key column: NUM_DOC for headers and idDet for details.
        ''' </summary>
        Private Shared Function Fill(Of T As New)(row As DataRow, key As String) As T
            Dim entity As New T
            For Each prop As PropertyInfo In GetType(T).GetProperties()
                Dim column As String = If(prop.Name = "Id", key, prop.Name)
                ' A missing or null column leaves the property at its default value.
                If prop.CanWrite AndAlso row.Table.Columns.Contains(column) AndAlso Not IsDBNull(row(column)) Then
                    Dim type As Type = If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType)
                    Dim value As Object = row(column)
                    If type.IsEnum Then
                        value = [Enum].ToObject(type, CInt(value))
                    ElseIf type.IsPrimitive OrElse type Is GetType(String) OrElse type Is GetType(Date) Then
                        ' Invariant culture keeps the conversion of text values independent of the
                        ' machine's regional settings.
                        value = Convert.ChangeType(value, type, Globalization.CultureInfo.InvariantCulture)
                    Else
                        ' Decimal, nested objects and lists are left at their default values.
                        Continue For
                    End If
                    prop.SetValue(entity, value, Nothing)
                End If
            Next
            Return entity
        End Function

        Public Function GetEntityObject(EntityRow As DataRow) As CLS_FacturasCancelacion_Info
            If EntityRow Is Nothing Then Return Nothing
            Return Fill(Of CLS_FacturasCancelacion_Info)(EntityRow, "NUM_DOC")
        End Function

        Public Function GetEntityObjectDetails(EntityRow As DataRow) As CLS_FacturasCancelacion_Info.DetailsInfo
            If EntityRow Is Nothing Then Return Nothing
            Return Fill(Of CLS_FacturasCancelacion_Info.DetailsInfo)(EntityRow, "idDet")
        End Function

        ''' <summary>The headers that pass the filter, each with its details.</summary>
        Protected Function Load(where As String, ParamArray args As Object()) As List(Of CLS_FacturasCancelacion_Info)
            Dim list As New List(Of CLS_FacturasCancelacion_Info)
            ' The filter is inserted as SQL text after NUM_DOC > 0, and args alternate parameter
            ' names and values, as in GetEntityObject(Id). Headers come back in NUM_DOC order.
            Dim headers As DataTable = Sql.Table(ConnectionString, String.Format("SELECT * FROM {0} WHERE NUM_DOC > 0 AND {1} ORDER BY NUM_DOC", Header(), where), args)
            If headers.Rows.Count = 0 Then Return list
            Dim ids As List(Of Integer) = headers.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("NUM_DOC"))).ToList()
            ' The details of all loaded headers are fetched in one query instead of one query per
            ' header.
            Dim details As DataTable = GetDetails(ids)
            For Each row As DataRow In headers.Rows
                Dim info As CLS_FacturasCancelacion_Info = GetEntityObject(row)
                ' This header's details are picked out of the shared table by its Id, which Fill
                ' took from NUM_DOC.
                Dim rows As DataRow() = details.Select(String.Format("NUM_DOC = {0}", info.Id))
                ' A header without detail rows keeps whatever Details value its constructor gives
                ' it.
                If rows.Length > 0 Then info.Details = rows.Select(Function(r) GetEntityObjectDetails(r)).ToList()
                list.Add(info)
            Next
            Return list
        End Function

        Public Function GetDetails(Ids As List(Of Integer)) As DataTable
            Dim detail As String = DetailTableName
            ' With no detail table or no ids, an empty table is returned without querying.
            If String.IsNullOrEmpty(detail) OrElse Ids Is Nothing OrElse Ids.Count = 0 Then Return New DataTable()
            Dim args As New List(Of Object)
            ' args starts empty and is handed to Sql.InList; whatever it holds afterwards is sent
            ' as the query's arguments.
            Dim inList As String = Sql.InList(Ids.Cast(Of Object), args)
            ' Within each request, the newest status query comes first.
            Return Sql.Table(ConnectionString, String.Format("SELECT * FROM [{0}] WHERE NUM_DOC IN {1} ORDER BY FechaConsulta_ DESC", detail, inList), args.ToArray())
        End Function

        Public Function GetEntityObject(Id As Integer) As CLS_FacturasCancelacion_Info
            ' Returns the first element of Load's list, or Nothing when no header has that
            ' NUM_DOC.
            Return Load("NUM_DOC = @Id", "@Id", Id).FirstOrDefault()
        End Function

        ''' <summary>The request of the UUID, or Nothing.</summary>
        Public Function GetCancelacionInfo(UUID As String) As CLS_FacturasCancelacion_Info
            ' Nothing is searched as an empty UUID. If several requests share the UUID, the one
            ' with the lowest NUM_DOC is returned, because Load orders by NUM_DOC.
            Return Load("UUID = @UUID", "@UUID", If(UUID, String.Empty)).FirstOrDefault()
        End Function

        ''' <summary>Inserts (Id 0) or updates the request with its details; returns its Id.</summary>
        Public Function Save(EntityObject As CLS_FacturasCancelacion_Info) As Integer
            Dim details As List(Of List(Of CLS_FieldValues)) = Nothing
            ' Details are sent only when there is at least one; otherwise Nothing is passed in
            ' their place.
            If EntityObject.Details IsNot Nothing AndAlso EntityObject.Details.Count > 0 Then
                details = EntityObject.Details.Select(Function(d) GetFieldValues(d)).ToList()
            End If
            If EntityObject.Id <= 0 Then
                ' The new Id is written back to the entity, so saving the same entity again
                ' updates the same request.
                EntityObject.Id = Functions.InsertinBook(BookName, GetFieldValues(EntityObject), details, ConnectionString)
            Else
                Functions.UpdateinBook(BookName, GetFieldValues(EntityObject), details, EntityObject.Id, ConnectionString)
            End If
            Return EntityObject.Id
        End Function

        Public Function GetList(where As String, ParamArray args As Object()) As List(Of CLS_FacturasCancelacion_Info)
            ' Works the same as Load, so the where text goes into the SQL exactly as given.
            Return Load(where, args)
        End Function

        Public Function GetTable(where As String, ParamArray args As Object()) As DataTable
            ' Returns header rows only, without details, with the newest FechaSolicitud first.
            Return Sql.Table(ConnectionString, String.Format("SELECT * FROM {0} WHERE NUM_DOC > 0 AND {1} ORDER BY FechaSolicitud DESC", Header(), where), args)
        End Function

    End Class

End Namespace
