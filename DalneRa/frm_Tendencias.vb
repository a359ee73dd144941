' Builds a trailing-twelve-month trends book for one company: the user picks a company, a year and
' a month, and on Accept the form rebuilds the results table from that company's yearly result
' books. Load reads table names and codes from Functions, resolves the company key, and preselects
' the current year and the previous month; F4 or double-click lets the user pick another company
' from the catalog loaded by loadDts. btnAccept_Click copies the account rows of the selected
' year's book into the results table and fills Mes01..Mes12 and Mes01acum..Mes06acum from
' per-month formula text, walking back from the chosen month into the previous year's book, all in
' one SQL transaction. Two room-statistics accounts are then overwritten with raw monthly values,
' and the selections are saved to the session workspace. Functions.changeCancel tells the caller
' about a cancel or a failure.
Imports System.Data.SqlClient

Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Public Class frm_Tendencias
    Inherits LORVAVEX.PROCNASA.Forms.Generic.FRM_EBook_Grl1

    ''' <summary>
    ''' Supplied by the caller through WorkSpace; saveAditionalInfo reads its session info and
    ''' ReportId, so it must be set before Accept.
    ''' </summary>
    Private m_Workspace As CLS_WorkSpace
    ''' <summary>
    ''' Company description preloaded by the caller; Load calls Trim on it, so it must not be
    ''' Nothing.
    ''' </summary>
    Private m_initialCompanyValue As String
    Private selectedMonth As String
    Private UenDescription As String
    ''' <summary>
    ''' Internal company key used to build the book lookup key; set in Load from the description, or
    ''' by the help picker.
    ''' </summary>
    Private ClaveUEN As String
    Private LargeUENdescription As String
    Private SessionId As String
    Private BookId As String
    Dim tableName As String

    'variables que se utilizaran para cargar los DTS con informacion
    Private dtUenCat As DataTable

    Private UenTableName As String

    ''' <summary>
    ''' Padded to four characters because it is concatenated into a fixed-layout book key in
    ''' btnAccept_Click; changing the padding changes the key that GetBook looks up.
    ''' </summary>
    Private InfoTypeCode1 As String = "R   "
    Private InfoTypeCode2 As String = "P   "
    Private TemplateCode As String
    ''' <summary>
    ''' Header table of the trends book; btnAccept_Click deletes all its rows and refills it on
    ''' every Accept.
    ''' </summary>
    Private ResultBookTableName As String = ""

    Public Property WorkSpace() As CLS_WorkSpace
        Get
            WorkSpace = m_Workspace
        End Get
        Set(ByVal value As CLS_WorkSpace)
            m_Workspace = value
        End Set
    End Property

    Public Property initialCompanyValue() As String
        Get
            initialCompanyValue = m_initialCompanyValue
        End Get
        Set(ByVal value As String)
            m_initialCompanyValue = value
        End Set
    End Property

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BookId = Functions.idBkCatMesesFormulas_99
        tableName = Functions.MonthBookObj.HeaderTableName
        UenTableName = Functions.CompanyBookObj.HeaderTableName
        TemplateCode = Functions.codNumPlantilla_99
        ResultBookTableName = Functions.TendenciasBookObj.HeaderTableName

        txtUenName.Text = initialCompanyValue
        UenDescription = initialCompanyValue
        ' Cancel is disabled when no company was passed in.
        If initialCompanyValue.Trim = "" Then
            btnCancelar.Enabled = False
        End If

        If UenDescription.Trim <> "" Then
            ClaveUEN = Functions.obtainInternalCveCompany(UenDescription)

            ' If the key cannot be resolved, the form disposes itself before the company catalog
            ' and the year list selection are loaded.
            If ClaveUEN.Trim = "" Then
                MessageBox.Show("No se pudo obtener la 'clave interna' de la empresa.")
                Dispose()
                Exit Sub
            End If
        End If

        Dim currentMonth As Integer = 0

        loadDts()

        currentMonth = Now.Month
        ' Preselects the item before the current month's position: in March (3) index 1 is
        ' selected; in January index 0 is used because there is no earlier item.
        If currentMonth > 1 Then
            ListBox1.SelectedIndex = currentMonth - 2
        Else
            ListBox1.SelectedIndex = 0
        End If
    End Sub

    Private Sub btnAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccept.Click
        Dim retVal As Integer
        Dim query As String
        Dim consultDataTable As DataTable
        Dim keyName As String = "cvemes"
        Dim monthSort1 As String = ""
        Dim monthSort2 As String = ""
        Dim columnaMes As String = "t00"
        Dim columnaTmes As String = "tmes"
        Dim columnaTAcum As String = "tacu"
        Dim columnaNombreMes As String = "nombremes"
        Dim selectedYearStr As String
        Dim previousYearStr As String
        Dim strUpdate As String = ""
        Dim sqlIns As String
        Dim templateCodeStr As String
        Dim infoTypeCodeStr As String
        Dim Counter As Integer
        Dim originalBookId As String
        Dim Resultado As String
        Dim AccumOriginalBookId As String = ""
        Dim CurrentAccumOriginalBookId As String = "0"
        Dim t_Name As String
        Dim FieldName As String
        Dim FieldName2 As String

        Dim fieldNameArray(11) As String
        Dim fieldNameArray2(11) As String


        Dim BkTitle As String = ""
        Dim monthDays As String
        Dim BaseMonth As Integer
        Dim i As Integer = 0

        ' If validation fails the form stays open; once past it, the Finally below disposes the
        ' form on every path, including the early Exit Sub returns inside the Try.
        If isValidInfo() = True Then
            infoTypeCodeStr = InfoTypeCode1
            templateCodeStr = TemplateCode
            Me.Cursor = Cursors.WaitCursor

            retVal = ListBox1.SelectedIndex
            BaseMonth = retVal
            ' Rows are ordered by cvemes so that row j belongs to month j; the loop below reads
            ' rows 0 to 11, so fewer than 12 rows raises an exception that the Catch reports.
            query = "select * from " & tableName & " order by " & keyName

            Try
                consultDataTable = SqlHelper.ExecuteDatatable(query, CONFIG.SystemConnectionString)
                If consultDataTable Is Nothing Then
                    MessageBox.Show("No hay registros en book de Meses/Fórmulas.")
                    Functions.changeCancel = True
                    Exit Sub
                ElseIf consultDataTable.Rows.Count = 0 Then
                    MessageBox.Show("No hay registros en book de Meses/Fórmulas.")
                    Functions.changeCancel = True
                    Exit Sub
                End If
                ' The month name is kept for saveAditionalInfo.
                selectedMonth = ListBox1.Items(retVal).ToString.ToUpper


                ' Only tmes and tacu are kept: fieldNameArray holds each month's formula for
                ' monthly values, fieldNameArray2 the formula for accumulated values.
                For j As Integer = 0 To 11
                    monthDays = consultDataTable.Rows(j).Item(columnaMes)
                    monthSort1 = consultDataTable.Rows(j).Item(columnaTmes)
                    monthSort2 = consultDataTable.Rows(j).Item(columnaTAcum)
                    BkTitle = consultDataTable.Rows(j).Item(columnaNombreMes)

                    fieldNameArray(j) = monthSort1
                    fieldNameArray2(j) = monthSort2
                Next

                selectedYearStr = lstYears.SelectedItem.ToString.Trim
                ' The previous year is the numeric year minus one, e.g. "2024" gives "2023"; the
                ' last two digits of each year go into the book key.
                Dim PYear As Integer = (CInt(selectedYearStr) - 1)
                previousYearStr = PYear.ToString

                'ahora obtenemos el id del book que de este deseado a modificar
                sqlIns = templateCodeStr & infoTypeCodeStr & ClaveUEN.Trim & selectedYearStr.Substring(2) & "  "


                Dim objBook As CLS_Book
                Dim ExistentValues As CLS_BookInfo

                objBook = New CLS_Book

                ' Key = template code, info type "R   ", trimmed company key, last two digits of
                ' the year and two spaces; e.g. year 2024 contributes "24".
                ExistentValues = objBook.GetBook(sqlIns)
                ' The selected year's book is required: without it nothing is written, and Finally
                ' still closes the form.
                If ExistentValues IsNot Nothing AndAlso ExistentValues.Id > 0 Then
                    originalBookId = ExistentValues.Id
                    t_Name = ExistentValues.HeaderTableName
                Else
                    MessageBox.Show("No encuentro información del book " & sqlIns)
                    Functions.changeCancel = True
                    Exit Sub
                End If


                ' The previous year's book is optional; when it is missing,
                ' CurrentAccumOriginalBookId stays "0", which later stops the loop from reading
                ' months before January.
                sqlIns = templateCodeStr & infoTypeCodeStr & ClaveUEN.Trim & previousYearStr.Substring(2) & "  "
                ExistentValues = objBook.GetBook(sqlIns)
                If ExistentValues IsNot Nothing AndAlso ExistentValues.Id > 0 Then
                    CurrentAccumOriginalBookId = ExistentValues.Id
                    AccumOriginalBookId = ExistentValues.HeaderTableName
                End If

                ' xact_abort on makes any runtime error in the batch roll back the whole
                ' transaction, so the delete never commits without the insert and the updates.
                strUpdate = "set xact_abort on; begin tran; delete from " & ResultBookTableName & ";"
                ' Copies the key and account columns of every row of the selected year's book;
                ' month columns are filled afterwards by updates joined on cuentadepto.
                strUpdate = strUpdate & vbCrLf & "insert into " & ResultBookTableName & " (cve_bloq, num_doc, fha_alta, fha_cambio, usuario, ultimousr, actualizado, numdocpadre, blqpadre, cont_enc, anio, tipoinf, cuenta, depto, sucursal, cuentadepto) " & _
                                " select cve_bloq, num_doc, fha_alta, fha_cambio, usuario, ultimousr, actualizado, numdocpadre, blqpadre, cont_enc, anio, tipoinf, cuenta, depto, sucursal, cuentadepto from " & t_Name & ";"



                Counter = CInt(selectedYearStr)

                ' Target columns are filled newest first: position i takes month BaseMonth's
                ' formula, then BaseMonth steps back one month. With index 2 selected,
                ' Mes01..Mes03 come from months 2, 1 and 0 of the selected year, and Mes04..Mes12
                ' from months 11 down to 3 of the previous year.
                Dim ConsultBookName As String = t_Name
                While i < 12
                    Resultado = fieldNameArray(BaseMonth)
                    FieldName = getTargetField(i)
                    ' InStr is 1-based, so Substring(IsFormula) returns the text after the first
                    ' "="; that text is pasted in as the SQL expression over aliases a (results)
                    ' and b (source book). Text without "=" leaves the column unset.
                    Dim IsFormula As Integer = InStr(Resultado, "=")
                    If IsFormula > 0 And ConsultBookName.Length > 0 And FieldName.Length > 0 Then
                        strUpdate = strUpdate & vbCrLf & "update a set a." & FieldName & "=" & Resultado.Substring(IsFormula) & _
                            " from " & ResultBookTableName & " a join " & ConsultBookName & " b on (a.cuentadepto=b.cuentadepto);"
                    End If

                    Resultado = fieldNameArray2(BaseMonth)
                    ' getTargetField2 returns "" from position 6 on, so only the first six months
                    ' get accumulated values.
                    FieldName2 = getTargetField2(i)
                    IsFormula = InStr(Resultado, "=")
                    If IsFormula > 0 And ConsultBookName.Length > 0 And FieldName2.Length > 0 Then
                        strUpdate = strUpdate & vbCrLf & "update a set a." & FieldName2 & "=" & Resultado.Substring(IsFormula) & _
                            " from " & ResultBookTableName & " a join " & ConsultBookName & " b on (a.cuentadepto=b.cuentadepto);"
                    End If

                    i = i + 1
                    ' When BaseMonth passes the first month it wraps to 11 and the source switches
                    ' to the previous year's table; if there is none, ConsultBookName becomes ""
                    ' and all remaining positions are skipped.
                    If BaseMonth <> 0 Then
                        BaseMonth = BaseMonth - 1
                    Else
                        BaseMonth = 11
                        Counter = Counter - 1
                        If CType(CurrentAccumOriginalBookId, Double) > 0 Then
                            ConsultBookName = AccumOriginalBookId
                        Else
                            ConsultBookName = ""
                        End If
                    End If


                End While

                strUpdate = strUpdate & vbCrLf & "commit tran;"

                ' The delete, insert and every update run as a single command inside the
                ' transaction.
                SqlHelper.ExecuteNonQuery(strUpdate, CONFIG.SystemConnectionString)

                'ahora tenemos que aplicar los valores posteriores
                'Estados de Habitaciones Disponibles y Estados de Habitaciones Ocupadas

                If CDbl(Functions.CtaEstadHabDisp_99) > 0 And CDbl(Functions.CtaEstadHabOcup_99) > 0 Then
                    Dim strSQLSelect As String
                    Dim strSQLUpdate As String
                    Dim HabDispArray As New List(Of Double)

                    consultDataTable.Clear()

                    ' Values come from the selected year's book only; ene..dic are added in order,
                    ' so list index 0 is ene and 11 is dic, matching the month list index.
                    strSQLSelect = "SELECT ene,feb,mar,abr,may,jun,jul,ago,sep,oct,nov,dic FROM " & t_Name & " WHERE cuentadepto = " & Functions.CtaEstadHabDisp_99
                    consultDataTable = SqlHelper.ExecuteDatatable(strSQLSelect, CONFIG.SystemConnectionString)

                    If consultDataTable IsNot Nothing AndAlso consultDataTable.Rows.Count > 0 Then
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("ene")))
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("feb")))
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("mar")))
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("abr")))
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("may")))
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("jun")))
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("jul")))
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("ago")))
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("sep")))
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("oct")))
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("nov")))
                        HabDispArray.Add(CDbl(consultDataTable.Rows(0)("dic")))
                    End If

                    ' mes01 gets the selected month, mes02 the one before, and so on up to mes06,
                    ' without going before ene. With index 2: mes01 = mar, mes02 = feb, mes03 =
                    ' ene, and mes04..mes06 keep the formula results.
                    Dim consultMonth As Integer = retVal

                    ' If the account has no row in the book, the results row is left as the
                    ' formulas set it.
                    If HabDispArray.Count > 0 Then
                        strSQLUpdate = "UPDATE " & ResultBookTableName & " SET mes01 = " & HabDispArray(consultMonth)

                        If consultMonth - 1 >= 0 Then
                            strSQLUpdate = strSQLUpdate & " , mes02 = " & HabDispArray(consultMonth - 1)
                        End If

                        If consultMonth - 2 >= 0 Then
                            strSQLUpdate = strSQLUpdate & " , mes03 = " & HabDispArray(consultMonth - 2)
                        End If

                        If consultMonth - 3 >= 0 Then
                            strSQLUpdate = strSQLUpdate & " , mes04 = " & HabDispArray(consultMonth - 3)
                        End If

                        If consultMonth - 4 >= 0 Then
                            strSQLUpdate = strSQLUpdate & " , mes05 = " & HabDispArray(consultMonth - 4)
                        End If

                        If consultMonth - 5 >= 0 Then
                            strSQLUpdate = strSQLUpdate & " , mes06 = " & HabDispArray(consultMonth - 5)
                        End If

                        strSQLUpdate = strSQLUpdate & "  WHERE cuentadepto = " & Functions.CtaEstadHabDisp_99
                        SqlHelper.ExecuteNonQuery(strSQLUpdate, CONFIG.SystemConnectionString)
                    End If

                    ' Same steps for the occupied-rooms account.
                    Dim HabOcupArray As New List(Of Double)
                    consultDataTable.Clear()

                    strSQLSelect = "SELECT ene,feb,mar,abr,may,jun,jul,ago,sep,oct,nov,dic FROM " & t_Name & " WHERE cuentadepto = " & Functions.CtaEstadHabOcup_99
                    consultDataTable = SqlHelper.ExecuteDatatable(strSQLSelect, CONFIG.SystemConnectionString)

                    If consultDataTable IsNot Nothing AndAlso consultDataTable.Rows.Count > 0 Then
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("ene")))
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("feb")))
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("mar")))
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("abr")))
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("may")))
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("jun")))
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("jul")))
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("ago")))
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("sep")))
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("oct")))
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("nov")))
                        HabOcupArray.Add(CDbl(consultDataTable.Rows(0)("dic")))
                    End If

                    If HabOcupArray.Count > 0 Then
                        strSQLUpdate = "UPDATE " & ResultBookTableName & " SET mes01 = " & HabOcupArray(consultMonth)

                        If consultMonth - 1 >= 0 Then
                            strSQLUpdate = strSQLUpdate & " , mes02 = " & HabOcupArray(consultMonth - 1)
                        End If

                        If consultMonth - 2 >= 0 Then
                            strSQLUpdate = strSQLUpdate & " , mes03 = " & HabOcupArray(consultMonth - 2)
                        End If

                        If consultMonth - 3 >= 0 Then
                            strSQLUpdate = strSQLUpdate & " , mes04 = " & HabOcupArray(consultMonth - 3)
                        End If

                        If consultMonth - 4 >= 0 Then
                            strSQLUpdate = strSQLUpdate & " , mes05 = " & HabOcupArray(consultMonth - 4)
                        End If

                        If consultMonth - 5 >= 0 Then
                            strSQLUpdate = strSQLUpdate & " , mes06 = " & HabOcupArray(consultMonth - 5)
                        End If

                        strSQLUpdate = strSQLUpdate & "  WHERE cuentadepto = " & Functions.CtaEstadHabOcup_99
                        SqlHelper.ExecuteNonQuery(strSQLUpdate, CONFIG.SystemConnectionString)
                    End If
                End If

                ' Runs only after the SQL steps succeed; its own Catch shows errors without
                ' setting changeCancel.
                saveAditionalInfo()
            Catch ex As Exception
                ' Any failure shows the batch text and sets changeCancel. An error before the
                ' commit rolls the batch back; an error in the room-statistics step leaves the
                ' committed batch in place.
                MessageBox.Show(Application.ProductName & ": Error el ejecutar query " & strUpdate & ex.Message)
                Functions.changeCancel = True
            Finally
                ' Runs on success, on failure and on the early returns, so an Accept that passes
                ' validation always closes the form.
                Me.Cursor = System.Windows.Forms.Cursors.Default
                Me.Dispose()
            End Try
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                        Handles btnCancelar.Click

        ' Flags the cancel to the caller before closing.
        Functions.changeCancel = True

        Dispose()
    End Sub

    Private Sub txtUenName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUenName.DoubleClick
        getUENHelp()
    End Sub

    Private Sub loadDts()
        ' Catalog of companies with num_doc > 0 that feeds the F4 help; loaded once, during Load.
        Dim strSQL As String = "Select * from " & UenTableName & " where num_doc>0"
        Dim intItemIndex As Integer = 0
        Dim intNumItems As Integer = 0

        dtUenCat = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)

        intNumItems = lstYears.Items.Count
        ' Selects the year item equal to the current year; if none matches, no year is selected
        ' and isValidInfo blocks Accept until the user picks one.
        For intItemIndex = 1 To intNumItems
            If CDbl(lstYears.Items(intItemIndex - 1).ToString.Trim) = Now.Year Then
                lstYears.SelectedIndex = intItemIndex - 1
                Exit Sub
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
            getUENHelp()
        End If
    End Sub

    ''' <summary>
    ''' The company and the selected year are checked here. The month comes from the list selection.
    ''' </summary>
    Private Function isValidInfo() As Boolean
        Dim retVal As Boolean

        ' Only the text is checked; ClaveUEN is set by Load or the help picker, so typing a
        ' different name does not change the key used to find books.
        If txtUenName.Text.Trim.Length = 0 Then
            MessageBox.Show("Debe seleccionar la clave de Empresa", "Aviso")
            txtUenName.Focus()
            retVal = False
        ElseIf lstYears.SelectedItem Is Nothing Then
            MessageBox.Show("Debe seleccionar el año", "Aviso")
            lstYears.Focus()
            retVal = False
        Else
            retVal = True
        End If

        Return retVal
    End Function

    Private Sub getUENHelp()
        Dim drConfigUEN As DataRow

        ' Help dialog over dtUenCat showing the DescripcionHote and descripcionlarg columns;
        ' returns the chosen row or Nothing.
        drConfigUEN = Funciones.ayudaF4x_(dtUenCat, "", "Ayuda de Empresas", "DescripcionHote", "Clave de Empresa", _
                       "descripcionlarg", "Descripción", "", "", "", "")

        ' Nothing (no row chosen) leaves the current company unchanged.
        If Not IsNothing(drConfigUEN) Then
            txtUenName.Text = drConfigUEN.Item("DescripcionHote").ToString.Trim
            'retorno de ayuda
            UenDescription = drConfigUEN.Item("DescripcionHote").ToString.Trim
            ClaveUEN = drConfigUEN.Item("ClaveHotel").ToString.Trim
        End If
    End Sub

    ''' <summary>
    ''' Maps loop positions 0–11 to Mes01–Mes12; any other value returns "", which makes the caller
    ''' skip the update.
    ''' </summary>
    Private Function getTargetField(ByVal currentMonth As Integer) As String
        Dim retVal As String

        Select Case currentMonth
            Case 0
                retVal = "Mes01"
            Case 1
                retVal = "Mes02"
            Case 2
                retVal = "Mes03"
            Case 3
                retVal = "Mes04"
            Case 4
                retVal = "Mes05"
            Case 5
                retVal = "Mes06"
            Case 6
                retVal = "Mes07"
            Case 7
                retVal = "Mes08"
            Case 8
                retVal = "Mes09"
            Case 9
                retVal = "Mes10"
            Case 10
                retVal = "Mes11"
            Case 11
                retVal = "Mes12"

            Case Else
                retVal = ""
        End Select
        Return retVal
    End Function

    ''' <summary>
    ''' There are only six accumulated columns, so positions 6 and above return "".
    ''' </summary>
    Private Function getTargetField2(ByVal currentMonth As Integer) As String
        Dim retVal As String

        Select Case currentMonth
            Case 0
                retVal = "Mes01acum"
            Case 1
                retVal = "Mes02acum"
            Case 2
                retVal = "Mes03acum"
            Case 3
                retVal = "Mes04acum"
            Case 4
                retVal = "Mes05acum"
            Case 5
                retVal = "Mes06acum"
            Case Else
                retVal = ""
        End Select
        Return retVal
    End Function

    Private Sub saveAditionalInfo()
        Try
            Dim objAditionalInfo As CLS_SessionWorkSpace

            ' If WorkSpace is Nothing, this raises an exception that the local Catch reports.
            objAditionalInfo = WorkSpace.GetSessionWorkSpaceInfo

            If Not IsNothing(objAditionalInfo) Then
                ' Stores the company description, the year and the month name along with the
                ' report id and the user's initials, then persists them with Save.
                objAditionalInfo.AditionalInfo1 = UenDescription
                objAditionalInfo.AditionalInfo2 = lstYears.SelectedItem.ToString.Trim()
                objAditionalInfo.AditionalInfo3 = selectedMonth
                objAditionalInfo.ReportId = WorkSpace.ReportId
                objAditionalInfo.UserInitials = gUsuario.Iniciales
                objAditionalInfo.Save()
            End If
        Catch ex As Exception
            MessageBox.Show("frm_Tendencias_saveAditionalInfo: Error el ejecutar query " & ex.Message)
        End Try
    End Sub

End Class
