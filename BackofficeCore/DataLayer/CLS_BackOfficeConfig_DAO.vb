' Reads and writes the back-office configuration kept in the eBOOK book named by BookName, mapping
' rows of its header table to CLS_BackOfficeConfigInfo. Reads resolve the header table name
' through GetHeaderTableName on every call, run a SQL string over the system connection string and
' hand each DataRow to GetEntityObject(Row), the one place where column names meet properties.
' Writes go the other way, through InsertinBook and UpdateinBook, with a list of CLS_FieldValues
' whose column names must stay in step with that mapping. Every public method catches any
' exception, writes a prefixed message to the console and throws a new Exception carrying that
' message.
Imports System.Text
Imports BackofficeCore.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.PROCNASA

Namespace DataLayer
Public Class CLS_BackOfficeConfig_DAO
    ''' <summary>
    ''' Book name handed to the eBOOK functions; the header table name is looked up from it on each
    ''' call rather than stored.
    ''' </summary>
    Public Const BookName As String = "BackOffice_Config"
    ''' <summary>
    ''' Obtiene la configuración actual del sistema. En caso de que no se tenga la información
    ''' se genera por medio del sistema una serie de entradas que pueden ser o no modificadas.
    ''' </summary>
    Public Shared Function GetEntityObject() As CLS_BackOfficeConfigInfo
        ' Stays Nothing only when an exception is thrown, and then the method doesn't return
        ' normally, so a normal return always gives an object.
        Dim Config As CLS_BackOfficeConfigInfo = Nothing
        Dim SelectCmd As String = ""
        Try
            ' An empty or missing table name is treated as an error and raised below, where this
            ' same method's Catch wraps it.
            Dim TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(CLS_BackOfficeConfig_DAO.BookName)
            If Not String.IsNullOrEmpty(TableName) Then
                ' Takes the row with the highest positive NUM_DOC: for rows numbered 0, 4 and 9 it
                ' picks 9, and a table holding only 0 or negative numbers counts as empty.
                SelectCmd = String.Format("select top 1 * from {0} where num_doc > 0 order by num_doc desc", TableName)
                ' Runs over the system connection string from [GLOBAL].CONFIG, as every query in
                ' this class does.
                Dim QueryResults As DataTable = Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(SelectCmd, [GLOBAL].CONFIG.SystemConnectionString)
                If QueryResults IsNot Nothing AndAlso QueryResults.Rows.Count > 0 Then
                    ' An error inside the row overload is already wrapped there, so it reaches the
                    ' caller with the method prefix twice.
                    Config = CLS_BackOfficeConfig_DAO.GetEntityObject(QueryResults.Rows(0))
                Else
                    ' With no stored row, a fresh object with the class's default values is
                    ' returned; nothing is written to the book here.
                    Config = New CLS_BackOfficeConfigInfo
                End If
            Else
                Throw New Exception(String.Format("No encontré la tabla de encabezado del book {0}", BookName))
            End If
        Catch ex As Exception
            ' Only the message survives: the new Exception doesn't carry the original as
            ' InnerException, and the console line is the only log made here.
            Dim Msg As String = String.Format("BackOfficeCore.Classes.DataLayer.CLS_BackOfficeConfig_DAO.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
        Return Config
    End Function

    Public Shared Function GetEntityObject(Row As DataRow) As CLS_BackOfficeConfigInfo
        ' Returned only when Row isn't Nothing; a Nothing row raises the exception below instead.
        Dim GeneralConfig As CLS_BackOfficeConfigInfo = Nothing
        Try
            If Row IsNot Nothing Then
                GeneralConfig = New CLS_BackOfficeConfigInfo

                With GeneralConfig
                    ' Each column is read only when it isn't DBNull, so a null column leaves the
                    ' property at the value a new CLS_BackOfficeConfigInfo starts with. A column
                    ' missing from the table makes Row(...) throw, which the Catch wraps; values
                    ' pass from Object to each property by late conversion, so one that doesn't
                    ' fit the property's type fails the same way.
                    If Not IsDBNull(Row("NUM_DOC")) Then
                        .Id = Row("NUM_DOC")
                    End If
                    If Not IsDBNull(Row("CodNumPlantilla")) Then
                        .PlantillaComun = Row("CodNumPlantilla")
                    End If
                    If Not IsDBNull(Row("BkCatMesesFormu")) Then
                        ' BkCatMesesFormu is the one column that Insert and Update send as Texto;
                        ' the others are sent as Numerico.
                        .BookFormula = Row("BkCatMesesFormu")
                    End If
                    If Not IsDBNull(Row("BkCatEmpresas")) Then
                        .BookEmpresas = Row("BkCatEmpresas")
                    End If
                    If Not IsDBNull(Row("bkCatUENs")) Then
                        .BookUENs = Row("bkCatUENs")
                    End If
                    If Not IsDBNull(Row("bkTendenciasTem")) Then
                        .BookTendencias = Row("bkTendenciasTem")
                    End If
                    If Not IsDBNull(Row("bkCatCompara")) Then
                        .BookComparativo = Row("bkCatCompara")
                    End If
                    If Not IsDBNull(Row("idDashbordMenuT")) Then
                        .TableroMenuTendencias = Row("idDashbordMenuT")
                    End If
                    If Not IsDBNull(Row("idDashbordMnSuc")) Then
                        .TableroMenuSucursOrders = Row("idDashbordMnSuc")
                    End If
                    If Not IsDBNull(Row("ctaestadhabdisp")) Then
                        .CuentaHabDisponibles = Row("ctaestadhabdisp")
                    End If
                    If Not IsDBNull(Row("ctaestadhabocup")) Then
                        .CuentaHabOcupadas = Row("ctaestadhabocup")
                    End If
                    If Not IsDBNull(Row("bktmpVariation")) Then
                        .BookCalcVariacion = Row("bktmpVariation")
                    End If
                    If Not IsDBNull(Row("IdDashMnConsej")) Then
                        .TableroMenuConsejo = Row("IdDashMnConsej")
                    End If
                End With
            Else
                Throw New Exception("No recibí el parámetro para inicializar el objeto Client")
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format("BackOfficeCore.Classes.DataLayer.CLS_BackOfficeConfig_DAO.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
        Return GeneralConfig
    End Function

    ''' <summary>
    ''' Sends the twelve configuration columns to InsertinBook and returns its Integer result as is.
    ''' Id is not among the fields, so whatever value it holds is ignored here; Update is the call
    ''' that uses it.
    ''' </summary>
    Public Shared Function Insert(GeneralCfg As CLS_BackOfficeConfigInfo) As Integer
        Dim Resultado As Integer
        Try
            If GeneralCfg IsNot Nothing Then
                With GeneralCfg
                    ' The column names here, in Update and in GetEntityObject(Row) must match; a
                    ' column added to one list and not the others is either never saved or never
                    ' read back.
                    Dim FieldValues As New List(Of Common.DataLayer.CLS_FieldValues)
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("CodNumPlantilla", .PlantillaComun, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("BkCatMesesFormu", .BookFormula, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("BkCatEmpresas", .BookEmpresas, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("bkCatUENs", .BookUENs, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("bkTendenciasTem", .BookTendencias, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("bkCatCompara", .BookComparativo, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("idDashbordMenuT", .TableroMenuTendencias, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("idDashbordMnSuc", .TableroMenuSucursOrders, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("ctaestadhabdisp", .CuentaHabDisponibles, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("ctaestadhabocup", .CuentaHabOcupadas, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("bktmpVariation", .BookCalcVariacion, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("IdDashMnConsej", .TableroMenuConsejo, eBOOK.DataLayer.ModEnums.FieldType.Numerico))

                    Resultado = eBOOK.DataLayer.Functions.InsertinBook(BookName, FieldValues, Nothing)
                End With
            Else
                Throw New Exception("No recibí el parámetro de configuración general.")
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format("BackOfficeCore.Classes.DataLayer.CLS_BackOfficeConfig_DAO.Insert: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
        Return Resultado
    End Function

    ''' <summary>
    ''' Sends the same twelve columns as Insert to UpdateinBook, naming the record by .Id, which
    ''' GetEntityObject(Row) fills from NUM_DOC; an object never read from the book keeps the
    ''' default Id.
    ''' </summary>
    Public Shared Function Update(GeneralCfg As CLS_BackOfficeConfigInfo) As Integer
        Dim Resultado As Integer
        Try
            If GeneralCfg IsNot Nothing Then
                With GeneralCfg
                    Dim FieldValues As New List(Of Common.DataLayer.CLS_FieldValues)
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("CodNumPlantilla", .PlantillaComun, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("BkCatMesesFormu", .BookFormula, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("BkCatEmpresas", .BookEmpresas, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("bkCatUENs", .BookUENs, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("bkTendenciasTem", .BookTendencias, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("bkCatCompara", .BookComparativo, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("idDashbordMenuT", .TableroMenuTendencias, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("idDashbordMnSuc", .TableroMenuSucursOrders, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("ctaestadhabdisp", .CuentaHabDisponibles, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("ctaestadhabocup", .CuentaHabOcupadas, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("bktmpVariation", .BookCalcVariacion, eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    FieldValues.Add(New Common.DataLayer.CLS_FieldValues("IdDashMnConsej", .TableroMenuConsejo, eBOOK.DataLayer.ModEnums.FieldType.Numerico))

                    ' The record is chosen by .Id, so the object must come from GetEntityObject,
                    ' or have Id set, for the update to reach an existing row.
                    Resultado = eBOOK.DataLayer.Functions.UpdateinBook(BookName, FieldValues, Nothing, .Id)
                End With
            Else
                Throw New Exception("No recibí el parámetro de configuración general.")
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format("BackOfficeCore.Classes.DataLayer.CLS_BackOfficeConfig_DAO.Update: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
        Return Resultado
    End Function

    ''' <summary>
    ''' Query by example: each property of Config that differs from a new CLS_BackOfficeConfigInfo
    ''' becomes an equality condition joined with 'and', and properties left at their defaults add
    ''' nothing, so a default value itself never becomes a criterion. For Id = 3 and BookUENs = 7
    ''' the clause becomes NUM_DOC = '3' and bkCatUENs = '7' and num_doc &gt; 0.
    ''' </summary>
    Public Shared Function FindBy(Config As CLS_BackOfficeConfigInfo) As List(Of CLS_BackOfficeConfigInfo)
        Dim Clients As List(Of CLS_BackOfficeConfigInfo) = Nothing
        Dim SelectCmd As String = ""
        Try
            If Config IsNot Nothing Then
                Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(CLS_BackOfficeConfig_DAO.BookName)
                If Not String.IsNullOrEmpty(HeaderTableName) Then
                    Dim SqlWhere As New StringBuilder
                    ' Reference values for the comparisons; built fresh on each call, so they
                    ' follow whatever defaults the entity class sets.
                    Dim cfgDefault As New CLS_BackOfficeConfigInfo
                    With Config
                        If .Id <> cfgDefault.Id Then
                            ' The ' and ' separator is added only when a condition is already
                            ' present, so the first condition gets none.
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            ' Each value is written as a quoted literal through SqlLiteral, even
                            ' for columns that Insert sends as Numerico.
                            SqlWhere.AppendFormat("{0} = '{1}'", "NUM_DOC", SqlLiteral(.Id))
                        End If
                        If .PlantillaComun <> cfgDefault.PlantillaComun Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = '{1}'", "CodNumPlantilla", SqlLiteral(.PlantillaComun))
                        End If
                        If .BookFormula <> cfgDefault.BookFormula Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = '{1}'", "BkCatMesesFormu", SqlLiteral(.BookFormula))
                        End If
                        If .BookEmpresas <> cfgDefault.BookEmpresas Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = '{1}'", "BkCatEmpresas", SqlLiteral(.BookEmpresas))
                        End If
                        If .BookUENs <> cfgDefault.BookUENs Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = '{1}'", "bkCatUENs", SqlLiteral(.BookUENs))
                        End If
                        If .BookTendencias <> cfgDefault.BookTendencias Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = {1}", "bkTendenciasTem", .BookTendencias)
                        End If
                        If .BookComparativo <> cfgDefault.BookComparativo Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = '{1}'", "bkCatCompara", SqlLiteral(.BookComparativo))
                        End If
                        If .TableroMenuTendencias <> cfgDefault.TableroMenuTendencias Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = '{1}'", "idDashbordMenuT", SqlLiteral(.TableroMenuTendencias))
                        End If
                        If .TableroMenuSucursOrders <> cfgDefault.TableroMenuSucursOrders Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = '{1}'", "idDashbordMnSuc", SqlLiteral(.TableroMenuSucursOrders))
                        End If
                        If .CuentaHabDisponibles <> cfgDefault.CuentaHabDisponibles Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = '{1}'", "ctaestadhabdisp", SqlLiteral(.CuentaHabDisponibles))
                        End If
                        If .CuentaHabOcupadas <> cfgDefault.CuentaHabOcupadas Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = '{1}'", "ctaestadhabocup", SqlLiteral(.CuentaHabOcupadas))
                        End If
                        If .BookCalcVariacion <> cfgDefault.BookCalcVariacion Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = '{1}'", "bktmpVariation", SqlLiteral(.BookCalcVariacion))
                        End If
                        If .TableroMenuConsejo <> cfgDefault.TableroMenuConsejo Then
                            If SqlWhere.ToString.Trim <> "" Then
                                SqlWhere.Append(" and ")
                            End If
                            SqlWhere.AppendFormat("{0} = '{1}'", "IdDashMnConsej", SqlLiteral(.TableroMenuConsejo))
                        End If
                    End With
                    ' num_doc > 0 is always appended, so the where clause is never empty; with no
                    ' criteria at all the query returns every positively numbered row.
                    If SqlWhere.ToString.Trim <> "" Then
                        SqlWhere.Append(" and ")
                    End If
                    SqlWhere.Append("num_doc > 0")
                    ' Results come back ordered by NUM_DOC ascending, the reverse of the
                    ' single-row GetEntityObject.
                    SelectCmd = String.Format("select * from {0} where {1} ORDER BY {2}", HeaderTableName, SqlWhere.ToString, "NUM_DOC")
                    Dim QueryResults As DataTable = Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(SelectCmd, [GLOBAL].CONFIG.SystemConnectionString)
                    ' The list is created only after the query runs, so a normal return always
                    ' gives a list, empty when there are no rows or the result is Nothing.
                    Clients = New List(Of CLS_BackOfficeConfigInfo)
                    If QueryResults IsNot Nothing Then
                        For Each Row As DataRow In QueryResults.Rows
                            ' A row that fails to map stops the whole search; no partial list is
                            ' returned.
                            Clients.Add(CLS_BackOfficeConfig_DAO.GetEntityObject(Row))
                        Next
                    End If
                Else
                    Throw New Exception(String.Format("No encontré la tabla de encabezado del book {0}", BookName))
                End If
            Else
                Throw New Exception("No recibí una referencia de la clase Clients.")
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format("BackOfficeCore.Classes.DataLayer.CLS_BackOffice_DAO.FindBy: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
        Return Clients
    End Function

    ''' <summary>
    ''' Turns a value into text and doubles each single quote so it can sit between quotes in SQL:
    ''' O'Brien becomes O''Brien. Nothing becomes an empty string through Convert.ToString.
    ''' </summary>
    Private Shared Function SqlLiteral(Value As Object) As String
        Return Convert.ToString(Value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Obtiene una tabla con los registros del libro activo en un formato utilizado para obtener ayuda en la captura 
    ''' de cierto tipo de información.
    ''' </summary>
    Public Shared Function GetSimpleHelpTable() As DataTable
        Dim SqlData As DataTable = Nothing
        Try
            Dim SqlCmd As String = ""
            Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(CLS_BackOfficeConfig_DAO.BookName)
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                ' Unlike the other reads here, no num_doc > 0 filter is applied, so rows numbered
                ' 0 or below are included, ordered by num_doc ascending.
                SqlCmd = String.Format("select * from {0} order by {1};", HeaderTableName, "num_doc")
                ' The DataTable is returned as ExecuteDatatable gives it, with every column of the
                ' header table.
                SqlData = Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(SqlCmd, [GLOBAL].CONFIG.SystemConnectionString)
            Else
                Throw New Exception(String.Format("No encontré la tabla de encabezado del book {0}", CLS_BackOfficeConfig_DAO.BookName))
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format("BackOfficeCore.Classes.DataLayer.CLS_BackOffice_DAO.GetSimpleHelpTable: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
        Return SqlData
    End Function

End Class
End Namespace
