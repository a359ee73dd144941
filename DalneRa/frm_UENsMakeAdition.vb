' Builds a combined month report for one UEN. The user picks a UEN key, a year and a month.
' Button1_Click reads that month's formula row and the UEN's company aliases, then calls
' processInfoBook for each alias three times, once per info type code. All results are summed into
' one dictionary keyed by cuentadepto. writeToBook then replaces the contents of the UEN's target
' book table in a single transaction, and saveAditionalInfo stores the chosen UEN, year and month
' in the session workspace. Load must run first, because it fills the table names, template code
' and catalog that the later steps read.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.PresentationLayer
Imports LORVAVEX.PROCNASA.Forms.Generic
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Public Class frm_UENsMakeAdition
    Inherits FRM_EBook_Grl1

#Region "Private Variables"
    Private estadDisponibles(12) As Single
    Private estadOcupadas(12) As Single
    ''' <summary>
    ''' Month name taken from the nombremes column in Button1_Click. writeToBook and
    ''' saveAditionalInfo both read it, so it must be set before either of them runs.
    ''' </summary>
    Private selectedMonth As String
    Private SessionId As String
    Private BookId As String
    Private tableName As String
    Private dtBrandCat As DataTable
    Private UenTableName As String
    ''' <summary>
    ''' Info type codes, padded to a fixed width. processInfoBook places one of them between the
    ''' template code and the company alias to form a book name.
    ''' </summary>
    Private RealInfoTypeCode As String = "R   "
    Private BudgetInfoTypeCode As String = "P   "
    Private HistInfoTypeCode As String = "H   "
    ''' <summary>
    ''' Copied from the inherited template code on Load. It is the first part of every source book
    ''' name built in processInfoBook.
    ''' </summary>
    Private TemplateCode As String


