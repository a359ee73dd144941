' Supports the month-close recalculation of accounting books and the export of dashboard notebooks
' to Excel and PDF. loadArguments copies the first configuration row into module-level ids and
' resolves the BookInfo objects that later routines read table names from. calculateBooksCierreMes
' runs the close in a fixed order: load arguments, collect the month's SQL formulas, apply them to
' the real, plan and history books, adjust the statistic accounts, then write the company, year
' and month into the session workspace row. The export routines read those three values back to
' build folder and file names, and they recurse into annex boards of the two menu dashboards,
' sharing one ByRef list of generated ids. Most failures are reported through message boxes rather
' than raised to the caller.
Option Explicit On
Imports LORVAVEX.PROCNASA
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation
Imports BookInfo = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo

Module Functions
#Region "comunes"
    ''' <summary>
    ''' Book ids read by loadArguments from the configuration row. A DBNull column becomes 0, and
    ''' each id is then resolved into the matching BookInfo field at the end of loadArguments.
    ''' </summary>
    Public idBkCatMesesFormulas_99 As Integer
    Public idBkCatEmpresas_99 As Integer
    Public idBkCatUENs_99 As Integer
    Public idBkTendenciasTemp_99 As Integer
    Public idBkCompara_99 As Integer
    ''' <summary>
    ''' obtainFormulas appends six entries on each call. calculateBooksCierreMes clears the list
    ''' before calling it, so each month close passes only that month's formulas to calculateBook.
    ''' </summary>
    Public formulass As New List(Of String)
    ''' <summary>
    ''' Leading part of the notebook name that obtainBookHist searches for. loadArguments stores "0"
    ''' here when the configuration column is DBNull, because the 0 fallback is converted to a
    ''' string.
    ''' </summary>
    Public codNumPlantilla_99 As String

    ''' <summary>
    ''' Book descriptors filled by loadArguments. obtainFormulas reads MonthBookObj, the company
    ''' lookups and calculateBooksCierreMes read CompanyBookObj, and calculateVariation writes into
    ''' TempVariationBookObj. Any of these routines run before loadArguments finds a null object.
    ''' </summary>
    Public MonthBookObj As BookInfo
    Public CompanyBookObj As BookInfo
    Public UenBookObj As BookInfo
    Public TendenciasBookObj As BookInfo
    Public comparaBookObj As BookInfo
    Public idDashBoardNoVarColmnsTendcs_99 As Integer
    ''' <summary>
    ''' Ids of the two menu dashboards. The Excel and PDF exports expand annex boards only when the
    ''' board id equals one of them, and calculateBooksCierreMes uses IdDashBoardMenuSucurs_99 to
    ''' find the report whose session row it writes.
    ''' </summary>
    Public IdDashBoardMenuSucurs_99 As Integer
    Public IdDashBoardMenuConsejo_99 As Integer

    ''' <summary>
    ''' Comma-separated cuenta values. calculateEstadistic splits this list to build its WHERE
    ''' clause, and an empty string makes it skip the statistic update.
    ''' </summary>
    Public CtasEstadistic_99 As String
    Public CtaEstadHabDisp_99 As String
    Public CtaEstadHabOcup_99 As String

    ''' <summary>
    ''' Id and descriptor of the book that calculateVariation empties and refills on every run.
    ''' </summary>
    Public idBkTempVariation_99 As Integer
    Public TempVariationBookObj As BookInfo

    Public arg1ChangeCmpny As String = ""
    Public arg2ChangeCmpny As String = ""
    Public changeCmpny As Boolean = False
    Public changeCancel As Boolean = False

    ''' <summary>
    ''' Finds the book named BACKOFFICE_CONFIG, reads its header table and copies the first row with
    ''' NUM_DOC &gt; 0 into the module fields. When the configuration book is not found, the query
    ''' is skipped but the GetBook calls at the end still run with whatever ids the fields already
    ''' hold, which is 0 on the first call.
    ''' </summary>
    Public Sub loadArguments()
        Dim HeaderTable As String

        '''''' ID BOOKS CATALOGO Y PLANTILLAS '''''
        'Obtener nombre de tabla
        Dim ConfigBook As New BookInfo : ConfigBook.Name = "BACKOFFICE_CONFIG"
        Dim bkBAL As New eBOOK.BusinessLayer.CLS_Book
        ' FindBy matches on the Name set just above. Only the first result's HeaderTableName is
        ' used.
        Dim ConfigBookResults As List(Of BookInfo) = bkBAL.FindBy(ConfigBook)
        If Not ConfigBookResults Is Nothing AndAlso ConfigBookResults.Count > 0 Then
            HeaderTable = ConfigBookResults(0).HeaderTableName

            'Obtener valores
            Dim Qry As String = "SELECT * FROM " & HeaderTable & " WHERE NUM_DOC > 0"
            Dim tbl As DataTable
            Try
                ' A null table and an empty table both end the method here, before the GetBook
                ' calls, so the BookInfo fields keep the objects from an earlier run, or stay
                ' Nothing on a first run.
                tbl = DataAccess.SqlHelper.ExecuteDatatable(Qry, [GLOBAL].CONFIG.SystemConnectionString)
                If tbl Is Nothing Then
                    MessageBox.Show("No hay registros en el book de CONFIGURACIÓN.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If tbl.Rows.Count = 0 Then
                    MessageBox.Show("No hay registros en el book de CONFIGURACIÓN.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                'Asignar valores a las variables
                idBkCatMesesFormulas_99 = IIf(IsDBNull(tbl.Rows(0).Item("BkCatMesesFormu")), 0, tbl.Rows(0).Item("BkCatMesesFormu"))
                idBkCatEmpresas_99 = IIf(IsDBNull(tbl.Rows(0).Item("BkCatEmpresas")), 0, tbl.Rows(0).Item("BkCatEmpresas"))
                idBkCatUENs_99 = IIf(IsDBNull(tbl.Rows(0).Item("BkCatUENs")), 0, tbl.Rows(0).Item("BkCatUENs"))
                idBkTendenciasTemp_99 = IIf(IsDBNull(tbl.Rows(0).Item("BkTendenciasTem")), 0, tbl.Rows(0).Item("BkTendenciasTem"))
                idBkCompara_99 = IIf(IsDBNull(tbl.Rows(0).Item("BkCatCompara")), 0, tbl.Rows(0).Item("BkCatCompara"))
                codNumPlantilla_99 = IIf(IsDBNull(tbl.Rows(0).Item("codNumPlantilla")), 0, tbl.Rows(0).Item("codNumPlantilla"))
                idDashBoardNoVarColmnsTendcs_99 = IIf(IsDBNull(tbl.Rows(0).Item("idDashBordMenuT")), 0, tbl.Rows(0).Item("idDashBordMenuT"))
                IdDashBoardMenuSucurs_99 = IIf(IsDBNull(tbl.Rows(0).Item("IdDashbordMnSuc")), 0, tbl.Rows(0).Item("IdDashbordMnSuc"))
                IdDashBoardMenuConsejo_99 = IIf(IsDBNull(tbl.Rows(0).Item("IdDashMnConsej")), 0, tbl.Rows(0).Item("IdDashMnConsej"))
                '9-6-2023
                CtasEstadistic_99 = IIf(IsDBNull(tbl.Rows(0).Item("CtasEstadistic")), "", tbl.Rows(0).Item("CtasEstadistic"))
                CtaEstadHabDisp_99 = IIf(IsDBNull(tbl.Rows(0).Item("CtaEstadHabDisp")), "", tbl.Rows(0).Item("CtaEstadHabDisp"))
                CtaEstadHabOcup_99 = IIf(IsDBNull(tbl.Rows(0).Item("CtaEstadHabOcup")), "", tbl.Rows(0).Item("CtaEstadHabOcup"))
                idBkTempVariation_99 = IIf(IsDBNull(tbl.Rows(0).Item("BkTmpVariation")), 0, tbl.Rows(0).Item("BkTmpVariation"))
                ' The rows are no longer needed once they are copied into the module fields.
                tbl.Clear()
            Catch ex As Exception
                ' A failed query still falls through to the GetBook calls below with the previous
                ' ids.
                MessageBox.Show("Functions_loadArguments: Error el ejecutar query " & Qry & ex.Message)
            End Try
        End If

        idBkCatMesesFormulas_99 = idBkCatMesesFormulas_99
        ' These calls run in every path that does not exit early, including when the configuration
        ' book is missing. Later routines depend on the resulting objects, so loadArguments must
        ' run before obtainFormulas, calculateVariation or the company lookups.
        MonthBookObj = bkBAL.GetBook(idBkCatMesesFormulas_99)
        idBkCatEmpresas_99 = idBkCatEmpresas_99
        CompanyBookObj = bkBAL.GetBook(idBkCatEmpresas_99)
        idBkCatUENs_99 = idBkCatUENs_99
        UenBookObj = bkBAL.GetBook(idBkCatUENs_99)
        idBkTendenciasTemp_99 = idBkTendenciasTemp_99
        TendenciasBookObj = bkBAL.GetBook(idBkTendenciasTemp_99)
        idBkCompara_99 = idBkCompara_99
        comparaBookObj = bkBAL.GetBook(idBkCompara_99)
        idBkTempVariation_99 = idBkTempVariation_99
        TempVariationBookObj = bkBAL.GetBook(idBkTempVariation_99)
    End Sub

#End Region

#Region "Actualiza Libros para calculo de formulas"

    ''' <summary>
    ''' Applies a list of "column = expression" fragments as a single UPDATE with no WHERE clause,
    ''' so every row of the book's header table is recalculated. When Mes is 1 to 12, a second
    ''' UPDATE then rewrites tmes and tacu for the accounts chosen by the subquery. A Mes above 12
    ''' raises an index error to the caller, because the month array is read outside the Try blocks.
    ''' calculateBooksCierreMes passes no Mes, so only the first statement runs in that path.
    ''' </summary>
    Public Sub calculateBook(ByVal bookIdToUpdate As Integer, ByVal formulas As List(Of String), Optional ByVal Mes As Integer = 0)
        Dim bookToUpdate As String = ""

        ' Obtener del Book tabla a Actualizar
        If bookIdToUpdate > 0 Then
            Dim bkBAL As New eBOOK.BusinessLayer.CLS_Book
            Dim results As BookInfo = bkBAL.GetBook(bookIdToUpdate)
            ' The book's header table name is the target of both UPDATE statements. An empty name
            ' ends the method before anything is executed.
            If Not String.IsNullOrEmpty(results.HeaderTableName) Then
                bookToUpdate = results.HeaderTableName
            Else
                MessageBox.Show("Functions_calculateBook: No encontré información de book a actualizar " & bookToUpdate)
                Exit Sub
            End If

            'Validar recepción de la variable formulas
            If formulas Is Nothing OrElse formulas.Count = 0 Then
                MessageBox.Show("Functions_calculateBook: No encontré recibí formulas a calcular " & bookToUpdate)
                Exit Sub
            End If

            '16 Consulta de datos para el update
            Dim Qry As String = ""
            Dim sbUpdateStmt As New StringBuilder

            'Ejecuta query 
            For Each f As String In formulas
                If f.Trim() <> "" Then
                    If sbUpdateStmt.ToString().Trim() <> "" Then
                        sbUpdateStmt.Append(", ")
                    End If
                    sbUpdateStmt.Append(f)
                End If
            Next
            Qry = "UPDATE " & bookToUpdate & " SET " & sbUpdateStmt.ToString().Trim()
            Try
                ' A negative affected-row count is treated as a failure. Exceptions are caught
                ' separately, so the second statement is still attempted after the first one
                ' fails.
                If DataAccess.SqlHelper.ExecuteNonQuery(Qry, [GLOBAL].CONFIG.SystemConnectionString) < 0 Then
                    MessageBox.Show("Functions_calculateBook: Error query: " & Qry)
                End If
            Catch ex As Exception
                MessageBox.Show("Functions_calculateBook: Error el ejecutar query " & ex.Message)
            End Try

            '''''  actualizar la cuenta del resultado '''''
            If Mes > 0 Then
                'Established values
                Dim arrMonths() As String = {"ene", "feb", "mar", "abr", "may", "jun", "jul", "ago", "sep", "oct", "nov", "dic"}
                sbUpdateStmt.Clear()
                Dim strAcumulator As String = ""
                ' Builds the sum of the month columns up to Mes. For Mes = 3 the string becomes
                ' "ene+feb+mar", and the SET part becomes "tmes= mar, tacu=ene+feb+mar".
                For i = 0 To Mes - 1
                    strAcumulator = strAcumulator & String.Format("{0}{1}", arrMonths(i), IIf(i < Mes - 1, "+", ""))
                Next
                sbUpdateStmt.Append(String.Format("tmes= {0}, tacu={1}", arrMonths(Mes - 1), strAcumulator))
                ' Only rows whose cuenta appears in the eCuentaContable subquery are rewritten.
                ' All other rows keep the values from the first UPDATE.
                Qry = "UPDATE " & bookToUpdate & " SET " & sbUpdateStmt.ToString().Trim() & " where cuenta in (select cvectacontable from eCuentaContable where tipocuenta = 8 and nivelsum = 8)"
                Try
                    If DataAccess.SqlHelper.ExecuteNonQuery(Qry, [GLOBAL].CONFIG.SystemConnectionString) < 0 Then
                        MessageBox.Show("Functions_calculateBook: Error query: " & Qry)
                    End If
                Catch ex As Exception
                    MessageBox.Show("Functions_calculateBook: Error el ejecutar query " & ex.Message)
                End Try
            End If
        End If

    End Sub
    ''' <summary>
    ''' Subtracts sal00 from tacu for each account listed in CtasEstadistic_99 inside the given
    ''' book. The statement is not idempotent: each call subtracts sal00 again, so it must run once
    ''' per close, after calculateBook has set tacu. With an empty account list, nothing is
    ''' executed.
    ''' </summary>
    Public Sub calculateEstadistic(ByVal bookIdToUpdate As Integer)
        Try
            Dim bookToUpdate As String = ""
            ' Obtener del Book tabla a Actualizar
            If bookIdToUpdate > 0 Then
                Dim bkBAL As New eBOOK.BusinessLayer.CLS_Book
                Dim results As BookInfo = bkBAL.GetBook(bookIdToUpdate)
                ' Same book resolution as calculateBook. A non-positive id exits without a
                ' message, and an empty table name exits with one.
                If Not String.IsNullOrEmpty(results.HeaderTableName) Then
                    bookToUpdate = results.HeaderTableName
                Else
                    MessageBox.Show("Functions_calculateEstadistic: No encontré información de book a actualizar " & bookToUpdate)
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            'ACTUALIZA ESTADISTICAS: 9-6-2023*******************************************
            If CtasEstadistic_99 <> "" Then
                Dim arrCtasEstadistic As New List(Of String)
                ' Split returns at least one element even for a string without commas, so this
                ' Length test does not filter anything. Blank entries are dropped in the loop
                ' below instead.
                Dim ctasEstadistic() As String = CtasEstadistic_99.Split(",")
                If ctasEstadistic.Length > 0 Then
                    For i = 0 To ctasEstadistic.Length - 1
                        arrCtasEstadistic.Add(Trim(ctasEstadistic(i)))
                    Next
                End If

                Dim bwSA_CtasEstadistic As New StringBuilder
                For Each ctaEstadistic As String In arrCtasEstadistic
                    If ctaEstadistic.Trim() <> "" Then
                        If bwSA_CtasEstadistic.ToString().Trim() <> "" Then
                            bwSA_CtasEstadistic.Append(" OR ")
                        End If
                        ' Each account becomes a quoted equality with single quotes doubled. For
                        ' the list "A, B" the clause is "cuenta='A' OR cuenta='B'".
                        bwSA_CtasEstadistic.Append("cuenta='" & ctaEstadistic.Replace("'", "''") & "'")
                    End If
                Next

                'tacu = (tacu-sal00)
                Dim pCtasEstadistic As Object = "tacu = (tacu-sal00) "

                ' The SET fragment ends in a space, which keeps "WHERE" separated when the strings
                ' are joined.
                Dim sqlupdEstadistic As Object = "UPDATE " & bookToUpdate & " SET " & pCtasEstadistic & "WHERE " & bwSA_CtasEstadistic.ToString().Trim()

                If DataAccess.SqlHelper.ExecuteNonQuery(sqlupdEstadistic, [GLOBAL].CONFIG.SystemConnectionString) < 0 Then
                    MessageBox.Show("Functions_calculateEstadistic: Error query: " & sqlupdEstadistic)
                End If

            End If

            'ACTUALIZA ESTADISTICAS END*******************************************

        Catch ex As Exception
            MessageBox.Show("Functions_calculateEstadistic: Error el ejecutar query " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the month-over-month movement of each row into TendMovtosMes01..12, where month 1 is
    ''' Ene minus Sal00 and every later month is that month minus the one before, across the whole
    ''' table. It then zeroes every movement after MES. For MES = 3, columns 04 through 12 are set
    ''' to 0 and 01 to 03 keep their differences. A MES of 12, or any value outside 1 to 11, skips
    ''' the zeroing step.
    ''' </summary>
    Public Sub calculateTendMovtosMes(ByVal bookIdToUpdate As Integer, ByVal MES As Integer)
        Dim bookToUpdate As String = ""
        ' Obtener del Book tabla a Actualizar

        Try

            If bookIdToUpdate > 0 Then
                Dim bkBAL As New eBOOK.BusinessLayer.CLS_Book
                Dim results As BookInfo = bkBAL.GetBook(bookIdToUpdate)
                If Not String.IsNullOrEmpty(results.HeaderTableName) Then
                    bookToUpdate = results.HeaderTableName
                Else
                    MessageBox.Show("calculateTendMovtosMes: No encontré información de book a actualizar " & bookToUpdate)
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            ' This statement has no WHERE clause, so the movements are recalculated for every row
            ' before the later months are cleared.
            Dim sqlupd As String = "UPDATE " & bookToUpdate & " SET "
            sqlupd = sqlupd & "TendMovtosMes01=Ene-Sal00,"
            sqlupd = sqlupd & "TendMovtosMes02=Feb-Ene,"
            sqlupd = sqlupd & "TendMovtosMes03=Mar-Feb,"
            sqlupd = sqlupd & "TendMovtosMes04=Abr-Mar,"
            sqlupd = sqlupd & "TendMovtosMes05=May-Abr,"
            sqlupd = sqlupd & "TendMovtosMes06=Jun-May,"
            sqlupd = sqlupd & "TendMovtosMes07=Jul-Jun,"
            sqlupd = sqlupd & "TendMovtosMes08=Ago-Jul,"
            sqlupd = sqlupd & "TendMovtosMes09=Sep-Ago,"
            sqlupd = sqlupd & "TendMovtosMes10=Oct-Sep,"
            sqlupd = sqlupd & "TendMovtosMes11=Nov-Oct,"
            sqlupd = sqlupd & "TendMovtosMes12=Dic-Nov "

            Try
                If DataAccess.SqlHelper.ExecuteNonQuery(sqlupd, [GLOBAL].CONFIG.SystemConnectionString) < 0 Then
                    MessageBox.Show("calculateTendMovtosMes: Error query: " & sqlupd)
                End If
            Catch ex As Exception
                MessageBox.Show("calculateTendMovtosMes: Error el ejecutar query " & ex.Message)
            End Try

            'Poner cero los Movtos de los meses posteriores
            sqlupd = ""
            ' Each branch clears the columns from MES + 1 through 12. Only one branch can match,
            ' so at most one statement is sent.
            If MES = 1 Then
                sqlupd = "UPDATE " & bookToUpdate & " SET TendMovtosMes02=0, TendMovtosMes03=0, TendMovtosMes04=0, TendMovtosMes05=0, TendMovtosMes06=0, TendMovtosMes07=0, TendMovtosMes08=0, TendMovtosMes09=0, TendMovtosMes10=0, TendMovtosMes11=0, TendMovtosMes12=0"
            End If

            If MES = 2 Then
                sqlupd = "UPDATE " & bookToUpdate & " SET TendMovtosMes03=0, TendMovtosMes04=0, TendMovtosMes05=0, TendMovtosMes06=0, TendMovtosMes07=0, TendMovtosMes08=0, TendMovtosMes09=0, TendMovtosMes10=0, TendMovtosMes11=0, TendMovtosMes12=0"
            End If

            If MES = 3 Then
                sqlupd = "UPDATE " & bookToUpdate & " SET TendMovtosMes04=0, TendMovtosMes05=0, TendMovtosMes06=0, TendMovtosMes07=0, TendMovtosMes08=0, TendMovtosMes09=0, TendMovtosMes10=0, TendMovtosMes11=0, TendMovtosMes12=0"
            End If

            If MES = 4 Then
                sqlupd = "UPDATE " & bookToUpdate & " SET TendMovtosMes05=0, TendMovtosMes06=0, TendMovtosMes07=0, TendMovtosMes08=0, TendMovtosMes09=0, TendMovtosMes10=0, TendMovtosMes11=0, TendMovtosMes12=0"
            End If

            If MES = 5 Then
                sqlupd = "UPDATE " & bookToUpdate & " SET TendMovtosMes06=0, TendMovtosMes07=0, TendMovtosMes08=0, TendMovtosMes09=0, TendMovtosMes10=0, TendMovtosMes11=0, TendMovtosMes12=0"
            End If

            If MES = 6 Then
                sqlupd = "UPDATE " & bookToUpdate & " SET TendMovtosMes07=0, TendMovtosMes08=0, TendMovtosMes09=0, TendMovtosMes10=0, TendMovtosMes11=0, TendMovtosMes12=0"
            End If

            If MES = 7 Then
                sqlupd = "UPDATE " & bookToUpdate & " SET TendMovtosMes08=0, TendMovtosMes09=0, TendMovtosMes10=0, TendMovtosMes11=0, TendMovtosMes12=0"
            End If

            If MES = 8 Then
                sqlupd = "UPDATE " & bookToUpdate & " SET TendMovtosMes09=0, TendMovtosMes10=0, TendMovtosMes11=0, TendMovtosMes12=0"
            End If

            If MES = 9 Then
                sqlupd = "UPDATE " & bookToUpdate & " SET TendMovtosMes10=0, TendMovtosMes11=0, TendMovtosMes12=0"
            End If

            If MES = 10 Then
                sqlupd = "UPDATE " & bookToUpdate & " SET TendMovtosMes11=0, TendMovtosMes12=0"
            End If

            If MES = 11 Then
                sqlupd = "UPDATE " & bookToUpdate & " SET TendMovtosMes12=0"
            End If

            If sqlupd <> "" Then
                If DataAccess.SqlHelper.ExecuteNonQuery(sqlupd, [GLOBAL].CONFIG.SystemConnectionString) < 0 Then
                    MessageBox.Show("calculateTendMovtosMes: Error query: " & sqlupd)
                End If
            End If

        Catch ex As Exception
            ' Any exception that reaches this point, including a failed zeroing statement, is
            ' reported with the same book-not-found text.
            MessageBox.Show("calculateTendMovtosMes: No encontré información de book a actualizar.")
        End Try

    End Sub




    ''' <summary>
    ''' Rebuilds the row for cuenta 3900110100 in the given book using balances from the company's
    ''' accounting-system report procedure. It reads three consecutive months ending at MES into
    ''' TACU, TBALANCE1 and TBALANCE2, then reads months 1 to MES of ANIO into Ene through Dic and
    ''' leaves the later months at 0. Each balance is SALDOMENSUAL - CARGOS + CREDITOS from the
    ''' procedure's row for the account, or 0 when that row is missing.
    ''' </summary>
    Public Sub insertaCuentaUtilidadPresenteEjercicio_BalanceGral(ByVal bookIdToUpdate As Integer, ByVal CVEEMPRESA As String, ByVal ANIO As Integer, ByVal MES As Integer)
        Dim bookToUpdate = ""
        ' Obtener del Book tabla a Actualizar

        Dim ANOANTERIOR As Integer
        Dim MESANTERIOR As Integer

        ' These keep the year and month as passed in, because MES and ANIO are stepped back
        ' further down. The twelve-month loop and the inserted anio rely on these copies.
        ANOANTERIOR = ANIO
        MESANTERIOR = MES

        Try

            If bookIdToUpdate > 0 Then
                Dim bkBAL As New eBOOK.BusinessLayer.CLS_Book
                Dim results As BookInfo = bkBAL.GetBook(bookIdToUpdate)
                If Not String.IsNullOrEmpty(results.HeaderTableName) Then
                    bookToUpdate = results.HeaderTableName
                Else
                    MessageBox.Show("Functions_insertaCuentaUtilidadPresenteEjercicio: No encontré información de book a actualizar " & bookToUpdate)
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            Dim sqlupd As Object

            Dim CUENTA As String = "3900110100"

            '**Calcula saldo de Utilidades Presente ejercicio */
            Dim SaldoMes1 As Double = 0, SaldoMes2 As Double = 0, SaldoMes3 As Double = 0
            '1.-obtengo empresa
            '2.- obtengo el idBloq de catalogo de cuentas del Sist Contable
            '4.-mandar invocar SP 
            '8.- consultar el Statem de la cuenta

            'Obtener información de catálogos 

            If CUENTA <> "" Then

                Dim iANIO_cuenta As Integer = 0
                ' The report key comes from characters 2 to 4 of CVEEMPRESA. If those characters
                ' are "012", the key is 12. A non-numeric slice, or a code shorter than 2
                ' characters, leaves the key at 0.
                Dim out As String = Mid(CVEEMPRESA, 2, 3)
                If Microsoft.VisualBasic.IsNumeric(out) Then
                    iANIO_cuenta = CInt(out)
                End If

                Dim bkAccountingReportBal As New eBOOK.BusinessLayer.InternalBooks.CLS_AccountingSystemBAL
                Dim theAccountingReportObj As New eBOOK.EntityObjects.InternalBooks.CLS_AccountingSystemInfo
                ' A null result skips all SQL and shows the accounting-system message in the Else
                ' branch at the end.
                theAccountingReportObj = bkAccountingReportBal.GetEntityObjects(iANIO_cuenta)
                If Not theAccountingReportObj Is Nothing Then
                    Dim idBalanceGral As Integer = theAccountingReportObj.IdBalanceGeneral
                    Dim bkReportBal As New eBOOK.BusinessLayer.CLS_ReportBAL
                    Dim reportOBJ As New eBOOK.EntityObjects.CLS_ReportInfo
                    ' The stored procedure name comes from the balance report that the accounting
                    ' system points to. The same procedure serves every call below, and only @MES
                    ' and @YEAR change between calls.
                    Dim storedProcedure As String = bkReportBal.GetReport(idBalanceGral).StoredProcedure
                    Dim param As New Hashtable
                    param.Add("@MES", MES)
                    param.Add("@YEAR", ANIO)
                    param.Add("@CUENTA", CUENTA)
                    param.Add("@NIVEL", 0)
                    param.Add("@DEPTO", 0)
                    Dim ResultsTable As DataTable

                    ResultsTable = DataAccess.SqlHelper.GetTableFromStoredProcedure(storedProcedure, param, [GLOBAL].CONFIG.SystemConnectionString)
                    Dim resultados() As DataRow
                    SaldoMes1 = 0
                    ' Picks the procedure's row for CUENTA. With no match, the array is empty and
                    ' SaldoMes1 stays 0.
                    resultados = ResultsTable.Select("CveCtaContable=" & CUENTA)
                    If Not resultados Is Nothing Then
                        If resultados.Length > 0 Then
                            SaldoMes1 = resultados(0).Item("SALDOMENSUAL") - resultados(0).Item("CARGOS") + resultados(0).Item("CREDITOS")
                        Else
                        End If
                    End If

                    ' Steps back one month with a year wrap. Starting from MES = 2, ANIO = N, the
                    ' three calls use (2, N), (1, N) and (12, N - 1).
                    MES = MES - 1
                    If MES = 0 Then
                        MES = 12
                        ANIO = ANIO - 1
                    End If

                    param = Nothing
                    param = New Hashtable
                    param.Add("@MES", MES)
                    param.Add("@YEAR", ANIO)
                    param.Add("@CUENTA", CUENTA)
                    param.Add("@NIVEL", 0)
                    param.Add("@DEPTO", 0)

                    ResultsTable = DataAccess.SqlHelper.GetTableFromStoredProcedure(storedProcedure, param, [GLOBAL].CONFIG.SystemConnectionString)

                    SaldoMes2 = 0
                    resultados = Nothing
                    resultados = ResultsTable.Select("CveCtaContable=" & CUENTA)
                    If Not resultados Is Nothing Then
                        If resultados.Length > 0 Then
                            SaldoMes2 = resultados(0).Item("SALDOMENSUAL") - resultados(0).Item("CARGOS") + resultados(0).Item("CREDITOS")
                        Else
                        End If
                    End If

                    MES = MES - 1
                    If MES = 0 Then
                        MES = 12
                        ANIO = ANIO - 1
                    End If


                    param = Nothing
                    param = New Hashtable
                    param.Add("@MES", MES)
                    param.Add("@YEAR", ANIO)
                    param.Add("@CUENTA", CUENTA)
                    param.Add("@NIVEL", 0)
                    param.Add("@DEPTO", 0)

                    ResultsTable = DataAccess.SqlHelper.GetTableFromStoredProcedure(storedProcedure, param, [GLOBAL].CONFIG.SystemConnectionString)

                    SaldoMes3 = 0

                    resultados = Nothing
                    resultados = ResultsTable.Select("CveCtaContable=" & CUENTA)
                    If Not resultados Is Nothing Then
                        If resultados.Length > 0 Then
                            SaldoMes3 = resultados(0).Item("SALDOMENSUAL") - resultados(0).Item("CARGOS") + resultados(0).Item("CREDITOS")
                        Else
                        End If
                    End If

                    ' The DELETE and the INSERT go in one batch, so the account ends with exactly
                    ' one row. The row's values come only from this routine and not from any
                    ' previous row.
                    sqlupd = "DELETE FROM " & bookToUpdate & " WHERE cuenta='" & CUENTA & "';"
                    sqlupd = sqlupd & "INSERT INTO " & bookToUpdate & " (num_doc, anio, tipoinf, cuenta, depto, cuentaDepto, "
                    sqlupd = sqlupd & " TACU, TBALANCE1, TBALANCE2) "
                    ' By this point MES and ANIO have each been stepped back twice, so the
                    ' inserted anio is taken from ANOANTERIOR, the year passed in. With depto
                    ' '50', the stored cuentaDepto 390011010050 is what the cuentadepto formula
                    ' in obtainFormulas gives for this row.
                    sqlupd = sqlupd & " VALUES (1, " & ANOANTERIOR & ", 1, '" & CUENTA & "', '50', '" & CUENTA & "50',"
                    sqlupd = sqlupd & SaldoMes1 & "," & SaldoMes2 & "," & SaldoMes3 & ")"

                    If DataAccess.SqlHelper.ExecuteNonQuery(sqlupd, [GLOBAL].CONFIG.SystemConnectionString) < 0 Then
                        MessageBox.Show("Functions_insertaCuentaUtilidadPresenteEjercicio: Error query: " & sqlupd)
                    End If


                    'variable arreglo de doubles
                    'En un ciclo leer los 12 meses

                    Dim iix As Integer = 1
                    ' Indices 1 to 12 hold the month balances, and index 0 and index 13 are
                    ' unused. Months whose procedure result has no matching row keep the default
                    ' 0.
                    Dim aSaldos(13) As Double

                    aSaldos(0) = 0
                    For iix = 1 To 12
                        ' OBTENER EL SALDO DE LA CUENTA
                        If iix <= MESANTERIOR Then
                            param = Nothing
                            param = New Hashtable
                            param.Add("@MES", iix)
                            param.Add("@YEAR", ANOANTERIOR)
                            param.Add("@CUENTA", CUENTA)
                            param.Add("@NIVEL", 0)
                            param.Add("@DEPTO", 0)

                            ResultsTable = DataAccess.SqlHelper.GetTableFromStoredProcedure(storedProcedure, param, [GLOBAL].CONFIG.SystemConnectionString)

                            Dim SaldoCta As Double = 0
                            resultados = Nothing
                            resultados = ResultsTable.Select("CveCtaContable=" & CUENTA)
                            If Not resultados Is Nothing Then
                                If resultados.Length > 0 Then
                                    SaldoCta = resultados(0).Item("SALDOMENSUAL") - resultados(0).Item("CARGOS") + resultados(0).Item("CREDITOS")
                                    aSaldos(iix) = SaldoCta
                                Else
                                    'nada
                                End If
                            End If
                        Else
                            aSaldos(iix) = 0.0
                        End If
                    Next

                    Dim sqlupd2 As String = ""
                    sqlupd2 = "UPDATE " & bookToUpdate
                    sqlupd2 = sqlupd2 & " SET Ene=" & aSaldos(1) & ", Feb=" & aSaldos(2) & ", Mar=" & aSaldos(3) & ", Abr=" & aSaldos(4) & ", May=" & aSaldos(5) & ", Jun=" & aSaldos(6) & ","
                    sqlupd2 = sqlupd2 & "     Jul=" & aSaldos(7) & ", Ago=" & aSaldos(8) & ", Sep=" & aSaldos(9) & ", Oct=" & aSaldos(10) & ", Nov=" & aSaldos(11) & ", Dic=" & aSaldos(12)

                    sqlupd2 = sqlupd2 & " WHERE cuenta='" & CUENTA & "';"
                    ' Only the row inserted just above has this cuenta, and the result of this
                    ' update is not checked.
                    DataAccess.SqlHelper.ExecuteNonQuery(sqlupd2, [GLOBAL].CONFIG.SystemConnectionString)

                Else
                    MessageBox.Show("Functions_insertaCuentaUtilidadPresenteEjercicio: No encontré información de sistema contable" & bookToUpdate)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Functions_insertaCuentaUtilidadPresenteEjercicio: Error el ejecutar query " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' A single-call form of the routine above. It reads the report procedure once, for the MES and
    ''' ANIO as given, and replaces the 3900110100 row with one that carries only TACU. anio is the
    ''' year passed in, and no month columns or balance columns are written.
    ''' </summary>
    Public Sub insertaCuentaUtilidadPresenteEjercicio_ER_MesAnioAnterior(ByVal bookIdToUpdate As Integer, ByVal CVEEMPRESA As String, ByVal ANIO As Integer, ByVal MES As Integer)
        Dim bookToUpdate As String = ""
        ' Obtener del Book tabla a Actualizar


        Try

            If bookIdToUpdate > 0 Then
                Dim bkBAL As New eBOOK.BusinessLayer.CLS_Book
                Dim results As BookInfo = bkBAL.GetBook(bookIdToUpdate)
                If Not String.IsNullOrEmpty(results.HeaderTableName) Then
                    bookToUpdate = results.HeaderTableName
                Else
                    MessageBox.Show("insertaCuentaUtilidadPresenteEjercicio_ERAnioAnterior: No encontré información de book a actualizar " & bookToUpdate)
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            Dim sqlupd As Object
            Dim CUENTA As String = "3900110100"

            '**Calcula saldo de Utilidades Presente ejercicio */
            Dim SaldoMes1 As Double = 0, SaldoMes2 As Double = 0, SaldoMes3 As Double = 0
            '1.-obtengo empresa
            '2.- obtengo el idBloq de catalogo de cuentas del Sist Contable
            '4.-mandar invocar SP 
            '8.- consultar el Statem de la cuenta

            'Obtener información de catálogos 

            If CUENTA <> "" Then

                Dim iANIO_cuenta As Integer = 0
                ' Same report key as the balance-sheet routine: characters 2 to 4 of CVEEMPRESA,
                ' or 0 when they are not numeric.
                Dim out As String = Mid(CVEEMPRESA, 2, 3)
                If Microsoft.VisualBasic.IsNumeric(out) Then
                    iANIO_cuenta = CInt(out)
                End If

                Dim bkAccountingReportBal As New eBOOK.BusinessLayer.InternalBooks.CLS_AccountingSystemBAL
                Dim theAccountingReportObj As New eBOOK.EntityObjects.InternalBooks.CLS_AccountingSystemInfo
                theAccountingReportObj = bkAccountingReportBal.GetEntityObjects(iANIO_cuenta)
                If Not theAccountingReportObj Is Nothing Then
                    Dim idBalanceGral As Integer = theAccountingReportObj.IdBalanceGeneral
                    Dim bkReportBal As New eBOOK.BusinessLayer.CLS_ReportBAL
                    Dim reportOBJ As New eBOOK.EntityObjects.CLS_ReportInfo
                    Dim storedProcedure As String = bkReportBal.GetReport(idBalanceGral).StoredProcedure
                    Dim param As New Hashtable

                    param.Add("@MES", MES)
                    param.Add("@YEAR", ANIO)
                    param.Add("@CUENTA", CUENTA)
                    param.Add("@NIVEL", 0)
                    param.Add("@DEPTO", 0)
                    Dim ResultsTable As DataTable

                    ResultsTable = DataAccess.SqlHelper.GetTableFromStoredProcedure(storedProcedure, param, [GLOBAL].CONFIG.SystemConnectionString)
                    Dim resultados() As DataRow
                    SaldoMes1 = 0
                    resultados = ResultsTable.Select("CveCtaContable=" & CUENTA)
                    If Not resultados Is Nothing Then
                        If resultados.Length > 0 Then
                            SaldoMes1 = resultados(0).Item("SALDOMENSUAL") - resultados(0).Item("CARGOS") + resultados(0).Item("CREDITOS")
                        Else
                        End If
                    End If

                    ' DELETE and INSERT share one batch, so any earlier row for this account is
                    ' replaced rather than duplicated.
                    sqlupd = "DELETE FROM " & bookToUpdate & " WHERE cuenta='" & CUENTA & "';"
                    sqlupd = sqlupd & "INSERT INTO " & bookToUpdate & " (num_doc, anio, tipoinf, cuenta, depto, cuentaDepto, "
                    sqlupd = sqlupd & " TACU) "
                    sqlupd = sqlupd & " VALUES (1, " & ANIO & ", 1, '" & CUENTA & "', '50', '" & CUENTA & "50',"
                    sqlupd = sqlupd & SaldoMes1 & ")"

                    If DataAccess.SqlHelper.ExecuteNonQuery(sqlupd, [GLOBAL].CONFIG.SystemConnectionString) < 0 Then
                        MessageBox.Show("insertaCuentaUtilidadPresenteEjercicio_ERAnioAnterior: Error query: " & sqlupd)
                    End If

                Else
                    MessageBox.Show("insertaCuentaUtilidadPresenteEjercicio_ERAnioAnterior: No encontré información de sistema contable" & bookToUpdate)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("insertaCuentaUtilidadPresenteEjercicio_ERAnioAnterior: Error el ejecutar query " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' For a fixed list of 21 cuenta values, copies TACU into TMES, TBALANCE1 into TRESULTADOS1,
    ''' and the month columns Ene..Dic into TendMovtosMes01..12. Account 3900110100 is the row the
    ''' insertaCuentaUtilidad routines write. If this runs after calculateTendMovtosMes, it
    ''' overwrites the differences that routine stored for these accounts.
    ''' </summary>
    Public Sub updateCuentaUtilidadesEjercicios_ER(ByVal bookIdToUpdate As Integer)
        Dim bookToUpdate = ""
        ' Obtener del Book tabla a Actualizar
        Try
            If bookIdToUpdate > 0 Then
                Dim bkBAL As New eBOOK.BusinessLayer.CLS_Book
                Dim results As BookInfo = bkBAL.GetBook(bookIdToUpdate)
                If Not String.IsNullOrEmpty(results.HeaderTableName) Then
                    bookToUpdate = results.HeaderTableName
                Else
                    MessageBox.Show("updateCuentaUtilidadesEjercicios_ER: No encontré información de book a actualizar " & bookToUpdate)
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            Dim UpdStmt1 As Object = "TMES = TACU"
            Dim UpdStmt2 As Object = "TRESULTADOS1 = TBALANCE1 "
            Dim UpdStmt3 As Object = "TendMovtosMes01 = Ene, TendMovtosMes02 = Feb, TendMovtosMes03 = Mar, TendMovtosMes04 = Abr, TendMovtosMes05 = May, TendMovtosMes06 = Jun,"
            UpdStmt3 = UpdStmt3 & "TendMovtosMes07 = Jul, TendMovtosMes08 = Ago, TendMovtosMes09 = Sep, TendMovtosMes10 = Oct, TendMovtosMes11 = Nov, TendMovtosMes12 = Dic"
            ' The three fragments are joined with ", ". UpdStmt2 already ends in a space, and
            ' UpdStmt3 is built in two pieces whose junction relies on the trailing comma after
            ' "Jun".
            Dim sqlupd As Object = "UPDATE " & bookToUpdate & " SET " & UpdStmt1 & ", " & UpdStmt2 & ", " & UpdStmt3
            sqlupd = sqlupd & " WHERE "
            sqlupd = sqlupd & "    CUENTA = '3150110300' OR CUENTA = '3150110400' OR CUENTA = '3150110500' OR CUENTA = '3150110600' OR CUENTA = '3150110700' OR CUENTA = '3150110800'"
            sqlupd = sqlupd & " OR CUENTA = '3150110900' OR CUENTA = '3150111000' OR CUENTA = '3150111100' OR CUENTA = '3150111200' OR CUENTA = '3150111300' OR CUENTA = '3150111400'"
            sqlupd = sqlupd & " OR CUENTA = '3150111500' OR CUENTA = '3150111600' OR CUENTA = '3150111700' OR CUENTA = '3150111800' OR CUENTA = '3150111900' OR CUENTA = '3150112000'"
            sqlupd = sqlupd & " OR CUENTA = '3111110100'"
            sqlupd = sqlupd & " OR CUENTA = '3112110100'"
            sqlupd = sqlupd & " OR CUENTA = '3900110100'"

            If DataAccess.SqlHelper.ExecuteNonQuery(sqlupd, [GLOBAL].CONFIG.SystemConnectionString) < 0 Then
                MessageBox.Show("updateCuentaUtilidadesEjercicios_ER: Error query: " & sqlupd)
            End If
        Catch ex As Exception
            MessageBox.Show("updateCuentaUtilidadesEjercicios_ER: Error el ejecutar query " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Merges the rows of a real book and a plan book by trimmed cuentadepto, computes the two
    ''' differences for each key, and replaces the whole contents of TempVariationBookObj's table in
    ''' one transaction. loadArguments must have run first, because both the destination table and
    ''' the cve_bloq value come from it.
    ''' </summary>
    Public Sub calculateVariation(idBookReal As Object, idBookPlan As Object)

        If idBkTempVariation_99.ToString.Trim() = "" Then
            Exit Sub
        End If


        Dim bookReal As String = ""
        Dim bookPlan As String = ""
        Dim bookToUpdate As Object


        '1)Lectura de datos
        Dim bkParams As New BookInfo : bkParams.Id = idBookReal
        Dim bkBAL As New eBOOK.BusinessLayer.CLS_Book
        Dim BkRealtResults As List(Of BookInfo) = bkBAL.FindBy(bkParams)
        If Not BkRealtResults Is Nothing AndAlso BkRealtResults.Count > 0 Then
            bookReal = BkRealtResults(0).HeaderTableName.Trim()
        Else
            MessageBox.Show("Functions_calculateVariation: No encontré información de book a actualizar " & idBookReal)
            Exit Sub
        End If

        Dim bkParamsP As New BookInfo : bkParamsP.Id = idBookPlan
        Dim BkPlantResults As List(Of BookInfo) = bkBAL.FindBy(bkParamsP)
        If Not BkPlantResults Is Nothing AndAlso BkPlantResults.Count > 0 Then
            bookPlan = BkPlantResults(0).HeaderTableName.Trim()
        Else
            MessageBox.Show("Functions_calculateVariation: No encontré información de book a actualizar " & idBookPlan)
            Exit Sub
        End If

        '============================================
        '2)Obtener saldos Mensuales-Anuales de Reales
        'y Mensual-Acumulados del Presupuesto

        Dim records As New Dictionary(Of String, Account)



        Dim Qry As String = "SELECT anio, tipoinf, cuenta, depto, sucursal, cuentadepto,tmes,tacu FROM " & bookReal
        Dim Tbl As DataTable = DataAccess.SqlHelper.ExecuteDatatable(Qry, [GLOBAL].CONFIG.SystemConnectionString)
        If Tbl Is Nothing Then
            MessageBox.Show("Functions_calculateVariation: Error el ejecutar query " & Qry)
            Exit Sub
        End If

        Dim idx As Integer = 0, id As String = ""
        If Tbl.Rows.Count > 0 Then
            For idx = 0 To Tbl.Rows.Count - 1
                id = ""
                id = Tbl.Rows(idx).Item("cuentadepto").ToString.Trim
                ' The descriptive fields come from the first row seen for a key. A later duplicate
                ' row in the same book only overwrites the numeric values assigned below.
                If Not records.ContainsKey(id) Then
                    records.Add(id, getRecordData(Tbl.Rows(idx)))
                End If
                With records(id)
                    .MonthBalance = Tbl.Rows(idx).Item("tmes")
                    .AccumulatedBalance = Tbl.Rows(idx).Item("tacu")
                End With
            Next
        End If
        Tbl.Clear()

        Qry = "SELECT anio, tipoinf, cuenta, depto, sucursal, cuentadepto, tacu, t00  FROM " & bookPlan
        Tbl = DataAccess.SqlHelper.ExecuteDatatable(Qry, [GLOBAL].CONFIG.SystemConnectionString)
        If Tbl Is Nothing Then
            MessageBox.Show("Functions_calculateVariation: Error el ejecutar query " & Qry)
            Exit Sub
        End If

        If Tbl.Rows.Count > 0 Then
            For idx = 0 To Tbl.Rows.Count - 1
                id = ""
                id = Tbl.Rows(idx).Item("cuentadepto").ToString.Trim
                If Not records.ContainsKey(id) Then
                    records.Add(id, getRecordData(Tbl.Rows(idx)))
                End If
                With records(id)
                    ' From the plan book, tacu becomes MonthBudget and t00 becomes
                    ' AccumulatedBudget. These are paired with the real book's tmes and tacu in
                    ' the difference loop below.
                    .MonthBudget = Tbl.Rows(idx).Item("tacu")
                    .AccumulatedBudget = Tbl.Rows(idx).Item("t00")
                End With
            Next
        End If


        '----------------------------------------
        For Each key As String In records.Keys
            With records(key)
                ' The real tmes minus the plan tacu gives Sal00Balance, and the real tacu minus
                ' the plan t00 gives Sal00Budget. For example, tmes 120 against a plan tacu of 100
                ' gives 20, and the sign flips to -20 when the key starts with 5 or 6.
                .Sal00Balance = .MonthBalance - .MonthBudget
                .Sal00Budget = .AccumulatedBalance - .AccumulatedBudget
                'si cta variación empieza con 5 o 6 multiplicar por (-1)
                If Mid(key, 1, 1) = "5" Or Mid(key, 1, 1) = "6" Then
                    .Sal00Balance = .Sal00Balance * -1
                    .Sal00Budget = .Sal00Budget * -1
                Else

                End If
            End With
        Next

        bookToUpdate = TempVariationBookObj.HeaderTableName

        ' xact_abort makes any failing statement roll back the whole batch, so the delete and the
        ' inserts either all apply or none do. The old rows are removed only when the new ones are
        ' written.
        Qry = "set xact_abort on; begin tran; " & "delete from " & bookToUpdate & ";" & vbCrLf


        Try
            For Each key As String In records.Keys
                With records(key)

                    ' One INSERT per record, appended to the same batch string. Text fields have
                    ' their quotes doubled, while the numbers are placed unquoted using their
                    ' default string form.
                    Qry = Qry & "INSERT INTO " & bookToUpdate & " (cve_bloq, fha_alta, usuario, " & _
                                "actualizado, numdocpadre, blqpadre, cont_enc," & _
                                "anio, tipoinf, cuenta, depto, sucursal, cuentadepto, " & _
                                "tmesreal,tacureal, tvariacReal," & _
                                "tmesplan,tacuplan, tvariacPlan)" & _
                                "VALUES " & _
                                "(" & "'" & idBkTempVariation_99 & "'," & _
                                 "getdate()," & _
                                 "'LORVAVEX'," & _
                                 "0," & _
                                 "0," & _
                                 "0," & _
                                 "1," & _
                                 "'" & .year.Replace("'", "''") & "'," & _
                                 "'" & .infoType.Replace("'", "''") & "'," & _
                                 "'" & .account.Replace("'", "''") & "'," & _
                                 "'" & .dept.Replace("'", "''") & "'," & _
                                 "'" & .branch.Replace("'", "''") & "'," & _
                                 "'" & key.Replace("'", "''") & "'," & _
                                 .MonthBalance & "," & _
                                 .AccumulatedBalance & "," & _
                                 .Sal00Balance & "," & _
                                 .MonthBudget & "," & _
                                 .AccumulatedBudget & "," & _
                                 .Sal00Budget & ");" & vbCrLf
                End With
            Next
            'end of cycle

            Qry = Qry & "update " & bookToUpdate & " set num_doc=cve_enc;"

            Qry = Qry & "commit tran;"
            ' The affected-row count is ignored, so only an exception produces a message here.
            DataAccess.SqlHelper.ExecuteNonQuery(Qry, [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            MessageBox.Show("Error en Functions_calculateVariation : " & ex.Message & vbCrLf & "query:" & Qry, "Aviso")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the descriptive columns shared by both books, trimmed. A DBNull value becomes ""
    ''' through ToString, and the numeric fields are left for the caller to assign.
    ''' </summary>
    Private Function getRecordData(ByVal row As DataRow) As Account
        Return New Account() With {
                    .account = row("cuenta").ToString().Trim(),
                    .branch = row("sucursal").ToString().Trim(),
                    .dept = row("depto").ToString().Trim(),
                    .infoType = row("tipoinf").ToString().Trim(),
                    .year = row("anio").ToString().Trim()
                    }
    End Function

    ''' <summary>
    ''' Runs the month close for one company and year. It loads the configuration, builds the
    ''' month's formulas, applies them to the real book, the plan book and any history book,
    ''' subtracts sal00 in the statistic accounts of the real book, and then records company
    ''' description, year and month name in dbSessWorkSpace for the branch-menu report and the
    ''' current user. A failure in any lookup shows a message and ends the method, but the book
    ''' updates already made stay applied.
    ''' </summary>
    Public Sub calculateBooksCierreMes(ByVal bookIDRealtoUpdate As Object, ByVal bookIDPlantoUpdate As Object,
                                       ByVal monthNumber As Object, ByVal empresa As Object, ByVal año As Object)

        Dim bookRealId As Object = bookIDRealtoUpdate '16 value;
        Dim bookPlanId As Object = bookIDPlantoUpdate '17 value;
        Dim mes As Object = monthNumber ' 12,
        Dim bizDesc As Object = empresa ' 13,
        Dim bizYear As Object = año
        Dim monthName As Object
        monthName = ""
        'obtengo la formula de cada mes
        loadArguments()   'Carga arrreglos de formulas
        formulass.Clear()
        ' obtainFormulas appends to the shared list, and the same list is then handed to each
        ' calculateBook call below.
        obtainFormulas(mes)
        '16  Actualizo las formulas del mes vigente en el Book Real
        calculateBook(bookRealId, formulass)
        '17 Actualizo las formulas del mes vigente en el Book Plan
        calculateBook(bookPlanId, formulass)
        '18 Actualizar Historicos y Ultimos
        calculateEstadistic(bookRealId)
        '19 ENVIAR UNO X UNO LOS BOOKS NECESARIOS RESPECTO A LA EMPRESA ESPECIFICADA
        Dim BookTablet As String = 0
        ' obtainBookHist returns 0 when no history book matches, and in that case the history
        ' calculation is skipped.
        BookTablet = obtainBookHist(empresa, año)

        If BookTablet > 0 Then
            calculateBook(BookTablet, formulass)
        End If

        'obtener tablero del menu de sucursales, para llenar el libro de version: TEMP_TABLERO_INFO_SESSION_CUADERNOS
        Dim dt As DataTable
        ' Finds the report that belongs to the branch-menu dashboard: first the dashboard's
        ' cvebloq20, then the first active dbConf_Reportes row for that value.
        Dim queryDBorad As String = "SELECT cvebloq20 FROM dbEfConf20 WHERE id = " & IdDashBoardMenuSucurs_99 & " AND estatus = 'A';"
        Try
            dt = DataAccess.SQLHelper.ExecuteDataTable(queryDBorad, [GLOBAL].CONFIG.SystemConnectionString)
            If dt Is Nothing Then
                System.Windows.Forms.MessageBox.Show("calculateBooksCierreMes: Error el ejecutar query1 " & queryDBorad)
                Exit Sub
            ElseIf dt.Rows.Count = 0 Then
                System.Windows.Forms.MessageBox.Show("calculateBooksCierreMes: Error el ejecutar query2 " & queryDBorad)
                Exit Sub
            End If

            Dim tblReporte As Integer = dt.Rows(0).Item("cvebloq20")
            dt.Clear()

            queryDBorad = "SELECT id FROM dbConf_Reportes WHERE tablero = " & tblReporte & "AND estatus = 'A';"
            dt = DataAccess.SQLHelper.ExecuteDataTable(queryDBorad, [GLOBAL].CONFIG.SystemConnectionString)

            If dt Is Nothing Then
                System.Windows.Forms.MessageBox.Show("calculateBooksCierreMes: Error el ejecutar query3 " & queryDBorad)
                Exit Sub
            End If
            If dt.Rows.Count = 0 Then
                System.Windows.Forms.MessageBox.Show("calculateBooksCierreMes: Error el ejecutar query4 " & queryDBorad)
                Exit Sub
            End If

            Dim reporte As Integer = dt.Rows(0).Item("id")
            dt.Clear()

            ' Looks up the company's description in the company book by ClaveHotel. That
            ' description is what the export routines later use to find the company key again.
            queryDBorad = "SELECT DescripcionHote FROM " & CompanyBookObj.HeaderTableName.Trim() & " WHERE ClaveHotel = '" & empresa.ToString().Trim().Replace("'", "''") & "' AND num_doc > 0;"
            dt = DataAccess.SQLHelper.ExecuteDataTable(queryDBorad, [GLOBAL].CONFIG.SystemConnectionString)

            If dt Is Nothing Then
                System.Windows.Forms.MessageBox.Show("calculateBooksCierreMes: Error el ejecutar query5 " & queryDBorad)
                Exit Sub
            End If
            If dt.Rows.Count = 0 Then
                System.Windows.Forms.MessageBox.Show("calculateBooksCierreMes: Error el ejecutar query6 " & queryDBorad)
                Exit Sub
            End If

            bizDesc = dt.Rows(0).Item("DescripcionHote")
            ' nameOfMonth returns the uppercase Spanish name, so 3 is stored as "MARZO".
            ' numberOfMonth compares without regard to case, which lets the export routines turn
            ' it back into 3.
            monthName = nameOfMonth(monthNumber)
            ' Adds 2000 to año, so aditional_info2 holds a four-digit year when año is a two-digit
            ' year number.
            bizYear += 2000
            Dim aditional1 As Object = "aditional_info1 = '" & bizDesc.ToString().Trim().Replace("'", "''") & "'"
            Dim aditional2 As Object = "aditional_info2 = '" & bizYear.ToString().Trim() & "'"
            Dim aditional3 As Object = "aditional_info3 = '" & monthName.ToString().Trim() & "'"

            dt.Clear()
            ' The session row is keyed by report id and the user's uppercase initials. The code
            ' inserts a row when none exists and updates it otherwise, so each report and user
            ' pair keeps one row. The export routines read AditionalInfo1 to 3 as company
            ' description, year and month name, which matches the order written here.
            queryDBorad = "SELECT * FROM dbSessWorkSpace  WHERE wsreport_id = " & reporte & " AND user_ini = '" & [GLOBAL].gUsuario.Iniciales.ToUpper().Trim().Replace("'", "''") & "'"
            dt = DataAccess.SQLHelper.ExecuteDataTable(queryDBorad, [GLOBAL].CONFIG.SystemConnectionString)

            If dt Is Nothing Then
                System.Windows.Forms.MessageBox.Show("calculateBooksCierreMes: Error el ejecutar query7 " & queryDBorad)
                Exit Sub
            End If

            If dt.Rows.Count = 0 Then
                queryDBorad = "INSERT INTO  dbSessWorkSpace (wsreport_id, user_ini,aditional_info1,aditional_info2,aditional_info3) VALUES (" & reporte & ", '" & [GLOBAL].gUsuario.Iniciales.ToUpper().Trim().Replace("'", "''") & "', '" & bizDesc.ToString().Trim().Replace("'", "''") & "', '" & bizYear.ToString().Trim() & "', '" & monthName.ToString().Trim() & "')"
            Else
                queryDBorad = "UPDATE dbSessWorkSpace SET " & aditional1 & " , " & aditional2 & " , " & aditional3 & " WHERE wsreport_id = " & reporte & " AND user_ini = '" & [GLOBAL].gUsuario.Iniciales.ToUpper().Trim().Replace("'", "''") & "'"
            End If

            If DataAccess.SqlHelper.ExecuteNonQuery(queryDBorad, [GLOBAL].CONFIG.SystemConnectionString) < 0 Then
                MessageBox.Show("calculateBooksCierreMes: Error query8: " & queryDBorad)
            End If

        Catch ex As Exception
            MessageBox.Show("calculateBooksCierreMes: Error el ejecutar query9 " & queryDBorad & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Reads the month book row whose cvemes is the two-digit month and appends six SQL fragments
    ''' to formulass in a fixed order: the t00, tmes and tacu column values, a fixed cuentadepto
    ''' formula, the tmesant value, and the tnombremes value after its apostrophes are collapsed.
    ''' All six values are read before the first Add, so any failure appends nothing, and
    ''' calculateBook then stops on the empty list.
    ''' </summary>
    Public Sub obtainFormulas(ByVal monthNumber As Object)
        'obtengo los mapeos para las variables
        'CAlcular en UTLIMOS
        Dim keyFieldName As String = "cvemes"
        Dim DataTable As Object = MonthBookObj.HeaderTableName
        Dim query As String
        Dim tablex As DataTable
        Dim fieldNameT00 As String = ""
        Dim fieldNametMes As String = ""
        Dim fieldNametAcum As String = ""
        Dim fieldNametmesAnt As String = ""
        Dim fieldNamenombreMes As String = ""
        Dim fieldValuenombreMes As String = ""
        Dim columnT00 As String = "t00"
        Dim columnTMes As String = "tmes"
        Dim columnTAcu As String = "tacu"
        Dim columnTMesAnt As String = "tmesant"
        Dim columnTNombreMes As String = "tnombremes"
        Dim columnNombreMes As String = "nombremes"

        'Second connection to retrieve the formula defined in the month
        '(Now, the tipe of relationship between dashboard and formulas (columns of the month book), is
        '1 Dashboard to 1 Login to -n- Columns (maybe more in the future)
        query = "SELECT * FROM " & DataTable & " where " & keyFieldName & "='" & Format(monthNumber + 0, "00") & "';"
        Try
            tablex = DataAccess.SqlHelper.ExecuteDatatable(query, [GLOBAL].CONFIG.SystemConnectionString)
            If tablex Is Nothing Then
                MessageBox.Show("obtainFormulas: Error el ejecutar query " & query)
                Exit Sub
            End If
            If tablex.Rows.Count = 0 Then
                System.Windows.Forms.MessageBox.Show("obtainFormulas: Error el ejecutar query " & query)

                Exit Sub
            End If

            ' Each column holds a complete "column = expression" fragment, which calculateBook
            ' joins into its SET list without changes.
            fieldNameT00 = tablex.Rows(0).Item(columnT00)
            fieldNametMes = tablex.Rows(0).Item(columnTMes)
            fieldNametAcum = tablex.Rows(0).Item(columnTAcu)
            fieldNametmesAnt = tablex.Rows(0).Item(columnTMesAnt)
            fieldNamenombreMes = tablex.Rows(0).Item(columnTNombreMes)
            fieldValuenombreMes = tablex.Rows(0).Item(columnNombreMes)
            'llenar arrreglo
            Dim i As Integer
            Dim Formula As String = ""
            Dim FormulaMes As String = ""
            Dim apostrofe As Boolean = False

            ' Collapses each run of consecutive apostrophes into one. For example, "a''b" and
            ' "a'''b" both become "a'b", while single apostrophes stay as they are.
            For i = 1 To Len(fieldNamenombreMes)
                If Mid(fieldNamenombreMes, i, 1) = "'" Then
                    If Mid(fieldNamenombreMes, i, 1) = "'" And apostrofe = True Then
                        'nada
                    Else
                        apostrofe = True
                        FormulaMes = FormulaMes & Mid(fieldNamenombreMes, i, 1)
                    End If
                Else
                    apostrofe = False
                    FormulaMes = FormulaMes & Mid(fieldNamenombreMes, i, 1)
                End If
            Next

            fieldNamenombreMes = FormulaMes

            formulass.Add(fieldNameT00)
            formulass.Add(fieldNametMes)
            formulass.Add(fieldNametAcum)
            ' Appends the last two characters of '0' + depto to the trimmed cuenta. depto '5'
            ' gives the suffix '05', and depto '50' gives '50'.
            formulass.Add("cuentadepto = LTRIM(RTRIM(cuenta)) + SUBSTRING('0' + depto,LEN('0' + depto) - 1,2)")
            formulass.Add(fieldNametmesAnt)
            formulass.Add(fieldNamenombreMes)

        Catch ex As Exception
            MessageBox.Show("obtainFormulas: Error el ejecutar query " & query & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Finds the history book by an exact name: codNumPlantilla_99, then "H" followed by three
    ''' spaces, then the trimmed company and year, then two trailing spaces. The padding is part of
    ''' the match. empresa and año are trimmed late-bound, so they must hold strings. The method
    ''' returns the first match's Id, or 0 when there is no match or the Id is not positive; only
    ''' the second case shows a message.
    ''' </summary>
    Public Function obtainBookHist(ByVal empresa As Object, ByVal año As Object)
        Dim id As Integer = 0
        Dim cuaderno As String


        Dim hote As String = "H   "
        cuaderno = codNumPlantilla_99 & hote & empresa.trim & año.trim & "  "

        Dim QryBKInfo As New BookInfo : QryBKInfo.Name = cuaderno
        Dim BkResults As List(Of BookInfo) = New eBOOK.BusinessLayer.CLS_Book().FindBy(QryBKInfo)
        If Not BkResults Is Nothing AndAlso BkResults.Count > 0 Then
            id = BkResults(0).Id
            If id > 0 Then
                Return id
            Else
                MessageBox.Show("obtainBookHist: No se encontró Id del Book:  " & cuaderno)
                Return 0
            End If
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Wraps the Excel export. It returns the folder path reported by generateExcelFile, or Nothing
    ''' when that call fails.
    ''' </summary>
    Public Function GeneraCuadernoEnSilencioso(ByVal idBookCuaderno As Integer, tipoCuaderno As String, Optional barraProgress As ProgressBar = Nothing) As String
        Dim resultado As String = Nothing
        Try
            resultado = generateExcelFile(idBookCuaderno, tipoCuaderno, barraProgress)
        Catch ex As Exception
            MessageBox.Show("Error en funcion GeneraCuadernoEnSilencioso: " & ex.Message)
        End Try
        Return resultado
    End Function

#End Region

#Region "Mark as comment, will be replaced by CLS_excel in WinControls"
    'Obtener el cuaderno de excel para todos los tableros de TODAS las empresas
    'Pasar el nombre de la propiedad en Configuracion de Reportes que indica cuáles pueden salir Default para el proceso de actualización de cuadernos a excel
    'Pasar los valores de
    '   IdDashBoardMenuSucurs_99 Integer
    '   IdDashBoardMenuConsejo_99 Integer

    '-----------------------------------------------------------------------------------

    Public Function generateExcelFile(ByVal idTablero As Integer, tipoCuaderno As String, Optional barraProgress As ProgressBar = Nothing) As String
        ' The public entry starts with an empty list of generated ids. The private overload grows
        ' this list ByRef through all of its recursive calls.
        Dim generatedBoards() As Integer = {}
        Return generateExcelFile(idTablero, generatedBoards, tipoCuaderno, barraProgress)
    End Function

    ''' <summary>
    ''' Exports one dashboard to Excel under StartupPath\USERS\CUADERNO, in a folder chosen by
    ''' tipoCuaderno and named from the session workspace values. After a successful save it writes
    ''' a second copy into a nested company\year_month folder, records the id, and, for the two menu
    ''' dashboards, recurses into each active annex board not yet generated. It returns the first
    ''' folder path, "" when the dashboard has no rows, and Nothing on a missing company key or an
    ''' exception.
    ''' </summary>
    Private Function generateExcelFile(ByVal idTablero As Integer, ByRef generatedBoards() As Integer, tipoCuaderno As String, Optional barraProgress As ProgressBar = Nothing) As String
        Dim resultado As String = Nothing

        Dim oBoard As New eBook.BusinessLayer.CLS_DashBoard(idTablero)

        Dim row As DataRow
        Dim tableStorageDirectory As String = ""
        Dim passHasBeenGenerated As Boolean = False
        Try
            Dim dtDashboard As DataTable = oBoard.GetInitialPresentation()

            '' Remover campos de crystal opcionales
            If dtDashboard.Columns.Contains("campoCrystal1") Then
                dtDashboard.Columns.Remove("campoCrystal1")
            End If
            If dtDashboard.Columns.Contains("campoCrystal2") Then
                dtDashboard.Columns.Remove("campoCrystal2")
            End If
            If dtDashboard.Columns.Contains("campoCrystal3") Then
                dtDashboard.Columns.Remove("campoCrystal3")
            End If

            ' 29/AGO/2022 se removera la columna CUENTACONTABLE del cuaderno 
            If dtDashboard.Columns.Contains("CUENTACONTABLE") Then
                dtDashboard.Columns.Remove("CUENTACONTABLE")
            End If
            'Se obtiene Informacion de la session del Workspace
            Dim aditional1 = oBoard.WorkSpace.GetSessionWorkSpaceInfo().AditionalInfo1.Trim()
            Dim aditional2 = oBoard.WorkSpace.GetSessionWorkSpaceInfo().AditionalInfo2.Trim()
            Dim aditional3 = oBoard.WorkSpace.GetSessionWorkSpaceInfo().AditionalInfo3.Trim()

            If Not dtDashboard Is Nothing AndAlso dtDashboard.Rows.Count > 0 Then
                'Renombrar el encabezado de la columna para mantener la versión actual
                If dtDashboard.Columns.Contains("DISPLAYMEMBER") Then
                    dtDashboard.Columns("DISPLAYMEMBER").ColumnName = "NIVEL"
                End If

                'remover columnas que no se usarán para el Excel
                If dtDashboard.Columns.Contains("VALUEMEMBER") Then dtDashboard.Columns.Remove(dtDashboard.Columns("VALUEMEMBER"))
                If dtDashboard.Columns.Contains("DEPTOMEMBER") Then dtDashboard.Columns.Remove(dtDashboard.Columns("DEPTOMEMBER"))
                If dtDashboard.Columns.Contains("ANEXO") Then dtDashboard.Columns.Remove(dtDashboard.Columns("ANEXO"))
                If dtDashboard.Columns.Contains("ANEXO_ICON") Then dtDashboard.Columns.Remove(dtDashboard.Columns("ANEXO_ICON"))

                'Determinar la ruta donde se almacena el archivo de Excel 

                Dim ProgDirectory As String = "CUADERNO\"
                tableStorageDirectory = Application.StartupPath & "\USERS\" & ProgDirectory

                'Obtener carpeta de la empresa
                Dim internalCompanyName As String = obtainInternalCveCompany(aditional1.Trim)
                If internalCompanyName.Trim = "" Then
                    MessageBox.Show("functions_generateExcelFile: No se encontró 'clave interna' de la Empresa")

                    ' Leaving here returns Nothing and writes no file.
                    Exit Function
                End If
                'directory to save the report
                Dim strAditional1AditionalInfo2 As String = Str(aditional2.Trim()).Trim & "_" & Format(numberOfMonth(aditional3.Trim()), "00")
                ' An empty tipoCuaderno uses EFconsoft\, "S" uses the company key and then the
                ' year_month folder, and "C" uses CONSEJO\ and then the year_month folder. Any
                ' other value keeps the base CUADERNO folder.
                If tipoCuaderno = "" Then tableStorageDirectory &= "EFconsoft\"
                If tipoCuaderno = "S" Then
                    tableStorageDirectory &= internalCompanyName.Trim & "\"
                    tableStorageDirectory &= strAditional1AditionalInfo2 & "\"
                End If
                If tipoCuaderno = "C" Then
                    tableStorageDirectory &= "CONSEJO\"
                    tableStorageDirectory &= strAditional1AditionalInfo2 & "\"
                End If

                'createDirectory if do not exists
                If Not IO.Directory.Exists(tableStorageDirectory) Then
                    IO.Directory.CreateDirectory(tableStorageDirectory)
                End If

                'Obtener descripción amplia de la empresa
                Dim stringCompanyLargeDescription As String = obtainLargeDescriptionCompany(aditional1.Trim)
                If stringCompanyLargeDescription.Trim = "" Then
                    stringCompanyLargeDescription = "NOT_FOUND"
                End If


                Dim companyName As String
                Dim lenInfo1 As Integer
                lenInfo1 = Len(aditional1.Trim())
                ' The company name is forced to exactly 10 characters. "ABC" is padded with 7
                ' spaces, and longer names are cut to their first 10 characters.
                If lenInfo1 < 10 Then
                    companyName = aditional1.Trim() & Space(10 - lenInfo1)
                Else
                    companyName = Mid(aditional1.Trim(), 1, 10)
                End If

                'Obtener el año del quaderno y su respectivo mes para obtener los días rastrear los días del mes
                Dim year As Integer = Str(aditional2.Trim)
                Dim month As Integer = numberOfMonth(aditional3.Trim)
                ' numberOfMonth returns 0 for an unrecognised month name. DaysInMonth then throws,
                ' and the outer Catch reports the error and returns Nothing.
                Dim DaysInMonth = Date.DaysInMonth(year, month)

                'Llenar los datos de la tabla con el encabezado necesario para el libro de excel



                Dim dtAux As DataTable = dtDashboard.Clone()

                row = dtAux.NewRow()
                row(0) = "   INFO1: " & companyName & " / " & stringCompanyLargeDescription
                dtAux.Rows.Add(row)

                row = dtAux.NewRow()
                row(0) = "   INFO2: " & aditional2.Trim()
                dtAux.Rows.Add(row)

                row = dtAux.NewRow()
                row(0) = "   INFO3: (" & Str(DaysInMonth).Trim() & ") " & aditional3.Trim()
                dtAux.Rows.Add(row)

                'Agregar Importar los datos del DataTable donde tengan información
                For Each dataRow As DataRow In dtDashboard.Rows
                    Dim addRowToAuxTable As Boolean = True
                    ' When the board disallows zeros, a row is kept only if RowHasData finds a
                    ' value in one of the accumulator columns.
                    If Not oBoard.AllowZeros Then
                        addRowToAuxTable = RowHasData(dataRow, oBoard.Acumulator.Columns)
                    End If

                    If addRowToAuxTable Then
                        dtAux.ImportRow(dataRow)
                    End If
                Next
                Dim excelFileName As String = ""
                If tipoCuaderno = "" Then excelFileName = internalCompanyName.Trim & "_" & oBoard.Id & "_" & oBoard.Name
                If tipoCuaderno = "S" Then excelFileName = oBoard.Id & "_" & oBoard.Name
                If tipoCuaderno = "C" Then excelFileName = internalCompanyName.Trim & "_" & oBoard.Id & "_" & oBoard.Name
                If LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.Save2ExcelFile(dtAux, tableStorageDirectory, excelFileName) = 0 Then 'Exito: 0
                    Dim folder As String = ""
                    ' The second copy goes under the first folder. For "S" the path becomes
                    ' CUADERNO\key\Y_MM\key\Y_MM\.
                    folder = tableStorageDirectory & internalCompanyName.Trim & "\" & strAditional1AditionalInfo2.Trim & "\"
                    If Not IO.Directory.Exists(folder) Then
                        IO.Directory.CreateDirectory(folder)
                    End If

                    LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.Save2ExcelFile(dtAux, folder, excelFileName)

                    'Controlar Barra de Progreso
                    If barraProgress IsNot Nothing Then barraProgress.Refresh() : Application.DoEvents()

                    ' Grows the array by one and stores this board's id in the new last slot.
                    ' Because the array is ByRef, every level of the recursion sees the grown
                    ' list.
                    ReDim Preserve generatedBoards(generatedBoards.Length)
                    generatedBoards(generatedBoards.Length - 1) = idTablero

                    'ValidarTableros de tipo Menú para generar los etableros contenidos
                    If idTablero = IdDashBoardMenuSucurs_99 Or idTablero = IdDashBoardMenuConsejo_99 Then
                        Dim dtAnexos As DataTable = DataAccess.SqlHelper.ExecuteDatatable("select board.id as id, board.nombre20 as nombre from " & oBoard.ConfigurationTable.Trim & " conf left outer join dbefconf20 board on rtrim(conf.anexo) = rtrim(board.nombre20) where conf.anexo is not null and board.estatus = 'A' and board.forrep20 = 'R'", [GLOBAL].CONFIG.SystemConnectionString)
                        If Not dtAnexos Is Nothing Then
                            If dtAnexos.Rows.Count > 0 Then
                                For Each boardToGenerate As DataRow In dtAnexos.Rows
                                    passHasBeenGenerated = False
                                    ' Scans the generated ids so that no board is exported twice.
                                    ' The current board's id is recorded before this loop, so a
                                    ' menu that lists itself is skipped too.
                                    For i As Integer = 0 To generatedBoards.Length - 1
                                        If generatedBoards(i) = boardToGenerate("id") Then
                                            passHasBeenGenerated = True
                                        End If
                                    Next
                                    '31/08/2022 se modifica la llamada para incluir el tipo de cuaderno que originalmente se pide
                                    If passHasBeenGenerated = False Then generateExcelFile(boardToGenerate("id"), generatedBoards, tipoCuaderno, barraProgress) 'Enviar a generar el tablero
                                Next
                            End If
                        End If
                    End If

                End If
            End If

            ' Recursive calls discard their own return value, so the caller receives only this
            ' board's folder.
            resultado = tableStorageDirectory

        Catch ex As Exception
            MessageBox.Show("FUNCTIONS_generateExcelFile(" & ex.TargetSite.Name & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return resultado

    End Function

    ''' <summary>
    ''' Returns True at the first accumulator column that also exists in the row's table and holds
    ''' DBNull or a non-zero value. DBNull therefore counts as data. When every shared column is 0,
    ''' or no column is shared, the result is False.
    ''' </summary>
    Private Function RowHasData(Row As DataRow, Columns As DataColumnCollection) As Boolean
        For Each col As DataColumn In Columns
            If Row.Table.Columns.Contains(col.ColumnName) AndAlso (IsDBNull(Row(col.ColumnName)) OrElse (Row(col.ColumnName) <> 0)) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Opens a board's formatted Excel file from the same folder that generateExcelFile uses for
    ''' "S" and "C". When the file is not there, the method downloads the board's attached file into
    ''' that folder and opens it only if the download produced a file. Other tipoCuaderno values
    ''' look in the base CUADERNO folder.
    ''' </summary>
    Public Sub showExcelFileSpecialPath(Tablero As eBook.BusinessLayer.CLS_DashBoard, tipoCuaderno As String)
        Dim tableStorageDirectory As String = ""
        Dim ProgDirectory As String = "CUADERNO\"
        tableStorageDirectory = Application.StartupPath & "\USERS\" & ProgDirectory

        'Se obtiene Informacion de la session del Workspace
        Dim aditional1 As String = Tablero.WorkSpace.GetSessionWorkSpaceInfo().AditionalInfo1.Trim()
        Dim aditional2 As String = Tablero.WorkSpace.GetSessionWorkSpaceInfo().AditionalInfo2.Trim()
        Dim aditional3 As String = Tablero.WorkSpace.GetSessionWorkSpaceInfo().AditionalInfo3.Trim()

        'Obtener carpeta de la empresa
        Dim internalCompanyName As String = obtainInternalCveCompany(aditional1.Trim)
        ' Without a company key the folder cannot be built, so nothing is opened.
        If internalCompanyName.Trim = "" Then
            MessageBox.Show("functions_generateExcelFile: No se encontró 'clave interna' de la Empresa")
            Exit Sub
        End If

        'foldername for excel file
        Dim excelFileName As String
        If tipoCuaderno = "S" Then
            tableStorageDirectory &= internalCompanyName.Trim & "\"
            excelFileName = Str(aditional2.Trim).Trim & "_" & Format(numberOfMonth(aditional3.Trim()), "00")
            tableStorageDirectory &= excelFileName & "\"
        End If
        If tipoCuaderno = "C" Then
            tableStorageDirectory &= "CONSEJO\"
            excelFileName = Str(aditional2.Trim).Trim & "_" & Format(numberOfMonth(aditional3.Trim()), "00")
            tableStorageDirectory &= excelFileName & "\"
        End If

        'determinar si el archivo esta en la carpeta
        Dim excelFile As String = tableStorageDirectory & "\" & Tablero.FormattedXlsFullPath.Trim
        If IO.File.Exists(excelFile) Then
            ' Process.Start on a file path opens it with the application the system associates
            ' with that file type.
            Process.Start(excelFile)
        Else
            Dim newFile As String = DownloadFormattedExcelFile(tableStorageDirectory, Tablero.Id)
            If IO.File.Exists(newFile) Then
                Process.Start(newFile)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fetches the board's "EFCONF20" attachment and returns whatever DownloadFileData yields for
    ''' the given folder. It returns "" when the board has no attachment, and
    ''' showExcelFileSpecialPath treats the result as a file path to test.
    ''' </summary>
    Public Function DownloadFormattedExcelFile(ByVal pathFile As String, ByVal idTablero As Integer) As Object

        Dim strFileFullPath As String = pathFile
        Dim FileAttachObj As New eBook.BusinessLayer.CLS_FileAttach
        Dim FileAttachInfo As eBook.EntityObjects.CLS_FileAttachInfo
        FileAttachInfo = FileAttachObj.GetFileAttach("EFCONF20", idTablero, False)
        If FileAttachInfo.Id > 0 Then
            Return FileAttachObj.DownloadFileData(FileAttachInfo, strFileFullPath)
        Else
            Return ""
        End If
    End Function
#End Region

#Region "Regresa numeroMes,anexos,empresa,nombreMes"
    ''' <summary>
    ''' Wraps the PDF export. It returns the folder path from generatePDFFile, or Nothing when that
    ''' call fails.
    ''' </summary>
    Public Function GeneraCuadernoPDFs(ByVal idBookCuaderno As Integer, tipoCuaderno As String, Optional barraProgress As ProgressBar = Nothing) As String
        Dim resultado As String = Nothing
        Try
            resultado = generatePDFFile(idBookCuaderno, tipoCuaderno, barraProgress)
        Catch ex As Exception
            MessageBox.Show("Error en funcion GeneraCuadernoEnSilencioso: " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Starts the PDF export with an empty list of generated ids, shared ByRef through the
    ''' recursion as in the Excel export.
    ''' </summary>
    Public Function generatePDFFile(ByVal idTablero As Integer, tipoCuaderno As String, Optional barraProgress As ProgressBar = Nothing) As String
        Dim generatedBoards() As Integer = {}
        Return generatePDFFile(idTablero, generatedBoards, tipoCuaderno, barraProgress)
    End Function

    ''' <summary>
    ''' Exports one dashboard's Crystal report to PDF under StartupPath\USERS\CUADERNOPDF, using the
    ''' same folder and name rules as the Excel export, and writes a second copy into a nested
    ''' company\year_month folder. Unlike the Excel path, annex expansion for the menu boards runs
    ''' even when the board has no report or no rows. In that case the returned path is the base PDF
    ''' folder.
    ''' </summary>
    Private Function generatePDFFile(ByVal idTablero As Integer, ByRef generatedBoards() As Integer, tipoCuaderno As String, Optional barraProgress As ProgressBar = Nothing) As String
        Dim resultado As String = Nothing
        Dim dtAnexos As DataTable
        Dim passHasBeenGenerated As Boolean = False
        Dim CuadernosPDFcrystal = "CUADERNOPDF\"
        Dim DirCuadernosPDF As String = ""
        DirCuadernosPDF = Application.StartupPath & "\USERS\" & CuadernosPDFcrystal
        Try
            Dim oBoard As New eBook.BusinessLayer.CLS_DashBoard(idTablero)
            ' Boards without a configured report file are not exported, and their ids are not
            ' recorded.
            If Not String.IsNullOrEmpty(oBoard.CrystalReport) Then
                Dim dtDashboard As DataTable = oBoard.GetInitialPresentation()

                'Se obtiene Informacion de la session del Workspace
                Dim aditional1 = oBoard.WorkSpace.GetSessionWorkSpaceInfo().AditionalInfo1.Trim()
                Dim aditional2 = oBoard.WorkSpace.GetSessionWorkSpaceInfo().AditionalInfo2.Trim()
                Dim aditional3 = oBoard.WorkSpace.GetSessionWorkSpaceInfo().AditionalInfo3.Trim()

                If Not dtDashboard Is Nothing AndAlso dtDashboard.Rows.Count > 0 Then

                    'Obtener carpeta de la empresa
                    Dim internalCompanyName As String = obtainInternalCveCompany(aditional1.Trim)
                    If internalCompanyName.Trim = "" Then
                        MessageBox.Show("functions_generateExcelFile: No se encontró 'clave interna' de la Empresa")
                        Exit Function
                    End If

                    'directory to save the report
                    Dim strAditional1AditionalInfo2 As String = Str(aditional2.Trim()).Trim & "_" & Format(numberOfMonth(aditional3.Trim()), "00")
                    If tipoCuaderno = "" Then DirCuadernosPDF &= "EFconsoft\"
                    If tipoCuaderno = "S" Then
                        DirCuadernosPDF &= internalCompanyName.Trim & "\"
                        DirCuadernosPDF &= strAditional1AditionalInfo2 & "\"
                    End If
                    If tipoCuaderno = "C" Then
                        DirCuadernosPDF &= "CONSEJO\"
                        DirCuadernosPDF &= strAditional1AditionalInfo2 & "\"
                    End If

                    'createDirectory if do not exists
                    If Not IO.Directory.Exists(DirCuadernosPDF) Then
                        IO.Directory.CreateDirectory(DirCuadernosPDF)
                    End If


                    Dim CuadernosPDF As String = ""
                    If tipoCuaderno = "" Then CuadernosPDF = internalCompanyName.Trim & "_" & oBoard.Id & "_" & oBoard.Name
                    If tipoCuaderno = "S" Then CuadernosPDF = oBoard.Id & "_" & oBoard.Name
                    If tipoCuaderno = "C" Then CuadernosPDF = internalCompanyName.Trim & "_" & oBoard.Id & "_" & oBoard.Name
                    Dim pdfFileName As String = DirCuadernosPDF + CuadernosPDF + ".PDF"

                    '==============
                    'Exportando archivo PDF
                    Dim dgv As New LORVAVEX.MINETRA.WinForms.CTRL_DashBoard
                    dgv.DashBoard = oBoard
                    dgv.dgvDashBoard.DataSource = dtDashboard
                    Dim dgv2 As DataGridView = dgv.dgvDashBoard
                    dgv.saveTempTableCrystal(dgv.dgvDashBoard)
                    ' Downloads the board's "EFCONF20_CR" attachment into an RPT folder below the
                    ' startup path and returns its location, or "" when the board has no such
                    ' file.
                    Dim CR_File As String = GetRPTTablero_FilePath(Application.StartupPath, idTablero)

                    Dim rpt_cls As New LORVAVEX.MINETRA.WinForms.eBook.CLS_Report

                    Dim oRep As CrystalDecisions.CrystalReports.Engine.ReportDocument

                    Dim Param As Hashtable = Nothing
                    oRep = LORVAVEX.MINETRA.WinForms.eBook.CLS_Report.LoadRPT(CR_File, Param, [GLOBAL].CONFIG.SystemConnectionString)




                    Dim oDOptions As New CrystalDecisions.Shared.DiskFileDestinationOptions
                    oDOptions.DiskFileName = pdfFileName



                    ' The second ExportFormatType assignment overrides the first, so the file is
                    ' exported as PDF with the PDF/RTF/Word options object.
                    With oRep
                        .ExportOptions.ExportDestinationType = CrystalDecisions.Shared.ExportDestinationType.DiskFile
                        .ExportOptions.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.WordForWindows
                        .ExportOptions.ExportFormatOptions = New CrystalDecisions.Shared.PdfRtfWordFormatOptions
                        .ExportOptions.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
                        .ExportOptions.DestinationOptions = oDOptions
                        .Export()

                    End With
                    Dim dirCuaderno As String = ""
                    'folder con codigo de empresa y clave
                    dirCuaderno = DirCuadernosPDF & internalCompanyName.Trim & "\" & strAditional1AditionalInfo2.Trim & "\"
                    If Not IO.Directory.Exists(dirCuaderno) Then
                        IO.Directory.CreateDirectory(dirCuaderno)
                    End If


                    pdfFileName = dirCuaderno + CuadernosPDF + ".PDF"
                    oDOptions.DiskFileName = pdfFileName

                    ' The same loaded report is exported again, this time to the nested folder, by
                    ' swapping only the destination options.
                    oRep.ExportOptions.DestinationOptions = oDOptions
                    oRep.Export()

                    oDOptions = Nothing

                    oRep.Close()
                    oRep.Dispose()
                    dgv.Dispose()

                    'Controlar Barra de Progreso
                    If barraProgress IsNot Nothing Then barraProgress.Refresh() : Application.DoEvents()
                    ' The id is recorded only after both exports succeed, using the same
                    ' grow-by-one pattern as the Excel path.
                    ReDim Preserve generatedBoards(generatedBoards.Length)
                    generatedBoards(generatedBoards.Length - 1) = idTablero

                End If

            End If


            'ValidarTableros de tipo Menú para generar los etableros contenidos
            If idTablero = IdDashBoardMenuSucurs_99 Or idTablero = IdDashBoardMenuConsejo_99 Then
                dtAnexos = DataAccess.SqlHelper.ExecuteDatatable("select board.id as id, board.nombre20 as nombre from " & oBoard.ConfigurationTable.Trim & " conf left outer join dbefconf20 board on rtrim(conf.anexo) = rtrim(board.nombre20) where conf.anexo is not null and board.estatus = 'A' and board.forrep20 = 'R'", [GLOBAL].CONFIG.SystemConnectionString)
                If Not dtAnexos Is Nothing Then
                    If dtAnexos.Rows.Count > 0 Then
                        For Each boardToGenerate As DataRow In dtAnexos.Rows
                            passHasBeenGenerated = False
                            For i As Integer = 0 To generatedBoards.Length - 1
                                If generatedBoards(i) = boardToGenerate("id") Then
                                    passHasBeenGenerated = True
                                End If
                            Next
                            '31/08/2022 se modifica la llamada para incluir el tipo de cuaderno que originalmente se pide
                            If passHasBeenGenerated = False Then generatePDFFile(boardToGenerate("id"), generatedBoards, tipoCuaderno, barraProgress) 'Enviar a generar el tablero
                        Next
                    End If
                End If
            End If

            resultado = DirCuadernosPDF

        Catch ex As Exception
            MessageBox.Show("FUNCTIONS_generateExcelFile(" & ex.TargetSite.Name & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return resultado

    End Function

    ''' <summary>
    ''' Maps a company description to its Clavehotel value by reading the company book rows with
    ''' num_doc &gt; 0. It returns the first match, or "" when there is no row or the query fails.
    ''' The export routines use the result as a folder name and stop when it is empty, so
    ''' CompanyBookObj must be loaded first.
    ''' </summary>
    Public Function obtainInternalCveCompany(CompanyName As String)
        'Based on the company name, request the internal company key on the Hotels Book
        'This is going to be the folder name where the cuaderno is saved
        Dim tbl As DataTable
        Dim DataTable As String = CompanyBookObj.HeaderTableName

        Dim Query As String = "SELECT * FROM " & DataTable & " WHERE num_doc>0 AND descripcionhote = '" & CompanyName.Trim().Replace("'", "''") & "'"
        Dim varRegresa As String = ""
        Try
            tbl = DataAccess.SqlHelper.ExecuteDatatable(Query, [GLOBAL].CONFIG.SystemConnectionString)
            If tbl Is Nothing Then
                MessageBox.Show("Functions_obtainInternalCveCompany: No existe clave: " & CompanyName)
                Return varRegresa
            End If
            If tbl.Rows.Count = 0 Then
                MessageBox.Show("Functions_obtainInternalCveCompany:  No existe clave: " & CompanyName)
                Return varRegresa
            End If

            varRegresa = tbl.Rows(0).Item("Clavehotel")
            Return varRegresa
        Catch ex As Exception
            MessageBox.Show("Functions_obtainInternalCveCompany: Error el ejecutar query " & ex.Message)
            Return varRegresa
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as obtainInternalCveCompany but returns DescripcionLarg. An empty result is
    ''' replaced by "NOT_FOUND" in the Excel header row.
    ''' </summary>
    Public Function obtainLargeDescriptionCompany(CompanyName As String)
        'Based on the company name, request the long description on the Hotels Book
        Dim tbl As DataTable
        Dim DataTable As String = CompanyBookObj.HeaderTableName

        Dim Query As String = "SELECT * FROM " & DataTable & " WHERE num_doc>0 AND descripcionhote = '" & CompanyName.Trim().Replace("'", "''") & "'"
        Dim varRegresa As String = ""
        Try
            tbl = DataAccess.SqlHelper.ExecuteDatatable(Query, [GLOBAL].CONFIG.SystemConnectionString)
            If tbl Is Nothing Then
                MessageBox.Show("Functions_obtainLargeDescriptionCompany: No existe clave: " & CompanyName)
                Return varRegresa
            End If
            If tbl.Rows.Count = 0 Then
                MessageBox.Show("Functions_obtainLargeDescriptionCompany:  No existe clave: " & CompanyName)
                Return varRegresa
            End If

            varRegresa = tbl.Rows(0).Item("DescripcionLarg")
            Return varRegresa
        Catch ex As Exception
            MessageBox.Show("Functions_obtainLargeDescriptionCompany: Error el ejecutar query " & ex.Message)
            Return varRegresa
        End Try
    End Function

    ''' <summary>
    ''' Maps a Spanish month name to 1 to 12, ignoring case and surrounding spaces, so "marzo" and
    ''' "MARZO" both give 3. An unknown name returns 0. Trim is called late-bound, so monthName must
    ''' hold a string.
    ''' </summary>
    Public Function numberOfMonth(ByVal monthName As Object) As Object
        Dim months As New List(Of String)
        Dim varRegresa As Integer
        Try
            months.Add("Enero")
            months.Add("Febrero")
            months.Add("Marzo")
            months.Add("Abril")
            months.Add("Mayo")
            months.Add("Junio")
            months.Add("Julio")
            months.Add("Agosto")
            months.Add("Septiembre")
            months.Add("Octubre")
            months.Add("Noviembre")
            months.Add("Diciembre")
            For i = 0 To months.Count - 1
                If months(i).Trim().ToUpper() = monthName.Trim().ToUpper() Then
                    varRegresa = i + 1
                    Exit For
                End If
            Next
            Return varRegresa
        Catch ex As Exception
            MessageBox.Show("Functions_numberOfMonth: Error " & ex.Message)
            Return varRegresa
        End Try
    End Function

    ''' <summary>
    ''' Returns the uppercase Spanish name for month 1 to 12. For example, 12 gives "DICIEMBRE".
    ''' Values outside that range raise an index error, which is reported, and the result is "".
    ''' </summary>
    Public Function nameOfMonth(ByVal monthNumber As Object) As Object
        Dim months As New List(Of String)
        Dim varRegresa As String = ""
        Try
            months.Add("Enero")
            months.Add("Febrero")
            months.Add("Marzo")
            months.Add("Abril")
            months.Add("Mayo")
            months.Add("Junio")
            months.Add("Julio")
            months.Add("Agosto")
            months.Add("Septiembre")
            months.Add("Octubre")
            months.Add("Noviembre")
            months.Add("Diciembre")

            varRegresa = months.Item(monthNumber - 1).ToUpper()
            Return varRegresa
        Catch ex As Exception
            MessageBox.Show("Functions_nameOfMonth: Error " & ex.Message)
            Return varRegresa
        End Try
    End Function

    ''' <summary>
    ''' Counts the active annex boards of a dashboard, using its NOMREP20 table in the same join the
    ''' exports use. It returns the count, or False when either query finds nothing or fails. False
    ''' converts to 0 in a numeric comparison.
    ''' </summary>
    Public Function numberOfAnexxes(ByVal idDashBordMenu As Object) As Object
        Try
            Dim query As String
            query = "select * from dbEFCONF20 where id = " & idDashBordMenu & " AND ESTATUS = 'A'"

            Dim dt As DataTable
            dt = DataAccess.SqlHelper.ExecuteDatatable(query, [GLOBAL].CONFIG.SystemConnectionString)
            If dt Is Nothing Then
                MessageBox.Show("Functions_numberOfAnexxes:  consulta devuelve vacío: " & query)
                Return False
            ElseIf dt.Rows.Count = 0 Then
                MessageBox.Show("Functions_numberOfAnexxes:  consulta devuelve vacío: " & query)
                Return False
            End If

            Dim tblReporte As String = dt.Rows(0).Item("NOMREP20")
            query = "select board.id as id, board.nombre20 as nombre from " & tblReporte & " conf left outer join dbefconf20 board on rtrim(conf.anexo) = rtrim(board.nombre20) where conf.anexo is not null and board.estatus = 'A' and board.forrep20 = 'R'"
            dt.Clear()
            dt = DataAccess.SqlHelper.ExecuteDatatable(query, [GLOBAL].CONFIG.SystemConnectionString)
            If dt Is Nothing Then
                MessageBox.Show("Functions_numberOfAnexxes:  consulta devuelve vacío: " & query)
                Return False
            ElseIf dt.Rows.Count = 0 Then
                MessageBox.Show("Functions_numberOfAnexxes:  consulta devuelve vacío: " & query)
                Return False
            End If

            Return dt.Rows.Count
        Catch ex As Exception
            MessageBox.Show("Functions_numberOfAnexxes: Error " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Downloads a dashboard's report attachment into the folder Funciones.mod_path_ builds from
    ''' Path with RPT appended, and returns the downloaded location. It returns "" when the
    ''' attachment has no file name, and an empty Path raises an exception instead of showing a
    ''' message.
    ''' </summary>
    Public Function GetRPTTablero_FilePath(Path As String, DashBoardId As Integer) As String
        Dim strAppPath As String = ""
        Dim strRptFileName As String = ""
        If Path IsNot Nothing AndAlso Path.Trim() <> "" Then
            Dim FileAttachBal As New eBook.BusinessLayer.CLS_FileAttach
            With FileAttachBal
                .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                Dim FileObj As eBook.EntityObjects.CLS_FileAttachInfo
                ' The True argument differs from the "EFCONF20" lookup in
                ' DownloadFormattedExcelFile, which passes False.
                FileObj = .GetFileAttach("EFCONF20_CR", DashBoardId, True)
                If Not String.IsNullOrEmpty(FileObj.FileName) Then
                    strAppPath = Funciones.mod_path_(Funciones.mod_path_(Path) & "RPT")
                    strRptFileName = .DownloadFileData(FileObj, strAppPath)
                End If
            End With
        Else
            Throw New Exception("EC340020: GetRPTFilePath: No recibí correctamente los parámetros.")
        End If
        Return strRptFileName
    End Function




#End Region

End Module
