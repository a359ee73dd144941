' Generates the council workbook for one branch, or for every branch, for a chosen year and month.
' On load the form reads its arguments, loads the branch catalog and preselects the current year
' and a month. The button handler reads that month's column settings from the month table. For
' each branch it then finds three books by name, calculates them with the same column list,
' computes statistics, saves session details and builds the workbook silently. The branch key and
' description are form fields set either by the F4 help or by that loop, and the form disposes
' itself when a run ends or is cancelled.
Imports DalneRa.ECOUTILITIES
Imports LORVAVEX.PROCNASA.BusinessLayer.Generic
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports Microsoft.VisualBasic.DateAndTime

Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.MINETRA.CoreFoundation.eBook

Public Class frm_Consejo
    Inherits LORVAVEX.PROCNASA.Forms.Generic.FRM_EBook_Grl1

    'VARIABLES PARA EL USO RECURRENTE EN EL FORMATO:

    Private selectedMonth As String

    Private UenDescription As String    'Descripcion Larga
    Private ClaveUEN As String          'Clave corta de la UEN 
    Private LargeUENdescription As String

    Private SessionId As String
    Private BookId As String

    Private tableName As String
    ''' <summary>
    ''' Branch catalog with one row per branch, filled by loadDts; the F4 help and the generation
    ''' loop both select from it.
    ''' </summary>
    Private dtUenCat As DataTable
    Private UenTableName As String

    'Este Codigo 'R   ' Representa los libros R
    Private InfoTypeCode1 As String = "R   "
    ''' <summary>
    ''' Each info-type code is four characters wide and fills the same slot in a book name, so the
    ''' R, P and H names differ only in that slot.
    ''' </summary>
    Private InfoTypeCode2 As String = "P   "
    Private InfoTypeCode3 As String = "H   "

    ''' <summary>
    ''' Prefix of every book name built in Button1_Click.
    ''' </summary>
    Private TemplateCode As String

    ''' <summary>
    ''' loadArguments runs first, before any of the values below are read; loadDts must run before
    ''' anything that uses dtUenCat.
    ''' </summary>
    Private Sub frmSucsChangeData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Validamos Argumentos de entrada:
        Call Functions.loadArguments()

        BookId = idBkCatMesesFormulas_99

        tableName = MonthBookObj.HeaderTableName
        UenTableName = CompanyBookObj.HeaderTableName
        TemplateCode = codNumPlantilla_99

        CtrlDashBoard.DashBoardId = IdDashBoardMenuConsejo_99
        txtUenName.Text = "< TODAS >"

        Call loadDts()
        Dim intMonth As Integer = 0
        intMonth = Now.Month
        ' Preselects the previous month, except in January, which selects index 0. In March (3),
        ' index 1 is selected, and Button1_Click turns it into month key "02".
        If intMonth > 1 Then
            ListBox1.SelectedIndex = intMonth - 2
        Else
            ListBox1.SelectedIndex = 0
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim intIndex As Integer

        Dim sqlQer As String
        Dim dtMonthInfo As DataTable
        Dim abr As String

        Dim cuenta As String = "cvemes"
        Dim nombreMes As String = ""
        Dim campoAcumula1 As String = "t00"
        Dim campoMes1 As String = "tmes"
        Dim campoAcumula2 As String = "tacu"
        Dim campoMesAnt1 As String = "tmesant"
        Dim campoNomMes1 As String = "tnombremes"
        Dim Mes1 As String = "nombremes"

        Dim AnioPeriodo As String
        Dim UEN As String
        Dim TipoInformacion As String
        Dim strBookId1 As String = "0"
        Dim strBookId3 As String = "0"

        Dim strBookId2 As String = "0"

        If Not isValidInfo() Then
            Exit Sub
        End If

        Dim ostCode As String = TemplateCode
        Dim strInfoTypeCode As String = InfoTypeCode1

        Me.Cursor = Cursors.WaitCursor

        Try

            intIndex = ListBox1.SelectedIndex

            ' The month key is the list index plus one, zero-padded to two digits (index 0 gives
            ' '01').
            sqlQer = "SELECT * FROM " & Me.tableName & " where " & cuenta & "='" & Format(intIndex + 1, "00") & "';"

            dtMonthInfo = SqlHelper.ExecuteDatatable(sqlQer, CONFIG.SystemConnectionString)

            ' An empty result leaves without a message; the Finally block still runs and disposes
            ' the form.
            If dtMonthInfo Is Nothing Then Exit Sub
            If dtMonthInfo.Rows.Count = 0 Then Exit Sub

            ' The defaults are column names; each is replaced by the text stored in that column of
            ' the month row. These texts become the entries of the list passed to calculateBook.
            campoAcumula1 = dtMonthInfo.Rows(0).Item(campoAcumula1)
            campoMes1 = dtMonthInfo.Rows(0).Item(campoMes1)
            campoAcumula2 = dtMonthInfo.Rows(0).Item(campoAcumula2)
            campoMesAnt1 = dtMonthInfo.Rows(0).Item(campoMesAnt1)
            campoNomMes1 = dtMonthInfo.Rows(0).Item(campoNomMes1)
            nombreMes = dtMonthInfo.Rows(0).Item(Mes1)

            AnioPeriodo = lstYears.SelectedItem.ToString.Trim

            Me.selectedMonth = nombreMes


            Dim totBookNum As Integer = numberOfAnexxes(Functions.IdDashBoardMenuConsejo_99)

            Me.Panel1.Visible = True
            ProgressBar1.Value = 0
            ' Allows 100 per annex plus two extra blocks of 100. With 3 annexes the maximum is
            ' (3+1)*100+100 = 500.
            ProgressBar1.Maximum = (totBookNum + 1) * 100 + 100

            '___________________________________________________________________________________________________
            Me.lblInfo1.Text = "Obtener Archivos Excel de Sucursales..."
            Application.DoEvents()

            Dim objBdRows As DataRow()

            'Obtenemos las todas las sucursales.
            If txtUenName.Text.Trim = "< TODAS >" Then
                ' All current rows, so every branch in the catalog is processed in catalog order.
                objBdRows = dtUenCat.Select("", "", DataViewRowState.CurrentRows)
                ' Answering No exits the handler, and Finally then disposes the form.
                If Not MessageBox.Show("Se generarán todos los reportes del Cuaderno de CONSEJO en Excel." & Chr(13) & Chr(10) & _
                                    "El proceso tomará algunos minutos por cada sucursal, ¿Desea continuar?", _
                                    "Aviso", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Exit Sub
                End If
                'Solamente la que está en pantalla
            Else
                Dim strFilter As String
                ' ClaveUEN holds the key chosen through getUENHelp, so this path works on that one
                ' branch.
                strFilter = "ClaveHotel = '" & ClaveUEN.Trim & "'"
                objBdRows = dtUenCat.Select(strFilter, "", DataViewRowState.CurrentRows)
            End If

            Dim icont As Integer
            If Not (objBdRows Is Nothing OrElse objBdRows.Length <= 0) Then
                For Each rw In objBdRows
                    If Not IsNothing(rw) Then
                        ' The loop overwrites the shared branch fields, which calculateBook,
                        ' saveAditionalInfo and the lines below read for the current branch.
                        UenDescription = rw.Item("DescripcionHote").ToString.Trim
                        ClaveUEN = rw.Item("ClaveHotel").ToString.Trim()
                    End If

                    icont += 1
                    Me.lblInfo1.Text = "Procesando..." & Me.UenDescription & "  [Sucursal: " & icont & " de " & Str(objBdRows.Length) & "]"
                    Me.ProgressBar1.Value = 100
                    Application.DoEvents()

                    'Buscamos el libro que nos indico el usuario en pantalla 
                    strInfoTypeCode = InfoTypeCode1
                    UEN = ClaveUEN.Trim
                    ' Keeps the year from its third character on: "2024" gives "24".
                    TipoInformacion = AnioPeriodo.Substring(2)

                    ' The name is template code, info-type code, branch key, two-digit year and
                    ' two trailing spaces. For branch "ABC" in 2024 it is TemplateCode & "R
                    ' ABC24  ".
                    Dim strBookName As String = ostCode & strInfoTypeCode & UEN & TipoInformacion & "  "
                    Dim intIdBook As Integer

                    Dim objCLSBook As New CLS_Book
                    Dim objCLSBookInfo As New CLS_BookInfo

                    objCLSBookInfo.Name = strBookName
                    Dim lstBooks As List(Of CLS_BookInfo) = objCLSBook.FindBy(objCLSBookInfo)
                    ' If any of the three books is missing, the whole run stops, and branches not
                    ' yet processed are skipped.
                    If Not (lstBooks Is Nothing OrElse lstBooks.Count <= 0) Then


                        intIdBook = lstBooks.Item(0).Id

                        If intIdBook > 0 Then
                            strBookId1 = CStr(intIdBook)
                        Else
                            MessageBox.Show("No se encontró Id del Book:  " & strBookName)
                            Exit Sub
                        End If
                    Else
                        MessageBox.Show("No se encontró el Book:  " & strBookName)
                        Exit Sub
                    End If

                    strInfoTypeCode = InfoTypeCode2
                    strBookName = ostCode & strInfoTypeCode & UEN & TipoInformacion & "  "
                    ' The P and H books are looked up with GetBook, while the R book uses FindBy
                    ' and takes its first match.
                    Dim objBookInfo As CLS_BookInfo = objCLSBook.GetBook(strBookName)
                    If Not IsNothing(objBookInfo) AndAlso objBookInfo.Id > 0 Then
                        intIdBook = objBookInfo.Id
                        strBookId2 = CStr(intIdBook)
                    Else
                        MessageBox.Show("No se encontró el Book:  " & strBookName)
                        Exit Sub
                    End If

                    strInfoTypeCode = InfoTypeCode3
                    strBookName = ostCode & strInfoTypeCode & UEN & TipoInformacion & "  "
                    Dim objBookInfo3 As CLS_BookInfo = objCLSBook.GetBook(strBookName)
                    If Not IsNothing(objBookInfo3) AndAlso objBookInfo3.Id > 0 Then
                        strBookId3 = CStr(objBookInfo3.Id)
                    Else
                        MessageBox.Show("No se encontró Id del Book:  " & strBookName)
                        Exit Sub
                    End If

                    Dim index As Integer
                    abr = ""
                    Dim car As Boolean = False
                    ' Collapses each run of consecutive single quotes into one. "a''b" becomes
                    ' "a'b": the first quote sets car, the second is skipped while car is True,
                    ' and "b" resets it. A result with no doubled quotes passes through unchanged,
                    ' so running the loop again for later branches does not change it.
                    For index = 1 To Len(campoNomMes1)
                        If Mid(campoNomMes1, index, 1) = Chr(39) Then
                            If Not ((Mid(campoNomMes1, index, 1) = Chr(39)) And car) Then
                                car = True
                                abr = abr + Mid(campoNomMes1, index, 1)
                            End If
                        Else
                            car = False
                            abr = abr + Mid(campoNomMes1, index, 1)
                        End If
                    Next
                    campoNomMes1 = abr

                    Dim lstString As New List(Of String)
                    lstString.Add(campoAcumula1)
                    lstString.Add(campoMes1)
                    lstString.Add(campoAcumula2)
                    ' Builds the account key by joining the trimmed account with the last two
                    ' characters of '0' + depto. Depto '5' gives '05', and depto '12' gives '012',
                    ' from which positions 2 and 3 give '12'.
                    lstString.Add("cuentadepto = LTRIM(RTRIM(cuenta)) + SUBSTRING('0' + depto,LEN('0' + depto) - 1,2)")
                    lstString.Add(campoMesAnt1)
                    lstString.Add(campoNomMes1)

                    '>R: Mapeamos e insertamos informacion sobre el libro 01
                    Call calculateBook(strBookId1, lstString, 0)

                    '>P: Sin formato este libro
                    Call calculateBook(strBookId2, lstString, 0)

                    '>H: Mapeamos e insertamos informacion sobre el libro 03
                    Call calculateBook(strBookId3, lstString, 0)

                    ' Statistics are computed only for the R and H books, not for P.
                    Call calculateEstadistic(strBookId1)
                    Call calculateEstadistic(strBookId3)

                    ' Stores the current branch, year and month in the session workspace before
                    ' the tables are modified and the workbook is generated.
                    Call saveAditionalInfo()

                    'Para invocar la formula en este libro se requiere los siguientes argumentos:
                    Functions.arg1ChangeCmpny = ClaveUEN   ' codigo de la UEN string
                    Functions.arg2ChangeCmpny = AnioPeriodo.Substring(2)                  'anio periodo año a los dos ultimos digitos

                    ' ModifyTables gets the branch key and two-digit year through these shared
                    ' Functions fields; they are cleared right after, so they hold values only
                    ' during this call.
                    Call CtrlDashBoard.ModifyTables(Functions.arg1ChangeCmpny, Functions.arg2ChangeCmpny)

                    Functions.arg1ChangeCmpny = ""
                    Functions.arg2ChangeCmpny = ""

                    'Aqui se debe invocar al CuadernoConsejo
                    Call GeneraCuadernoEnSilencioso(Functions.IdDashBoardMenuConsejo_99, "C", Me.ProgressBar1)

                Next
            End If

            Panel1.Visible = False

            ' The offer to open the file depends on the dashboard having a formatted file path
            ' after the last generation.
            If Not String.IsNullOrEmpty(CtrlDashBoard.DashBoard.FormattedXlsFullPath) Then
                If MessageBox.Show("    Proceso terminado con éxito." & Chr(13) & Chr(10) & " ¿Desea abrir el archivo formateado de Excel?", "Aviso", _
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Call showExcelFileSpecialPath(CtrlDashBoard.DashBoard, "C")
                End If
            Else
                MessageBox.Show("Proceso terminado con éxito.")
            End If

        Catch ex As Exception
            ' The message includes the month query text, even when the failure happened later in
            ' the loop.
            MessageBox.Show(Application.ProductName & ": Error el ejecutar query " & sqlQer & ex.Message)

        Finally
            Me.Cursor = Cursors.Default
            ' Runs on every path, including early exits, so the form closes after any run.
            Call MyBase.Dispose()
        End Try

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Sets the shared cancel flag in Functions before disposing the form.
        Functions.changeCancel = True
        Call MyBase.Dispose()
    End Sub

    Private Sub txtUenName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUenName.DoubleClick
        Call getUENHelp()
    End Sub

    Private Sub loadDts()

        'Buscamos el catalogo de sucursales:
        Dim sqlQer As String = "Select * from " & UenTableName & " where num_doc>0"
        Dim index As Integer = 0

        Dim TotRecord As Integer

        ' Only catalog rows with num_doc greater than zero are loaded.
        dtUenCat = SqlHelper.ExecuteDatatable(sqlQer, CONFIG.SystemConnectionString)

        'Se selecciona en la listbox el año actual
        TotRecord = lstYears.Items.Count
        ' Selects the first year entry whose trimmed text equals the current year. If none
        ' matches, no year stays selected and isValidInfo blocks generation.
        For index = 1 To TotRecord
            If lstYears.Items(index - 1).ToString.Trim = Now.Year Then
                lstYears.SelectedIndex = index - 1
                Exit Sub
            End If
        Next

    End Sub

    Private Sub txtUenName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUenName.Enter
        Me.lblInfo.Text = "Presione <F4> o doble-click para Ayuda"
    End Sub

    Private Sub txtUenName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUenName.Leave
        Me.lblInfo.Text = ""
    End Sub

    Private Sub txtUenName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUenName.KeyDown
        If e.KeyCode = Keys.F4 Then
            Call getUENHelp()
        End If

    End Sub

    ''' <summary>
    ''' The branch box starts as "&lt; TODAS &gt;", so its check fails only when the user clears the
    ''' box. The year check fails when loadDts found no matching year and the user picked none.
    ''' </summary>
    Private Function isValidInfo() As Boolean

        If txtUenName.Text.Trim.Length = 0 Then
            MessageBox.Show("Debe seleccionar la clave de Empresa", "Aviso")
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

    Private Sub getUENHelp()

        Dim renglon As DataRow
        ' Shows the help list over the catalog. When a row is picked, its description fills the
        ' box and its key goes to ClaveUEN, which switches Button1_Click to single-branch mode.
        renglon = Funciones.ayudaF4x_(dtUenCat, "", "Ayuda de Empresas", "DescripcionHote", "Clave de Empresa", "descripcionlarg", "Descripción", "", "", "", "")

        If Not IsNothing(renglon) Then
            Me.txtUenName.Text = renglon.Item("DescripcionHote").ToString.Trim
            UenDescription = renglon.Item("DescripcionHote").ToString.Trim
            ClaveUEN = renglon.Item("ClaveHotel").ToString.Trim
        End If

    End Sub

    ''' <summary>
    ''' Writes the branch description, year text, month name, report id and user initials to the
    ''' session workspace. This happens only when a workspace exists.
    ''' </summary>
    Private Sub saveAditionalInfo()
        Try

            Dim objWorkSpace As CLS_SessionWorkSpace = Me.CtrlDashBoard.DashBoard.WorkSpace.GetSessionWorkSpaceInfo()
            If Not objWorkSpace Is Nothing Then

                objWorkSpace.AditionalInfo1 = UenDescription
                objWorkSpace.AditionalInfo2 = lstYears.SelectedItem.ToString.Trim
                objWorkSpace.AditionalInfo3 = Me.selectedMonth

                objWorkSpace.ReportId = Me.CtrlDashBoard.DashBoard.WorkSpace.ReportId
                objWorkSpace.UserInitials = gUsuario.Iniciales

                objWorkSpace.Save()
            End If

        Catch ex As Exception
            ' Errors are shown and swallowed, so the calling loop continues with the next steps.
            MessageBox.Show("frm_SucsGetChangeData_saveAditionalInfo: Error el ejecutar query " & ex.Message)

        End Try
    End Sub

End Class
