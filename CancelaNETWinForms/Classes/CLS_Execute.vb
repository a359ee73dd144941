' Turns a command line, or an option key set up in advance, into one action of the cancellation
' module. ExecuteOption is the entry point. Its three-argument overload splits the arguments
' through Login, which checks the database and the user, stores the option key in OptionKey and
' keeps the remaining values in ParameterList. The parameterless overload skips login and relies
' on both properties being set beforehand. The selected handler then reads its own positional
' values from ParameterList and usually opens a modal form, most of them showing their own errors.
' Database work depends on the shared CONFIG object, which Login and VerifySelectProject fill,
' while the CHKAUTO path reports through a named pipe and then ends the process.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA
Imports System.Text.RegularExpressions
Imports DevExpress.XtraSplashScreen
Imports System.IO.Pipes

Namespace Classes

    ''' <summary>
    ''' An instance keeps state between calls: OptionKey, ParameterList and the login-skip flag
    ''' persist, so reusing one instance for several commands carries earlier values forward unless
    ''' Login replaces them.
    ''' </summary>
    Public Class CLS_Execute

        ''' <summary>
        ''' Client end of the pipe, created only by ExecuteCHKAUTO; SendMessage writes to it, so
        ''' SendMessage is meaningful only after ExecuteCHKAUTO has created it.
        ''' </summary>
        Dim namedPipeClientStream As NamedPipeClientStream
        ''' <summary>
        ''' Nombre del servidor que se creará
        ''' </summary>
        Private Const Server As String = "ConnectionServer"
        ''' <summary>
        ''' Bandera para proyecto actual
        ''' </summary>
        ''' <remarks></remarks>
        Public CurrentProject As Boolean = False
        Private _OptionKey As String
        ''' <summary>
        ''' Selects the handler in ExecuteOption, compared after Trim and ToUpper, so " pcan "
        ''' selects the PCAN case; Login sets it from the third command-line token.
        ''' </summary>
        Public Property OptionKey As String
            Set(value As String)
                _OptionKey = value
            End Set
            Get
                Return _OptionKey
            End Get
        End Property
        ''' <summary>
        ''' Starts as an empty list, so handlers see Count = 0 rather than Nothing until Login or a
        ''' caller replaces it; Login replaces it only when there are more than three tokens.
        ''' </summary>
        Private _ParameterList As List(Of String) = New List(Of String)
        ''' <summary>
        ''' Handlers read values from this list by position, and each handler defines what its own
        ''' positions mean.
        ''' </summary>
        Public Property ParameterList As List(Of String)
            Set(value As List(Of String))
                _ParameterList = value
            End Set
            Get
                Return _ParameterList
            End Get
        End Property
        Private _ExecutionPath As String
        Private Property ExecutionPath As String
            Set(value As String)
                _ExecutionPath = value
            End Set
            Get
                Return _ExecutionPath
            End Get
        End Property
        ''' <summary>
        ''' Set to True by the parameterless ExecuteOption; nothing in the class resets it, so later
        ''' calls of the three-argument overload on the same instance also skip Login.
        ''' </summary>
        Private _LoadedFromApplicationEvents As Boolean
        Private Property LoadedFromApplicationEvents As Boolean
            Set(value As Boolean)
                _LoadedFromApplicationEvents = value
            End Set
            Get
                Return _LoadedFromApplicationEvents
            End Get
        End Property
        Private _ParentForm As Windows.Forms.Form
        ''' <summary>
        ''' Used only as the owner of the wait form in PerformConsultaCfdi; it stays Nothing unless
        ''' a caller sets it.
        ''' </summary>
        Public Property ParentForm As Windows.Forms.Form
            Set(value As Windows.Forms.Form)
                _ParentForm = value
            End Set
            Get
                Return _ParentForm
            End Get
        End Property
        ''' <summary>
        ''' For a host that has already prepared OptionKey and ParameterList: it marks the instance
        ''' so the other overload skips Login, and passes the application's base directory as the
        ''' path. The result is String.Empty on success or an error message.
        ''' </summary>
        Public Function ExecuteOption() As Object
            LoadedFromApplicationEvents = True
            Return ExecuteOption(Nothing, Nothing, System.AppDomain.CurrentDomain.BaseDirectory)
        End Function
        ''' <summary>
        ''' Runs one option and returns String.Empty when dispatch finishes, or the message of any
        ''' exception that escapes. Most handlers show their own errors in a message box and return
        ''' normally, so an empty result does not mean the option succeeded. Only Login failures, a
        ''' Nothing OptionKey and exceptions raised outside a handler's own Try come back as text.
        ''' </summary>
        Public Function ExecuteOption(ByVal id As String, ByVal args As String, ByVal path As String) As Object
            Try

                If Not LoadedFromApplicationEvents Then
                    ' args is split on single spaces with no quoting, so no token can contain a
                    ' space, and two adjacent spaces give an empty token. Example: "usr pwd PCAN
                    ' 1" gives four tokens, which Login maps to user, password, OptionKey "PCAN"
                    ' and ParameterList ["1"]. A Nothing args throws here, and the message is
                    ' returned.
                    Dim ArgList As String() = args.Split(" "c)

                    Dim Message As String = String.Empty

                    ExecutionPath = path
                    ''Establecemos el login
                    Dim res As String = Login(ArgList, path)
                    ' Login reports validation failures as text rather than throwing; raising that
                    ' text here sends it to the Catch below, so it becomes the return value and no
                    ' option runs.
                    If Not String.IsNullOrEmpty(res) Then
                        Throw New Exception(res)
                    End If
                End If

                ' A Nothing OptionKey makes Trim throw, which the Catch turns into the returned
                ' message. Case labels are matched exactly after upper-casing, so PCAN, PCANA and
                ' PCANB are three distinct options.
                Select Case OptionKey.Trim.ToUpper
                    Case "CHK"
                        ExecuteCHK()

                    Case "CHKAUTO"

                        ExecuteCHKAUTO()

                    Case "MCAN" ''Monitor de cancelaciones
                        PerformOptionMonitorCancelacions()

                    Case "PCAN" 'Cancelaciones pendientes
                        PerformOptionCancelacionesPendientes() ''ValidaNet

                    Case "PCAM" 'Cancelaciones pendientes
                        PerformOptionCancelacionesPendientesUUID() ''ValidaNet

                    Case "PCAMWSC" 'Cancelaciones pendientes
                        PerformOptionCancelacionesPendientesUUIDWebScrapi() ''ValidaNet
                    Case "PCAMWSCM" 'Cancelaciones pendientes
                        PerformOptionCancelacionesPendientesUUIDWebScrapiPRUEBA() ''ValidaNet

                    Case "CFGA" 'Configuración cancelaciones
                        PerformOptionConfiguracionCancelaciones()

                    Case "CCPR"
                        PerformOptionConsultarCancelacionesProveedor()

                    Case "ACPT"
                        PerformOptionAceptarCancelacion()

                    Case "RCZR"
                        PerformOptionRechazarCancelacion()
                    Case "VERFORMATO" 'Ver formato de UUID
                        PerformOptionVerFormato()
                    Case "VERXML" 'Ver XML de UUID
                        PerformOptionVerXml()

                    Case "VERXMLDASH"
                        ' The indexes are read here, before the handler's own Try, so fewer than
                        ' two parameters raise an ArgumentOutOfRangeException that ExecuteOption
                        ' returns as text instead of a message box. Index 0 is the UUID and index
                        ' 1 the source key.
                        PerformOptionVerXMLOnDashboard(ParameterList(0).ToString, ParameterList(1).ToString)
                    Case "VERPDFDASH"
                        ' Same layout as VERXMLDASH, UUID then source key; a missing index is
                        ' returned as text by this method rather than shown.
                        PerformOptionVerPDFOnDashboard(ParameterList(0).ToString, ParameterList(1).ToString)
                    Case "VERACUSE"
                        PerformOptionVerAcuse()
                    Case "RESF"
                        PerformRespuestasForzadas()
                    Case "CCFD"
                        PerformConsultaCfdi()
                    Case "TEST"
                        PerformTest()
                    Case "CNWS"
                        PerformOptionCancelacionesPendientesWS()
                    Case "CNAA"
                        PerformOptionSuppliersCancellationRequests()
                    Case "CNAB"
                    Case "A"
                        PerformOptionConfiguracionGeneral()
                    Case "B" 'Clasificación de usuarios
                        PerformOptionClasificacionUsuarios()
                    Case "C" 'Carga de comprubantes
                        PerformOptionCargarComprobantes()
                    Case "D"
                        PerformRespuestaAProveedor()
                    Case "E" 'Open Window for Module Company
                        PerformCompanyConfig()
                    Case "F"
                        PerformMenuCertificado()
                    Case "G"
                        PerformMenuFolios()
                    Case "H"
                        PerformSeriesFolios()
                    Case "I"
                        PerformDocumentalSupportForm()
                    Case "J"
                        PerformConfigFIEL()
                    Case "PCANA" 'Cancelaciones pendientes
                        PerformOptionCancelacionesPendientes_WELLARIO() ''ValidaNet
                    Case "WSCP"
                        PerformOptionCustomWebService()
                    Case "REP"
                        PerformOptionReport()
                    Case "CFGAA"
                        PerformOptionConfiguracionCancelacionesAutomaticas()
                    ' VerifySelectProject runs first so that CONFIG already points at the
                    ' requested project when the form opens; it can end the whole process if that
                    ' project is not found or cannot be reached.
                    Case "PCANB" 'Cancelaciones pendientes AUTOMATICAS

                        'Verificamos cual es el proyecto Actual
                        VerifySelectProject(ParameterList)
                        ' VerifySelectProject leaves the [ProjectId=n] token inside ParameterList,
                        ' and this handler reads index 0 as the type and index 1 as AUTOSTART, so
                        ' the project token has to come after them.
                        PerformOptionCancelacionesPendientesAutomaticas()

                    Case "PCANC" 'Facturas emitidas a clientes
                        PerformOptionInvoicesIssuedToCustomers()
                    Case "PCAND" 'Cancelaciones pendientes generales
                        PerformOptionPendingCancellations()
                    Case "PCANE" 'Historial de Cancelaciones
                        PerformOptionCancellationHistory()
                    Case Else
                        ' An unknown key only shows a message; the method still returns
                        ' String.Empty.
                        MessageBox.Show(String.Format("No existe la opción: {0}", OptionKey.Trim.ToUpper), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Select
                Return String.Empty
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Validates the tokens split from the command line and returns an empty string on success
        ''' or a user-facing reason on failure; unexpected exceptions are rethrown with a "Login:"
        ''' prefix. Token layout: 0 user, 1 password, 2 option key, 3 onward extra parameters. Side
        ''' effects land in CONFIG, gUsuario, OptionKey and ParameterList.
        ''' </summary>
        Private Function Login(ByVal Parameters() As String, ByVal Path As String) As String
            Try
                ''Login aplicando la información compartida
                If CONFIG IsNot Nothing Or String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
                    ''MinetraProxy
                    CONFIG = New CLS_Config99("Lorvavex", Path)
                    CONFIG.Read()
                    ' CONN_STRING_SIST takes the Estuder string and CONN_STRING_BOOK takes the
                    ' System string, so the names do not pair up one to one;
                    ' VerifySelectProject(List) keeps the same mapping, and both places must stay
                    ' in step.
                    CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
                    CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
                    CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString
                    CONFIG.CLAVE_SISTEMA = "BlackListsNET"
                End If
                'Se realiza prueba de conexión
                If Not DataAccess.SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString) Then
                    ' The connection is tested before the user lookup, so a bad configuration is
                    ' reported with the project name rather than as a user error.
                    Return String.Format("No fue posible conectarse con los datos de conexión: {0}", CONFIG.ProjectName)
                End If
                ' Fewer than two tokens means no credentials. With exactly two, the user is
                ' checked and loaded, and the method then fails further down because the option
                ' key is missing.
                If Parameters.Length > 1 Then
                    If CLS_USUARIO.ExistUsuario_(Parameters(0), Parameters(1)) Then
                        gUsuario = CLS_USUARIO.GetUsuaurioByLogin_(Parameters(0))
                    Else
                        Return "El usuario especificado no existe, favor de verificar los datos."
                    End If
                Else
                    Return "No se establecieron los datos de usuario"
                End If

                ' The option key is the third token. Tokens from index 3 onward replace
                ' ParameterList; with exactly three tokens the list keeps whatever it already
                ' held.
                If Parameters.Length > 2 Then
                    OptionKey = Parameters(2)
                    'Cargamos y quitamos los referenciadores de la sección de proyectos
                    If Parameters.Length > 3 Then
                        ParameterList = New List(Of String)
                        ' Example: the tokens "usr pwd PCAND 0 AUTOSTART" give ParameterList ["0",
                        ' "AUTOSTART"], keeping order and any duplicates.
                        For i As Integer = 3 To Parameters.Length - 1
                            ParameterList.Add(Parameters(i))
                        Next
                    End If
                Else
                    Return "No se ha especificado la opción a ejecutar"
                End If
                Return String.Empty
            Catch ex As Exception
                ' The new exception carries only the message text with the "Login:" prefix, and
                ' ExecuteOption returns it as the result.
                Throw New Exception(String.Format("Login: {0}", ex.Message))
            End Try
        End Function
        Private Sub VerifySelectProject()
            Try
                ''Modulo para leer los parámetros enviados para seleccionar un proyecto (Dependiente de MinetraProxy)
                If ParameterList IsNot Nothing Then
                    If ParameterList.Count > 0 Then
                        Dim PIdParam As String = ParameterList.Find(Function(x) x.Contains("[ProjectId="))
                        If Not String.IsNullOrEmpty(PIdParam) Then
                            Dim PIdStr As String = Regex.Match(PIdParam, "\d+").Value
                            Dim pj As LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo = New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().GetProjectFromSys(Convert.ToInt32(PIdStr))
                            ParameterList.Remove(PIdParam)
                            If pj Is Nothing Then Exit Sub
                            CONFIG.DbEstuder = pj.EstuderDatabase
                            CONFIG.DbPass = pj.PasswordDatabase
                            CONFIG.DbSystem = pj.EbookDatabase
                            CONFIG.Password = pj.PasswordPassword
                            CONFIG.ProjectName = pj.ConfigurationName
                            CONFIG.Server = pj.PasswordServer
                            CONFIG.Username = pj.PasswordUser
                            CONFIG.LicenseCode = pj.IdSerial.ToString
                            CONFIG.ProjectCode = pj.Id.ToString
                            CONFIG.LicenseObjectId = pj.LicenseObjectId
                            CONFIG.LicenseSerial = pj.LicenseSerial

                            If Not String.IsNullOrEmpty(CONFIG.Username) Then
                                CONFIG.SystemConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim, CONFIG.Username.ToString.Trim, CONFIG.Password.ToString.Trim, CONFIG.DbSystem.ToString.Trim)
                                CONFIG.PassConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim, CONFIG.Username.ToString.Trim, CONFIG.Password.ToString.Trim, CONFIG.DbPass.ToString.Trim)
                                CONFIG.EstuderConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim, CONFIG.Username.ToString.Trim, CONFIG.Password.ToString.Trim, CONFIG.DbEstuder.ToString.Trim)
                            Else
                                CONFIG.SystemConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbSystem.ToString.Trim, CONFIG.Server.ToString.Trim)
                                CONFIG.PassConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbPass.ToString.Trim, CONFIG.Server.ToString.Trim)
                                CONFIG.EstuderConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbEstuder.ToString.Trim, CONFIG.Server.ToString.Trim)
                            End If

                            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
                            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
                            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString
                            CONFIG.CLAVE_SISTEMA = "CancelaNET"
                            If Not DataAccess.SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString) Then
                                Throw New Exception(String.Format("No fue posible conectarse al proyecto especificado: {0}", PIdStr))
                            End If

                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("VerifySelectProject: {0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Opens the company-data book in its document editor, limited to a single document. There
        ''' is no Try here, so a GetBook result of Nothing or a form error propagates to
        ''' ExecuteOption and is returned as text.
        ''' </summary>
        Private Sub PerformCompanyConfig()
            Dim BInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            BInfo = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("eFact_CompanyInfo")
            Using xForm As New LORVAVEX.MINETRA.WinForms.eBook.xEBC110014()
                xForm.OnlyOneDocument = True
                xForm.BookId = BInfo.Id
                ' Shows the document numbered one below the book's ActualFolio; for example, an
                ' ActualFolio of 8 opens document 7.
                xForm.DocumentNumber = BInfo.ActualFolio - 1
                xForm.ShowDialog()
            End Using
        End Sub
        ''' <summary>
        ''' Using disposes the form once the modal dialog closes; errors propagate to ExecuteOption.
        ''' </summary>
        Private Sub PerformMenuCertificado()
            Using xForm As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC230011
                xForm.ShowDialog()
            End Using
        End Sub
        ''' <summary>
        ''' Public and without a Try, so any exception reaches ExecuteOption, which returns it as
        ''' text.
        ''' </summary>
        Public Sub PerformMenuFolios()
            Dim xForm As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC260010
            xForm.ShowDialog()
        End Sub
        ''' <summary>
        ''' Same shape as PerformMenuFolios: a modal form with no local error handling.
        ''' </summary>
        Public Sub PerformSeriesFolios()
            Dim xForm As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC240012
            xForm.ShowDialog()
        End Sub

        ''' <summary>
        ''' Expects the UUID at index 0 and hands it to the documental support form before showing
        ''' it; an empty or Nothing list produces the message in the Catch instead of opening the
        ''' form.
        ''' </summary>
        Private Sub PerformDocumentalSupportForm()
            Try
                If ParameterList Is Nothing OrElse ParameterList.Count < 1 Then
                    Throw New Exception("Se esperaba un parámetro (UUID)")
                End If
                Dim UUID As String = ParameterList(0)
                Using xForm As New Forms.xCNP150010
                    xForm.UUID = UUID
                    xForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformDocumentalSupportForm: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub
        ''' <summary>
        ''' Errors are shown here, so ExecuteOption still returns String.Empty when this form fails
        ''' to open.
        ''' </summary>
        Private Sub PerformConfigFIEL()
            Try
                Using xForm As New LORVAVEX.MINETRA.Satelites.CertificatesSAT.WinForms.Forms.xCSC100010
                    xForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformConfigFIEL: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' Reads index 0 as an integer cancellation type. Only the two types accepted below open
        ''' the form; a non-numeric value makes CInt throw, and the Catch shows the error.
        ''' </summary>
        Private Sub PerformOptionCancelacionesPendientesUUID()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count > 0 Then
                    Dim TipoCan As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion = CInt(ParameterList(0))
                    ' Any value outside these two enum members falls through without opening
                    ' anything or showing a message.
                    If TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.EntregaLibre OrElse TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.ValidaNet Then
                        Dim xForm As New Forms.CancelacionForm With {.TipoPendiente = TipoCan}
                        xForm.ShowDialog()
                    End If
                Else
                    MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Picks the monitor form's mode from the number of parameters. One value opens it for that
        ''' type, after the same type check the other handlers use. Exactly two values open it in
        ''' automatic mode, but only when both are 1. Three or more values open nothing.
        ''' </summary>
        Private Sub PerformOptionCancelacionesPendientesUUIDWebScrapi()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count > 0 Then
                    Dim TipoCan As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion = CInt(ParameterList(0))
                    If ParameterList.Count = 1 Then
                        If TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.EntregaLibre OrElse TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.ValidaNet Then
                            Dim xForm As New Forms.CancelacionMonitorForm With {.TipoPendiente = TipoCan}
                            xForm.ShowDialog()
                        End If
                    End If
                    If ParameterList.Count = 2 Then
                        ' With two values the type check above is not applied, but the first value
                        ' must be 1 anyway. "1 1" opens with ProcessAuto and ExecuteClic set,
                        ' while "0 1" and "1 0" open nothing. And does not short-circuit, so both
                        ' values are converted and a non-numeric second value throws even when the
                        ' first is not 1.
                        If CDbl(ParameterList(0)) = 1 And CDbl(ParameterList(1)) = 1 Then
                            Dim xForm As New Forms.CancelacionMonitorForm With {.TipoPendiente = TipoCan, .ProcessAuto = True, .ExecuteClic = True}
                            xForm.ShowDialog()
                        End If
                    End If

                Else
                    MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Expects three values: the type, an integer passed to the form's
        ''' ChangeConfig99Connection, and a 0/1 flag for ProcessAuto. With fewer than three, the
        ''' indexing throws and the Catch shows the error; a flag other than 0 or 1 leaves
        ''' ProcessAuto as the form sets it.
        ''' </summary>
        Private Sub PerformOptionCancelacionesPendientesUUIDWebScrapiPRUEBA()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count > 0 Then
                    Dim TipoCan As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion = CInt(ParameterList(0))
                    If TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.EntregaLibre OrElse TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.ValidaNet Then
                        Dim xForm As New Forms.CancelacionMonitorForm
                        xForm.ChangeConfig99Connection(CInt(ParameterList(1)))     'Cambio de conexion
                        If CDbl(ParameterList(2)) = 1 Then      'Asignamos parametros
                            xForm.ProcessAuto = True
                        ElseIf CDbl(ParameterList(2)) = 0 Then
                            xForm.ProcessAuto = False
                        End If
                        xForm.isWSC = True                      'Asignamos parametros
                        ' The 1 by 1 size and the missing border make the modal form practically
                        ' invisible while it runs; ShowDialog still blocks until the form closes.
                        xForm.Size = New Drawing.Size(1, 1)     'Asignamos parametros
                        xForm.FormBorderStyle = FormBorderStyle.None
                        xForm.ShowDialog()
                    End If
                Else
                    MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Interactive table-structure check. It asks for confirmation, shows a progress form fed
        ''' by the checker's ProgressTable and runs ExecuteAssemblyBookStructure on the calling
        ''' thread; answering No does nothing.
        ''' </summary>
        Private Sub ExecuteCHK()

            Dim xForm As LORVAVEX.MINETRA.WinForms.xFrmProgress = Nothing
            Try


                If MessageBox.Show("Con este proceso verificará la estructura de las tablas que usa el módulo de CancelaNET. El proceso puede tardar un par de minutos. ¿Confirma que desea ejecutar el proceso de verificación de tablas?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                    Dim Assembly As New LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer.CLS_Cancelacion_CHK
                    Assembly.ApplicationPath = Application.StartupPath
                    ' The progress form is shown without blocking before the check starts, so it
                    ' is on screen during the synchronous run; it receives the checker's
                    ' ProgressTable rather than events.
                    xForm = New LORVAVEX.MINETRA.WinForms.xFrmProgress(Assembly.ProgressTable)
                    xForm.Show()
                    ' Blocks until the check finishes; the success message appears only if no
                    ' exception is thrown.
                    Assembly.ExecuteAssemblyBookStructure()
                    MessageBox.Show("Proceso de verificación terminado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("ExecuteCHK: {0}", ex.Message))
            Finally
                ' Finally disposes the progress form after success, failure or a No answer; xForm
                ' stays Nothing when the user declines, hence the check.
                If xForm IsNot Nothing Then
                    xForm.Dispose()
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Non-interactive variant for a parent process listening on a named pipe. It connects as
        ''' the client, runs the same structure check, forwards progress as "[PROGRESS]n" and a
        ''' failure as "[ERROR]:message", and then ends this process in every case.
        ''' </summary>
        Private Sub ExecuteCHKAUTO()
            Try

                ' Given only a pipe name, the client targets the local machine (".") and uses the
                ' default InOut direction.
                namedPipeClientStream = New NamedPipeClientStream(Server)

                Dim CHK As New LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer.CLS_Cancelacion_CHK

                ' Connect without a timeout waits until the server pipe exists and accepts the
                ' connection, so the check never starts before then.
                namedPipeClientStream.Connect()

                CHK.ApplicationPath = Application.StartupPath
                ' The handler is attached before the run, so every percent reported during
                ' ExecuteAssemblyBookStructure is forwarded to the pipe.
                AddHandler CHK.ProgressPercent, AddressOf ProgressPercent
                CHK.ExecuteAssemblyBookStructure()

            Catch ex As Exception
                SendMessage(String.Format("[ERROR]:{0}", ex.Message))

            Finally
                ' Environment.Exit in Finally terminates the process with exit code 0 after both
                ' success and a reported error, so the listener must learn the outcome from the
                ' pipe messages, not the exit code; nothing after ExecuteOption runs on this path.
                Environment.Exit(0)
            End Try
        End Sub

        ''' <summary>
        ''' Example: a percent of 45 is sent as the ASCII text "[PROGRESS]45".
        ''' </summary>
        Private Sub ProgressPercent(percent As Short)
            SendMessage("[PROGRESS]" + percent.ToString)
        End Sub


        ''' <summary>
        ''' Writes the message as ASCII bytes with no separator or length prefix, so consecutive
        ''' messages arrive back to back on the pipe. Characters outside ASCII, such as accented
        ''' letters in an error text, are encoded as "?".
        ''' </summary>
        Private Sub SendMessage(Message As String)
            ''Encode the String Into a Byte Array 
            Dim byteArray() As Byte
            byteArray = System.Text.Encoding.ASCII.GetBytes(Message)
            ''Pipe Write Pushes the Byte Array to the PipeStream
            namedPipeClientStream.Write(byteArray, 0, byteArray.Length)
        End Sub

        ''' <summary>
        ''' Index 0, when present, is read as a project number. If it is greater than zero,
        ''' RunAndClose takes the result of ChangeConfig99Connection for that number; zero or a
        ''' negative value gives True without any call, and an empty list leaves False. For example,
        ''' "3" calls ChangeConfig99Connection(3) and "0" gives True.
        ''' </summary>
        Private Sub PerformOptionMonitorCancelacions()
            Try
                Dim RunOnServer As Boolean = False
                If ParameterList IsNot Nothing Then
                    If ParameterList.Count > 0 Then
                        ' CDbl throws on non-numeric text, and the Catch shows it; CInt rounds a
                        ' fractional value, so "2.5" becomes 2 under banker's rounding.
                        RunOnServer = If(CDbl(ParameterList(0)) > 0, MOD_Funciones.ChangeConfig99Connection(CInt(ParameterList(0))), True)
                    End If
                End If
                Dim xForm As New Forms.xCNP100010 With {.RunAndClose = RunOnServer}
                xForm.ShowDialog()
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionMonitorCancelacions: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Same parameter rule as PCAM: index 0 is the cancellation type, only the two accepted
        ''' types open the pending-cancellations form, and a missing value shows the expected values
        ''' instead.
        ''' </summary>
        Private Sub PerformOptionCancelacionesPendientes()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count > 0 Then
                    Dim TipoCan As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion = CInt(ParameterList(0))
                    If TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.EntregaLibre OrElse TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.ValidaNet Then
                        Dim xForm As New Forms.CancelacionForm With {.TipoPendiente = TipoCan}
                        xForm.ShowDialog()
                    End If
                Else
                    MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' AUTOSTART may sit at any index, but it must match exactly, including case, because
        ''' List.Contains compares whole strings; "autostart" leaves ProcessAuto False.
        ''' </summary>
        Private Sub PerformOptionSuppliersCancellationRequests()
            Try

                Dim processAuto As Boolean = (ParameterList IsNot Nothing AndAlso ParameterList.Contains("AUTOSTART"))
                Dim xForm As New Forms.CancelacionCfdiForm With {.ProcessAuto = processAuto}
                xForm.ShowDialog()
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionSuppliersCancellationRequests: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' After the same type check as PCAN, opens the pending-cancellations form with
        ''' ProcessAuto, ExecuteClic and isWSC all set. It is Public, so code outside ExecuteOption
        ''' can run it after setting ParameterList.
        ''' </summary>
        Public Sub PerformOptionCancelacionesPendientesWS()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count > 0 Then
                    Dim TipoCan As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion = CInt(ParameterList(0))
                    If TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.EntregaLibre OrElse TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.ValidaNet Then
                        Dim xForm As New Forms.CancelacionForm With {.TipoPendiente = TipoCan, .ProcessAuto = True, .ExecuteClic = True, .isWSC = True}
                        xForm.ShowDialog()
                    End If
                Else
                    MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Reads the type from index 0 and an optional AUTOSTART at index 1, compared without
        ''' regard to case. CurrentProject is forwarded from this instance and stays False unless a
        ''' caller set it. For example, "0 autostart" gives IsAutomatic True, while "0 x AUTOSTART"
        ''' gives False because only index 1 is checked.
        ''' </summary>
        Private Sub PerformOptionCancelacionesPendientesAutomaticas()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count > 0 Then

                    Dim TipoCan As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion = CInt(ParameterList(0))
                    Dim isAutomatic As Boolean = False
                    If ParameterList.Count > 1 AndAlso ParameterList(1).ToUpper = "AUTOSTART" Then
                        isAutomatic = True
                    End If

                    If TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.EntregaLibre OrElse TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.ValidaNet Then
                        Dim xForm As New Forms.xCNP110210 With {.TipoPendiente = TipoCan, .IsAutomatic = isAutomatic, .CurrentProject = Me.CurrentProject}
                        xForm.ShowDialog()
                    End If
                Else
                    MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Opens the cancellation configuration form modally; any error is shown here rather than
        ''' returned.
        ''' </summary>
        Private Sub PerformOptionConfiguracionCancelaciones()
            Try
                Dim xForm As New Forms.CancelacionConfigForm
                xForm.ShowDialog()
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionConfiguracionCancelaciones: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Opens the same configuration form as CFGA, and its error text also carries the CFGA
        ''' handler's name.
        ''' </summary>
        Private Sub PerformOptionConfiguracionCancelacionesAutomaticas()
            Try
                Dim xForm As New Forms.CancelacionConfigForm
                xForm.ShowDialog()
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionConfiguracionCancelaciones: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Index 0 is a project number, checked with IsNumeric first so that bad text gets a
        ''' specific warning instead of a conversion error. A positive number switches the
        ''' connection through ChangeConfig99Connection, and 0 keeps the current one. The
        ''' pending-response query then runs with an empty list and True, without opening a form.
        ''' </summary>
        Private Sub PerformOptionConsultarCancelacionesProveedor()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count > 0 Then
                    If Not IsNumeric(ParameterList(0)) Then
                        MessageBox.Show("Se esperaba un valor numérico como parámetro: ProjectId", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    If CInt(ParameterList(0)) > 0 Then
                        ChangeConfig99Connection(CInt(ParameterList(0)))
                    End If
                    Dim CancelFunct As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI With {.InvoiceFunctions = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Invoices, .Interface2Guardata = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Interface2Guardata}
                    CancelFunct.ConsultarRespuestasPendientesAProveedores(New List(Of String), True)
                Else
                    MessageBox.Show("No se recibieron los parámetros necesarios: ProjectId", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionConsultarCancelacionesProveedor: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Index 0 is the UUID and index 1 the project number. Four checks must pass in order
        ''' before anything is sent: the record exists, its RFCEmisor is not blank, its status is
        ''' ProcesoCancelacion, and the user answers Yes. Each failed check shows a message and
        ''' stops.
        ''' </summary>
        Private Sub PerformOptionAceptarCancelacion()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count > 1 Then
                    If Not IsNumeric(ParameterList(1)) Then
                        MessageBox.Show("Se esperaba un valor numérico como parámetro: ProjectId", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    ' The connection is switched before the lookup so that GetCancelacionInfo
                    ' searches the requested project; 0 keeps the current connection.
                    If CInt(ParameterList(1)) > 0 Then
                        ChangeConfig99Connection(CInt(ParameterList(1)))
                    End If
                    Dim CancelInfo As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL().GetCancelacionInfo(ParameterList(0))
                    If CancelInfo Is Nothing Then
                        MessageBox.Show(String.Format("No se encontró el comprobante: {0}", ParameterList(0)), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    If String.IsNullOrWhiteSpace(CancelInfo.RFCEmisor) Then
                        MessageBox.Show("No se puede responder la solicitud. No se puedo obtener el resto de la información del comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    If CancelInfo.EstatusCancelacion <> LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.ProcesoCancelacion Then
                        MessageBox.Show("No se puede responder la solicitud. El comprobante no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    If MessageBox.Show(String.Format("ACEPTAR la cancelación del comprobante Serie: {0} Folio: {1}", CancelInfo.FolioSerie, CancelInfo.FolioNumber), "ACEPTACIÓN CANCELACIÓN", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Dim CancelFunct As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI With {.InvoiceFunctions = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Invoices, .Interface2Guardata = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Interface2Guardata}
                        ' The second argument is passed as an empty string; the success message
                        ' follows only if the call does not throw.
                        CancelFunct.AceptarCancelacion(ParameterList(0), "")
                        MessageBox.Show("Respuesta enviada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                Else
                    MessageBox.Show("No se recibieron los parámetros necesarios: UUID, ProjectId", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionAceptarCancelacion: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Mirrors the accept handler, with the same parameter layout and the same four checks, but
        ''' calls RechazarCancelacion instead.
        ''' </summary>
        Private Sub PerformOptionRechazarCancelacion()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count > 1 Then
                    If Not IsNumeric(ParameterList(1)) Then
                        MessageBox.Show("Se esperaba un valor numérico como parámetro: ProjectId", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    If CInt(ParameterList(1)) > 0 Then
                        ChangeConfig99Connection(CInt(ParameterList(1)))
                    End If
                    Dim CancelInfo As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL().GetCancelacionInfo(ParameterList(0))
                    If CancelInfo Is Nothing Then
                        MessageBox.Show(String.Format("No se encontró el comprobante: {0}", ParameterList(0)), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    If String.IsNullOrWhiteSpace(CancelInfo.RFCEmisor) Then
                        MessageBox.Show("No se puede responder la solicitud. No se puedo obtener el resto de la información del comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    If CancelInfo.EstatusCancelacion <> LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.ProcesoCancelacion Then
                        MessageBox.Show("No se puede responder la solicitud. El comprobante no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    If MessageBox.Show(String.Format("RECHAZAR la cancelación del comprobante Serie: {0} Folio: {1}", CancelInfo.FolioSerie, CancelInfo.FolioNumber), "RECHAZO CANCELACIÓN", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Dim CancelFunct As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI With {.InvoiceFunctions = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Invoices, .Interface2Guardata = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Interface2Guardata}
                        CancelFunct.RechazarCancelacion(ParameterList(0), "")
                        MessageBox.Show("Respuesta enviada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                Else
                    MessageBox.Show("No se recibieron los parámetros necesarios: UUID, ProjectId", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionRechazarCancelacion: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Expects five values: a project map, the UUID, a book id, a module number and a final
        ''' value passed through as text. The map is a list of "module,project" pairs separated by
        ''' "|".
        ''' </summary>
        Private Sub PerformOptionVerFormato()
            Try

                If ParameterList IsNot Nothing AndAlso ParameterList.Count >= 5 Then
                    Dim Projects As New Dictionary(Of eCFDModules, Integer)
                    ' Example: "1,10|2,20" becomes {1:10, 2:20}. Empty segments from "||" are
                    ' dropped, a pair with fewer than two parts is skipped, parts after the second
                    ' are ignored, and a repeated module makes Dictionary.Add throw, which the
                    ' Catch shows.
                    Dim pList As String() = ParameterList(0).Trim.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
                    For Each Pro As String In pList
                        Dim p() As String = Pro.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                        If p.Length >= 2 Then
                            ' The integer key is converted to eCFDModules; CInt throws on any
                            ' non-numeric part.
                            Projects.Add(CInt(p(0)), CInt(p(1)))
                        End If
                    Next

                    VerFormato(Projects, ParameterList(1), CInt(ParameterList(2)), CInt(ParameterList(3)), ParameterList(4))
                Else
                    MessageBox.Show("No se cargaron los parámetros correctos. VERFORMATO [ProjectId] [UUID] [BookId] [Module] [FindOnAllModules]", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionVerFormato: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Same five-value layout and project-map parsing as VERFORMATO, but calls VerXml; its
        ''' usage message also names VERFORMATO.
        ''' </summary>
        Private Sub PerformOptionVerXml()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count >= 5 Then
                    Dim Projects As New Dictionary(Of eCFDModules, Integer)
                    Dim pList As String() = ParameterList(0).Trim.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
                    For Each Pro As String In pList
                        Dim p() As String = Pro.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                        If p.Length >= 2 Then
                            Projects.Add(CInt(p(0)), CInt(p(1)))
                        End If
                    Next

                    VerXml(Projects, ParameterList(1), CInt(ParameterList(2)), CInt(ParameterList(3)), ParameterList(4))
                Else
                    MessageBox.Show("No se cargaron los parámetros correctos. VERFORMATO [ProjectId] [UUID] [BookId] [Module] [FindOnAllModules]", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionVerXml: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Same five-value layout and project-map parsing as VERFORMATO, calling VerAcuseCancelado;
        ''' the usage message also names VERFORMATO.
        ''' </summary>
        Private Sub PerformOptionVerAcuse()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count >= 5 Then
                    Dim Projects As New Dictionary(Of eCFDModules, Integer)
                    Dim pList As String() = ParameterList(0).Trim.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
                    For Each Pro As String In pList
                        Dim p() As String = Pro.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                        If p.Length >= 2 Then
                            Projects.Add(CInt(p(0)), CInt(p(1)))
                        End If
                    Next

                    VerAcuseCancelado(Projects, ParameterList(1), CInt(ParameterList(2)), CInt(ParameterList(3)), ParameterList(4))
                Else
                    MessageBox.Show("No se cargaron los parámetros correctos. VERFORMATO [ProjectId] [UUID] [BookId] [Module] [FindOnAllModules]", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionVerAcuse: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Shows the user classification form modally; any error is reported here, so ExecuteOption
        ''' still returns String.Empty.
        ''' </summary>
        Private Sub PerformOptionClasificacionUsuarios()
            Try
                Dim xForm As New Forms.UsersByClassificationForm
                xForm.ShowDialog()
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionClasificacionUsuarios: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        Private Sub PerformOptionConfiguracionGeneral()
            Try
                Dim xForm As New Forms.CancellationConfigForm
                xForm.ShowDialog()

            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionConfiguracionGeneral: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Same type rule as PCAN, but opens PendingCancellationsForm.
        ''' </summary>
        Private Sub PerformOptionCancelacionesPendientes_WELLARIO()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count > 0 Then
                    Dim TipoCan As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion = CInt(ParameterList(0))
                    If TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.EntregaLibre OrElse TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.ValidaNet Then
                        Dim xForm As New Forms.PendingCancellationsForm With {.TipoPendiente = TipoCan}
                        xForm.ShowDialog()
                    End If
                Else
                    MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes_WELLARIO: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        Private Sub PerformOptionCustomWebService()
            Try
                Dim xForm As New CancelaNET.Forms.xCNC150010
                xForm.ShowDialog()
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionCustomWebService: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Using disposes the form once the modal dialog closes.
        ''' </summary>
        Private Sub PerformOptionCargarComprobantes()
            Try
                Using xForm As New Forms.CancelacionComprobantesForm
                    xForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionCargarComprobantes: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Index 0 must parse as an integer. Integer.Parse rejects decimals and blanks with a
        ''' FormatException, which the Catch shows. The value is stored in the form's
        ''' _TipoComprobante before the form is shown.
        ''' </summary>
        Private Sub PerformOptionReport()
            Try
                If Me.ParameterList IsNot Nothing AndAlso Me.ParameterList.Count > 0 Then
                    Using xForm As New Forms.CancellationForm
                        xForm._TipoComprobante = Integer.Parse(Me.ParameterList(0))
                        xForm.ShowDialog()
                    End Using
                Else
                    MessageBox.Show("Falta parámetro [TipoComprobante].", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionReport: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Same rule as REP: index 0 is parsed with Integer.Parse and stored in _TipoComprobante,
        ''' here on the history form.
        ''' </summary>
        Private Sub PerformOptionCancellationHistory()
            Try
                If Me.ParameterList IsNot Nothing AndAlso Me.ParameterList.Count > 0 Then
                    Using xForm As New Forms.xCNR100011
                        xForm._TipoComprobante = Integer.Parse(Me.ParameterList(0))
                        xForm.ShowDialog()
                    End Using
                Else
                    MessageBox.Show("Falta parámetro [TipoComprobante].", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionCancellationHistory: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Using disposes the forced-responses form after the modal dialog closes.
        ''' </summary>
        Private Sub PerformRespuestasForzadas()
            Try
                Using xForm As New Forms.xCNP130010
                    xForm.ShowDialog()
                End Using
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformRespuestasForzadas: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' Opens the acknowledgements form; its error text carries another handler's name.
        ''' </summary>
        Private Sub PerformTest()
            Try

                Dim xForm As New Forms.CanceledInvoiceAcksForm
                xForm.ShowDialog()
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionConfiguracionCancelaciones: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Queries the status of one CFDI from four values (RfcEmisor, RfcReceptor, Total and
        ''' UUID), shows a wait form during the call and then the result fields in a message box. It
        ''' is Public, so it can be called directly once ParameterList is set.
        ''' </summary>
        Public Sub PerformConsultaCfdi()
            Try
                'Parámetros requeridos [RfcEmisor] [RfcReceptor] [Total] [UUID]
                If ParameterList Is Nothing OrElse ParameterList.Count < 4 Then
                    MessageBox.Show("Parámetros requeridos: [RfcEmisor] [RfcReceptor] [Total] [UUID]", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ' Total is checked with IsNumeric before CDbl, so bad text gets a short message
                ' instead of an exception; "1160.00" becomes 1160.
                If Not IsNumeric(ParameterList(2)) Then
                    MessageBox.Show("El parametro [Total] no es válido.")
                    Exit Sub
                End If
                ' ParentForm owns the wait form, and the two False arguments turn off the fade-in
                ' and fade-out effects.
                Using OSplash As New SplashScreenManager(ParentForm, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), False, False)
                    OSplash.ShowWaitForm()
                    OSplash.SetWaitFormCaption("Espere un momento...")
                    OSplash.SetWaitFormDescription("Consultando estatus de comprobante")
                    Dim cfdStatus As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_CfdiStatusInfo = LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL.GetCfdiStatus(ParameterList(0), ParameterList(1), CDbl(ParameterList(2)), ParameterList(3))
                    ' The wait form is closed before any message box, so the result dialog is not
                    ' covered by it.
                    OSplash.CloseWaitForm()
                    If cfdStatus Is Nothing Then
                        MessageBox.Show("No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    With cfdStatus
                        ' {0} is vbNewLine, placed between the eight labelled values so that each
                        ' one appears on its own line.
                        MessageBox.Show(String.Format("RfcEmisor: {1}{0}RfcReceptor: {2}{0}Total: {3}{0}UUID: {4}{0}CodigoEstatus: {5}{0}Estado: {6}{0}EsCancelable: {7}{0}EstatusCancelacion: {8}",
                                                      vbNewLine,
                                                      .RfcEmisor,
                                                      .RfcReceptor,
                                                      .Total,
                                                      .UUID,
                                                      .CodigoEstatus,
                                                      .Estado,
                                                      .EsCancelable,
                                                      .EstatusCancelacion),
                                        "Estatus CFDI",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Information)
                    End With

                End Using
            Catch ex As Exception
                MessageBox.Show(String.Format("ConsultaCfdi: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Sends a trial reply notification. It asks for an e-mail address, fills a cancellation
        ''' record with fixed values and the current date and time, and passes it to
        ''' NotificarRespuestaAProveedor with False and a fixed subject text. An empty or whitespace
        ''' answer, including pressing Cancel in InputBox, stops before sending.
        ''' </summary>
        Private Sub PerformRespuestaAProveedor()
            Try
                Dim cancelInfo As New LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info()
                cancelInfo.EmailEmisor = InputBox("", "Notificación de prueba")
                cancelInfo.UUID = "XXXXXXXX-XXXX-XXXX-XXXX-XXXXXXXXXXXX"
                cancelInfo.RFCEmisor = ""
                cancelInfo.RFCReceptor = "XXXXXXXXXXXXX"
                cancelInfo.RFCReceptor = "XXXXXXXXXXXXX"
                cancelInfo.FechaEmision = Now
                cancelInfo.Total = 0
                ' The cancellation date is set to the same instant as the issue date.
                cancelInfo.FechaCancelacion = cancelInfo.FechaEmision

                If String.IsNullOrWhiteSpace(cancelInfo.EmailEmisor) Then
                    Exit Sub
                End If
                Dim cancelFunctions As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI
                cancelFunctions.NotificarRespuestaAProveedor(cancelInfo, False, "Prueba de respuesta de cancelación")
                MessageBox.Show("Proceso finalizado.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformRespuestaAProveedor: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Facturas emitidas a clientes para consulta de cancelaciones 
        ''' </summary>
        Private Sub PerformOptionInvoicesIssuedToCustomers()
            ' Opens the issued-invoices form modally without reading any parameters.
            Try
                Dim xForm As New Forms.CfdiCancellationForm
                xForm.ShowDialog()
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionInvoicesIssuedToCustomers: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Reads up to four positions: 0 is the type, 1 is AUTOSTART in any case for ProcessAuto, 2
        ''' is "1" for ExecuteClic, and 3 is "1" for isFacturak. Positions 2 and 3 turn on only for
        ''' the exact text "1"; "true" or "2" leave them False. Example: "0 AUTOSTART 1 0" opens the
        ''' form with ProcessAuto and ExecuteClic True and isFacturak False.
        ''' </summary>
        Private Sub PerformOptionPendingCancellations()
            Try
                If ParameterList IsNot Nothing AndAlso ParameterList.Count > 0 Then
                    Dim TipoCan As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion = CInt(ParameterList(0))
                    Dim isAuto As Boolean = False
                    If ParameterList.Count > 1 AndAlso ParameterList(1).ToUpper = "AUTOSTART" Then
                        isAuto = True
                    End If
                    ' Utilizar bandera para automaticamente procesar.
                    Dim clicexecute As Boolean = False
                    If ParameterList.Count > 2 AndAlso ParameterList(2) = "1" Then
                        ' CBool("1") is True, because VB converts numeric text through its numeric
                        ' value.
                        clicexecute = CBool(ParameterList(2))
                    End If

                    ' Utilizar buscar similares
                    Dim isFacturak As Boolean = False
                    If ParameterList.Count > 3 AndAlso ParameterList(3) = "1" Then
                        isFacturak = CBool(ParameterList(3))
                    End If

                    If TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.EntregaLibre OrElse TipoCan = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.ValidaNet Then
                        Dim xForm As New Forms.CancelacionFacturasForm With {.TipoPendiente = TipoCan, .ProcessAuto = isAuto, .ExecuteClic = clicexecute, .isFacturak = isFacturak}
                        xForm.ShowDialog()
                    End If
                Else
                    MessageBox.Show("Falta parámetro: 0 - Facturak, 1 - ValidaNet", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PerformOptionCancelacionesPendientes: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub


        ''' <summary>
        ''' Finds the first parameter containing "[ProjectId=" and points the shared CONFIG at that
        ''' project. With no such token, or with project number 0, CONFIG is left unchanged. If the
        ''' project is not found or its system database cannot be reached, a message is shown and
        ''' the process exits with code 0. Other errors are rethrown with a "VerifySelectProject:"
        ''' prefix, and ExecuteOption returns them as text.
        ''' </summary>
        Private Sub VerifySelectProject(ByVal paramList As List(Of String))
            Try
                ''Modulo para leer los parámetros enviados para seleccionar un proyecto (Dependiente de MinetraProxy)
                If paramList IsNot Nothing Then
                    If paramList.Count > 0 Then
                        ' Find matches the text anywhere inside a value and returns the first
                        ' match; the token is left in the list.
                        Dim PIdParam As String = paramList.Find(Function(x) x.Contains("[ProjectId="))
                        If Not String.IsNullOrEmpty(PIdParam) Then
                            ' Takes the first run of digits, so "[ProjectId=12]" gives 12; a token
                            ' without digits gives an empty match, and CInt throws.
                            Dim PId As Integer = CInt(Regex.Match(PIdParam, "\d+").Value)

                            If PId > 0 Then
                                ' LicenseServiceActive is called before any lookup, and the proxy
                                ' is the fallback source when GetProjectFromSys finds nothing.
                                Dim lProxy As New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy()
                                lProxy.LicenseServiceActive()
                                Dim project As LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo
                                project = New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().GetProjectFromSys(PId)
                                If project Is Nothing Then
                                    ' The local lookup comes first, and the proxy is asked only
                                    ' when it returns Nothing.
                                    project = lProxy.GetProject(PId)
                                End If
                                If project Is Nothing Then
                                    MessageBox.Show($"No fue posible encontrar al proyecto [{PId}] especificado en el Projects.sys")
                                    Environment.Exit(0)
                                End If
                                ' Each database gets its own server, user and password from the
                                ' project. CONN_STRING_SIST takes the Estuder string and
                                ' CONN_STRING_BOOK the System string, the same mapping Login uses.
                                With CONFIG
                                    .ProjectName = project.ConfigurationName
                                    .LicenseSerial = project.LicenseSerial
                                    .LicenseObjectId = project.LicenseObjectId
                                    .ProjectCode = CStr(project.Id)
                                    .SystemConnectionString = DataAccess.SqlHelper.BuildSQLConnectionString(project.EbookServer, project.EbookUser, project.EbookPassword, project.EbookDatabase)
                                    .EstuderConnectionString = DataAccess.SqlHelper.BuildSQLConnectionString(project.EstuderServer, project.EstuderUser, project.EstuderPassword, project.EstuderDatabase)
                                    .PassConnectionString = DataAccess.SqlHelper.BuildSQLConnectionString(project.PasswordServer, project.PasswordUser, project.PasswordPassword, project.PasswordDatabase)
                                    .CONN_STRING_SIST = .EstuderConnectionString
                                    .CONN_STRING_PASS = .PassConnectionString
                                    .CONN_STRING_BOOK = .SystemConnectionString
                                End With
                                ' Only the system connection is tested; failing to reach it ends
                                ' the process after the message.
                                If Not DataAccess.SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString) Then
                                    MessageBox.Show($"No fue posible contectarse al proyecto especificado: {PId}")
                                    Environment.Exit(0)
                                End If
                            End If

                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("VerifySelectProject: {0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Loads the XML of one UUID from the store named by source, compared in upper case, and
        ''' opens it in the invoice viewer. An unknown source leaves xml as Nothing, which ends in
        ''' the "not found" error rather than a separate message.
        ''' </summary>
        Private Sub PerformOptionVerXMLOnDashboard(UUID As String, source As String)
            Try
                Dim xml As String = Nothing
                If String.IsNullOrEmpty(UUID) Then
                    Throw New Exception("UUID solicitado en blanco o nulo")
                End If

                ' A Nothing source makes ToUpper throw, which the Catch shows like any other
                ' error.
                Select Case source.ToUpper
                    Case "AUDITANET"
                        xml = DirectCast(New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL(), LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gMaestraBAL).GetXML(UUID)
                    Case "GUARDATA"
                        xml = New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraBAL().GetXML(UUID)
                    Case Else
                End Select

                If String.IsNullOrEmpty(xml) Then
                    Throw New Exception($"No se ha encontrado XML para el UUID '{UUID}' para mostrar en el visor")
                End If

                ' The viewer receives a new record that holds only the XML text.
                Dim xfrm As Form = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC750010(New LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo() With {.CFDXML = xml})
                xfrm.StartPosition = FormStartPosition.CenterParent
                xfrm.ShowDialog()

            Catch ex As Exception
                ' The message names the module and method where the exception was raised, so a
                ' failure inside a lookup names that library method rather than this one.
                MessageBox.Show(String.Format("Error en {0}/{1}: {2}", ex.TargetSite.Module, ex.TargetSite.Name, ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Looks up the stored record for the UUID in the store named by source and prints it
        ''' through a report chosen by the record's Origen. An unknown source, a missing record or a
        ''' record without XML ends silently, with no message.
        ''' </summary>
        Private Sub PerformOptionVerPDFOnDashboard(UUID As String, source As String)
            Try
                If String.IsNullOrEmpty(UUID) Then
                    Throw New Exception("UUID solicitado en blanco o nulo")
                End If
                Select Case source.ToUpper
                    Case "AUDITANET"
                        ' This lookup passes Nothing as the second argument, while the other
                        ' branch passes CONFIG.SystemConnectionString.
                        Dim dtl As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = (New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL With {.gMaestraDAL = New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer.CLS_gMaestraSAT_DAL()}).GetEntityObjectByUUID(UUID, Nothing)
                        If dtl IsNot Nothing Then
                            If Not String.IsNullOrEmpty(dtl.XML) Then
                                Dim Rtp As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
                                Dim RptBal As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL()
                                ' Records whose trimmed Origen is exactly "Recibos de Nómina" use
                                ' the receipts report, and every other origin uses the general
                                ' one; String.Equals compares ordinally, so case and accents must
                                ' match.
                                If String.Equals(dtl.Origen.Trim(), "Recibos de Nómina".Trim()) Then
                                    Rtp = RptBal.GetReport("GetRecibosSAT")
                                Else
                                    Rtp = RptBal.GetReport("GetComprobantesSAT")
                                End If

                                Dim r As New LORVAVEX.MINETRA.WinForms.eBook.CLS_Report
                                ' The report receives its id, a one-item list holding the record
                                ' ID as text, and 0.
                                r.PerformReport(Rtp.Id, New ArrayList From {dtl.ID.ToString}, 0)
                            End If
                        End If
                    Case "GUARDATA"
                        Dim dtl As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = (New LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gMaestraBAL With {.gMaestraDAL = New LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer.CLS_gMaestraDAL()}).GetEntityObjectByUUID(UUID, CONFIG.SystemConnectionString)
                        If dtl IsNot Nothing Then
                            If Not String.IsNullOrEmpty(dtl.XML) Then
                                Dim Rtp As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
                                Dim RptBal As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL()
                                ' Same selection as the other branch, using the report names for
                                ' this store.
                                If String.Equals(dtl.Origen.Trim(), "Recibos de Nómina".Trim()) Then
                                    Rtp = RptBal.GetReport("GetRecibos")
                                Else
                                    Rtp = RptBal.GetReport("GetComprobantes")
                                End If

                                Dim r As New LORVAVEX.MINETRA.WinForms.eBook.CLS_Report
                                r.PerformReport(Rtp.Id, New ArrayList From {dtl.ID.ToString}, 0)
                            End If
                        End If
                    Case Else
                End Select

            Catch ex As Exception
                MessageBox.Show(String.Format("Error en {0}/{1}: {2}", ex.TargetSite.Module, ex.TargetSite.Name, ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Sub

    End Class

End Namespace
