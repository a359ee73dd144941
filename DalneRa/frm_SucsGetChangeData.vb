' Lets the user choose a company and a year and month, then recalculates that company's financial
' books for the chosen period. On load the form resolves the company's internal key and last
' closed period, and it defaults the month and year lists. Acceptance reads the month's column
' names and formula strings from the month catalog book and finds three books (R, P, H) by a
' fixed-width name. It passes the collected strings to the calculation routines and saves the
' selection to the session workspace. The company key and two-digit year are published through
' arg1ChangeCmpny and arg2ChangeCmpny, and cancelling sets changeCancel. Company, key and period
' fields are shared between the load, F4-help and accept paths.
Imports LORVAVEX.PROCNASA.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Enumeraciones
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.SystembookBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.SystemBookEO
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.SystembookLevel3BAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.SystemBookLevel3EO
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Public Class frm_SucsGetChangeData
    Dim selectedMonth As String
    Dim UenDescription As String
    ''' <summary>
    ''' Internal company key. It is used in book names and passed to the profit-account routines,
    ''' and it is set either from initialCompanyValue on load or from the ClaveHotel column of the
    ''' F4 help row.
    ''' </summary>
    Dim ClaveUEN As String
    ''' <summary>
    ''' Filled only by the F4 help, so it stays empty when the company came from
    ''' initialCompanyValue; it is saved as ActualPrompts.
    ''' </summary>
    Dim LargeUENdescription As String = ""
    Dim SessionId As String
    Dim BookId As String
    Dim tableName As String
    Dim dtUenCat As DataTable
    Dim UenTableName As String
    ''' <summary>
    ''' The info-type codes are padded to four characters so each segment of the composed book name
    ''' keeps a fixed width.
    ''' </summary>
    Dim InfoTypeCode1 As String = "R   "
    Dim InfoTypeCode2 As String = "P   "
    Dim InfoTypeCode3 As String = "H   "
    Dim TemplateCode As String
    Dim ProgramName As String = "CONSOFT"
    Dim SectionName As String = ""
    ''' <summary>
    ''' MesProceso and AnioProceso come from the project-variables book; zero in either means no
    ''' period is known and the closed-month check is skipped.
    ''' </summary>
    Dim MesProceso As Integer = 0
    Dim AnioProceso As Integer = 0
    ''' <summary>
    ''' Last closed month and year, set to the month before the process month (process month 5 gives
    ''' 4 in the same year; month 1 gives 12 of the previous year).
    ''' </summary>
    Dim numMesEF As Integer = 0
    Dim numAnioEF As Integer = 0
    Private m_Workspace As CLS_WorkSpace
    Private m_initialCompanyValue As String
    Private m_propCambiaEmpresaAutomatico As Boolean
    Private m_lBloquearAyudaDeEmpresas As Boolean
    Public Property WorkSpace() As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_WorkSpace
        Get
            Return m_Workspace
        End Get
        Set(ByVal value As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_WorkSpace)
            m_Workspace = value
        End Set
    End Property
    Public Property initialCompanyValue() As String
        Get
            Return m_initialCompanyValue
        End Get
        Set(ByVal value As String)
            m_initialCompanyValue = value
        End Set
    End Property
    ''' <summary>
    ''' When true, loading runs the accept path at once and closes the form, and btnAceptar_Click
    ''' skips the closed-month check.
    ''' </summary>
    Public Property prop_CambiaEmpresaAutomatico() As Boolean
        Get
            Return m_propCambiaEmpresaAutomatico
        End Get
        Set(ByVal value As Boolean)
            m_propCambiaEmpresaAutomatico = value
        End Set
    End Property
    ''' <summary>
    ''' When true, get_EmpresaHelp refuses to open the company help.
    ''' </summary>
    Public Property prop_lBloquearAyudaDeEmpresas() As Boolean
        Get
            Return m_lBloquearAyudaDeEmpresas
        End Get
        Set(ByVal value As Boolean)
            m_lBloquearAyudaDeEmpresas = value
        End Set
    End Property
    Private Sub frmSucsChangeData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            BookId = idBkCatMesesFormulas_99

            tableName = MonthBookObj.HeaderTableName
            UenTableName = CompanyBookObj.HeaderTableName

            TemplateCode = codNumPlantilla_99
            txtUenName.Text = initialCompanyValue
            UenDescription = initialCompanyValue
            ' With no initial company the user cannot cancel and must pick one before accepting.
            If initialCompanyValue.Trim = "" Then
                btnCancelar.Enabled = False
            End If
            If UenDescription.Trim <> "" Then
                ' A blank key for a given company closes the form before anything else runs.
                ClaveUEN = obtainInternalCveCompany(UenDescription)
                If ClaveUEN.Trim = "" Then
                    MessageBox.Show("No se pudo obtener la 'clave interna' de la empresa.")
                    Me.Dispose()
                    Return
                End If
            End If
            ' Automatic mode runs acceptance here, before load_dt and the default year and month
            ' selection below, and then closes the form.
            If prop_CambiaEmpresaAutomatico Then
                btnAceptar_Click(Nothing, Nothing)
                Me.Dispose()
                Return
            End If

            load_dt()

            Dim numAnio As Integer = 0
            ' The list is scanned for an item equal to the current year; CDbl requires every item
            ' it reaches to be numeric, and if none matches no year is selected.
            For numAnio = 1 To Me.ListBoxAnios.Items.Count
                If CDbl(Me.ListBoxAnios.Items(numAnio - 1).ToString.Trim) = Now.Year Then
                    Me.ListBoxAnios.SelectedIndex = numAnio - 1
                    Exit For
                End If
            Next
            Dim numMes As Integer = 0
            numMes = Now.Month
            ' List index i stands for month i+1, so index numMes-2 preselects the previous month
            ' (month 5 selects index 3, month 4). January selects index 0, January itself.
            If numMes > 1 Then
                Me.ListBoxMeses.SelectedIndex = numMes - 2
            Else
                Me.ListBoxMeses.SelectedIndex = 0
            End If
            ' Runs last so the company's closed period, when found, overrides the calendar
            ' defaults set above.
            posicionarEnPeriodoEmpresa()
        Catch ex As Exception
            MessageBox.Show("frmSucsChangeData_Load: " & ex.Message)
        End Try
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Me.Cursor = Cursors.WaitCursor
        Dim strSQL As String = ""
        Dim field1NameMonth As String = "cvemes"
        Dim dtMonth As DataTable
        Dim monthName As String = ""
        Dim field3NameMonth As String = ""
        Dim field1NameTemplate As String = ""
        Dim field2NameTemplate As String = ""
        Dim field3NameTemplate As String = ""
        Dim field4NameTemplate As String = ""
        Dim field5NameTemplate As String = ""
        Dim field6NameTemplate As String = ""
        Dim Balance1Formula As String = ""
        Dim Balance2Formula As String = ""
        Dim Balance3Formula As String = ""
        Dim Resultados1Formula As String = ""
        Dim Resultados2Formula As String = ""
        Dim Resultados3Formula As String = ""
        Dim fieldMonthName As String = "nombremes"
        Dim fieldT00 As String = "t00"
        Dim fieldTmes As String = "tmes"
        Dim fieldTacu As String = "tacu"
        Dim fieldTmesant As String = "tmesant"
        Dim field6NameMonth As String = "tnombremes"
        Dim field1NameBalance1 As String = "TBalance1"
        Dim field1NameBalance2 As String = "TBalance2"
        Dim field1NameBalance3 As String = "TBalance3"
        Dim field1NameStatus1 As String = "TResultados1"
        Dim field1NameStatus2 As String = "TResultados2"
        Dim field1NameStatus3 As String = "TResultados3"
        Dim selectedIdx As Integer
        Dim selectedYear As String
        Dim BookIdFor1 As String = "0"
        Dim BookIdFor2 As String = "0"
        Dim BookIdFor3 As String = "0"

        ' An invalid entry returns without closing the form.
        If isValidInfo() Then
            Dim IType As String = InfoTypeCode1
            Dim TempCode As String = TemplateCode
            selectedIdx = ListBoxMeses.SelectedIndex
            selectedYear = ListBoxAnios.SelectedItem.ToString().Trim()

            If Not prop_CambiaEmpresaAutomatico Then
                ' Rejects a chosen period later than the last closed month. The selected index
                ' gives the month number, for example index 5 is month 6, compared against
                ' numMesEF/numAnioEF. Exiting here keeps the form open so another period can be
                ' chosen.
                If MesProceso > 0 And AnioProceso > 0 Then
                    Dim dtMesEnOperacion As New DateTime(CInt(selectedYear), selectedIdx + 1, 1)
                    Dim dtMesCerrado As New DateTime(numAnioEF, numMesEF, 1)

                    If dtMesEnOperacion > dtMesCerrado Then
                        MessageBox.Show("No se permite obtener Estados Financieros de un Periodo posterior al último Mes Cerrado de la Empresa." & vbCrLf & _
                                         "MesCerrado: [" & numMesEF & "] AnioCerrado: [" & numAnioEF & "]", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If
                End If
            End If

            Try
                ' The month catalog is keyed by a two-digit month string: index 0 queries '01' and
                ' index 11 queries '12'.
                strSQL = "SELECT * FROM " & tableName & " WHERE " & field1NameMonth & "='" & Format(selectedIdx + 1, "00") & "';"
                dtMonth = SqlHelper.ExecuteDatatable(strSQL, [GLOBAL].CONFIG.SystemConnectionString)
                If dtMonth Is Nothing Then
                    MessageBox.Show("Validación: Revisar configuración del book de FORMULAS;")
                    ' An Exit Sub inside this Try still runs the Finally block, so the cursor is
                    ' reset and the form is disposed on every early exit below.
                    Exit Sub
                ElseIf dtMonth.Rows.Count = 0 Then
                    MessageBox.Show("Validación: Revisar configuración del book de FORMULAS;")
                    Exit Sub
                End If
                ' Only the first matching month row is used. Its columns hold the strings passed
                ' to calculateBook and the month name saved later.
                field3NameMonth = dtMonth.Rows(0)(fieldT00)
                field1NameTemplate = dtMonth.Rows(0)(fieldTmes)
                field2NameTemplate = dtMonth.Rows(0)(fieldTacu)
                field3NameTemplate = dtMonth.Rows(0)(fieldTmesant)
                field6NameTemplate = dtMonth.Rows(0)(field6NameMonth)
                monthName = dtMonth.Rows(0)(fieldMonthName)
                selectedMonth = monthName
                Balance1Formula = dtMonth.Rows(0)(field1NameBalance1).ToString.Trim
                Balance2Formula = dtMonth.Rows(0)(field1NameBalance2).ToString.Trim
                Balance3Formula = dtMonth.Rows(0)(field1NameBalance3).ToString.Trim
                Resultados1Formula = dtMonth.Rows(0)(field1NameStatus1).ToString.Trim
                Resultados2Formula = dtMonth.Rows(0)(field1NameStatus2).ToString.Trim
                Resultados3Formula = dtMonth.Rows(0)(field1NameStatus3).ToString.Trim
                ' Book name is template code, four-character type code, trimmed company key, the
                ' year string from its third character on (last two digits of a four-digit year)
                ' and two spaces.
                Dim strBookName As String = TempCode & IType & ClaveUEN.Trim & selectedYear.Substring(2) & "  "
                Dim bkBAL As New CLS_Book
                Dim bkInfo1 As CLS_BookInfo = bkBAL.GetBook(strBookName)
                If Not bkInfo1 Is Nothing AndAlso bkInfo1.Id > 0 Then
                    BookIdFor1 = bkInfo1.Id
                Else
                    MessageBox.Show("No se encontró el Book:  " & strBookName)
                    Exit Sub
                End If
                IType = InfoTypeCode2
                strBookName = TempCode & IType & ClaveUEN.Trim & selectedYear.Substring(2) & "  "
                Dim bkInfo2 As CLS_BookInfo = bkBAL.GetBook(strBookName)
                If Not bkInfo2 Is Nothing AndAlso bkInfo2.Id > 0 Then
                    BookIdFor2 = bkInfo2.Id
                Else
                    MessageBox.Show("No se encontró Id del Book:  " & strBookName)
                    Exit Sub
                End If
                IType = InfoTypeCode3
                strBookName = TempCode & IType & ClaveUEN.Trim & selectedYear.Substring(2) & "  "
                ' The H book is looked up by GetId instead of GetBook; only a positive id is
                ' accepted.
                Dim bkIdNZ As Integer = bkBAL.GetId(strBookName)
                If bkIdNZ > 0 Then
                    BookIdFor3 = bkIdNZ
                Else
                    MessageBox.Show("No se encontró Id del Book:  " & strBookName)
                    Exit Sub
                End If
                Dim i As Integer
                Dim currentString As String = ""
                Dim exclamationFound As Boolean = False
                ' Collapses each run of consecutive single quotes into one quote. The first quote
                ' is kept and sets the flag, later quotes are dropped while the flag is set, and
                ' any other character clears it. Example: a''b becomes a'b and ''' becomes '.
                field6NameTemplate = field6NameTemplate.Trim
                For i = 1 To Len(field6NameTemplate.Trim)
                    If Mid(field6NameTemplate, i, 1) = "'" Then
                        If Mid(field6NameTemplate, i, 1) = "'" And exclamationFound = True Then
                        Else
                            exclamationFound = True
                            currentString = currentString & Mid(field6NameTemplate, i, 1)
                        End If
                    Else
                        exclamationFound = False
                        currentString = currentString & Mid(field6NameTemplate, i, 1)
                    End If
                Next
                field6NameTemplate = currentString
                ' Order passed on: t00, tmes, tacu, tmesant and cleaned tnombremes come first,
                ' followed by only the non-blank balance and results formulas in 1-2-3 order.
                Dim listString As New List(Of String)
                listString.Add(field3NameMonth)
                listString.Add(field1NameTemplate)
                listString.Add(field2NameTemplate)
                listString.Add(field3NameTemplate)
                listString.Add(field6NameTemplate)
                If Balance1Formula.ToString.Trim <> "" Then
                    listString.Add(Balance1Formula)
                End If
                If Balance2Formula.ToString.Trim <> "" Then
                    listString.Add(Balance2Formula)
                End If
                If Balance3Formula.ToString.Trim <> "" Then
                    listString.Add(Balance3Formula)
                End If
                If Resultados1Formula.ToString.Trim <> "" Then
                    listString.Add(Resultados1Formula)
                End If
                If Resultados2Formula.ToString.Trim <> "" Then
                    listString.Add(Resultados2Formula)
                End If
                If Resultados3Formula.ToString.Trim <> "" Then
                    listString.Add(Resultados3Formula)
                End If
                ' The R and P books receive 0 as the third argument, while the H book receives the
                ' selected month number; statistics run for the R and H books only.
                calculateBook(BookIdFor1, listString, 0)
                calculateBook(BookIdFor2, listString, 0)
                calculateBook(BookIdFor3, listString, selectedIdx + 1)
                calculateEstadistic(BookIdFor1)
                calculateEstadistic(BookIdFor3)
                calculateTendMovtosMes(BookIdFor1, selectedIdx + 1)

                Dim strLicenseCode As String = [GLOBAL].CONFIG.LicenseCode
                Dim strLicenseSerial As String = [GLOBAL].CONFIG.LicenseSerial
                ' The profit-account steps run only for the one license code and serial pair or
                ' the one project code compared here.
                If (strLicenseCode = 82202 And strLicenseSerial = "LICENSE-SERIAL-PLACEHOLDER") Or [GLOBAL].CONFIG.ProjectCode = 95230 Then
                    insertaCuentaUtilidadPresenteEjercicio_BalanceGral(BookIdFor1, ClaveUEN, selectedYear, selectedIdx + 1)
                    ' selectedYear - 1 is converted to a number, so the H-book step receives the
                    ' year before the selected one.
                    insertaCuentaUtilidadPresenteEjercicio_ER_MesAnioAnterior(BookIdFor3, ClaveUEN, selectedYear - 1, selectedIdx + 1)
                    updateCuentaUtilidadesEjercicios_ER(BookIdFor1)
                    updateCuentaUtilidadesEjercicios_ER(BookIdFor3)
                End If
                saveAditionalInfo()
                ' Reached only when every step above finished without an early exit or exception,
                ' so these values are published only after a complete run.
                arg1ChangeCmpny = ClaveUEN
                arg2ChangeCmpny = selectedYear.Substring(2)
            Catch ex As Exception
                MessageBox.Show(Application.ProductName & ": Error el ejecutar query " & strSQL & ex.Message)
            Finally
                Me.Cursor = Cursors.Default
                Me.Dispose()
            End Try
        End If
    End Sub
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' changeCancel tells the caller the dialog was cancelled; the company and year arguments
        ' are left untouched.
        changeCancel = True
        Me.Dispose()
    End Sub
    Private Sub txtUenName_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUenName.DoubleClick
        Me.get_EmpresaHelp()
    End Sub
    ''' <summary>
    ''' Catalog rows with num_doc greater than 0 become the source list for the F4 company help.
    ''' </summary>
    Private Sub load_dt()
        Dim strSQL As String = "Select * from " & UenTableName & " where num_doc>0"
        dtUenCat = SqlHelper.ExecuteDatatable(strSQL, [GLOBAL].CONFIG.SystemConnectionString)
    End Sub
    Private Sub txtUenName_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUenName.Enter
        lblInfo.Text = "Presione <F4> o doble-click para Ayuda"
    End Sub
    Private Sub txtUenName_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUenName.Leave
        lblInfo.Text = ""
    End Sub

    Private Sub txtUenName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUenName.KeyDown
        ' F4 opens the same company help as a double-click.
        If e.KeyCode = Keys.F4 Then
            Me.get_EmpresaHelp()
        End If
    End Sub
    ''' <summary>
    ''' Only the company text and year are checked; the month is taken as ListBoxMeses.SelectedIndex
    ''' + 1 by the caller.
    ''' </summary>
    Private Function isValidInfo() As Boolean
        If txtUenName.Text.Trim.Length = 0 Then
            MessageBox.Show("Debe seleccionar la clave de Empresa", "Aviso")
            txtUenName.Focus()
            Return False
        End If
        If ListBoxAnios.SelectedItem Is Nothing Then
            MessageBox.Show("Debe seleccionar el año", "Aviso")
            ListBoxAnios.Focus()
            Return False
        End If
        Return True
    End Function
    Private Sub get_EmpresaHelp()
        Try
            If m_lBloquearAyudaDeEmpresas Then
                MessageBox.Show("Validación: No se permite ver Ayuda <F4> de las demás Empresas, favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The help shows DescripcionHote and descripcionlarg as its columns, and it returns
            ' the chosen row or Nothing when no choice is made.
            Dim Row As DataRow = Funciones.ayudaF4x_(dtUenCat _
                        , "", "Ayuda de Empresas" _
                        , "DescripcionHote", "Clave de Empresa" _
                        , "descripcionlarg", "Descripción" _
                        , "", "", "", "")
            ' A chosen row replaces description, key and long description together, and then the
            ' period defaults are recomputed for the new company.
            If Not IsNothing(Row) Then
                txtUenName.Text = Row("DescripcionHote").ToString.Trim
                UenDescription = Row("DescripcionHote").ToString.Trim
                ClaveUEN = Row("ClaveHotel").ToString.Trim
                LargeUENdescription = Row("descripcionlarg").ToString.Trim
                posicionarEnPeriodoEmpresa()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Saves the company, the year, the month name from the catalog row and the long description
    ''' into the session workspace. It does nothing if no WorkSpace was assigned.
    ''' </summary>
    Private Sub saveAditionalInfo()
        Try
            If WorkSpace Is Nothing Then Exit Sub
            Dim sessionWorkSpace As CLS_SessionWorkSpace = WorkSpace.GetSessionWorkSpaceInfo()
            If Not sessionWorkSpace Is Nothing Then
                sessionWorkSpace.AditionalInfo1 = UenDescription
                sessionWorkSpace.AditionalInfo2 = ListBoxAnios.SelectedItem.ToString.Trim
                sessionWorkSpace.AditionalInfo3 = selectedMonth
                sessionWorkSpace.ReportId = WorkSpace.ReportId
                sessionWorkSpace.UserInitials = [GLOBAL].gUsuario.Iniciales
                sessionWorkSpace.ActualPrompts = LargeUENdescription
                sessionWorkSpace.Save()
            End If
        Catch ex As Exception
            MessageBox.Show("frm_SucsGetChangeData_saveAditionalInfo: Error el ejecutar query " & ex.Message)
        End Try
    End Sub
    Private Sub posicionarEnPeriodoEmpresa()
        'Obtener la clave de Empresa, tomar el cuarto digito de la Clave y ubicar el periodo de proceso de su sistema contable
        Try
            ' Resetting first keeps a previous company's period from surviving when the new
            ' company has no accounting-system entry or no period variables.
            MesProceso = 0
            AnioProceso = 0
            numMesEF = 0
            numAnioEF = 0
            If Not String.IsNullOrEmpty(txtUenName.Text) Then
                ' The fourth character of the trimmed company text is converted to Integer to
                ' choose the accounting system; a non-numeric character throws and is reported by
                ' the Catch below.
                Dim valStatePos As Integer = Mid(txtUenName.Text.Trim, 4, 1)
                Dim optAccountingSystemBAL As New CLS_AccountingSystemBAL
                Dim optAccountingSystemInfo As New CLS_AccountingSystemInfo
                optAccountingSystemInfo = optAccountingSystemBAL.GetEntityObjects(valStatePos)
                If Not optAccountingSystemInfo Is Nothing Then
                    Dim SectionCode As String = optAccountingSystemInfo.Clave
                    ProgramName = "CONSOFT"
                    ' ProgramName and SectionName are the filter keys obtieneMesAnioProceso uses,
                    ' so they must be set before calling it.
                    SectionName = SectionCode
                    obtieneMesAnioProceso()

                    If MesProceso > 0 And AnioProceso > 0 Then
                        numMesEF = MesProceso - 1
                        numAnioEF = AnioProceso
                        If MesProceso = 1 Then
                            numMesEF = 12
                            numAnioEF = AnioProceso - 1
                        End If

                        ' Selects the closed month and year in the lists, for example process
                        ' month 1 of year Y selects index 11 and year Y-1.
                        ListBoxMeses.SelectedIndex = numMesEF - 1
                        ListBoxAnios.SelectedItem = numAnioEF.ToString()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("obtieneMesAnioProceso:" & ex.Message)
        End Try
    End Sub
    Private Sub obtieneMesAnioProceso()
        Try
            Dim bkBAL As New CLS_Book
            Dim bkInfo As CLS_BookInfo
            Dim strDashboardsBookHeader As String = ""

            ' If the project-variables book is not found, reading HeaderTableName throws and the
            ' Catch reports it.
            bkInfo = bkBAL.GetBook("iProjectVariables")
            strDashboardsBookHeader = bkInfo.HeaderTableName
            Dim dtProjects As DataTable = SqlHelper.ExecuteDatatable("Select * FROM " & strDashboardsBookHeader & " WHERE num_doc >0", [GLOBAL].CONFIG.SystemConnectionString)
            If Not dtProjects Is Nothing AndAlso dtProjects.Rows.Count > 0 Then
                ' Variables are matched by program, section and variable name, and only the first
                ' matching row is read.
                Dim dataRowsMesP() As DataRow = dtProjects.Select("ProgramName='" & ProgramName & "' AND Sectionname='" & SectionName & "' AND Variablename='MesProceso'")
                If Not dataRowsMesP Is Nothing AndAlso dataRowsMesP.Length > 0 Then
                    ' A DBNull value or a missing row keeps the previous MesProceso. These fields
                    ' are reset for each company in posicionarEnPeriodoEmpresa, so a company
                    ' without its own row keeps zero.
                    MesProceso = IIf(IsDBNull(dataRowsMesP(0)("NumeroValue")), MesProceso, dataRowsMesP(0)("NumeroValue"))
                End If

                Dim dataRowsAnioP() As DataRow = dtProjects.Select("ProgramName='" & ProgramName & "' AND Sectionname='" & SectionName & "' AND Variablename='AnioProceso'")
                If Not dataRowsAnioP Is Nothing AndAlso dataRowsAnioP.Length > 0 Then
                    ' Same rule as MesProceso: a DBNull value or a missing row leaves AnioProceso
                    ' unchanged.
                    AnioProceso = IIf(IsDBNull(dataRowsAnioP(0)("NumeroValue")), AnioProceso, dataRowsAnioP(0)("NumeroValue"))
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("obtieneMesAnioProceso:" & ex.Message)
        End Try
    End Sub
End Class
