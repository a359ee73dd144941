Imports System.Data.SqlClient
Imports NS_PROCN = LORVAVEX.PROCNASA
Imports NS_DBI5L = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports NS_BI5L = LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports NS_BI5 = LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects

Namespace DataLayer
''' <summary>
''' Reloads a catalog book. It empties the header table, bulk copies the new rows, then numbers them
''' and advances the block folio.
''' </summary>
Public Class CLS_CatalogoSAT_DAL

    Private dbMaestraDAL As NS_DBI5L.CLS_MAESTRA

    Private BookBAL As NS_BI5L.CLS_Book

    Public Property ConnectionString As String

    ''' <summary>
    ''' If CONFIG is Nothing or the connection string is empty, dbMaestraDAL and BookBAL stay
    ''' Nothing, and SaveCatalog then fails inside its Try.
    ''' </summary>
    Public Sub New()
        If NS_PROCN.GLOBAL.CONFIG IsNot Nothing Then
            If Not String.IsNullOrEmpty(NS_PROCN.GLOBAL.CONFIG.SystemConnectionString) Then
                Me.ConnectionString = NS_PROCN.GLOBAL.CONFIG.SystemConnectionString
                dbMaestraDAL = New NS_DBI5L.CLS_MAESTRA With {.ConnectionString = ConnectionString}
                BookBAL = New NS_BI5L.CLS_Book
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reemplaza la informacion
    ''' </summary>
    ''' <returns>Integer</returns>
    Public Function SaveCatalog(ByVal BookName As String, ByVal tb As DataTable) As Integer
        ' Without a caller's transaction the steps run in one of their own, so a failure after the
        ' truncation rolls it back and the catalog keeps its rows.
        Dim OwnConnections As PROCNASA.Clases.CLS_CHKConnections = Nothing
        Try
            If PROCNASA.DataAccess.SqlHelper.CHKConnections Is Nothing Then
                OwnConnections = New PROCNASA.Clases.CLS_CHKConnections()
                OwnConnections.StartConnectionsAndTransactions()
                PROCNASA.DataAccess.SqlHelper.CHKConnections = OwnConnections
            End If
            'Obtener el nombre de la tabla encabezado del libro
            Dim sTableName As String = dbMaestraDAL.GetHeaderTableName(BookName)
            'Inicializar al Select para obtener la estructura del objeto
            Dim lSQL As String = String.Format("select * from {0} where num_doc >= 0", sTableName)
            'Definir el Numero de Bloque
            Dim oBlock As String = BookBAL.GetBook(BookName).Id
            'Inicializar la fecha actual
            Dim FechaActual As String = Date.ParseExact(DateTime.Now.ToShortDateString, "dd/MM/yyyy", System.Globalization.DateTimeFormatInfo.InvariantInfo)
            '-------------------------------------------------------------------
            'Borrar todo el contenido del catalogo
            '-------------------------------------------------------------------
            TruncateBookTable(BookName)
            '-------------------------------------------------------------------
            'Carga las filas en la estructura de la tabla
            '-------------------------------------------------------------------
            Dim daCatalogo As SqlDataAdapter
            ' When CHKConnections supplies an ebook connection, every step is enlisted in its
            ' transaction, so all steps commit or roll back together with the caller's work.
            If PROCNASA.DataAccess.SqlHelper.CHKConnections Is Nothing OrElse PROCNASA.DataAccess.SqlHelper.CHKConnections.ConnectionEbook Is Nothing Then
                daCatalogo = New SqlDataAdapter(lSQL, NS_PROCN.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Dim sqlcmdCatalogo As New SqlCommand(lSQL, PROCNASA.DataAccess.SqlHelper.CHKConnections.ConnectionEbook, PROCNASA.DataAccess.SqlHelper.CHKConnections.TransactionEbook)
                daCatalogo = New SqlDataAdapter(sqlcmdCatalogo)
            End If
            'El codigo para Insertar, Actualizar y Borrar lo realiza una maquina
            Using sqlcbComands As New SqlCommandBuilder(daCatalogo)
                sqlcbComands.QuotePrefix = "["
                sqlcbComands.QuoteSuffix = "]"
                With daCatalogo
                    .InsertCommand = sqlcbComands.GetInsertCommand(True).Clone
                    .DeleteCommand = sqlcbComands.GetDeleteCommand(True).Clone
                    .UpdateCommand = sqlcbComands.GetUpdateCommand(True).Clone
                End With
                'Extraer la estructura y carga de la tabla del libro
                Dim dtCatalogo As New DataTable("Search")
                daCatalogo.Fill(dtCatalogo)
                For Each rwItem As DataRow In tb.Rows
                    ' Rows with a blank Clave are skipped. Tables without a Clave column keep
                    ' every row.
                    If Not HasEmptyClave(rwItem) Then
                        Dim rwSearch As DataRow = dtCatalogo.NewRow                       'Añade el rengló para hacer la inserción
                        rwSearch("CVE_BLOQ") = oBlock                                     'Carga el libro al que pertenece
                        ' 0 is a placeholder. UpdateBulk later replaces NUM_DOC with CVE_ENC.
                        rwSearch("NUM_DOC") = 0                                           'Carga el número de documento
                        rwSearch("FHA_ALTA") = FechaActual                                'Carga la fecha actual
                        rwSearch("USUARIO") = "LORVAVEX"                                      'Carga el usuario que hace la alta
                        ' Every source column must exist in the book table, or the assignment
                        ' throws. Source columns with the same names overwrite the four values set
                        ' above.
                        For Each rcCol As DataColumn In rwItem.Table.Columns
                            rwSearch(rcCol.ColumnName) = rwItem(rcCol.ColumnName)
                        Next
                        dtCatalogo.Rows.Add(rwSearch)
                    End If
                Next
                ' SqlBulkCopy without column mappings matches columns by position. dtCatalogo
                ' takes its column order from the table's own select, so the positions line up.
                InsertBulk(BookName, dtCatalogo)
                UpdateBulk(BookName)
            End Using
            If OwnConnections IsNot Nothing Then OwnConnections.CloseWithCommit()
            'Retornar Exito
            Return 1
        Catch ex As Exception
            If OwnConnections IsNot Nothing Then OwnConnections.CloseWithRollBack()
            Dim msg As String = String.Format("Save {0}: {1}", BookName, ex.Message)
            Throw New Exception(String.Format("SaveCatalog: {0}", msg))
        End Try
    End Function
    ''' <summary>
    ''' Determina si la Clave se encuentra vacia
    ''' </summary>
    ''' <param name="rw">DataRow</param>
    ''' <returns>Boolean</returns>
    Private Function HasEmptyClave(ByVal rw As DataRow) As Boolean
        If rw.Table.Columns.Contains("Clave") Then
            If IsDBNull(rw("Clave")) OrElse String.IsNullOrEmpty(rw("Clave")) Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Elimina todas las filas de la tabola encabezado de un libro
    ''' </summary>
    ''' <param name="BookName">Libro referenciado</param>
    ''' <remarks>Ninguno</remarks>
    Private Sub TruncateBookTable(ByVal BookName As String)
        Try
            'Obtener el nombre de la tabla encabezado del libro
            Dim sTableName As String = dbMaestraDAL.GetHeaderTableName(BookName)
            'Definir el objeto de conexion a la base de donde leera
            Using cn02 As New SqlConnection
            If PROCNASA.DataAccess.SqlHelper.CHKConnections Is Nothing OrElse PROCNASA.DataAccess.SqlHelper.CHKConnections.ConnectionEbook Is Nothing Then
                cn02.ConnectionString = NS_PROCN.GLOBAL.CONFIG.SystemConnectionString
                cn02.Open()
                ' TRUNCATE removes every row of the header table, not just catalog rows.
                Dim sqlcmdDelete02 As New SqlCommand("Truncate table " & sTableName, cn02)
                sqlcmdDelete02.ExecuteNonQuery()
                cn02.Close()
            Else
                Dim sqlcmdDelete02 As New SqlCommand("Truncate table " & sTableName, PROCNASA.DataAccess.SqlHelper.CHKConnections.ConnectionEbook, PROCNASA.DataAccess.SqlHelper.CHKConnections.TransactionEbook)
                sqlcmdDelete02.ExecuteNonQuery()
            End If
            End Using
        Catch ex As Exception
            Throw New Exception(String.Format("TruncateBookTable; {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Inserta la cargar datos en un libro en modo "BULK"
    ''' </summary>
    ''' <param name="BookName">Libro objetivo</param>
    ''' <param name="data">Tabla con los datos a insertar</param>
    Private Sub InsertBulk(ByVal BookName As String, ByVal data As DataTable)
        Try
            'Obtener el nombre de la tabla encabezado del libro
            Dim sTableName As String = dbMaestraDAL.GetHeaderTableName(BookName)
            If PROCNASA.DataAccess.SqlHelper.CHKConnections Is Nothing OrElse PROCNASA.DataAccess.SqlHelper.CHKConnections.ConnectionEbook Is Nothing Then
                Using sqlBulkCopy As New SqlBulkCopy(NS_PROCN.GLOBAL.CONFIG.SystemConnectionString)
                    sqlBulkCopy.DestinationTableName = sTableName
                    sqlBulkCopy.WriteToServer(data)
                    sqlBulkCopy.Close()
                End Using
            Else
                Using sqlBulkCopy As New SqlBulkCopy(PROCNASA.DataAccess.SqlHelper.CHKConnections.ConnectionEbook, SqlBulkCopyOptions.Default, PROCNASA.DataAccess.SqlHelper.CHKConnections.TransactionEbook)
                    sqlBulkCopy.DestinationTableName = sTableName
                    sqlBulkCopy.WriteToServer(data)
                    sqlBulkCopy.Close()
                End Using
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("InsertBulk: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Asigna los numeros de documentos secuenciales a los datos cargados
    ''' </summary>
    ''' <param name="BookName">Libro donde se requiere hacer la modificacion</param>
    Private Sub UpdateBulk(ByVal BookName As String)
        Try
            Dim sTableName As String = dbMaestraDAL.GetHeaderTableName(BookName)        'Obtener el nombre de la tabla encabezado del libro
            Dim oBlock As String = BookBAL.GetBook(BookName).Id                         'Definir el Numero de Bloque
            'Generar la sentencia de actualizacion para este metodo
            Dim sUpdate As String = "UPDATE " & sTableName & " SET NUM_DOC = CVE_ENC" & _
                                    " UPDATE dbCONF_BLOQ SET FOL_ACT = (select MAX(num_doc)+1 from " & sTableName & ")" &
                                    " WHERE CVE_BLOQ = " & oBlock
            'Lanzar la sentencia en modo transaccional
            If PROCNASA.DataAccess.SqlHelper.CHKConnections Is Nothing OrElse PROCNASA.DataAccess.SqlHelper.CHKConnections.ConnectionEbook Is Nothing Then
                Using cn02 As New SqlConnection
                cn02.ConnectionString = NS_PROCN.GLOBAL.CONFIG.SystemConnectionString
                cn02.Open()
                Dim cmd02 As New SqlCommand(sUpdate, cn02)
                cmd02.ExecuteNonQuery()
                End Using
            Else
                Dim cmd02 As New SqlCommand(sUpdate, PROCNASA.DataAccess.SqlHelper.CHKConnections.ConnectionEbook, PROCNASA.DataAccess.SqlHelper.CHKConnections.TransactionEbook)
                cmd02.ExecuteNonQuery()
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("UpdateBulk: {0}", ex.Message))
        End Try
    End Sub
End Class
End Namespace
