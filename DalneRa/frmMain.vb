' Lets the user pick a brand/comparison code, a year and a month, then runs that month's book
' calculations for every company listed on the brand. On load the form copies table names and the
' template code into fields, loads the brand catalog for the F4/double-click help, and preselects
' the current year and the previous month. Button1_Click reads the month's formula row and the
' brand's twenty company fields. For each company it builds three book keys, one per info type,
' resolves them to ids with CLS_Book.GetId, and passes the ids with the month formulas to
' calculateBook, then calculateEstadistic. It then stores brand, year and month on the session
' workspace and disposes the form.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Public Class frmMain
    Inherits LORVAVEX.PROCNASA.Forms.Generic.FRM_EBook_Grl1
    ''' <summary>
    ''' Month name read from the month catalog row in Button1_Click; saveAditionalInfo stores it as
    ''' AditionalInfo3.
    ''' </summary>
    Private selectedMonth As String
    Private SessionId As String
    Private BookId As String
    Private tableName As String
    ''' <summary>
    ''' Brand catalog rows with num_doc &gt; 0, filled by loadDts and handed to the F4 help dialog.
    ''' </summary>
    Private dtBrandCat As DataTable
    Private BrandTableName As String
    ''' <summary>
    ''' Info-type segments padded to four characters; they are concatenated into each book key, so
    ''' the trailing spaces are part of the key.
    ''' </summary>
    Private InfoTypeCode As String = "R   "
    Private InfoTypeCode2 As String = "P   "
    Private InfoTypeCode3 As String = "H   "
    ''' <summary>
    ''' Leading segment of every book key, set on load from codNumPlantilla_99.
    ''' </summary>
    Private TemplateCode As String


    ''' <summary>
    ''' Read by saveAditionalInfo; if it was never assigned, the resulting exception is caught there
    ''' and shown as a message.
    ''' </summary>
    Private m_Workspace As CLS_WorkSpace
    Private m_initialCompanyValue As String

    Public Property WorkSpace() As CLS_WorkSpace
        Get
            Return m_Workspace
        End Get
        Set(ByVal value As CLS_WorkSpace)
            m_Workspace = value
        End Set
    End Property
    ''' <summary>
    ''' When non-blank on load, it prefills the brand code and locks the text box, leaving only year
    ''' and month to choose.
    ''' </summary>
    Public Property initialCompanyValue() As String
        Get
            Return m_initialCompanyValue
        End Get
        Set(ByVal value As String)
            m_initialCompanyValue = value
        End Set
    End Property


    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These assignments must come before loadDts, which builds its query from BrandTableName.
        BookId = idBkCatMesesFormulas_99
        tableName = MonthBookObj.HeaderTableName
        BrandTableName = comparaBookObj.HeaderTableName
        TemplateCode = codNumPlantilla_99

        txtBrandName.Text = initialCompanyValue
        If txtBrandName.Text.Trim <> "" Then
            txtBrandName.Enabled = False
            lblInfo.Text = "< Seleccione el MES que desea obtener >"
        End If

        loadDts()
        Dim actualM As Integer = 0
        actualM = Now.Month
        ' Index i maps to month code i+1 in Button1_Click, so this preselects last month: in May
        ' (5) index 3 gives code "04". January falls back to index 0, i.e. January itself.
        If actualM > 1 Then
            ListBox1.SelectedIndex = (actualM - 2)
        Else
            ListBox1.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Runs the whole calculation for the chosen brand, year and month; on invalid input it returns
    ''' before the Try, so the form stays open.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim mySession As New CLS_SESS_VARS(SessionId)
        Dim monthIndex As Integer
        Dim Query As String
        Dim monthCod, monthNumLabel, CtasAcumulCod, PrevMonthCuentasMesAnt, monthNameCod As String
        Dim myDT As DataTable
        Dim MonthName As String = ""
        Dim Field6 As String
        ' Key columns of the month catalog and the brand catalog.
        Dim Key1 = "cvemes"
        Dim Key2 = "cvemarca"

        Dim bol_FirstVal As Boolean
        Dim Str_NewStr As String

        If isValidInfo() Then


            Dim txtHeader As String
            Dim txtPreHeader As String
            Dim txtHeader2 As String
            Dim TemplateCode As String

            txtHeader = InfoTypeCode
            txtPreHeader = InfoTypeCode2
            txtHeader2 = InfoTypeCode3
            TemplateCode = Me.TemplateCode

            Me.Cursor = Cursors.WaitCursor


            monthIndex = ListBox1.SelectedIndex

            ' Each string is first a column name of the month catalog row, then is overwritten
            ' with that column's value.
            monthNumLabel = "t00"
            monthCod = "tmes"
            CtasAcumulCod = "tacu"
            PrevMonthCuentasMesAnt = "tmesant"
            Field6 = "tnombremes"
            monthNameCod = "nombremes"

            ' The month code is the two-digit list position plus one, e.g. index 3 queries cvemes
            ' = '04'.
            Query = "SELECT * FROM " & tableName & " where " & Key1 & "='" & Format((monthIndex + 1), "00") & "';"
            Try
                myDT = SqlHelper.ExecuteDatatable(Query, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                ' Both a null result and an empty result exit here; Exit Sub still runs Finally,
                ' so the cursor is reset and the form is disposed.
                If myDT Is Nothing Then

                    MessageBox.Show("Catálogo de meses/fórmulas vacío")
                    Exit Sub
                End If

                If myDT.Rows.Count = 0 Then

                    MessageBox.Show("Catálogo de meses/fórmulas vacío")
                    Exit Sub
                End If

                monthNumLabel = myDT.Rows(0)(monthNumLabel)
                monthCod = myDT.Rows(0)(monthCod)
                CtasAcumulCod = myDT.Rows(0)(CtasAcumulCod)
                PrevMonthCuentasMesAnt = myDT.Rows(0)(PrevMonthCuentasMesAnt)
                Field6 = myDT.Rows(0)(Field6)
                MonthName = myDT.Rows(0)(monthNameCod)


                ' se toma el año
                Dim msgParams As String
                ' The year item's text; keys later use Substring(2), so "2024" contributes "24".
                msgParams = lstYears.SelectedItem.ToString.Trim
                Dim currentYear = msgParams
                selectedMonth = MonthName

                ' Get Marca a utilizar
                ' -------------------------

                Query = "SELECT * FROM " & BrandTableName & " where " & Key2 & "='" & txtBrandName.Text.Trim.Replace("'", "''") & "';"
                myDT = SqlHelper.ExecuteDatatable(Query, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                ' A null result and a missing brand code get different messages, but both exit and
                ' dispose the form through Finally.
                If myDT Is Nothing Then

                    MessageBox.Show("Catálogo de Marcas/Comparativos vacío")
                    Exit Sub
                End If

                If myDT.Rows.Count = 0 Then

                    MessageBox.Show("No existe clave en Catálogo de Marcas/Comparativos.")
                    Exit Sub
                End If

                ''-------------Get Companies from empresax fields-----------------------
                ' --------------------------------------------------
                Dim strName As String
                Dim intDictVal As Integer

                ' All twenty company fields are taken as trimmed text, blank ones included; a
                ' blank code still yields keys that are looked up.
                Dim compareMGrl1AcumList = New List(Of String)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa1").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa2").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa3").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa4").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa5").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa6").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa7").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa8").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa9").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa10").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa11").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa12").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa13").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa14").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa15").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa16").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa17").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa18").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa19").ToString.Trim)
                compareMGrl1AcumList.Add(myDT.Rows(0)("Empresa20").ToString.Trim)

                Dim compareMGrl1RevenuesList As New List(Of String)
                Dim compareMGrl1ProductionCostList As New List(Of String)
                Dim compareHistoricCostList As New List(Of String)
                Dim cont As Integer = 0

                For cont = 0 To compareMGrl1AcumList.Count - 1
                    'Revenues
                    'Codigo del tipo de Info de Resultados al año:CodNumPlantilla + Revenues + CodEmpresa + Info + Memoria””
                    strName = ""
                    intDictVal = 0
                    ' Key = template code + info type + company + two-digit year + two spaces; for
                    ' company "AB" in 2024 the middle reads "R   AB24  ". Only ids above zero are
                    ' kept.
                    strName = TemplateCode & txtHeader & compareMGrl1AcumList(cont) & currentYear.Substring(2) & "  "
                    ' One CLS_Book instance serves the three lookups for the current company.
                    Dim mybook_c As New CLS_Book
                    intDictVal = mybook_c.GetId(strName)
                    If intDictVal > 0 Then
                        compareMGrl1RevenuesList.Add(intDictVal)
                    End If

                    'Production Cost
                    strName = ""
                    intDictVal = 0
                    strName = TemplateCode & txtPreHeader & compareMGrl1AcumList(cont) & currentYear.Substring(2) & "  "
                    intDictVal = mybook_c.GetId(strName)
                    If intDictVal > 0 Then
                        compareMGrl1ProductionCostList.Add(intDictVal)
                    End If

                    'Historic Cost
                    strName = ""
                    intDictVal = 0
                    strName = TemplateCode & txtHeader2 & compareMGrl1AcumList(cont) & currentYear.Substring(2) & "  "
                    intDictVal = mybook_c.GetId(strName)
                    If intDictVal > 0 Then
                        compareHistoricCostList.Add(intDictVal)
                    End If
                Next

                ' With no book found for any company or info type, Functions.changeCancel is set
                ' and the routine exits, and Finally disposes the form.
                If compareMGrl1RevenuesList.Count = 0 And compareMGrl1ProductionCostList.Count = 0 _
                    And compareHistoricCostList.Count = 0 Then
                    MessageBox.Show("No existe información a Procesar.")

                    Functions.changeCancel = True
                    Exit Sub
                End If

                ' Quitar apostrofes extra , son los que tienen los campos en el catalogo origen, para Sql EX
                bol_FirstVal = False
                Str_NewStr = ""


                ' Collapses each run of consecutive apostrophes in the month-name formula to one:
                ' "a''b'''c" becomes "a'b'c". A non-apostrophe character resets the flag so the
                ' next run keeps its first apostrophe.
                For cont = 1 To Len(Field6)

                    If Mid(Field6, cont, 1) <> "'" Then
                        bol_FirstVal = False
                        Str_NewStr = Str_NewStr & Mid(Field6, cont, 1)
                    Else
                        If Mid(Field6, cont, 1) = "'" And Not bol_FirstVal Then
                            bol_FirstVal = True
                            Str_NewStr = Str_NewStr & Mid(Field6, cont, 1)
                        End If

                    End If

                Next

                Field6 = Str_NewStr

                ' Formula list passed unchanged to every calculateBook call, in this order: t00,
                ' tmes, tacu, a fixed cuentadepto expression, tmesant, cleaned tnombremes.
                Dim listParams = New List(Of String)
                listParams.Add(monthNumLabel)
                listParams.Add(monthCod)
                listParams.Add(CtasAcumulCod)
                ' Builds cuentadepto from the trimmed account plus the department as two
                ' characters: depto "5" gives "05" and "12" gives "12".
                listParams.Add("cuentadepto = LTRIM(RTRIM(cuenta)) + SUBSTRING('0' + depto,LEN('0' + depto) - 1,2)")
                listParams.Add(PrevMonthCuentasMesAnt)
                listParams.Add(Field6)

                ' All revenue books are calculated first, then production cost, then historic
                ' cost. The statistics pass after them covers only the revenue ids.
                For cont = 0 To compareMGrl1RevenuesList.Count - 1
                    calculateBook(compareMGrl1RevenuesList(cont), listParams, 0)
                Next
                For cont = 0 To compareMGrl1ProductionCostList.Count - 1
                    calculateBook(compareMGrl1ProductionCostList(cont), listParams, 0)
                Next
                For cont = 0 To compareHistoricCostList.Count - 1
                    calculateBook(compareHistoricCostList(cont), listParams, 0)
                Next

                For cont = 0 To compareMGrl1RevenuesList.Count - 1
                    calculateEstadistic(compareMGrl1RevenuesList(cont))

                Next


                ' Session info is saved only after every calculation finished; an exception
                ' earlier skips it. The two-digit year is then published through arg1ChangeCmpny.
                saveAditionalInfo()
                arg1ChangeCmpny = currentYear.Substring(2)

            Catch exQuery As Exception
                ' Shows the last query built, which tells whether the month or the brand lookup
                ' failed, or neither.
                MessageBox.Show(Application.ProductName & ": Error el ejecutar query " & Query & exQuery.Message)
            Finally
                ' Runs on success, error and every early exit inside the Try, so the form is
                ' always disposed once the input passed validation.
                Me.Cursor = Cursors.Default
                Me.Dispose()
            End Try


        End If
    End Sub

    ''' <summary>
    ''' Cancelling sets the same flag as the no-data case, then disposes the form.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Functions.changeCancel = True
        Me.Dispose()
    End Sub

    Private Sub getBrandHelp()
        Dim row As DataRow = Nothing
        ' Opens a help list over dtBrandCat keyed by CveMarca; the returned row is Nothing when
        ' the user picks nothing, and the text box is then left unchanged.
        row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtBrandCat, "", "Ayuda de Marcas/Comparativos", "CveMarca", "Clave de Marca", "Descripcin", "Descripción", "", "", "", "")
        If Not IsNothing(row) Then
            txtBrandName.Text = row("CveMarca").ToString.Trim
        End If
    End Sub

    Private Sub txtBrandName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrandName.TextChanged
    End Sub

    Private Sub txtBrandName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrandName.DoubleClick

        getBrandHelp()

    End Sub

    ''' <summary>
    ''' Loads the brand catalog for the help dialog, then selects the year item equal to the current
    ''' year. If none matches, no year is selected, and isValidInfo blocks the run until the user
    ''' picks one.
    ''' </summary>
    Private Sub loadDts()
        Dim strQuery = "Select * from " & Me.BrandTableName & " where num_doc>0"
        Dim cont As Integer = 0
        dtBrandCat = SqlHelper.ExecuteDatatable(strQuery, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        For cont = 1 To Me.lstYears.Items.Count

            If CDbl(Me.lstYears.Items(cont - 1).ToString.Trim) = Now.Year Then
                Me.lstYears.SelectedIndex = cont - 1
                Exit Sub
            End If

        Next
    End Sub

    Private Sub txtBrandName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrandName.Enter
        lblInfo.Text = "Presione <F4> o doble-click para Ayuda"

    End Sub

    ''' <summary>
    ''' Clearing here also removes the month prompt set on load once the user leaves the brand box.
    ''' </summary>
    Private Sub txtBrandName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrandName.Leave
        lblInfo.Text = ""
    End Sub

    Private Sub txtBrandName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrandName.KeyDown
        If e.KeyCode = Keys.F4 Then
            getBrandHelp()
        End If
    End Sub
    ''' <summary>
    ''' Checks only that a brand code was entered and a year was selected. Whether the brand exists
    ''' in the catalog is checked later by the brand query.
    ''' </summary>
    Private Function isValidInfo() As Boolean
        If Len(txtBrandName.Text.Trim) = 0 Then
            MessageBox.Show("Debe seleccionar la clave de Marca", "Aviso")
            txtBrandName.Focus()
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
    ''' Copies brand, year, month, report id and the user's initials onto the session workspace
    ''' record and saves it. Nothing is written when no session info is returned, and any error is
    ''' shown as a message rather than propagated.
    ''' </summary>
    Private Sub saveAditionalInfo()
        Dim lbInfo As CLS_SessionWorkSpace = Nothing
        Try
            lbInfo = Me.WorkSpace.GetSessionWorkSpaceInfo

            If Not lbInfo Is Nothing Then
                lbInfo.AditionalInfo1 = txtBrandName.Text.Trim
                lbInfo.AditionalInfo2 = lstYears.SelectedItem.ToString.Trim
                lbInfo.AditionalInfo3 = selectedMonth
                lbInfo.ReportId = Me.WorkSpace.ReportId
                lbInfo.UserInitials = gUsuario.Iniciales
                lbInfo.Save()
            End If
        Catch exQuery As Exception
            MessageBox.Show("frm_SucsGetChangeData_saveAditionalInfo: Error el ejecutar query " & exQuery.Message)
        End Try

    End Sub

End Class
