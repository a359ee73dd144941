' Turns a menu option key into the matching CancelaNET action. PerformOption trims and upper-cases
' the key held by the base menu class and dispatches to one routine per key. Each routine reads
' positional arguments from the base ParameterList, validates them and then opens a form, calls a
' business-layer class or shows a message box. Most routines catch their own exceptions and show
' them in a message box with a routine-name prefix; the exceptions that can leave PerformOption
' come from VerifySelectProject, from the argument indexing done for the dashboard keys, and from
' the few launchers that have no Try. The CHKAUTO path runs without a window: it connects a
' named-pipe client, streams table-check progress and errors as ASCII text, then ends the process,
' while PCANB may first rewrite the global CONFIG connection settings from a [ProjectId=n]
' argument.
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports CancelaNET.Forms
Imports LORVAVEX.MINETRA.Satelites.Guardata
Imports LORVAVEX.MINETRA.Satelites.AuditaNET
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects

Namespace Classes

''' <summary>
''' Menu option handler built on BaseMenuOptions; one instance serves one key string, and all
''' routines share the base OptionKeys and ParameterList, plus the pipe stream and the
''' CurrentProject flag declared below.
''' </summary>
Public Class CLS_MenuOption
    Inherits WinForms.Common.BaseMenuOptions

    ''' <summary>
    ''' Pipe client used only on the CHKAUTO path; ExecuteCHKAUTO creates and connects it and
    ''' SendMessage writes to it, so ProgressPercent and SendMessage only work once ExecuteCHKAUTO
    ''' has assigned it.
    ''' </summary>
    Private ClientStream As System.IO.Pipes.NamedPipeClientStream

    ''' <summary>
    ''' Pipe name given to NamedPipeClientStream; with the single-name constructor the client
    ''' targets a pipe of this name on the local machine, so the listening process must create a
    ''' server pipe with exactly this name.
    ''' </summary>
    Public Const Server As String = "ConnectionServer"
    ''' <summary>
    ''' Copied into xCNP110210.CurrentProject by the automatic pending-cancellations path; it starts
    ''' False and nothing in this class changes it, so a caller that needs True must set it before
    ''' calling PerformOption.
    ''' </summary>
    Public CurrentProject As Boolean = False

    ''' <summary>
    ''' Passes the raw key string to the base class, which is where every routine below reads
    ''' OptionKeys and ParameterList from.
    ''' </summary>
    Sub New(ByVal MenuOptionKeys As String)
        MyBase.New(MenuOptionKeys)
    End Sub

    Public Overrides Sub PerformOption()
        ' Keys are matched after Trim and ToUpper, so " chk " and "CHK" select the same case; the
        ' same normalized text is what the user sees when no case matches.
        Select Case MyBase.OptionKeys.Trim.ToUpper
            Case "CHK"
                Call Me.ExecuteCHK()
            Case "CHKAUTO"
                Call Me.ExecuteCHKAUTO()
            Case "MCAN"
                Call Me.PerformOptionMonitorCancelacions()
            Case "PCAN"
                Call Me.PerformOptionCancelacionesPendientes()

            Case "PCAM"
                Call Me.PerformOptionCancelacionesPendientesUUID()

            Case "PCAMWSC"
                'Added 18062020 WebScrapping
                Call Me.PerformOptionCancelacionesPendientesUUIDWebScrapi()
            Case "PCAMWSCM"
                'sin Link
                Call Me.PerformOptionCancelacionesPendientesUUIDWebScrapiPRUEBA()
            Case "CFGA"
                Call Me.PerformOptionConfiguracionCancelaciones()
            Case "CCPR"
                Call Me.PerformOptionConsultarCancelacionesProveedor()
            Case "ACPT"
                Call Me.PerformOptionAceptarCancelacion()
            Case "RCZR"
                Call Me.PerformOptionRechazarCancelacion()
            Case "VERFORMATO"
                Call Me.PerformOptionVerFormato()
            Case "VERXML"
                Call Me.PerformOptionVerXml()
            Case "VERXMLDASH"
                ' Both arguments are indexed here, outside any Try, so a call with fewer than two
                ' parameters throws ArgumentOutOfRangeException, or NullReferenceException with no
                ' list, out of PerformOption instead of reaching the routine's own error box. The
                ' same holds for VERPDFDASH below.
                Call Me.PerformOptionVerXMLOnDashboard(MyBase.ParameterList(0).ToString, MyBase.ParameterList(1).ToString)
            Case "VERPDFDASH"
                Call Me.PerformOptionVerPDFOnDashboard(MyBase.ParameterList(0).ToString, MyBase.ParameterList(1).ToString)
            Case "VERACUSE"
                Call Me.PerformOptionVerAcuse()
            Case "RESF"
                Call Me.PerformRespuestasForzadas()
            Case "CCFD"
                Call Me.PerformConsultaCfdi()
            Case "TEST"
                Call Me.PerformTest()
            Case "CNWS"
                Call Me.PerformOptionCancelacionesPendientesWS()
            Case "CNAA"
                Call Me.PerformOptionSuppliersCancellationRequests()
            Case "CNAB"

            Case "A"
                'Configuracion General
                Call Me.PerformOptionConfiguracionGeneral()
            Case "B"
                'Is equivalent: CLASSUSER of eCashNET
                Call Me.PerformOptionClasificacionUsuarios()
            Case "C"
                'Is equivalent: LOAD of eCashNET
                Call Me.PerformOptionCargarComprobantes()
            Case "D"
                Call Me.PerformRespuestaAProveedor()
            Case "E"
                Call Me.PerformCompanyConfig()
            Case "F"
                'menu certificado
                Call Me.PerformMenuCertificado()
            Case "G"
                'menu folios
                Call Me.PerformMenuFolios()
            Case "H"
                'series de folios
                Call Me.PerformSeriesFolios()
            Case "I"
                'Soporte documental
                Call Me.PerformDocumentalSupportForm()
            Case "J"
                'Configuración FIEL
                Call Me.PerformConfigFIEL()
            Case "PCANA"
                'Used by a customer
                Call Me.PerformOptionCancelacionesPendientes_WELLARIO()
            Case "WSCP"
                'Ajuste/Configuración de WS SAT/PAC
                Call Me.PerformOptionCustomWebService()
            Case "REP"
                'Reporte de comprobantes
                Call Me.PerformOptionReport()

            Case "CFGAA"
                'Configuración automática de cancelaciones
                Call Me.PerformOptionConfiguracionCancelacionesAutomaticas()
            Case "PCANB"
                ' VerifySelectProject runs first so the form opens with whatever CONFIG values it
                ' sets; its errors are rethrown and not caught here, so a failure leaves
                ' PerformOption before the form opens, and a project that cannot be found or
                ' reached ends the process instead.
                Call Me.VerifySelectProject(MyBase.ParameterList)
                Call Me.PerformOptionCancelacionesPendientesAutomaticas()
            Case "PCANC"
                Call Me.PerformOptionInvoicesIssuedToCustomers()
            Case "PCAND"
                Call Me.PerformOptionPendingCancellations()
            Case "PCANE"
                Call Me.PerformOptionCancellationHistory()
            ' Any other key, including an empty one, only informs the user; nothing is opened or
            ' changed.
            Case Else
                MessageBox.Show(String.Format("No existe la opción: {0}", MyBase.OptionKeys.Trim.ToUpper), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Select
    End Sub

    ''' <summary>
    ''' Opens the eBook document editor on the book named eFact_CompanyInfo in single-document mode.
    ''' There is no Try, so an exception from GetBook or the form propagates to the caller of
    ''' PerformOption.
    ''' </summary>
    Private Sub PerformCompanyConfig()
        Dim oeBookInfo As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo

        oeBookInfo = (New CoreFoundation.eBOOK.BusinessLayer.CLS_Book).GetBook("eFact_CompanyInfo")


        Using oFrmBook110014 As New WinForms.eBook.xEBC110014
            oFrmBook110014.OnlyOneDocument = True
            oFrmBook110014.BookId = oeBookInfo.Id
            ' The editor is positioned one folio below the book's ActualFolio; for example an
            ' ActualFolio of 15 opens document 14.
            oFrmBook110014.DocumentNumber = oeBookInfo.ActualFolio - 1
            oFrmBook110014.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Modal launcher with no argument checks or error handling of its own; an exception from the
    ''' form propagates to the caller of PerformOption. The two launchers below behave the same way
    ''' and are public, so they can also be called directly.
    ''' </summary>
    Private Sub PerformMenuCertificado()
        Dim frmeFACTURAS140011 As New xFEC230011

        frmeFACTURAS140011.ShowDialog()

    End Sub


    Public Sub PerformMenuFolios()
        Dim frmeFACTURAS220011 As New xFEC260010

        frmeFACTURAS220011.ShowDialog()

    End Sub

    Public Sub PerformSeriesFolios()
        Dim frmeFACTURAS140011 As New xFEC240012

        frmeFACTURAS140011.ShowDialog()

    End Sub

    ''' <summary>
    ''' Expects the UUID at position 0; a missing or empty list is turned into an exception so it is
    ''' reported in the same message box as any failure from the form itself.
    ''' </summary>
    Private Sub PerformDocumentalSupportForm()
        Try

            If Me.ParameterList Is Nothing OrElse Me.ParameterList.Count < 1 Then
                Throw New Exception("Se esperaba un parámetro (UUID)")
            End If

            Dim UUID As String = Me.ParameterList.Item(0)
            Using frmC As New CancelaNETWinForms.Forms.xCNP150010
                frmC.UUID = UUID
                frmC.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformDocumentalSupportForm: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Information)
        End Try

    End Sub

    Private Sub PerformConfigFIEL()
        Try
            ' The certificate configuration form takes no parameters; the Using block disposes it
            ' once the modal dialog closes.
            Using frmCIEL As New CertificatesSAT.WinForms.Forms.xCSC100010
                frmCIEL.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformConfigFIEL: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Position 0 is converted to eTipoCancelacion, and only the two facturak types open a
    ''' CancelacionForm through ExecuteUniqueForm; any other numeric value opens nothing and shows
    ''' no message.
    ''' </summary>
    Private Sub PerformOptionCancelacionesPendientesUUID()

        Dim oForm As Form

        Try

            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then

                ' CType from the string goes through its numeric value, so "1" becomes the enum
                ' member whose value is 1; non-numeric text throws InvalidCastException, which the
                ' Catch reports.
                Dim oTipoCancelacion As CLS_FacturasCancelacion_Info.eTipoCancelacion = CType(Me.ParameterList(0), CLS_FacturasCancelacion_Info.eTipoCancelacion)

                Select Case oTipoCancelacion
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Directo, _
                         CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Proveedor

                        oForm = New CancelaNETWinForms.Forms.CancelacionForm
                        CType(oForm, CancelaNETWinForms.Forms.CancelacionForm).TipoPendiente = oTipoCancelacion
                        MOD_Funciones.ExecuteUniqueForm(oForm)
                    Case Else

                End Select
            Else
                MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), _
                                               "Información", _
                                               MessageBoxButtons.OK, _
                                               MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the monitor form in one of two modes chosen by the parameter count. Exactly one
    ''' parameter gives the interactive form for the two facturak types. Exactly two gives a modal
    ''' run with ProcessAuto and ExecuteClic set. Three or more match neither branch and nothing
    ''' opens.
    ''' </summary>
    Private Sub PerformOptionCancelacionesPendientesUUIDWebScrapi()

        Dim oForm As Form

        Try

            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then

                Dim oTipoCancelacion As CLS_FacturasCancelacion_Info.eTipoCancelacion = CType(Me.ParameterList(0), CLS_FacturasCancelacion_Info.eTipoCancelacion)
                If Me.ParameterList.Count = 1 Then
                    Select Case oTipoCancelacion
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Directo, _
                             CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Proveedor

                            oForm = New CancelaNETWinForms.Forms.CancelacionMonitorForm
                            CType(oForm, CancelaNETWinForms.Forms.CancelacionMonitorForm).TipoPendiente = oTipoCancelacion
                            MOD_Funciones.ExecuteUniqueForm(oForm)
                        Case Else

                    End Select
                End If
                If Me.ParameterList.Count = 2 Then
                    ' In the two-parameter mode, position 0 is both the cancellation type and a
                    ' flag: the run only starts when both values equal 1 numerically, so "1","1"
                    ' and "1.0","1" start it while "0","1" does nothing.
                    If CType(Me.ParameterList(0), Double) = 1 And CType(Me.ParameterList(1), Double) = 1 Then
                        Dim frmCIEL As New CancelaNETWinForms.Forms.CancelacionMonitorForm
                        frmCIEL.TipoPendiente = oTipoCancelacion
                        frmCIEL.ProcessAuto = True
                        frmCIEL.ExecuteClic = True
                        ' Shown with ShowDialog instead of ExecuteUniqueForm, so this call blocks
                        ' until the monitor form closes.
                        frmCIEL.ShowDialog()
                    End If

                End If

            Else
                MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), _
                                               "Información", _
                                               MessageBoxButtons.OK, _
                                               MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Monitor run with no visible window, expecting three parameters. Position 0 is the
    ''' cancellation type, position 1 a project number passed to the form's
    ''' ChangeConfig99Connection, and position 2 the auto flag. With fewer than three, the indexing
    ''' throws inside the Try and the error box appears.
    ''' </summary>
    Private Sub PerformOptionCancelacionesPendientesUUIDWebScrapiPRUEBA()

        Try

            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then

                Dim oTipoCancelacion As CLS_FacturasCancelacion_Info.eTipoCancelacion = CType(Me.ParameterList(0), CLS_FacturasCancelacion_Info.eTipoCancelacion)

                Select Case oTipoCancelacion
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Directo, _
                         CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Proveedor

                        Dim form = New CancelaNETWinForms.Forms.CancelacionMonitorForm
                        form.ChangeConfig99Connection(CType(Me.ParameterList(1), Integer))
                        ' Only 1 and 0 set ProcessAuto; any other number leaves the form's own
                        ' default in place, and non-numeric text throws InvalidCastException.
                        If CType(Me.ParameterList(2), Double) = 1 Then
                            form.ProcessAuto = True
                        ElseIf CType(Me.ParameterList(2), Double) = 0 Then
                            form.ProcessAuto = False
                        End If

                        form.isWSC = True
                        ' A 1x1 borderless window keeps the modal form effectively out of sight,
                        ' while ShowDialog still blocks this routine until the form closes.
                        form.Size = New Size(1, 1)
                        form.FormBorderStyle = FormBorderStyle.None
                        form.ShowDialog()
                    Case Else

                End Select
            Else
                MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), _
                                               "Información", _
                                               MessageBoxButtons.OK, _
                                               MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Interactive table-structure check. It asks for confirmation, shows a progress window fed by
    ''' the checker, then runs the check synchronously on the calling thread and reports success
    ''' only if no exception occurred.
    ''' </summary>
    Private Sub ExecuteCHK()
        Dim oFrmProgress As WinForms.xFrmProgress = Nothing

        Try
            Dim msgResult As DialogResult
            msgResult = MessageBox.Show("Con este proceso verificará la estructura de las tablas que usa el módulo de CancelaNET. El proceso puede tardar un par de minutos. ¿Confirma que desea ejecutar el proceso de verificación de tablas?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If msgResult = DialogResult.Yes Then
                Dim AssemblyBook As New CLS_Cancelacion_CHK
                AssemblyBook.ApplicationPath = Application.StartupPath


                ' The progress window is built around the checker's ProgressTable and shown
                ' non-modally before the run starts, so it is already on screen while
                ' ExecuteAssemblyBookStructure works.
                oFrmProgress = New WinForms.xFrmProgress(AssemblyBook.ProgressTable)

                oFrmProgress.Show()
                AssemblyBook.ExecuteAssemblyBookStructure()

                Call MessageBox.Show("Proceso de verificación terminado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Call MessageBox.Show(String.Format("ExecuteCHK: {0}", ex.Message))
        Finally
            ' Finally disposes the window after success or failure; when the user answered No it
            ' is still Nothing, and the check skips it.
            If oFrmProgress IsNot Nothing Then
                oFrmProgress.Dispose()
            End If


        End Try
    End Sub

    ''' <summary>
    ''' Unattended counterpart of ExecuteCHK, driven by another process over a named pipe. It
    ''' connects, forwards each ProgressPercent event as a text message, sends any error as
    ''' "[ERROR]:" plus the message, and then terminates the whole process.
    ''' </summary>
    Private Sub ExecuteCHKAUTO()
        Try
            ClientStream = New IO.Pipes.NamedPipeClientStream(Server)
            Dim AssemblyBook As New CLS_Cancelacion_CHK

            ' Connect without a timeout waits until a server pipe named ConnectionServer accepts
            ' the client, so this process stays blocked if no listener exists.
            ClientStream.Connect()

            AssemblyBook.ApplicationPath = Application.StartupPath

            ' The handler is attached before ExecuteAssemblyBookStructure runs; attached later,
            ' progress raised during the check would not reach the pipe.
            AddHandler AssemblyBook.ProgressPercent, AddressOf ProgressPercent

            AssemblyBook.ExecuteAssemblyBookStructure()
        Catch ex As Exception
            ' If the failure happened before or during Connect, the stream is either Nothing or
            ' unconnected and this send throws again inside the Catch; the Finally block still
            ' runs and ends the process.
            SendMessage(String.Format("[ERROR]:{0}", ex.Message))

        Finally
            ' The exit code is 0 on success and on error alike, so the listening process has to
            ' read the pipe messages to tell the two outcomes apart.
            Environment.Exit(0)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for the checker's ProgressPercent event; a value of 42 goes out as the text
    ''' "[PROGRESS]42", with no separator between successive messages.
    ''' </summary>
    Private Sub ProgressPercent(percent As Short)
        SendMessage("[PROGRESS]" & percent.ToString)
    End Sub

    ''' <summary>
    ''' Messages are written raw, with no length prefix or terminator. ASCII encoding turns every
    ''' non-ASCII character, such as accented letters in Spanish error texts, into "?".
    ''' </summary>
    Private Sub SendMessage(Message As String)
        Dim bytes As Byte() = Text.Encoding.ASCII.GetBytes(Message)

        ClientStream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>
    ''' Monitor form launcher whose RunAndClose flag depends on position 0. No parameters gives
    ''' False and 0 or a negative number gives True. A positive number switches the configured
    ''' connection through MOD_Funciones.ChangeConfig99Connection and uses its result.
    ''' </summary>
    Private Sub PerformOptionMonitorCancelacions()
        Dim oForm As Form

        Try
            Dim RunAndClose As Boolean = False
            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then
                ' If() evaluates only the chosen branch, so ChangeConfig99Connection runs only for
                ' positive values; the Double test accepts "2.5", whose Integer conversion rounds
                ' to 2.
                RunAndClose = If(CType(Me.ParameterList(0), Double) > 0,
                                 MOD_Funciones.ChangeConfig99Connection(CType(Me.ParameterList(0), Integer)),
                                 True)
            End If

            oForm = New CancelaNETWinForms.Forms.xCNP100010
            CType(oForm, CancelaNETWinForms.Forms.xCNP100010).RunAndClose = RunAndClose
            MOD_Funciones.ExecuteUniqueForm(oForm)
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionMonitorCancelacions: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Interactive pending-cancellations form; position 0 picks the cancellation type, and only the
    ''' two facturak types open the form.
    ''' </summary>
    Private Sub PerformOptionCancelacionesPendientes()
        Dim oForm As Form

        Try
            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then
                Dim oTipoCancelacion As CLS_FacturasCancelacion_Info.eTipoCancelacion = CType(Me.ParameterList(0), CLS_FacturasCancelacion_Info.eTipoCancelacion)

                Select Case oTipoCancelacion
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Directo, _
                         CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Proveedor

                        oForm = New CancelaNETWinForms.Forms.CancelacionForm
                        CType(oForm, CancelaNETWinForms.Forms.CancelacionForm).TipoPendiente = oTipoCancelacion
                        MOD_Funciones.ExecuteUniqueForm(oForm)
                    Case Else

                End Select
            Else
                MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the CFDI cancellation form with ProcessAuto on when any parameter equals "AUTOSTART"
    ''' exactly. This check is case-sensitive and ignores position, unlike the other AUTOSTART
    ''' checks, which upper-case position 1.
    ''' </summary>
    Private Sub PerformOptionSuppliersCancellationRequests()
        Dim oForm As Form

        Try
            Dim Autostart As Boolean = (Me.ParameterList IsNot Nothing AndAlso Me.ParameterList.Contains("AUTOSTART"))

            oForm = New CancelaNETWinForms.Forms.CancelacionCfdiForm
            CType(oForm, CancelaNETWinForms.Forms.CancelacionCfdiForm).ProcessAuto = Autostart
            MOD_Funciones.ExecuteUniqueForm(oForm)
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionSuppliersCancellationRequests: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Pending-cancellations form preset for unattended web-service use. ProcessAuto, ExecuteClic
    ''' and isWSC are all set True before ExecuteUniqueForm, and position 0 chooses the cancellation
    ''' type as in the other launchers.
    ''' </summary>
    Public Sub PerformOptionCancelacionesPendientesWS()
        Dim oForm As Form

        Try

            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then

                Dim oTipoCancelacion As CLS_FacturasCancelacion_Info.eTipoCancelacion = CType(Me.ParameterList(0), CLS_FacturasCancelacion_Info.eTipoCancelacion)

                Select Case oTipoCancelacion
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Directo, _
                         CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Proveedor

                        oForm = New CancelaNETWinForms.Forms.CancelacionForm
                        CType(oForm, CancelaNETWinForms.Forms.CancelacionForm).TipoPendiente = oTipoCancelacion
                        CType(oForm, CancelaNETWinForms.Forms.CancelacionForm).ProcessAuto = True
                        CType(oForm, CancelaNETWinForms.Forms.CancelacionForm).ExecuteClic = True
                        CType(oForm, CancelaNETWinForms.Forms.CancelacionForm).isWSC = True

                        MOD_Funciones.ExecuteUniqueForm(oForm)
                    Case Else

                End Select
            Else
                MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), _
                                               "Información", _
                                               MessageBoxButtons.OK, _
                                               MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Automatic pending-cancellations form, reached through PCANB after VerifySelectProject.
    ''' Position 0 is the type, and position 1 equal to AUTOSTART in any letter case sets
    ''' IsAutomatic; CurrentProject is copied from the field.
    ''' </summary>
    Private Sub PerformOptionCancelacionesPendientesAutomaticas()
        Dim oForm As Form

        Try
            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then
                ' Because position 0 is converted to the enum, a [ProjectId=n] token meant for
                ' VerifySelectProject must sit at position 1 or later; placed at position 1 it
                ' simply leaves Autostart False.
                Dim oTipoCancelacion As CLS_FacturasCancelacion_Info.eTipoCancelacion = CType(Me.ParameterList(0), CLS_FacturasCancelacion_Info.eTipoCancelacion)
                Dim Autostart As Boolean = False
                ' AndAlso keeps ParameterList(1) from being read when only one parameter exists.
                If Me.ParameterList.Count > 1 AndAlso Me.ParameterList(1).ToUpper = "AUTOSTART" Then
                    Autostart = True
                End If

                Select Case oTipoCancelacion
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Directo, _
                         CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Proveedor

                        oForm = New CancelaNETWinForms.Forms.xCNP110210
                        CType(oForm, CancelaNETWinForms.Forms.xCNP110210).TipoPendiente = oTipoCancelacion
                        CType(oForm, CancelaNETWinForms.Forms.xCNP110210).IsAutomatic = Autostart
                        CType(oForm, CancelaNETWinForms.Forms.xCNP110210).CurrentProject = Me.CurrentProject
                        MOD_Funciones.ExecuteUniqueForm(oForm)
                    Case Else

                End Select
            Else
                MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the cancellation configuration form modally with no parameters; the CFGAA route below
    ''' opens this same form class.
    ''' </summary>
    Private Sub PerformOptionConfiguracionCancelaciones()
        Try
            Dim oForm As New CancelaNETWinForms.Forms.CancelacionConfigForm

            oForm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionConfiguracionCancelaciones: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the same CancelacionConfigForm as PerformOptionConfiguracionCancelaciones, and its
    ''' error box carries that routine's name.
    ''' </summary>
    Private Sub PerformOptionConfiguracionCancelacionesAutomaticas()
        Try
            Dim oForm As New CancelaNETWinForms.Forms.CancelacionConfigForm

            oForm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionConfiguracionCancelaciones: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Queries pending responses to suppliers for one project. Position 0 must be numeric; a
    ''' positive value switches the configured connection first, and 0 or a negative value keeps the
    ''' current one.
    ''' </summary>
    Private Sub PerformOptionConsultarCancelacionesProveedor()
        Try
            If Me.ParameterList Is Nothing OrElse Me.ParameterList.Count <= 0 Then
                MessageBox.Show("No se recibieron los parámetros necesarios: ProjectId", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
                Exit Sub
            End If
            If Not IsNumeric(Me.ParameterList(0)) Then
                MessageBox.Show("Se esperaba un valor numérico como parámetro: ProjectId", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
                Exit Sub
            End If
            If CType(Me.ParameterList(0), Integer) > 0 Then
                MOD_Funciones.ChangeConfig99Connection(CType(Me.ParameterList(0), Integer))
            End If


            ' Both helper properties are filled in the initializer, so the query call below runs
            ' with them already set.
            Dim oCancelacionCFDIBAL As New Facturak.BusinessLayer.CLS_CancelacionCFDI With {
                .InvoiceFunctions = New eFacturasWinForms.CLS_Invoices,
                .Interface2Guardata = New eFacturasWinForms.CLS_Interface2Guardata
            }

            oCancelacionCFDIBAL.ConsultarRespuestasPendientesAProveedores(New List(Of String)(), True)
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionConsultarCancelacionesProveedor: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts a supplier's cancellation request for one UUID at position 0, with ProjectId at
    ''' position 1. The answer is only sent once the record is found, has an issuer RFC, is in
    ''' Pendiente_por_Aprobar status and the user confirms.
    ''' </summary>
    Private Sub PerformOptionAceptarCancelacion()
        Try
            ' Count <= 1 rejects a list that holds only the UUID; both positions are required.
            If Me.ParameterList Is Nothing OrElse Me.ParameterList.Count <= 1 Then
                MessageBox.Show("No se recibieron los parámetros necesarios: UUID, ProjectId", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
                Exit Sub
            End If
            If Not IsNumeric(Me.ParameterList(1)) Then
                MessageBox.Show("Se esperaba un valor numérico como parámetro: ProjectId", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' The connection switch comes before GetCancelacionInfo, so any change it makes is
            ' already in effect for the lookup and for the response; a ProjectId of 0 keeps the
            ' current connection.
            If CType(Me.ParameterList(1), Integer) > 0 Then
                MOD_Funciones.ChangeConfig99Connection(CType(Me.ParameterList(1), Integer))
            End If

            Dim oInvoiceCancelacionInfo As CLS_FacturasCancelacion_Info = (New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()).GetCancelacionInfo(Me.ParameterList(0))

            If oInvoiceCancelacionInfo Is Nothing Then
                MessageBox.Show(String.Format("No se encontró el comprobante: {0}", Me.ParameterList(0)), _
                                    "Información", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Information)
                Exit Sub
            End If

            If String.IsNullOrWhiteSpace(oInvoiceCancelacionInfo.RFCEmisor) Then
                MessageBox.Show("No se puede responder la solicitud. No se puedo obtener el resto de la información del comprobante.", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Any status other than Pendiente_por_Aprobar stops here with a message, and nothing
            ' is sent.
            If oInvoiceCancelacionInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.Pendiente_por_Aprobar Then
                MessageBox.Show("No se puede responder la solicitud. El comprobante no se encuentra en proceso de cancelación.", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Answering No leaves the method silently, with no response sent and no message shown.
            If MessageBox.Show(String.Format("ACEPTAR la cancelación del comprobante Serie: {0} Folio: {1}", oInvoiceCancelacionInfo.FolioSerie, oInvoiceCancelacionInfo.FolioNumber), _
                                "ACEPTACIÓN CANCELACIÓN", _
                                MessageBoxButtons.YesNo, _
                                MessageBoxIcon.Question) = DialogResult.Yes Then

                Dim oCancelacionCFDIBAL As New Facturak.BusinessLayer.CLS_CancelacionCFDI With {
                    .InvoiceFunctions = New eFacturasWinForms.CLS_Invoices,
                        .Interface2Guardata = New eFacturasWinForms.CLS_Interface2Guardata
                }

                oCancelacionCFDIBAL.AceptarCancelacion(Me.ParameterList(0), "")

                MessageBox.Show("Respuesta enviada correctamente.", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionAceptarCancelacion: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors PerformOptionAceptarCancelacion with the same parameters and checks; only the
    ''' confirmation text and the RechazarCancelacion call differ, so a change to the validation has
    ''' to be made in both routines.
    ''' </summary>
    Private Sub PerformOptionRechazarCancelacion()
        Try
            If Me.ParameterList Is Nothing OrElse Me.ParameterList.Count <= 1 Then
                MessageBox.Show("No se recibieron los parámetros necesarios: UUID, ProjectId", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
                Exit Sub
            End If
            If Not IsNumeric(Me.ParameterList(1)) Then
                MessageBox.Show("Se esperaba un valor numérico como parámetro: ProjectId", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
                Exit Sub
            End If
            If CType(Me.ParameterList(1), Integer) > 0 Then
                MOD_Funciones.ChangeConfig99Connection(CType(Me.ParameterList(1), Integer))
            End If

            Dim oInvoiceCancelacionInfo As CLS_FacturasCancelacion_Info = (New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()).GetCancelacionInfo(Me.ParameterList(0))

            If oInvoiceCancelacionInfo Is Nothing Then
                MessageBox.Show(String.Format("No se encontró el comprobante: {0}", Me.ParameterList(0)), _
                                    "Información", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Information)
                Exit Sub
            End If

            If String.IsNullOrWhiteSpace(oInvoiceCancelacionInfo.RFCEmisor) Then
                MessageBox.Show("No se puede responder la solicitud. No se puedo obtener el resto de la información del comprobante.", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)
                Exit Sub
            End If

            If oInvoiceCancelacionInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.Pendiente_por_Aprobar Then
                MessageBox.Show("No se puede responder la solicitud. El comprobante no se encuentra en proceso de cancelación.", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)
                Exit Sub
            End If

            If MessageBox.Show(String.Format("RECHAZAR la cancelación del comprobante Serie: {0} Folio: {1}", oInvoiceCancelacionInfo.FolioSerie, oInvoiceCancelacionInfo.FolioNumber), _
                                "RECHAZO CANCELACIÓN", _
                                MessageBoxButtons.YesNo, _
                                MessageBoxIcon.Question) = DialogResult.Yes Then

                Dim oCancelacionCFDIBAL As New Facturak.BusinessLayer.CLS_CancelacionCFDI With {
                    .InvoiceFunctions = New eFacturasWinForms.CLS_Invoices,
                        .Interface2Guardata = New eFacturasWinForms.CLS_Interface2Guardata
                }

                oCancelacionCFDIBAL.RechazarCancelacion(Me.ParameterList(0), "")

                MessageBox.Show("Respuesta enviada correctamente.", _
                                "Información", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionRechazarCancelacion: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the invoice format viewer. It needs five parameters: a module/project list, the UUID,
    ''' the BookId, the module and a Boolean flag to search all modules.
    ''' </summary>
    Private Sub PerformOptionVerFormato()
        Try
            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count >= 5 Then
                Dim oProjectsList As New Dictionary(Of Facturak.MOD_Funciones.eCFDModules, Integer)
                Dim itemSplit As String()
                ' Position 0 holds "module,project" pairs separated by "|"; for example
                ' "1,10|2,20" becomes {1:10, 2:20}. An entry like "3" with no comma is skipped,
                ' extra comma parts are ignored, and empty segments from "||" are dropped.
                For Each projectModu As String In Me.ParameterList(0).Trim.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
                    itemSplit = projectModu.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                    If itemSplit.Length >= 2 Then
                        ' Dictionary.Add throws on a repeated module, so "1,10|1,20" fails with
                        ' ArgumentException and the Catch reports it; non-numeric parts fail in
                        ' CInt the same way.
                        oProjectsList.Add(CInt(itemSplit(0)), CInt(itemSplit(1)))
                    End If
                Next

                ' CType to Boolean accepts "True" and "False" and numeric text, where "0" is False
                ' and any other number True; CInt on the BookId rounds decimals.
                MOD_Funciones.VerFormato(oProjectsList, Me.ParameterList(1), CInt(Me.ParameterList(2)), CType(Me.ParameterList(3), Facturak.MOD_Funciones.eCFDModules), CType(Me.ParameterList(4), Boolean))
            Else
                MessageBox.Show("No se cargaron los parámetros correctos. VERFORMATO [ProjectId] [UUID] [BookId] [Module] [FindOnAllModules]", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionVerFormato: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Same parsing and parameter order as PerformOptionVerFormato, ending in MOD_Funciones.VerXml.
    ''' </summary>
    Private Sub PerformOptionVerXml()
        Try
            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count >= 5 Then
                Dim oProjectsList As New Dictionary(Of Facturak.MOD_Funciones.eCFDModules, Integer)
                Dim itemSplit As String()
                For Each projectModu As String In Me.ParameterList(0).Trim.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
                    itemSplit = projectModu.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                    If itemSplit.Length >= 2 Then
                        oProjectsList.Add(CInt(itemSplit(0)), CInt(itemSplit(1)))
                    End If
                Next

                MOD_Funciones.VerXml(oProjectsList, Me.ParameterList(1), CInt(Me.ParameterList(2)), CType(Me.ParameterList(3), Facturak.MOD_Funciones.eCFDModules), CType(Me.ParameterList(4), Boolean))
            Else
                MessageBox.Show("No se cargaron los parámetros correctos. VERFORMATO [ProjectId] [UUID] [BookId] [Module] [FindOnAllModules]", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionVerXml: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Same parsing and parameter order as PerformOptionVerFormato, ending in
    ''' MOD_Funciones.VerAcuseCancelado.
    ''' </summary>
    Private Sub PerformOptionVerAcuse()
        Try
            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count >= 5 Then
                Dim oProjectsList As New Dictionary(Of Facturak.MOD_Funciones.eCFDModules, Integer)
                Dim itemSplit As String()
                For Each projectModu As String In Me.ParameterList(0).Trim.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
                    itemSplit = projectModu.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                    If itemSplit.Length >= 2 Then
                        oProjectsList.Add(CInt(itemSplit(0)), CInt(itemSplit(1)))
                    End If
                Next

                MOD_Funciones.VerAcuseCancelado(oProjectsList, Me.ParameterList(1), CInt(Me.ParameterList(2)), CType(Me.ParameterList(3), Facturak.MOD_Funciones.eCFDModules), CType(Me.ParameterList(4), Boolean))
            Else
                MessageBox.Show("No se cargaron los parámetros correctos. VERFORMATO [ProjectId] [UUID] [BookId] [Module] [FindOnAllModules]", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionVerAcuse: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub PerformOptionClasificacionUsuarios()
        Try
            Dim frmCNC130010 As New CancelaNETWinForms.Forms.UsersByClassificationForm

            frmCNC130010.ShowDialog()
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionClasificacionUsuarios: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub PerformOptionConfiguracionGeneral()
        Try
            Dim frmCNC140010 As New CancelaNETWinForms.Forms.CancellationConfigForm

            frmCNC140010.ShowDialog()
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionConfiguracionGeneral: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Same type check as PerformOptionCancelacionesPendientes, but it opens
    ''' PendingCancellationsForm.
    ''' </summary>
    Private Sub PerformOptionCancelacionesPendientes_WELLARIO()
        Dim oForm As Form

        Try

            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then

                Dim oTipoCancelacion As CLS_FacturasCancelacion_Info.eTipoCancelacion = CType(Me.ParameterList(0), CLS_FacturasCancelacion_Info.eTipoCancelacion)

                Select Case oTipoCancelacion
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Directo, _
                         CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Proveedor

                        oForm = New CancelaNETWinForms.Forms.PendingCancellationsForm
                        CType(oForm, CancelaNETWinForms.Forms.PendingCancellationsForm).TipoPendiente = oTipoCancelacion
                        MOD_Funciones.ExecuteUniqueForm(oForm)
                    Case Else

                End Select
            Else
                MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes_WELLARIO: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub PerformOptionCustomWebService()
        Try
            Dim frmCNC150010 As New CancelaNET.Forms.xCNC150010
            frmCNC150010.ShowDialog()

        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionCustomWebService: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try

    End Sub

    Private Sub PerformOptionCargarComprobantes()
        Try
            Using frmCNP120010 As New CancelaNETWinForms.Forms.CancelacionComprobantesForm
                frmCNP120010.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionCargarComprobantes: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Position 0 must parse as an Integer for _TipoComprobante; Integer.Parse rejects text like
    ''' "1.0" with FormatException, which the Catch reports.
    ''' </summary>
    Private Sub PerformOptionReport()
        Try

            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then

                Using frmReport As New CancelaNETWinForms.Forms.CancellationForm
                    frmReport._TipoComprobante = Integer.Parse(Me.ParameterList(0))

                    frmReport.ShowDialog()
                End Using

            Else
                MessageBox.Show("Falta parámetro [TipoComprobante].", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If



        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionReport: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Same parameter rule as PerformOptionReport, opening the history form xCNR100011 instead.
    ''' </summary>
    Private Sub PerformOptionCancellationHistory()
        Try

            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then

                Using frmReport As New CancelaNETWinForms.Forms.xCNR100011
                    frmReport._TipoComprobante = Integer.Parse(Me.ParameterList(0))

                    frmReport.ShowDialog()
                End Using

            Else
                MessageBox.Show("Falta parámetro [TipoComprobante].", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If



        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionCancellationHistory: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub PerformRespuestasForzadas()
        Try
            Using frmCNP130010 As New CancelaNETWinForms.Forms.xCNP130010
                frmCNP130010.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformRespuestasForzadas: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub PerformTest()
        Try
            Dim frmCNP140010 As New CancelaNETWinForms.Forms.CanceledInvoiceAcksForm

            frmCNP140010.ShowDialog()
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionConfiguracionCancelaciones: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the status of one CFDI from issuer RFC, receiver RFC, total and UUID, with a wait
    ''' form shown during the call; it is public, so it can also be called directly.
    ''' </summary>
    Public Sub PerformConsultaCfdi()
        Try

            If Me.ParameterList Is Nothing OrElse Me.ParameterList.Count < 4 Then
                MessageBox.Show("Parámetros requeridos: [RfcEmisor] [RfcReceptor] [Total] [UUID]", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' Only the total is validated here; the RFCs and the UUID are passed on as given.
            If Not IsNumeric(Me.ParameterList(2)) Then
                MessageBox.Show("El parametro [Total] no es válido.")
                Return
            End If

            ' The wait form is tied to the base ParentForm. If GetCfdiStatus throws, CloseWaitForm
            ' is skipped and control leaves through the Using block's Dispose to the Catch.
            Using SplashScreenManager1 As New DevExpress.XtraSplashScreen.SplashScreenManager(Me.ParentForm, GetType(WinForms.WaitForm1), False, False)
                SplashScreenManager1.ShowWaitForm()
                SplashScreenManager1.SetWaitFormCaption("Espere un momento...")
                SplashScreenManager1.SetWaitFormDescription("Consultando estatus de comprobante")

                ' CDbl is already guarded by IsNumeric above, so "1500.50" reaches the lookup as
                ' 1500.5.
                Dim oCfdiStatusInfo As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(Me.ParameterList(0), Me.ParameterList(1), CDbl(Me.ParameterList(2)), Me.ParameterList(3))

                SplashScreenManager1.CloseWaitForm()

                If oCfdiStatusInfo Is Nothing Then
                    MessageBox.Show("No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                With oCfdiStatusInfo
                    ' Format item {0} is vbCrLf, used as the line break after each field, so the
                    ' data fields start at {1}; a new field goes after {8} with its own format
                    ' item and argument.
                    MessageBox.Show(String.Format("RfcEmisor: {1}{0}" & _
                                                  "RfcReceptor: {2}{0}" & _
                                                  "Total: {3}{0}" & _
                                                  "UUID: {4}{0}" & _
                                                  "CodigoEstatus: {5}{0}" & _
                                                  "Estado: {6}{0}" & _
                                                  "EsCancelable: {7}{0}" & _
                                                  "EstatusCancelacion: {8}", vbCrLf, .RfcEmisor, .RfcReceptor, .Total, .UUID, .CodigoEstatus, .Estado, .EsCancelable, .EstatusCancelacion), _
                        "Estatus CFDI", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Information)
                End With
            End Using
        Catch ex As Exception
            MessageBox.Show(String.Format("ConsultaCfdi: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a test supplier notification to an address the user types. The record is filled with
    ''' fixed values and the current time, with FechaCancelacion equal to FechaEmision and a total
    ''' of 0.
    ''' </summary>
    Private Sub PerformRespuestaAProveedor()
        Try
            Dim oInvoicecancelacionInfo As New Facturak.EntityObjects.CLS_FacturasCancelacion_Info
            oInvoicecancelacionInfo.EmailEmisor = InputBox(String.Empty, "Notificación de prueba")
            oInvoicecancelacionInfo.UUID = "XXXXXXXX-XXXX-XXXX-XXXX-XXXXXXXXXXXX"
            oInvoicecancelacionInfo.RFCEmisor = ""
            oInvoicecancelacionInfo.RFCReceptor = "XXXXXXXXXXXXX"
            oInvoicecancelacionInfo.RFCReceptor = "XXXXXXXXXXXXX"
            oInvoicecancelacionInfo.FechaEmision = Now
            oInvoicecancelacionInfo.Total = 0.0
            oInvoicecancelacionInfo.FechaCancelacion = oInvoicecancelacionInfo.FechaEmision

            ' InputBox returns an empty string on Cancel, so cancelling or leaving the box blank
            ' ends the method before anything is sent.
            If String.IsNullOrWhiteSpace(oInvoicecancelacionInfo.EmailEmisor) Then
                Exit Sub
            End If

            Dim oCancelacionCFDIBAL As New Facturak.BusinessLayer.CLS_CancelacionCFDI
            oCancelacionCFDIBAL.NotificarRespuestaAProveedor(oInvoicecancelacionInfo, False, "Prueba de respuesta de cancelación")

            MessageBox.Show("Proceso finalizado.", "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformRespuestaAProveedor: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub PerformOptionInvoicesIssuedToCustomers()
        Try
            Dim frmCNP190010 As New CancelaNETWinForms.Forms.CfdiCancellationForm

            frmCNP190010.ShowDialog()
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionInvoicesIssuedToCustomers: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Invoice cancellation form driven by up to four positions: 0 the type, 1 AUTOSTART in any
    ''' letter case for ProcessAuto, 2 "1" for ExecuteClic, and 3 "1" for isFacturak. A missing or
    ''' different value leaves that flag False.
    ''' </summary>
    Private Sub PerformOptionPendingCancellations()
        Dim oForm As Form

        Try
            If Not Me.ParameterList Is Nothing AndAlso Me.ParameterList.Count > 0 Then
                Dim oTipoCancelacion As CLS_FacturasCancelacion_Info.eTipoCancelacion = CType(Me.ParameterList(0), CLS_FacturasCancelacion_Info.eTipoCancelacion)
                Dim lAutostart As Boolean = False
                Dim lExecuteClick As Boolean = False
                Dim IsFacturak As Boolean = False

                If Me.ParameterList.Count > 1 AndAlso Me.ParameterList(1).ToUpper = "AUTOSTART" Then
                    lAutostart = True
                End If

                ' The test is an exact string comparison, so " 1" or "01" do not count; when it
                ' passes, the string "1" converts to Boolean True in the assignment. The same
                ' holds for position 3 below.
                If Me.ParameterList.Count > 2 AndAlso Me.ParameterList(2) = "1" Then
                    lExecuteClick = Me.ParameterList(2)
                End If

                If Me.ParameterList.Count > 3 AndAlso Me.ParameterList(3) = "1" Then
                    IsFacturak = Me.ParameterList(3)
                End If

                Select Case oTipoCancelacion
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Directo, _
                         CLS_FacturasCancelacion_Info.eTipoCancelacion.facturak_Proveedor

                        oForm = New CancelaNETWinForms.Forms.CancelacionFacturasForm
                        CType(oForm, CancelaNETWinForms.Forms.CancelacionFacturasForm).TipoPendiente = oTipoCancelacion
                        CType(oForm, CancelaNETWinForms.Forms.CancelacionFacturasForm).ProcessAuto = lAutostart
                        CType(oForm, CancelaNETWinForms.Forms.CancelacionFacturasForm).ExecuteClic = lExecuteClick
                        CType(oForm, CancelaNETWinForms.Forms.CancelacionFacturasForm).isFacturak = IsFacturak
                        MOD_Funciones.ExecuteUniqueForm(oForm)
                    Case Else

                End Select
            Else
                MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the global CONFIG to the project named by a "[ProjectId=n]" parameter. It reads the
    ''' project from the local Projects.sys list or, failing that, from the license web service. It
    ''' then builds three connection strings from the project and checks that the system database
    ''' can be opened.
    ''' </summary>
    Private Sub VerifySelectProject(paramList As List(Of String))
        Try
            If paramList IsNot Nothing AndAlso paramList.Count > 0 Then
                ' Find returns the first item containing the token, at any position; without one
                ' the method does nothing and CONFIG keeps its current values.
                Dim projIdentify As String = paramList.Find(Function(x) x.Contains("[ProjectId="))

                If Not String.IsNullOrEmpty(projIdentify) Then
                    ' The regex takes the first run of digits, so "[ProjectId=42]" gives 42;
                    ' "[ProjectId=]" gives an empty string whose conversion to Integer throws, and
                    ' the Catch rewraps that error.
                    Dim projectId As Integer = Global.System.Text.RegularExpressions.Regex.Match(projIdentify, "\d+").Value

                    ' A project number of 0 skips the switch entirely.
                    If projectId > 0 Then
                        Dim WebServices As New CLS_LicenseServiceProxy
                        ' LicenseServiceActive is called before either lookup, including when
                        ' Projects.sys already has the project.
                        WebServices.LicenseServiceActive()

                        Dim oProjectBAL As CLS_Project = New CLS_Project
                        Dim oProjectInfo As CLS_ProjectInfo = oProjectBAL.GetProjectFromSys(projectId)

                        If oProjectInfo Is Nothing Then
                            oProjectInfo = WebServices.GetProject(projectId)
                        End If

                        If oProjectInfo Is Nothing Then
                            MessageBox.Show(String.Format("No fue posible encontrar al proyecto [{0}] especificado en el Projects.sys", projectId))

                            ' Environment.Exit ends the process at once with code 0, so no
                            ' exception reaches the caller and no later code runs.
                            Environment.Exit(0)
                        End If

                        With CONFIG
                            .ProjectName = oProjectInfo.ConfigurationName
                            .LicenseSerial = oProjectInfo.LicenseSerial
                            .LicenseObjectId = oProjectInfo.LicenseObjectId

                            .ProjectCode = oProjectInfo.Id

                            ' Each string is built from that project's server, user, password and
                            ' database fields for one database.
                            .SystemConnectionString = SqlHelper.BuildSQLConnectionString(oProjectInfo.EbookServer, oProjectInfo.EbookUser, oProjectInfo.EbookPassword, oProjectInfo.EbookDatabase)
                            .EstuderConnectionString = SqlHelper.BuildSQLConnectionString(oProjectInfo.EstuderServer, oProjectInfo.EstuderUser, oProjectInfo.EstuderPassword, oProjectInfo.EstuderDatabase)
                            .PassConnectionString = SqlHelper.BuildSQLConnectionString(oProjectInfo.PasswordServer, oProjectInfo.PasswordUser, oProjectInfo.PasswordPassword, oProjectInfo.PasswordDatabase)

                            ' The CONN_STRING_* copies map SIST to the Estuder string, PASS to the
                            ' Password string and BOOK to the system (Ebook) string; any new field
                            ' should follow this mapping.
                            .CONN_STRING_SIST = .EstuderConnectionString
                            .CONN_STRING_PASS = .PassConnectionString
                            .CONN_STRING_BOOK = .SystemConnectionString
                        End With

                        ' Only the system (Ebook) connection is tested here; the Estuder and
                        ' Password strings are not checked.
                        If Not SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString) Then
                            MessageBox.Show(String.Format("No fue posible contectarse al proyecto especificado: {0}", projectId))

                            Environment.Exit(0)
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            ' The new exception carries only the original message text with the routine name as
            ' prefix, and PerformOption does not catch it.
            Throw New Exception(String.Format("VerifySelectProject: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Shows a stored CFDI XML in the viewer. The source, AUDITANET or GUARDATA in any letter case,
    ''' picks the business class that fetches the XML for the UUID. The XML is passed to xFEC750010
    ''' inside a CLS_ComprobanteInfo that has only CFDXML set.
    ''' </summary>
    Private Sub PerformOptionVerXMLOnDashboard(ByVal UUID As String, ByVal source As String)
        Try
            Dim XMLFile As String = Nothing

            If String.IsNullOrEmpty(UUID) Then
                Throw New Exception("UUID solicitado en blanco o nulo")
            End If

            ' Any other source leaves XMLFile Nothing and ends in the "not found" exception below;
            ' a Nothing source throws NullReferenceException, which the Catch also reports.
            Select Case source.ToUpper
                Case "AUDITANET"
                    ' The SAT business object is called through a CLS_gMaestraBAL reference, so
                    ' GetXML follows ordinary virtual dispatch: an override in the SAT class runs,
                    ' otherwise the base implementation does.
                    XMLFile = CType(New Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL, Guardata.Core.BusinessLayer.CLS_gMaestraBAL).GetXML(UUID)
                Case "GUARDATA"
                    XMLFile = New Facturak.Business.CLS_gMaestraBAL().GetXML(UUID)
            End Select

            If String.IsNullOrEmpty(XMLFile) Then
                Throw New Exception(String.Format("No se ha encontrado XML para el UUID '{0}' para mostrar en el visor", UUID))
            End If

            Dim form As Form = New Facturak.eFacturasWinForms.xFEC750010(New Facturak.CLS_ComprobanteInfo With {
                                .CFDXML = XMLFile
                            })
            form.StartPosition = FormStartPosition.CenterParent

            form.ShowDialog()
        Catch ex As Exception
            ' TargetSite gives the module and method where the exception was thrown, in place of
            ' the routine-name prefix the other handlers use.
            MessageBox.Show(String.Format("Error en {0}/{1}: {2}", ex.TargetSite.Module, ex.TargetSite.Name, ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Previews the PDF report of a stored CFDI. The record for the UUID is fetched from the
    ''' AuditaNET or the Guardata store. If it has XML, a report chosen by its Origen is run with
    ''' the record ID as its only argument; any other source does nothing.
    ''' </summary>
    Private Sub PerformOptionVerPDFOnDashboard(ByVal UUID As String, ByVal source As String)
        Try
            If String.IsNullOrEmpty(UUID) Then
                Throw New Exception("UUID solicitado en blanco o nulo")
            End If

            Select Case source.ToUpper
                Case "AUDITANET"
                    Dim oGuardataInfo As Guardata.Core.EntityObjects.CLS_gMaestraInfo
                    ' The AuditaNET lookup gets the SAT data layer and Nothing as the connection
                    ' argument, while the Guardata branch below passes
                    ' CONFIG.SystemConnectionString.
                    oGuardataInfo = New Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL() With {
                        .gMaestraDAL = New Satelites.AuditaNET.Core.DataLayer.CLS_gMaestraSAT_DAL()
                    }.GetEntityObjectByUUID(UUID, Nothing)

                    ' A missing record or empty XML ends the method silently, with no report and
                    ' no message.
                    If oGuardataInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(oGuardataInfo.XML) Then
                        Dim oReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                        Dim oReportInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo

                        ' Origen is trimmed and compared case-sensitively with "Recibos de
                        ' Nómina". Only that exact value picks the payroll report and anything
                        ' else the general one; a Nothing Origen throws NullReferenceException,
                        ' caught below.
                        If String.Equals(oGuardataInfo.Origen.Trim(), "Recibos de Nómina".Trim()) Then
                            oReportInfo = oReportBAL.GetReport("GetRecibosSAT")
                        Else
                            oReportInfo = oReportBAL.GetReport("GetComprobantesSAT")
                        End If

                        Dim oReportPreview = New WinForms.eBook.CLS_Report
                        ' The record ID is converted to text before going into the ArrayList of
                        ' report arguments.
                        oReportPreview.PerformReport(oReportInfo.Id, New Collections.ArrayList() From {oGuardataInfo.ID.ToString}, 0)
                    End If

                Case "GUARDATA"
                    Dim oGuardataInfo As Guardata.Core.EntityObjects.CLS_gMaestraInfo
                    oGuardataInfo = New Guardata.Core.BusinessLayer.CLS_gMaestraBAL() With {.gMaestraDAL = New Guardata.Core.DataLayer.CLS_gMaestraDAL()}.GetEntityObjectByUUID(UUID, CONFIG.SystemConnectionString)

                    If oGuardataInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(oGuardataInfo.XML) Then
                        Dim oReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                        Dim oReportInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo

                        ' Same choice as the AuditaNET branch, using the report names without the
                        ' SAT suffix.
                        If String.Equals(oGuardataInfo.Origen.Trim(), "Recibos de Nómina".Trim()) Then
                            oReportInfo = oReportBAL.GetReport("GetRecibos")
                        Else
                            oReportInfo = oReportBAL.GetReport("GetComprobantes")
                        End If

                        Dim oReportPreview = New WinForms.eBook.CLS_Report
                        oReportPreview.PerformReport(oReportInfo.Id, New Collections.ArrayList() From {oGuardataInfo.ID.ToString}, 0)
                    End If

            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("Error en {0}/{1}: {2}", ex.TargetSite.Module, ex.TargetSite.Name, ex.Message), _
                        "Información", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
        End Try
    End Sub
End Class

End Namespace