#End Region

    ''' <summary>
    ''' Must be assigned before the form is used. saveAditionalInfo reads the session info and
    ''' report id from it, and a missing workspace only ends in an error message there.
    ''' </summary>
    Private m_Workspace As CLS_WorkSpace
    Public Property WorkSpace() As CLS_WorkSpace
        Get
            Return m_Workspace
        End Get
        Set(ByVal Value As CLS_WorkSpace)
            m_Workspace = Value
        End Set
    End Property

    ''' <summary>
    ''' When the caller sets this to a non-blank key, Load fills the UEN box with it and locks the
    ''' box, so the user can only choose year and month.
    ''' </summary>
    Private m_initialCompanyValue As String
    Public Property initialCompanyValue() As String
        Get
            Return m_initialCompanyValue
        End Get
        Set(ByVal Value As String)
            m_initialCompanyValue = Value
        End Set
    End Property


    ''' <summary>
    ''' Resolves the table names and template code from inherited members before loadDts runs,
    ''' because loadDts queries UenTableName.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        BookId = idBkCatMesesFormulas_99

        tableName = MonthBookObj.HeaderTableName
        UenTableName = UenBookObj.HeaderTableName
        TemplateCode = codNumPlantilla_99

        txtUenName.Text = initialCompanyValue
        If txtUenName.Text.Trim <> "" Then
            txtUenName.Enabled = False
            lblInfo.Text = "< Seleccione el MES que desea obtener >"
        End If
        loadDts()
        Dim currentMonth As Integer = 0
        currentMonth = Now.Month
        ' Preselects the month before the current one. List index 0 is month "01", so in May (5)
        ' the index is 3 and Button1_Click later asks for "04". In January there is no earlier
        ' month in the list, so index 0 is used.
        If currentMonth > 1 Then
            ListBox1.SelectedIndex = currentMonth - 2
        Else
            ListBox1.SelectedIndex = 0
        End If

    End Sub
    ''' <summary>
    ''' Runs only after isValidInfo passes. Every Exit Sub inside the Try still passes through
    ''' Finally, so the cursor is restored and the form disposed on early exits as well as on
    ''' success or error.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim selectedMonthCode As Integer
        Dim SQL_Code As String

        Dim monthRangeField As String = "cvemes"

        Dim dtMeses As DataTable
        Dim dtUens As DataTable

        Dim monthQuery As String = ""

        Dim Frm01 As String = ""
        Dim Frm02 As String = ""
        Dim Frm03 As String = ""
        Dim t00 As String = "t00"
        Dim tmes As String = "tmes"
        Dim tacu As String = "tacu"
        Dim nombremes As String = "nombremes"
        Dim tmesant As String = "tmesant"

        Dim yearToProcess As String
        Dim templateCodeToProcess As String


        Dim uenQuery As String = ""
        Dim bookToWrittenName As String = ""
        Dim bookAdditionalInfo As String = ""

        Dim AccountsList As New Dictionary(Of String, Account)
        Dim indexChar As Integer

        Dim f01Info As String = ""
        Dim f02Info As String = ""
        Dim f03Info As String = ""
        Dim f04Info As String = ""

        If isValidInfo() Then
            templateCodeToProcess = TemplateCode
            Cursor = Cursors.WaitCursor

            'se obtienen los parametros
            selectedMonthCode = ListBox1.SelectedIndex

            ' Quotes in the typed key are doubled so the key stays inside its SQL string literal.
            uenQuery = "SELECT * from " & UenTableName & " where cveUen='" & Replace(txtUenName.Text.Trim, "'", "''") & "'"

            ' Converts the zero-based list index back to a two-digit month code, e.g. index 3
            ' becomes "04".
            SQL_Code = "SELECT * FROM " & tableName & " where " & monthRangeField & "='" & Format(selectedMonthCode + 1, "00") & "';"

            Try

                ' isValidInfo has already asked for a missing year.
                yearToProcess = lstYears.SelectedItem.ToString.Trim


                ' A missing result and an empty result get the same message. Either way the run
                ' stops before any book is read.
                dtMeses = SqlHelper.ExecuteDatatable(SQL_Code, [GLOBAL].CONFIG.SystemConnectionString)

                If dtMeses Is Nothing Then
                    MessageBox.Show("frm_UENsMakeAdition.Button: No hay registros en book Meses/FORMULAS")
                    Exit Sub
                End If
                If dtMeses.Rows.Count = 0 Then
                    MessageBox.Show("frm_UENsMakeAdition.Button: No hay registros en book Meses/FORMULAS")
                    Exit Sub
                End If


                'obteniendo info de formulas para el Mes seleccionado
                Frm01 = dtMeses.Rows(0).Item(t00)
                Frm02 = dtMeses.Rows(0).Item(tmes)
                Frm03 = dtMeses.Rows(0).Item(tacu)
                Dim Frm04 As String = dtMeses.Rows(0).Item(tmesant)
                monthQuery = dtMeses.Rows(0).Item(nombremes)


                'obteniendo las formulas eliminado la referencia de la hoja del INFOMES
                indexChar = InStr(Frm01, "=")
                ' InStr is one-based and Substring is zero-based, so Substring(position) keeps the
                ' text after the first "=". For "X=abc", InStr returns 2 and Substring(2) gives
                ' "abc". With no "=", InStr returns 0 and the whole string is kept. Each result
                ' becomes a SQL expression in processInfoBook.
                f01Info = Frm01.Substring(indexChar)
                indexChar = InStr(Frm02, "=")
                f02Info = Frm02.Substring(indexChar)
                indexChar = InStr(Frm03, "=")
                f03Info = Frm03.Substring(indexChar)
                indexChar = InStr(Frm04, "=")
                f04Info = Frm04.Substring(indexChar)
                ' Passed as the fifth expression, so frm5 is simply the source table's own sal00
                ' column.
                bookAdditionalInfo = "sal00"
                Me.selectedMonth = monthQuery


                'seleccionando las UENS (alias=empresas)
                dtUens = SqlHelper.ExecuteDatatable(uenQuery, [GLOBAL].CONFIG.SystemConnectionString)

                If dtUens Is Nothing Then
                    MessageBox.Show("No encuentro información de la UEN seleccionada, CANCELAR.", "Aviso")
                    Exit Sub
                End If
                If dtUens.Rows.Count = 0 Then
                    MessageBox.Show("No encuentro información de la UEN seleccionada, CANCELAR.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                'agregando las empresas (alias de las empresas)
                Dim cmpList As New List(Of String)
                ' Collects 30 aliases from the first UEN row, five Descripcion columns and 25
                ' Empresa columns. Blank ones are kept here and skipped later by processInfoBook.
                cmpList.Add(dtUens.Rows(0).Item("Descripcion_3").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Descripcion_4").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Descripcion_5").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Descripcion_6").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Descripcion_7").ToString.Trim)

                cmpList.Add(dtUens.Rows(0).Item("Empresa6").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa7").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa8").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa9").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa10").ToString.Trim)

                cmpList.Add(dtUens.Rows(0).Item("Empresa11").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa12").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa13").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa14").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa15").ToString.Trim)

                cmpList.Add(dtUens.Rows(0).Item("Empresa16").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa17").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa18").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa19").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa20").ToString.Trim)

                cmpList.Add(dtUens.Rows(0).Item("Empresa21").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa22").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa23").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa24").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa25").ToString.Trim)

                cmpList.Add(dtUens.Rows(0).Item("Empresa26").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa27").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa28").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa29").ToString.Trim)
                cmpList.Add(dtUens.Rows(0).Item("Empresa30").ToString.Trim)

                ' Name of the book that receives the combined rows. writeToBook rejects a blank
                ' value.
                bookToWrittenName = dtUens.Rows(0).Item("Nombrebook").ToString.Trim
                Dim i As Integer = 0
                Dim j As Integer
                Dim k As Integer
                'extrayendo la información del MES seleccionado

                i = 0
                ' A four-digit year keeps its last two digits, padded with two spaces, to form the
                ' end of each book name. All three passes share AccountsList, so amounts for the
                ' same cuentadepto add up across every company and type.
                For i = 0 To cmpList.Count - 1
                    indexChar = Me.processInfoBook(templateCodeToProcess, RealInfoTypeCode, cmpList(i), yearToProcess.Substring(2) & "  ", AccountsList, f01Info, f02Info, f03Info, f04Info, bookAdditionalInfo, "R")
                Next
                j = 0
                For j = 0 To cmpList.Count - 1
                    indexChar = Me.processInfoBook(templateCodeToProcess, BudgetInfoTypeCode, cmpList(j), yearToProcess.Substring(2) & "  ", AccountsList, f01Info, f02Info, f03Info, f04Info, bookAdditionalInfo, "P")
                Next
                k = 0
                For k = 0 To cmpList.Count - 1
                    indexChar = Me.processInfoBook(templateCodeToProcess, HistInfoTypeCode, cmpList(k), yearToProcess.Substring(2) & "  ", AccountsList, f01Info, f02Info, f03Info, f04Info, bookAdditionalInfo, "H")
                Next

                'escribiendo la información en el book
                Me.writeToBook(bookToWrittenName, AccountsList)

                saveAditionalInfo()

            Catch ex As Exception
                MessageBox.Show(Application.ProductName & ": Error el ejecutar query " & SQL_Code & ex.Message)
            Finally
                Cursor = Cursors.Default
                MyBase.Dispose()
            End Try

        End If

    End Sub
    ''' <summary>
    ''' Flags the cancel through the inherited changeCancel before disposing, so whoever opened the
    ''' form can tell the run did not happen.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelar.Click
        changeCancel = True
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Shows a lookup over the catalog loaded by loadDts. Only a returned row changes the UEN box;
    ''' otherwise the text stays as it was.
    ''' </summary>
    Private Sub getUenHelp()
        Dim dr As DataRow
        dr = Funciones.ayudaF4x_(dtBrandCat, "", "Ayuda de UENs", "CveUEN", "Clave de UEN", "Descripcion", "Descripción", "", "", "", "")
        If Not IsNothing(dr) Then
            txtUenName.Text = dr("CveUEN").ToString.Trim
        End If
    End Sub
    Private Sub txtUenName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUenName.DoubleClick
        getUenHelp()
    End Sub
    Private Sub loadDts()
        Dim SQL_Code_mesesAmostrar As String

        ' Only catalog rows with num_doc greater than zero are offered in the F4 help.
        SQL_Code_mesesAmostrar = "Select * from " & UenTableName & " where num_doc>0"
        Dim i As Integer = 0

        dtBrandCat = SqlHelper.ExecuteDatatable(SQL_Code_mesesAmostrar, [GLOBAL].CONFIG.SystemConnectionString)


        ' Parses each year item as a number and selects the first one equal to the current year.
        ' An item that is not numeric makes CDbl throw. When no item matches, nothing is selected
        ' and isValidInfo later asks for a year.
        For i = 1 To lstYears.Items.Count
            If CDbl(lstYears.Items(i - 1).ToString.Trim) = Now.Year Then
                lstYears.SelectedIndex = i - 1
                Return
            End If
        Next


    End Sub

    Private Sub txtUenName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUenName.Enter
        lblInfo.Text = "Presione <F4> o doble-click para Ayuda"
    End Sub

    Private Sub txtUenName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUenName.Leave
        lblInfo.Text = ""
    End Sub

    Private Sub txtUenName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUenName.KeyDown

        If e.KeyCode = Keys.F4 Then
            getUenHelp()
        End If

    End Sub
    ''' <summary>
    ''' Checks only the UEN key and the year. The month always has a selection from Load.
    ''' </summary>
    Private Function isValidInfo() As Boolean

        If txtUenName.Text.Trim.Length = 0 Then
            MessageBox.Show("Debe seleccionar la clave de UEN a utilizar", "Aviso")
            txtUenName.Focus()
            Return False
        End If
        If lstYears.SelectedItem Is Nothing Then
            MessageBox.Show("Debe seleccionar el año", "Aviso")
            lstYears.Focus()
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Reads one source book, adds its computed amounts into aList and returns the number of rows
    ''' read. Returns 0 without touching aList for a blank alias, a book that cannot be found, or an
    ''' unknown infoType.
    ''' </summary>
    Private Function processInfoBook(ByVal prefix01 As String, ByVal prefix02 As String, ByVal bookToUse As String, ByVal syear As String, ByRef aList As Dictionary(Of String, Account), ByVal frm1 As String, ByVal frm2 As String, ByVal frm3 As String, ByVal frm4 As String, ByVal frm5 As String, ByVal infoType As String) As Integer
        Dim tableName As String

        If bookToUse.Length = 0 Then Return 0

        ' Example: the template code, the type code, the alias and the year suffix joined with no
        ' separator, in that order.
        Dim dbBookToUse As String = prefix01 & prefix02 & bookToUse & syear
        Dim bookInfo As CLS_BookInfo = (New CLS_Book).GetBook(dbBookToUse)

        ' A missing R or P book is reported to the user. A missing H book is skipped silently, so
        ' companies without that book still get real and budget figures.
        If infoType = "R" Or infoType = "P" Then
            If Not IsNothing(bookInfo) AndAlso bookInfo.Id > 0 Then
                tableName = bookInfo.HeaderTableName
            Else
                MessageBox.Show("No se encontró book:   " & dbBookToUse)
                Return 0
            End If
        ElseIf infoType = "H" Then
            If IsNothing(bookInfo) OrElse bookInfo.Id <= 0 Then Return 0
            tableName = bookInfo.HeaderTableName
        Else
            Return 0
        End If

        ' The month formulas are evaluated by the database as computed columns on each row with
        ' num_doc greater than zero, and read back as frm1 to frm5.
        Dim dt As DataTable = SqlHelper.ExecuteDatatable("select *,(" & frm1 & ") as frm1,(" & frm2 & ") as frm2 ,(" & frm3 & ") as frm3,(" & frm4 & ") as frm4,(" & frm5 & ") as frm5 from " & tableName & " where num_doc>0", [GLOBAL].CONFIG.SystemConnectionString)

        Dim i As Integer
        Dim strAcc As String
        For i = 0 To dt.Rows.Count - 1
            strAcc = ""
            strAcc = dt.Rows(i).Item("cuentadepto").ToString.Trim
            ' The first row seen for a cuentadepto creates its Account. Its account, branch, dept,
            ' infoType and year therefore come from whichever book held that key first, and later
            ' rows only add amounts.
            If Not aList.ContainsKey(strAcc) Then
                aList.Add(strAcc, Me.getRecordData(dt.Rows(i)))
            End If

            Dim acc As Account = aList(strAcc)

            Select Case infoType
                Case "R"
                    acc.InitialBalance += dt.Rows(i).Item("frm1")
                    acc.MonthBalance += dt.Rows(i).Item("frm2")
                    acc.AccumulatedBalance += dt.Rows(i).Item("frm3")
                    acc.PreviewMonthBalance += dt.Rows(i).Item("frm4")
                    acc.Sal00Balance += dt.Rows(i).Item("frm5")
                Case "P"
                    acc.InitialBudget += dt.Rows(i).Item("frm1")
                    acc.MonthBudget += dt.Rows(i).Item("frm2")
                    acc.AccumulatedBudget += dt.Rows(i).Item("frm3")
                    acc.PreviewMonthBudged += dt.Rows(i).Item("frm4")
                    acc.Sal00Budget += dt.Rows(i).Item("frm5")
                ' Only the month and accumulated formulas are used for the H type. Its initial,
                ' previous-month and sal00 results are not used.
                Case "H"
                    acc.MonthPreviewYear += dt.Rows(i).Item("frm2")
                    acc.AccumulatedPreviewYear += dt.Rows(i).Item("frm3")
            End Select

        Next

        Return dt.Rows.Count

    End Function
    ''' <summary>
    ''' Copies the identifying columns of a source row into a new Account with all amounts at their
    ''' defaults, ready for processInfoBook to add to.
    ''' </summary>
    Private Function getRecordData(ByVal row As DataRow) As Account
        Return New Account With {.account = row.Item("cuenta").ToString.Trim, .branch = row.Item("sucursal").ToString.Trim, .dept = row.Item("depto").ToString.Trim, _
                                 .infoType = row.Item("tipoinf").ToString.Trim, .year = row.Item("anio").ToString.Trim}
    End Function
    ''' <summary>
    ''' Returns the target book id, or 0 when the name is blank, the book is missing or an error
    ''' occurs. Each failure shows its own message.
    ''' </summary>
    Private Function writeToBook(ByVal bookToWrite As String, ByVal aList As Dictionary(Of String, Account)) As Integer
        If bookToWrite.Length = 0 Then
            MessageBox.Show("No está Configurado el Book Temporal donde escribir la información calculada")
            Return 0
        End If

        Dim tableToWrite As String
        Dim bookToWriteId As Integer

        Dim bookInfo As CLS_BookInfo = (New CLS_Book).GetBook(bookToWrite)

        If Not IsNothing(bookInfo) AndAlso bookInfo.Id > 0 Then
            tableToWrite = bookInfo.HeaderTableName
            bookToWriteId = bookInfo.Id
        Else
            MessageBox.Show("No se encontró el BOOK Temporal donde escribir.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End If


        ' Everything is sent as one batch. With xact_abort on, any failing statement rolls the
        ' whole transaction back, so the delete never leaves the table empty without the new rows.
        Dim sqlCode As String = "set xact_abort on; begin tran; delete from " & tableToWrite & ";" & vbCrLf

        Try

            ' One INSERT per dictionary key. Text values have quotes doubled, and amounts go
            ' through sqlNum so they are written with a dot decimal separator.
            For Each keyValue As String In aList.Keys
                Dim acc As Account = aList(keyValue)
                sqlCode &= "INSERT INTO " & tableToWrite & " (cve_bloq, fha_alta, usuario, actualizado, numdocpadre, blqpadre, cont_enc," _
                    & "anio, tipoinf, cuenta, depto, sucursal, cuentadepto, t00real,tmesreal,tacureal,tmesantreal, sal00real," _
                    & "t00plan,tmesplan,tacuplan,tmesantplan, sal00plan,tmesAnioAnt,tacuAnioAnt,nombremes" _
                    & ")VALUES (" _
                    & "'" & bookToWriteId & "',getdate(),'LORVAVEX',0,0,0,1,'" & Replace(acc.year, "'", "''") & "','" & Replace(acc.infoType, "'", "''") & "','" & Replace(acc.account, "'", "''") & "','" & Replace(acc.dept, "'", "''") & "','" & Replace(acc.branch, "'", "''") & "','" & Replace(keyValue, "'", "''") & "'," _
                    & sqlNum(acc.InitialBalance) & "," & sqlNum(acc.MonthBalance) & "," & sqlNum(acc.AccumulatedBalance) & "," & sqlNum(acc.PreviewMonthBalance) & "," & sqlNum(acc.Sal00Balance) & "," _
                    & sqlNum(acc.InitialBudget) & "," & sqlNum(acc.MonthBudget) & "," & sqlNum(acc.AccumulatedBudget) & "," & sqlNum(acc.PreviewMonthBudged) & "," & sqlNum(acc.Sal00Budget) & "," _
                    & sqlNum(acc.MonthPreviewYear) & "," & sqlNum(acc.AccumulatedPreviewYear) & ",'" & Replace(Me.selectedMonth, "'", "''") & "');" & vbCrLf
            Next

            ' Copies cve_enc into num_doc for every row inside the same transaction, so the new
            ' rows pass the num_doc greater-than-zero filters used elsewhere in this form.
            sqlCode &= "update " & tableToWrite & " set num_doc=cve_enc;"

            sqlCode &= "commit tran;"

            SqlHelper.ExecuteNonQuery(sqlCode, [GLOBAL].CONFIG.SystemConnectionString)

            ''Calculando las estadisticas.. habitaciones disponibles y ocupadas
            Dim setClause_01 As Object = "tmesReal = tacuReal"
            Dim setClause_02 As Object = "tacuReal = t00Real "
            ' SQL Server evaluates every right-hand side with pre-update values, so tmesReal
            ' receives the old tacuReal even though tacuReal is overwritten in the same statement.
            Dim sql As Object = "UPDATE " & tableToWrite & " SET " & setClause_01 & " , " & setClause_02 & "WHERE cuentadepto = '" & CtaEstadHabDisp_99 & "' OR cuentadepto = '" & CtaEstadHabOcup_99 & "'"

            ' Runs only when both statistic account codes parse as numbers above zero. A
            ' non-numeric code makes CDbl throw into the Catch. By then the main batch is already
            ' committed, but the function still returns 0.
            If CDbl(CtaEstadHabDisp_99) > 0 And CDbl(CtaEstadHabOcup_99) > 0 Then
                If SqlHelper.ExecuteNonQuery(sql, [GLOBAL].CONFIG.SystemConnectionString) < 0 Then
                    MessageBox.Show("Functions_calculateEstadistic: Error query: " & sql)
                End If
            End If


            Return bookToWriteId

        Catch ex As Exception
            MessageBox.Show("Error en funcion writeToBook: " & ex.Message & vbCrLf & "query:" & sqlCode, "Aviso")
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Uses the invariant culture so a value like 1234.5 is written as "1234.5". Under a
    ''' comma-decimal culture it would become "1234,5", and the comma would split the value inside
    ''' the VALUES list.
    ''' </summary>
    Private Function sqlNum(ByVal value As Object) As String
        Return Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub saveAditionalInfoX()

    End Sub

    ''' <summary>
    ''' Stores the UEN key, year and month name so the session records what was generated. Errors
    ''' are shown but not rethrown.
    ''' </summary>
    Private Sub saveAditionalInfo()

        Try
            Dim objWork As CLS_SessionWorkSpace = Me.WorkSpace.GetSessionWorkSpaceInfo()

            If Not IsNothing(objWork) Then

                objWork.AditionalInfo1 = txtUenName.Text.Trim
                objWork.AditionalInfo2 = lstYears.SelectedItem.ToString.Trim

                objWork.AditionalInfo3 = selectedMonth
                objWork.ReportId = Me.WorkSpace.ReportId
                objWork.UserInitials = [GLOBAL].gUsuario.Iniciales
                objWork.Save()


            End If

        Catch ex As Exception
            MessageBox.Show("frm_UENsMakeAdition_saveAditionalInfo: Error el ejecutar query " & ex.Message)
        End Try


    End Sub
End Class
