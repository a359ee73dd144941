' Turns a menu option code into one action: it opens a dashboard, report or catalog dialog, runs
' the month-close BOOKS calculation, builds Excel or PDF notebooks, or switches the current
' company and month/year. The caller builds the object with the option code, fills ParameterList
' with positional string arguments, then calls PerformOption. Each Perform method reads the
' arguments it needs by position and checks how many there are. It reports bad input and any
' caught exception in a MessageBox and does not throw to the caller.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Public Class MenuOptions
    Private m_OptionKeys As String = "" 'Ej. "OA", "OA;34" o "CF_AE;67"
    ''' <summary>
    ''' Filled by the caller before PerformOption. The Perform methods read it only by index, so the
    ''' order of the strings in it decides what each one means.
    ''' </summary>
    Private m_ParameterList As List(Of String)

    Public Property OptionKeys() As String
        Get
            Return Me.m_OptionKeys
        End Get
        Set(ByVal Value As String)
            Me.m_OptionKeys = Value
        End Set
    End Property
    Public Property ParameterList() As List(Of String)
        Get
            ' The list is created lazily here, so the getter never returns Nothing. The count
            ' checks and the Count shown in error messages below can therefore use it directly.
            If Me.m_ParameterList Is Nothing Then
                Me.m_ParameterList = New List(Of String)
            End If
            Return Me.m_ParameterList
        End Get
        Set(ByVal Value As List(Of String))
            If Me.m_ParameterList Is Nothing Then
                Me.m_ParameterList = New List(Of String)
            End If
            Me.m_ParameterList = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the option code is set here. Arguments have to be put into ParameterList separately
    ''' before PerformOption runs.
    ''' </summary>
    Public Sub New(ByVal MenuOptionKeys As String)
        Me.m_OptionKeys = MenuOptionKeys
    End Sub

    Public Sub PerformOption()
        ''Types of Options:
        ''AA) CF_AA (AA1):  Ejecuta el Tablero de DashBoard para las Sucursales
        ''AB) Procesa cálculos de BOOKS de Cierre de Mes para las Sucursales
        ''AC) Genera Cuaderno Silencioso de los reportes de las Sucursales
        ''AD) Reporte para Consejo
        Select Case Me.OptionKeys.Trim.ToUpper
            ' The option code is trimmed and upper-cased first, so " aa1 " gets here as "AA1". The
            ' parameter strings are not normalized in this way.
            Case "AA" 'Reportes de las Sucursales
                Me.PerformSucursalesDashBoard(lBloquearAyudaDeEmpresas:=False)
            Case "AA1" 'Reportes de las Sucursales (sin ayuda de empresas)
                Me.PerformSucursalesDashBoard(lBloquearAyudaDeEmpresas:=True)
            Case "AB" 'Procesa BOOKS de Cierre de Mes de las Sucursales
                Me.PerformCalculaBooksCierreMes()
            Case "AC" 'Genera Cuaderno Silencioso de los reportes de las Sucursales
                Me.PerformGeneraCuadernoSilencioso(EnSilencioso:=True, TipoDeCuaderno:="S")
            Case "AD" 'Ejecuta el Reporte para el Consejo (Formato unico para Consejo)
                Me.PerformReporteConsejo()
            Case "AE"
                ' Unlike "AC", this path asks the user to confirm and shows the output path when
                ' it finishes.
                Me.PerformGeneraCuadernoSilencioso(EnSilencioso:=False, TipoDeCuaderno:="")
            Case "AF"
                Me.PerformGenerarCatalogoMaestroInterfasadoCONTPAQ()
            Case "AG"
            Case "AH" 'Cambia de Empresa y Mes/Anio Actuales
                Me.PerformCambiaEmpresayMesAnio()
            Case "APDF" 'Genera Cuaderno PDFs
                Me.PerformGeneraCuadernoPDFs(EnSilencioso:=False, TipoDeCuaderno:="")
            Case "AZ" 'Muestra Tablero configurado centrado en un E-Book
                Me.PerformEbookDashBoard()
            Case Else
                MessageBox.Show("La opción especificada no es una opción válida para el programa.")
        End Select
    End Sub
    ''' <summary>
    ''' Expects at least two arguments: element 0 is the dashboard type letter and element 1 is the
    ''' dashboard ID. An optional third one sets the initial company.
    ''' </summary>
    Private Sub PerformSucursalesDashBoard(ByVal lBloquearAyudaDeEmpresas As Boolean)
        Try
            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count >= 2 Then
                Using FRM As New frmSucursales
                    With FRM
                        ' The type letter is matched exactly and is case-sensitive, so "s" goes to
                        ' Case Else. There the method exits before the dialog is shown, and Using
                        ' still disposes the form.
                        Select Case Me.ParameterList(0) 'DashBoardType
                            Case "S"
                                .DashBoardType = frmSucursales.eDashBoardType.Sucursales
                            Case "C"
                                .DashBoardType = frmSucursales.eDashBoardType.Comparativos
                            Case "U"
                                .DashBoardType = frmSucursales.eDashBoardType.UENS
                            Case "T"
                                .DashBoardType = frmSucursales.eDashBoardType.Tendencias
                            Case Else
                                MessageBox.Show("El parámetro de 'Tipo de Tablero', (parámetro #3) no es válido.")
                                Exit Sub
                        End Select
                        .DashBoardId = Me.ParameterList(1)
                        ' The company is applied only when there are exactly three arguments. For
                        ' example, {"S","12","01"} sets company "01", but a fourth argument means
                        ' the third one is ignored.
                        If Me.ParameterList.Count = 3 Then
                            .initialCompanyValue = Me.ParameterList(2)
                        End If
                        .prop_lBloquearAyudaDeEmpresas = lBloquearAyudaDeEmpresas
                        .ShowDialog()
                    End With
                End Using
            Else
                MessageBox.Show("Recibí: " & Me.ParameterList.Count & " parámetro. Deben ser mínimo 02 parámetros.")
            End If
        Catch ex As Exception
            MessageBox.Show("PerformSucursalesDashBoard: " & ex.Message)
        End Try
    End Sub
    Private Sub PerformCalculaBooksCierreMes()
        Try
            ' Exactly five arguments are needed, and they are passed in list order. Four or six
            ' arguments both lead to the error message and no calculation.
            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count = 5 Then
                Functions.calculateBooksCierreMes(Me.ParameterList(0), Me.ParameterList(1), Me.ParameterList(2), Me.ParameterList(3), Me.ParameterList(4))
            Else
                MessageBox.Show("No recibí correctament los Parámetros.")
            End If
        Catch ex As Exception
            MessageBox.Show("PerformCalculaBooksCierreMes: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' When EnSilencioso is True (option "AC"), no confirmation and no success message are shown.
    ''' The missing-ID message and exception messages are still shown.
    ''' </summary>
    Private Sub PerformGeneraCuadernoSilencioso(ByVal EnSilencioso As Boolean, ByVal TipoDeCuaderno As String)
        Try
            If Not EnSilencioso Then 'Despliega mensaje
                If MessageBox.Show("Se generarán los archivos de Excel de los Tableros y Anexos configurados en el Principal. ¿Deseea continuar?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    MessageBox.Show("Proceso cancelado.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If
            ' loadArguments runs before IdDashBoardMenuSucurs_99 is read. The PDF and
            ' company-change methods keep the same order.
            Functions.loadArguments()
            If Functions.IdDashBoardMenuSucurs_99 > 0 Then
                Dim msg As String = ""
                ' The progress bar is not added to any form, so whatever
                ' GeneraCuadernoEnSilencioso reports through it is not visible to the user.
                Dim lProgressBar As New System.Windows.Forms.ProgressBar
                ' The returned string is shown to the user as the folder that holds the generated
                ' XLS files.
                msg = Functions.GeneraCuadernoEnSilencioso(Functions.IdDashBoardMenuSucurs_99, TipoDeCuaderno, lProgressBar)
                If Not EnSilencioso Then
                    MessageBox.Show("Proceso terminado con éxito." & ControlChars.NewLine & " Archivos XLS en la ruta: [" & msg & "]", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                MessageBox.Show("No está configurado el Id del Tablero Principal Menú; en book [BackOffice_Config]", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("PerformGeneraCuadernoEnSilencioso: " & ex.Message)
        End Try
    End Sub
    Private Sub PerformGenerarCatalogoMaestroInterfasadoCONTPAQ()
        Try
            ' Takes no arguments. The dialog gets everything it needs on its own, and
            ' ParameterList is ignored.
            Using FRM As New frmCatalogoMaestroContpaq
                FRM.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("PerformGenerarCatalogoMaestro: " & ex.Message)
        End Try
    End Sub
    Private Sub PerformGenerarCatalogoMaestroBackOfficeMINETRA()

    End Sub
    Private Sub PerformReporteConsejo()
        Try
            Using FRM As New frm_Consejo
                FRM.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("PerformReporteConsejo: " & ex.Message)
        End Try
    End Sub
    Private Sub PerformCambiaEmpresayMesAnio()
        Try
            ' Arguments are company, month and year, in that order. Only the first three are read.
            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count >= 3 Then
                Dim lEmpresa As String = Me.ParameterList(0)
                ' The month string is converted implicitly to Integer, so "3" becomes 3. Text that
                ' is not numeric raises an exception, which the Catch below shows in a message.
                Dim lMes As Integer = Me.ParameterList(1)
                Dim lAnio As String = Me.ParameterList(2)
                Functions.loadArguments()
                Dim LocalDB_DashBoardId As Integer = 0
                ' This looks up the configured dashboard with status 'A' and forrep20 'R'. Only
                ' the first row returned is used.
                Dim query As String = "SELECT ID FROM dbEFCONF20 WHERE estatus = 'A' and forrep20 = 'R'"
                Dim dtDB_DasBoard As DataTable = DataAccess.SqlHelper.ExecuteDatatable(query, [GLOBAL].CONFIG.SystemConnectionString)
                If Not dtDB_DasBoard Is Nothing AndAlso dtDB_DasBoard.Rows.Count > 0 Then
                    LocalDB_DashBoardId = dtDB_DasBoard.Rows(0).Item("ID").ToString.Trim
                End If
                Dim BUS_DashBoard As CLS_DashBoard = Nothing
                ' A dashboard object is created only when the query produced a positive ID.
                ' Without one, the form keeps its default WorkSpace and the workspace update after
                ' the dialog is skipped.
                If BUS_DashBoard Is Nothing AndAlso LocalDB_DashBoardId > 0 Then
                    BUS_DashBoard = New CLS_DashBoard(LocalDB_DashBoardId)
                End If
                Using FRM As New frm_SucsGetChangeData
                    With FRM
                        FRM.prop_CambiaEmpresaAutomatico = True
                        If Not BUS_DashBoard Is Nothing Then FRM.WorkSpace = BUS_DashBoard.WorkSpace
                        FRM.initialCompanyValue = lEmpresa
                        FRM.txtUenName.Text = lEmpresa
                        ' Months are 1-based in the argument but 0-based in the list box, so "3"
                        ' selects index 2. A month of 0 or 13 gives an index out of range, and the
                        ' Catch reports it.
                        FRM.ListBoxMeses.SelectedIndex = lMes - 1
                        ' The year is selected by matching the list item itself, so the string
                        ' must equal an item that is already in ListBoxAnios.
                        FRM.ListBoxAnios.SelectedItem = lAnio
                        FRM.ShowDialog()
                    End With
                End Using
                ' Runs after the dialog closes, whatever the user chose in it, when a dashboard was loaded.
                If Not BUS_DashBoard Is Nothing Then LORVAVEX.MINETRA.WinForms.Estuder.CLS_EXEC_MENU_OPTIONS.performModifyWS(BUS_DashBoard.WorkSpaceId, CStr(0), "", "")
            Else
                MessageBox.Show("No recibí parámetros: [Empresa, Mes, Anio]", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("PerformCambiaEmpresayMesAnio: " & ex.Message)
        End Try
    End Sub
    Private Sub PerformEbookDashBoard()
        Try
            ' Only the first argument is used, as the dashboard ID. Any further arguments are
            ' ignored.
            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then
                Using FRM As New LORVAVEX.MINETRA.WinForms.EC340020
                    FRM.DashBoardId = Me.ParameterList(0)
                    FRM.ShowDialog()
                End Using
            Else
                MessageBox.Show("No recibí el Id del Tablero a desplegar.")
            End If
        Catch ex As Exception
            MessageBox.Show("PerformEbookDashBoard: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' This follows the same flow as PerformGeneraCuadernoSilencioso, but it calls
    ''' GeneraCuadernoPDFs. "APDF" passes EnSilencioso False, so that path always asks for
    ''' confirmation.
    ''' </summary>
    Private Sub PerformGeneraCuadernoPDFs(ByVal EnSilencioso As Boolean, ByVal TipoDeCuaderno As String)
        Try
            If Not EnSilencioso Then 'Despliega mensaje
                If MessageBox.Show("Se generarán los archivos en PDF de los Tableros y Anexos configurados en el Principal. ¿Deseea continuar?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    MessageBox.Show("Proceso cancelado.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If
            Functions.loadArguments()
            If Functions.IdDashBoardMenuSucurs_99 > 0 Then
                Dim msg As String = ""
                Dim lProgressBar As New System.Windows.Forms.ProgressBar
                ' The returned string is shown as the folder where the PDFs were written.
                msg = Functions.GeneraCuadernoPDFs(Functions.IdDashBoardMenuSucurs_99, TipoDeCuaderno, lProgressBar)
                If Not EnSilencioso Then
                    MessageBox.Show("Proceso terminado con éxito." & ControlChars.NewLine & " Archivos PDFs en la ruta: [" & msg & "]", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                MessageBox.Show("No está configurado el Id del Tablero Principal Menú; en book [BackOffice_Config]", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("PerformGeneraCuadernoPDFs: " & ex.Message)
        End Try
    End Sub
End Class
