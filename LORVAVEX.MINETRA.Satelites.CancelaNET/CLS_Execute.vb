' Runs one command-line option per call. ExecuteOption splits the argument string and calls Login,
' which sets the working directory, loads the global configuration, checks the database and the
' user, and separates the option key from its parameters. VerifySelectProject can then point the
' global connection at another project, and a Select Case runs the option. Download and query
' options run on a separate STA thread through RunProcess, which waits for the thread and turns
' the shared ErrorMessage into an exception. Every outcome is returned as a response built from a
' ten-field pipe-delimited string, and state passes between steps through instance fields, the
' shared ErrorMessage and MessageProgress, and the PROCNASA.GLOBAL configuration, so Login must
' run before VerifySelectProject and both before any option.
Imports System.IO
Imports System.Threading
Imports LORVAVEX.MINETRA.CoreFoundation.Common.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.SATProcess
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.Classes
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess

Public Class CLS_Execute

#Region "Variables Globales"
    ''' <summary>
    ''' Option key taken from the third argument token by Login and matched by the Select Case in
    ''' ExecuteOption.
    ''' </summary>
    Private OptionKey As String
    ''' <summary>
    ''' Tokens after the option key, in order. Login assigns it only when more than three tokens
    ''' exist, so otherwise it keeps its previous value. VerifySelectProject removes a
    ''' [ProjectId=...] token from it before dispatch, so the option handlers index the remaining
    ''' tokens from zero.
    ''' </summary>
    Private ParameterList As List(Of String)
    ''' <summary>
    ''' Shared error channel. Because it is Shared, there is one value for all instances. The thread
    ''' procedures and NotificarComprobantesSinAcuse report failures by setting it instead of
    ''' throwing, and the callers check it afterwards.
    ''' </summary>
    Public Shared ErrorMessage As String
    ''' <summary>
    ''' Shared progress log that Login and the event handlers append timestamped lines to. Nothing
    ''' in this class clears it, so it keeps growing across calls.
    ''' </summary>
    Private Shared MessageProgress As String
    Private Shared FileNameLog As String
    Private ProjectandUUIDs As Dictionary(Of String, String) = New Dictionary(Of String, String)
    'Cadena que contendra el uuid que se necesita enviar con el fin de validar si sigue vigente el proyecto
    Private EnviarUUID As String
    Private FullPath As String = ""
#End Region

#Region "Atributos"
    ''' <summary>
    '''     Propiedad que se utiliza para obtener o establecer el tipo de retroalimentación
    ''' </summary>
    ''' <returns>FeedBack - > Proporciona los tipos de retroalimentacion</returns>
    Property AssemblyFeedBack() As PROCNASA.BusinessLayer.CLS_AssemblyManager.FeedBack =
            New PROCNASA.BusinessLayer.CLS_AssemblyManager.FeedBack

    ''' <summary>
    '''     Propiedad que se utiliza para obtener o establecer un valor que indica si se encontro datos nuevos
    ''' </summary>
    ''' <returns>Boolean - > Valor que indica si se encontro datos nuevos</returns>
    Property ExistNewData() As Boolean

    ''' <summary>
    ''' Key passed to StartProcess and copied into every detail row, so that the notification
    ''' records of one run can be tied together.
    ''' </summary>
    Public Property ExecutionKey As String

#End Region
    ''' <summary>
    ''' Returns a response object for every path. Failures from Login, VerifySelectProject or an
    ''' option are caught below and turned into a response with OK set to False, so callers never
    ''' receive an exception from this method.
    ''' </summary>
    Public Function ExecuteOption(ByVal id As String, ByVal args As String, ByVal path As String) As Object
        Try
            ' The string is split on single spaces, so no argument can contain a space (a
            ' directory path or a date with a time part would be broken into several tokens), and
            ' two spaces in a row produce an empty token. Login receives this new list and may
            ' remove a path= token from it.
            ErrorMessage = Login(args.Split(Chr(32)).ToList(), path)

            ' Login reports ordinary failures, such as an unknown user or a missing option, as a
            ' returned message rather than an exception. Throwing here sends them through the same
            ' catch as every other error.
            If Not String.IsNullOrEmpty(ErrorMessage) Then
                Throw New Exception(ErrorMessage)
            End If

            ' Must run after Login, because it reads the ParameterList that Login fills and
            ' replaces connection strings in the configuration that Login loaded.
            VerifySelectProject()

            Select Case OptionKey

#Region "Acuses"

                Case "CNACUSESAUTO"
                    ' RunProcess blocks until the download thread ends and throws when that thread
                    ' set ErrorMessage. The success response below is built only when the thread
                    ' finished without an error.
                    RunProcess(AddressOf SyncDownloadAcuses, ParameterList)
                    ' Format gives "1|True|message|||||||": two pipes between the first three
                    ' fields plus seven trailing pipes make ten fields, the minimum that
                    ' GetResponseFromString needs to fill a response.
                    Return GetResponseFromString(String.Format("{0}|{1}|{2}|||||||", 1, True,
                        "Acuses de cancelacion descargados correctamente."))

                Case "DOWNLOADUUID"
                    RunProcess(AddressOf SyncDownloadUUID, ParameterList)
                    Return GetResponseFromString(String.Format("{0}|{1}|{2}|||||||", 1, True,
                        "Descargar por UUID finalizo correctamente."))

                Case "DOWNLOADATE"
                    RunProcess(AddressOf SyncDownloadDate, ParameterList)
                    Return GetResponseFromString(String.Format("{0}|{1}|{2}|||||||", 1, True,
                        "Descargar por fecha finalizo correctamente."))
#End Region
                Case "UPDATEDATACANC"
                    RunProcess(AddressOf SyncConsultationCancellation, ParameterList)
                    Return GetResponseFromString(String.Format("{0}|{1}|{2}|||||||", 1, True,
                        "Proceso finalizo correctamente."))
                Case "CNDP"
                    ' Runs on the calling thread, not through RunProcess. It returns the count of
                    ' new pending cancellations as text, and that count is shown in the message.
                    Dim TotalPendientes As String = SolicitudPendientes()
                    Return GetResponseFromString(
                        String.Format("{0}|{1}|{2}|||||||", 1, True, $"Cancelaciones pendientes: {TotalPendientes}."))
                Case "CNCSA"
                    ' Also runs directly rather than through RunProcess, which would have cleared
                    ' ErrorMessage first. ErrorMessage is therefore checked here, because this
                    ' method records failures there instead of throwing.
                    NotificarComprobantesSinAcuse()
                    If Not String.IsNullOrEmpty(ErrorMessage) Then Throw New Exception(ErrorMessage)
                    Return GetResponseFromString(String.Format("{0}|{1}|{2}|||||||", 1, True,
                        "Verificación de comprobantes sin acuse finalizado correctamente."))
                Case "CNAA"
                    DownloadCancellationRequests()
                    ' Interpolating {1} and {True} produces "1|True|...", the same ten-field shape
                    ' as the String.Format calls above.
                    Return GetResponseFromString($"{1}|{True}|La consulta finalizó correctamente.|||||||")
                Case "CNAB"

                Case "CNAC"
                    DownloadCancellationVouchers()
                    Return GetResponseFromString($"1|{True}|La descarga finalizó correctamente.|||||||")

                Case Else
                    ' Unknown keys end up in the catch below, so the caller receives a failed
                    ' response whose description names the key.
                    Throw New Exception($"No se encontró la opción [{OptionKey}].")
            End Select

        Catch ex As Exception
            ' Gives "0|False|message|||||||". If the message itself contains a pipe, the split in
            ' GetResponseFromString cuts the description at that pipe, but the line still has at
            ' least ten fields, so a response is still built.
            Return GetResponseFromString($"{0}|{False}|{ex.Message}|||||||")
        End Try
    End Function


    ''' <summary>
    ''' Expects the tokens in the order user, second credential, option key, then option parameters,
    ''' optionally with a path= token anywhere in the list. For example, "path=D:\app usr key
    ''' DOWNLOADUUID 0 A,B" sets the directory to D:\app, checks usr and key, sets OptionKey to
    ''' DOWNLOADUUID and fills ParameterList with 0 and A,B. It returns an empty string on success
    ''' and a message on any expected failure.
    ''' </summary>
    Private Function Login(ByVal parameters As List(Of String), path As String) As String
        Try
            'verifica si tiene la propiedad path=
            Dim pathloc = parameters.Find(Function(x) x.Contains("path="))
            ' The path= token is found by substring anywhere in the list and removed before the
            ' positional checks below. Without the removal it would shift the user, the credential
            ' and the option key out of their expected positions.
            If Not String.IsNullOrEmpty(pathloc) Then
                'establece el currectDirectory
                Environment.CurrentDirectory = pathloc.Replace("path=", "")
                'la siguiente linea eliminará el parametro del currentDirectory para que no afecte las operaciones extraordinarias.
                parameters.Remove(pathloc)
            Else
                ' Without a path= token, the path argument from ExecuteOption becomes the current
                ' directory, which the configuration read below depends on.
                Environment.CurrentDirectory = path
            End If
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing OrElse String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                ' The configuration is read from Environment.CurrentDirectory, so it comes from
                ' whichever directory was chosen just above. The three CONN_STRING fields are then
                ' copied from the connection strings that were read.
                PROCNASA.GLOBAL.CONFIG = New CLS_Config99("Lorvavex", Environment.CurrentDirectory)
                PROCNASA.GLOBAL.CONFIG.Read()
                PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = PROCNASA.GLOBAL.CONFIG.EstuderConnectionString
                PROCNASA.GLOBAL.CONFIG.CONN_STRING_PASS = PROCNASA.GLOBAL.CONFIG.PassConnectionString
                PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "CancelaNET"
            End If

            If PROCNASA.GLOBAL.CONFIG_CORP Is Nothing OrElse String.IsNullOrWhiteSpace(PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraDataBase) Then
                ' The corporate configuration is read from the path argument, not from a path=
                ' override, and only when it is missing or has no database name.
                PROCNASA.GLOBAL.CONFIG_CORP = New CLS_ConfigCorp("MinetraCorp", path)
                PROCNASA.GLOBAL.CONFIG_CORP.Read()

            End If


            ' A database that cannot be reached ends Login early with a message, after one
            ' timestamped line is added to MessageProgress.
            If (Not SqlHelper.VerifyDatabaseConnection(PROCNASA.GLOBAL.CONFIG.SystemConnectionString)) Then
                MessageProgress &=
                    String.Format("{0} - No fue posible conectarse a los datos de conexión: {1}{2}", DateTime.Now,
                        PROCNASA.GLOBAL.CONFIG.ProjectName,
                        Environment.NewLine)
                Return $"No fue posible conectarse con los datos de conexión: {PROCNASA.GLOBAL.CONFIG.ProjectName}"
            End If

            If parameters.Count > 1 Then
                ' Both of the first two tokens go to the user check. Only the first is used to
                ' load the user into PROCNASA.GLOBAL.gUsuario.
                If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(parameters(0), parameters(1)) Then
                    PROCNASA.GLOBAL.gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(parameters(0))
                Else
                    Return "El usuario especificado no existe, favor de verificar los datos."
                End If
            Else
                Return "No se extablecieron los datos de usuario."
            End If

            If parameters.Count > 2 Then
                OptionKey = parameters(2)
                If parameters.Count > 3 Then
                    ParameterList = New List(Of String)()
                    ' Copies every token from the fourth onward, so ParameterList(0) in the option
                    ' handlers is the first token after the option key.
                    For i As Integer = 3 To parameters.Count - 1
                        ParameterList.Add(parameters(i))
                    Next
                End If
            Else
                Return "No se ha especificado la opción a ejecutar"
            End If

            Return String.Empty
        Catch ex As Exception
            ' Unexpected errors are rethrown with a "Login:" prefix, and ExecuteOption turns them
            ' into a failed response.
            Throw New Exception($"Login: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Does nothing unless ParameterList holds a token containing "[ProjectId=". When it does, it
    ''' rebuilds the global configuration and connection strings for that project and checks that
    ''' the new system database can be reached.
    ''' </summary>
    Private Sub VerifySelectProject()
        Try
            'verifica si existe algun elemento de los parametros que contenga la propiedad ProyectId=
            If Not ParameterList Is Nothing AndAlso ParameterList.Count > 0 AndAlso Not String.IsNullOrEmpty(ParameterList.Find(Function(x) x.Contains("[ProjectId="))) Then
                ' Takes the first run of digits in the token, so "[ProjectId=42]" gives "42". A
                ' token with no digits gives an empty string, and Convert.ToInt32 then throws,
                ' which ends up in the catch below.
                Dim id = System.Text.RegularExpressions.Regex.Match(ParameterList.Find(Function(x) x.Contains("[ProjectId=")), "\d+").Value
                Dim infoproject = New CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().GetProjectFromSys(Convert.ToInt32(id))
                'se remueve el elemento del parameter list
                ParameterList.Remove(ParameterList.Find(Function(x) x.Contains("[ProjectId=")))
                If infoproject Is Nothing Then Exit Sub
                PROCNASA.GLOBAL.CONFIG.DbEstuder = infoproject.EstuderDatabase
                PROCNASA.GLOBAL.CONFIG.DbPass = infoproject.PasswordDatabase
                PROCNASA.GLOBAL.CONFIG.DbSystem = infoproject.EbookDatabase
                PROCNASA.GLOBAL.CONFIG.Password = infoproject.PasswordPassword
                PROCNASA.GLOBAL.CONFIG.ProjectName = infoproject.ConfigurationName
                PROCNASA.GLOBAL.CONFIG.Server = infoproject.PasswordServer
                PROCNASA.GLOBAL.CONFIG.Username = infoproject.PasswordUser
                PROCNASA.GLOBAL.CONFIG.LicenseCode = infoproject.IdSerial.ToString()
                PROCNASA.GLOBAL.CONFIG.ProjectCode = infoproject.Id.ToString()


                PROCNASA.GLOBAL.CONFIG.LicenseObjectId = infoproject.LicenseObjectId
                PROCNASA.GLOBAL.CONFIG.LicenseSerial = infoproject.LicenseSerial

                ' A project with a user name gets SQL logins built from the server, user and
                ' password. Without a user name, the three strings use integrated security and
                ' only need the catalog and the server.
                If Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.Username) Then
                    PROCNASA.GLOBAL.CONFIG.SystemConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}",
                        PROCNASA.GLOBAL.CONFIG.Server.ToString().Trim(),
                        PROCNASA.GLOBAL.CONFIG.Username.ToString().Trim(), PROCNASA.GLOBAL.CONFIG.Password.ToString().Trim(),
                        PROCNASA.GLOBAL.CONFIG.DbSystem.ToString().Trim())
                    'Passonnel
                    PROCNASA.GLOBAL.CONFIG.PassConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}",
                        PROCNASA.GLOBAL.CONFIG.Server.ToString().Trim(),
                        PROCNASA.GLOBAL.CONFIG.Username.ToString().Trim(), PROCNASA.GLOBAL.CONFIG.Password.ToString().Trim(),
                        PROCNASA.GLOBAL.CONFIG.DbPass.ToString().Trim())
                    'Estuder
                    PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}",
                        PROCNASA.GLOBAL.CONFIG.Server.ToString().Trim(),
                        PROCNASA.GLOBAL.CONFIG.Username.ToString().Trim(), PROCNASA.GLOBAL.CONFIG.Password.ToString().Trim(),
                        PROCNASA.GLOBAL.CONFIG.DbEstuder.ToString().Trim())
                Else
                    'eBook
                    PROCNASA.GLOBAL.CONFIG.SystemConnectionString = String.Format(
                        "Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}",
                        PROCNASA.GLOBAL.CONFIG.DbSystem.ToString().Trim(), PROCNASA.GLOBAL.CONFIG.Server.ToString().Trim())
                    'Passonnel
                    PROCNASA.GLOBAL.CONFIG.PassConnectionString = String.Format(
                        "Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}",
                        PROCNASA.GLOBAL.CONFIG.DbPass.ToString().Trim(), PROCNASA.GLOBAL.CONFIG.Server.ToString().Trim())
                    'Estuder
                    PROCNASA.GLOBAL.CONFIG.EstuderConnectionString = String.Format(
                        "Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}",
                        PROCNASA.GLOBAL.CONFIG.DbEstuder.ToString().Trim(), PROCNASA.GLOBAL.CONFIG.Server.ToString().Trim())

                End If

                ' Refreshes the CONN_STRING fields from the strings just built, so they name the
                ' selected project's databases just as the connection string properties do.
                PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = PROCNASA.GLOBAL.CONFIG.EstuderConnectionString
                PROCNASA.GLOBAL.CONFIG.CONN_STRING_PASS = PROCNASA.GLOBAL.CONFIG.PassConnectionString
                PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "CancelaNET"

                'verifica que se pueda conectar con el proyecto
                If Not SqlHelper.VerifyDatabaseConnection(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                    ' Any failure here, including an unreachable project, is rethrown with a
                    ' "VerifySelectProject:" prefix.
                    Throw New Exception($"No fue posible conectarse al proyecto especificado: {id}")
                End If
            End If
        Catch ex As Exception
            Throw New Exception($"VerifySelectProject: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a response only when the pipe-split message has at least ten fields. Otherwise it
    ''' returns a response with its default values and no Data. Field 1 compared to "true" without
    ''' case or surrounding spaces sets OK, field 2 becomes Description, and the first ten fields
    ''' become one row of columns Campo1 to Campo10, serialized as DataSet XML in Data.
    ''' </summary>
    Private Function GetResponseFromString(ByVal resultMessage As String) As CLS_ServerZeroClient.Response
        Try
            Dim response = New CLS_ServerZeroClient.Response()
            Dim parameters As String() = resultMessage.Split("|")
            If parameters.Length >= 10 Then
                If parameters(1).ToLower().Trim() = "true" Then
                    response.OK = True
                Else
                    response.OK = False
                End If

                response.Description = parameters(2)

                Dim dtResponse = New DataTable("Response")
                For i = 1 To 10
                    dtResponse.Columns.Add($"Campo{i.ToString()}")
                Next

                Dim rowResponse As DataRow = dtResponse.NewRow()
                ' Only indices 0 to 9 are copied. Any fields after the tenth, such as pieces of a
                ' description that contained pipes, are dropped.
                For row As Integer = 0 To 9
                    rowResponse(row) = parameters(row)
                Next

                dtResponse.Rows.Add(rowResponse)

                Dim dsResult = New DataSet("Result")
                dsResult.Tables.Add(dtResponse)
                response.Data = dsResult.GetXml()
            End If

            Return response
        Catch ex As Exception
            Throw New Exception($"GetResponseFromString: {ex.Message}")
        End Try
    End Function


    ''' <summary>
    ''' Runs the procedure on a new STA thread and joins it, so the call is synchronous. Exceptions
    ''' thrown on that thread do not reach this method, which is why the procedures catch their own
    ''' errors and report them through ErrorMessage.
    ''' </summary>
    Public Sub RunProcess(ByVal Process As ParameterizedThreadStart, ByVal args As List(Of String))
        Try
            ' Cleared before the thread starts, so that a leftover error from an earlier option is
            ' not mistaken for a failure of this one.
            ErrorMessage = String.Empty

            Dim th = New Thread(Process)
            th.SetApartmentState(ApartmentState.STA)
            th.Start(args)
            th.Join()

            If Not String.IsNullOrEmpty(ErrorMessage) Then
                Throw New Exception(ErrorMessage)
            End If
        Catch ex As Exception
            Throw New Exception($"RunProcess: {ex.Message}")
        End Try
    End Sub

#Region "Acuses"

    ''' <summary>
    ''' Expects ParameterList(0) as the type (0 for issued, anything else for received) and
    ''' ParameterList(1) as a number of days. It refreshes the status of invoices in that range that
    ''' have no status yet, then downloads the final cancellation receipt for every cancelled
    ''' invoice that has no stored receipt file. The argument is typed Object and is used
    ''' late-bound, so Count and the indexer resolve at run time on the list that RunProcess passes.
    ''' </summary>
    Public Sub SyncDownloadAcuses(ParameterList As Object)
        Try
            Dim year As Integer

            If ParameterList Is Nothing OrElse ParameterList.Count < 2 Then
                Throw New Exception("No se recuperaron los parámetros necesarios")
            Else
                year = Convert.ToInt32(ParameterList(1))
            End If

            ' The second parameter is subtracted as days, so a value of 30 covers the last 30 days
            ' through today.
            Dim dtInicio As Date = Date.Today.AddDays(-year)

            Dim FacturasCanBAL As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
            Dim ListFacturasCanInfo As New List(Of CLS_FacturasCancelacion_Info)
            ListFacturasCanInfo = FacturasCanBAL.GetComprobantesByRangeDate(dtInicio, Date.Today, Convert.ToInt32(ParameterList(0)))

            Dim ListUUID As New List(Of String)
            If Not ListFacturasCanInfo Is Nothing AndAlso ListFacturasCanInfo.Count > 0 Then
                For Each Ifact In ListFacturasCanInfo
                    ' The status is queried only when the issuer RFC, receiver RFC, total and UUID
                    ' are all present and no status is stored yet. The upper-cased result is saved
                    ' at once, so a later run skips that invoice.
                    If Not String.IsNullOrWhiteSpace(Ifact.RFCEmisor) AndAlso Not String.IsNullOrWhiteSpace(Ifact.RFCReceptor) AndAlso
                       Not String.IsNullOrWhiteSpace(Ifact.Total) AndAlso Not String.IsNullOrWhiteSpace(Ifact.UUID) AndAlso
                       String.IsNullOrWhiteSpace(Ifact.Estatus) Then
                        Dim CommPorv As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(Ifact.RFCEmisor, Ifact.RFCReceptor, Ifact.Total, Ifact.UUID)
                        Ifact.Estatus = CommPorv.Estado.ToUpper
                        FacturasCanBAL.UpdateEstatusCancelacion(Ifact)
                    End If

                    ' An invoice is queued when it is cancelled and either has no final receipt
                    ' recorded, or has one whose stored file path is empty or does not exist on
                    ' disk.
                    If Ifact.EstatusCancelacion.ToString.ToUpper.Trim = "CANCELADO" Then
                        If String.IsNullOrEmpty(Ifact.AcuseCancelacionFinal) Then
                            ListUUID.Add(Ifact.UUID)
                        Else
                            Dim PathResponse As String = FacturasCanBAL.GetFile(Ifact.Id, "AcuseCancelacionFinal")
                            If String.IsNullOrEmpty(PathResponse) OrElse Not File.Exists(PathResponse) Then
                                ListUUID.Add(Ifact.UUID)
                            End If
                        End If
                    End If
                Next
            End If

            If ListUUID IsNot Nothing AndAlso ListUUID.Count > 0 Then
                Dim objSat As New CLS_SATCancelados()
                ' MinValue dates together with a UUID list make the download select by UUID rather
                ' than by date range. WaitForFinish keeps this thread inside Start until the
                ' download ends, so the join in RunProcess covers the whole download.
                objSat.InitialDate = Date.MinValue
                objSat.EndDate = Date.MinValue
                objSat.UUIDS = ListUUID
                objSat.CurrentProcess =
                IIf(Convert.ToInt32(ParameterList(0)) = 0, CLS_SATCancelados.Process.CanceledInvoicesIssued,
                 CLS_SATCancelados.Process.CanceledInvoicesReceived)
                objSat.DownloadPath = String.Empty
                objSat.IsKeepFiles = False
                objSat.WaitForFinish = True
                objSat.Start()
                If Not String.IsNullOrEmpty(objSat.ErrorMessage) Then Throw New Exception(objSat.ErrorMessage)
            End If

        Catch ex As Exception
            ' Errors are recorded in the shared ErrorMessage instead of being thrown, because this
            ' method runs on the RunProcess thread.
            ErrorMessage = $"SyncSearchAndDOwnloadDocuments: {ex.Message}"
        End Try
    End Sub

    ''' <summary>
    ''' Reads the vouchers without a receipt, records up to 100 of them as detail rows of a
    ''' notification, and attaches an Excel file with all of them. EndProcess runs in the Finally
    ''' block whether the work succeeds or fails, and the temporary file is deleted only after that
    ''' call.
    ''' </summary>
    Public Sub NotificarComprobantesSinAcuse()
        Try
            Dim notificationsBal As New CLS_Notifications_BAL()
            Dim SP As CLS_StartProcess_Info = notificationsBal.StartProcess(ExecutionKey)
            Dim ResultadoProcesoInfo As New CLS_ResultadoProceso_Info("CNCSA")

            Dim AttachedFiles As String = ""
            Try
                Dim NumberOfFound As Integer = 0


                'Obiene los resultados y crea el excel
                Dim FacturasCanBAL As New DataLayer.CLS_FacturasCancelacion_DAL
                Dim ComplementosNomina As DataTable = FacturasCanBAL.GetComprobantesSinAcuse
                If Not ComplementosNomina Is Nothing AndAlso ComplementosNomina.Rows.Count > 0 Then
                    NumberOfFound = ComplementosNomina.Rows.Count
                    ' Only the first 100 rows become detail records, while NumberOfFound and the
                    ' Excel file cover every row. With 250 rows, Data0 is 250, 100 details are
                    ' sent, and the attachment holds 250 rows.
                    For Each row As DataRow In ComplementosNomina.Rows.Cast(Of DataRow).Take(100)
                        Dim fieldRelation As New CLS_ResultadoProceso_Info.CLS_FieldRelation_Info
                        With fieldRelation
                            .DetExecutionKey = ExecutionKey
                            If Not IsDBNull(row("RFCEMISOR")) Then .DetData0 = row("RFCEMISOR")
                            If Not IsDBNull(row("EMISORRAZONSOCIAL")) Then .DetData1 = row("EMISORRAZONSOCIAL")
                            If Not IsDBNull(row("RFCRECEPTOR")) Then .DetData2 = row("RFCRECEPTOR")
                            If Not IsDBNull(row("RECEPTORRAZONSOCIAL")) Then .DetData3 = row("RECEPTORRAZONSOCIAL")
                            If Not IsDBNull(row("FECHAEMISION")) Then .DetData4 = row("FECHAEMISION")
                            If Not IsDBNull(row("FECHASOLICITUD")) Then .DetData5 = row("FECHASOLICITUD")
                            If Not IsDBNull(row("TOTAL")) Then .DetData6 = row("TOTAL")
                            If Not IsDBNull(row("FOLIOSERIE")) Then .DetData7 = row("FOLIOSERIE")
                            If Not IsDBNull(row("FOLIONUMBER")) Then .DetData8 = row("FOLIONUMBER")
                            If Not IsDBNull(row("UUID")) Then .DetData9 = row("UUID")
                        End With
                        ResultadoProcesoInfo.FieldsRelations.Add(fieldRelation)
                    Next

                    ' Files are written under ResultFile\CancelaNetArchivos beside the calling
                    ' assembly, and the folder is created when it is missing.
                    Dim DirectoryFiles As String = IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetCallingAssembly().Location), "ResultFile", "CancelaNetArchivos")
                    If (Not Directory.Exists(DirectoryFiles)) Then
                        Directory.CreateDirectory(DirectoryFiles)
                    End If

                    ' A timestamp down to the second in the file name keeps separate runs from
                    ' overwriting each other's files.
                    Dim FileName As String = $"ComprobantesSinAcuces{DateTime.Now.ToString("yyyyMMddHHmmss")}.xls"
                    AttachedFiles = IO.Path.Combine(DirectoryFiles, FileName)

                    If ComplementosNomina IsNot Nothing AndAlso ComplementosNomina.Rows.Count > 0 Then
                        ' The loop walks the columns of the original table while removing from the
                        ' copy. That keeps only the ten listed columns, and avoids changing the
                        ' collection that is being enumerated.
                        Dim dtTmp = ComplementosNomina.Copy()
                        For Each column As DataColumn In ComplementosNomina.Columns
                            If Not (column.ColumnName.Equals("RFCEMISOR", StringComparison.OrdinalIgnoreCase) OrElse
                            column.ColumnName.Equals("EMISORRAZONSOCIAL", StringComparison.OrdinalIgnoreCase) OrElse
                            column.ColumnName.Equals("RFCRECEPTOR", StringComparison.OrdinalIgnoreCase) OrElse
                            column.ColumnName.Equals("RECEPTORRAZONSOCIAL", StringComparison.OrdinalIgnoreCase) OrElse
                            column.ColumnName.Equals("FECHAEMISION", StringComparison.OrdinalIgnoreCase) OrElse
                            column.ColumnName.Equals("FECHASOLICITUD", StringComparison.OrdinalIgnoreCase) OrElse
                            column.ColumnName.Equals("TOTAL", StringComparison.OrdinalIgnoreCase) OrElse
                            column.ColumnName.Equals("FOLIOSERIE", StringComparison.OrdinalIgnoreCase) OrElse
                            column.ColumnName.Equals("FOLIONUMBER", StringComparison.OrdinalIgnoreCase) OrElse
                            column.ColumnName.Equals("UUID", StringComparison.OrdinalIgnoreCase)) Then

                                dtTmp.Columns.Remove(column.ColumnName)
                            End If
                        Next
                        CLS_Excel.saveExcelFile(dtTmp, AttachedFiles)
                    End If
                End If

                ResultadoProcesoInfo.Data0 = NumberOfFound
                ResultadoProcesoInfo.Description = "Proceso finalizado correctamente."
                ResultadoProcesoInfo.SuccessExecution = True
            Catch ex As Exception
                ResultadoProcesoInfo.Description = ex.Message
                ResultadoProcesoInfo.SuccessExecution = False
                ' The rethrow still runs the Finally block first, so the failure is also recorded
                ' through EndProcess before the outer catch moves it into ErrorMessage.
                Throw ex
            Finally
                ' The attachment list ends with a semicolon, the same separator
                ' SolicitudPendientes uses for each file.
                If Not String.IsNullOrWhiteSpace(AttachedFiles) Then ResultadoProcesoInfo.AttachedFiles = $"{AttachedFiles};"
                notificationsBal.EndProcess(SP, ResultadoProcesoInfo)

                ' The file exists only to be attached, so it is removed after EndProcess. A failed
                ' delete is ignored so that it cannot replace the real outcome.
                If Not String.IsNullOrWhiteSpace(AttachedFiles) AndAlso File.Exists(AttachedFiles) Then
                    Try
                        File.Delete(AttachedFiles)
                    Catch
                    End Try
                End If
            End Try

        Catch ex As Exception
            ErrorMessage = $"NotificarComprobantesSinAcuse: {ex.Message}"
        End Try
    End Sub

    ''' <summary>
    ''' Runs the pending-cancellation analysis, reports it as a notification keyed by ExecutionKey,
    ''' and returns the number of new pending UUIDs. Failures are rethrown with a
    ''' "SolicitudPendientes:" prefix after the notification has been ended.
    ''' </summary>
    Public Function SolicitudPendientes() As String
        Try
#Region "ANALISIS COMPROBANTES CANCELADOS"

            Dim notificationsBal As New CLS_Notifications_BAL()
            Dim SP As CLS_StartProcess_Info = notificationsBal.StartProcess(ExecutionKey)

            Dim ResultadoProcesoInfo As New CLS_ResultadoProceso_Info("CNDP")
            Dim cancelacionesPendientesBal As New CLS_CancelacionesPendientes_BAL

            Try
                cancelacionesPendientesBal.StartProcess()

                ResultadoProcesoInfo.Description = "Proceso finalizado correctamente."
                ResultadoProcesoInfo.SuccessExecution = True
                ' Data0 holds how many UUIDs are new pending ones, and Data1 holds the total of
                ' pending cancellations reported by the analysis.
                ResultadoProcesoInfo.Data0 =
                    cancelacionesPendientesBal.ResultadosCancelacionesPendientes.TotalNuevosPendientes.Count
                ResultadoProcesoInfo.Data1 = cancelacionesPendientesBal.ResultadosCancelacionesPendientes.TotalPendientes

                If Not cancelacionesPendientesBal.ResultadosCancelacionesPendientes.ResultDetails Is Nothing AndAlso
                   cancelacionesPendientesBal.ResultadosCancelacionesPendientes.ResultDetails.Rows.Count > 0 AndAlso
                   cancelacionesPendientesBal.ResultadosCancelacionesPendientes.TotalNuevosPendientes.Count > 0 Then
                    For Each row As DataRow In cancelacionesPendientesBal.ResultadosCancelacionesPendientes.
                        ResultDetails.Rows
                        Dim uuid As String = row("UUID").ToString()
                        If Not String.IsNullOrWhiteSpace(uuid) Then
                            ' A result row becomes a detail record only when its UUID is among the
                            ' new pending UUIDs, compared without regard to case. For example,
                            ' with rows for A, B and C and new pending A and c, only the rows for
                            ' A and C are added.
                            Dim ListFilter As List(Of String) =
                                    cancelacionesPendientesBal.ResultadosCancelacionesPendientes.TotalNuevosPendientes.
                                    FindAll(Function(x As String) x.Equals(uuid, StringComparison.CurrentCultureIgnoreCase))
                            If Not ListFilter Is Nothing AndAlso ListFilter.Count > 0 Then
                                Dim fieldRelation As New CLS_ResultadoProceso_Info.CLS_FieldRelation_Info
                                With fieldRelation
                                    .DetExecutionKey = ExecutionKey
                                    If Not IsDBNull(row("RFCEMISOR")) Then .DetData0 = row("RFCEMISOR")
                                    If Not IsDBNull(row("EMISORRAZONSOCIAL")) Then .DetData1 = row("EMISORRAZONSOCIAL")
                                    If Not IsDBNull(row("RFCRECEPTOR")) Then .DetData2 = row("RFCRECEPTOR")
                                    If Not IsDBNull(row("RECEPTORRAZONSOCIAL")) Then .DetData3 = row("RECEPTORRAZONSOCIAL")
                                    If Not IsDBNull(row("FECHAEMISION")) Then .DetData4 = row("FECHAEMISION")
                                    If Not IsDBNull(row("FECHASOLICITUD")) Then .DetData5 = row("FECHASOLICITUD")
                                    If Not IsDBNull(row("TOTAL")) Then .DetData6 = row("TOTAL")
                                    If Not IsDBNull(row("FOLIOSERIE")) Then .DetData7 = row("FOLIOSERIE")
                                    If Not IsDBNull(row("FOLIONUMBER")) Then .DetData8 = row("FOLIONUMBER")
                                    If Not IsDBNull(row("UUID")) Then .DetData9 = row("UUID")
                                End With
                                ResultadoProcesoInfo.FieldsRelations.Add(fieldRelation)
                            End If

                        End If
                    Next
                End If


            Catch ex As Exception
                ResultadoProcesoInfo.Description = ex.Message
                ResultadoProcesoInfo.SuccessExecution = False
                ResultadoProcesoInfo.Data0 =
                    cancelacionesPendientesBal.ResultadosCancelacionesPendientes.TotalNuevosPendientes.Count
                ResultadoProcesoInfo.Data1 = cancelacionesPendientesBal.ResultadosCancelacionesPendientes.TotalPendientes
                Throw ex
            Finally
                ' Runs in the Finally block, so any Excel file that the analysis produced is
                ' attached and then deleted whether or not the analysis succeeded.
                Dim strFileExcel As String = cancelacionesPendientesBal.ResultadosCancelacionesPendientes.PathExcel

                Dim listPDFs As List(Of String) = New List(Of String)
                If _
                    Not String.IsNullOrWhiteSpace(strFileExcel) Then _
                    listPDFs.Add(strFileExcel)
                For Each pdfFile As String In listPDFs
                    ResultadoProcesoInfo.AttachedFiles += pdfFile & ";"
                Next

                notificationsBal.EndProcess(SP, ResultadoProcesoInfo)

                If Not String.IsNullOrWhiteSpace(strFileExcel) AndAlso File.Exists(strFileExcel) Then
                    Try
                        File.Delete(strFileExcel)
                    Catch
                    End Try
                End If
            End Try
            ' Data0 holds the count set above, returned here as text for the message in
            ' ExecuteOption.
            Return ResultadoProcesoInfo.Data0
#End Region
        Catch ex As Exception
            Throw New Exception($"SolicitudPendientes: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Expects ParameterList(0) as the type (0 for issued, anything else for received),
    ''' ParameterList(1) as one UUID or a comma-separated list, and ParameterList(2) as an optional
    ''' download directory. Whatever the download returns is then imported from that directory in
    ''' the Finally block.
    ''' </summary>
    Public Sub SyncDownloadUUID(ParameterList As Object)
        Dim sat = New CLS_SATCFDI()
        Try
            If ParameterList Is Nothing OrElse ParameterList.Count = 0 Then
                Throw New Exception("No se recibieron los parámetros necesarios: DOWNLOADUUID  [TIPO] 0=EMITIDOS O 1=RECIBIDOS [UUID] [DIRECTORIO]")
            End If
            Dim DirectoryDownload As String = If(ParameterList.Count > 2, ParameterList(2).ToString(), String.Empty)
            Dim ListFilesUUID As New List(Of String)

            'Agregado 4/10/2022 en planes 01
            Dim UUIDFileName As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "DownLoadUUID.txt")
            ' A comma in the second token means a list, and empty entries are skipped, so "A,,B"
            ' yields A and B. A single value is used as given. Only when no usable second token
            ' exists are the UUIDs read line by line from DownLoadUUID.txt beside the assembly.
            If ParameterList.Count >= 2 AndAlso ParameterList(1).ToString.Contains(",") Then
                For Each uuid As String In ParameterList(1).ToString.Split(",").ToList
                    If Not String.IsNullOrWhiteSpace(uuid) Then
                        ListFilesUUID.Add(uuid)
                    End If
                Next
            ElseIf ParameterList.Count >= 2 AndAlso Not String.IsNullOrWhiteSpace(ParameterList(1).ToString) Then
                ListFilesUUID.Add(ParameterList(1).ToString)
            ElseIf File.Exists(UUIDFileName) Then
                ListFilesUUID = File.ReadAllLines(UUIDFileName).ToList()
            End If

            If Not ListFilesUUID Is Nothing AndAlso ListFilesUUID.Count > 0 Then
                sat.InitialDate = Date.MinValue
                sat.EndDate = Date.MinValue
                sat.UUIDS = ListFilesUUID
                sat.CurrentProcess = If(Convert.ToInt32(ParameterList(0)) = 0, CLS_SATCFDI.Process.InvoicesIssued, CLS_SATCFDI.Process.InvoicesReceived)
                sat.DownloadPath = DirectoryDownload
            End If

            ' Start is called even when no UUIDs were found, in which case the CLS_SATCFDI object
            ' keeps the settings it had when created.
            sat.Start()
            If Not String.IsNullOrEmpty(sat.ErrorMessage) Then Throw New Exception(sat.ErrorMessage)
            ' The Finally block still runs after this Return, so the import happens on success as
            ' well as on failure.
            Return
        Catch ex As Exception
            ErrorMessage = $"SyncDownloadUUID: {ex.Message}"
        Finally
            Try
                ' Runs whenever at least one parameter was given, even after a failed download.
                ' The current process value is passed as the import type, where 0 selects the
                ' issued folder and any other value the received folder. An import error replaces
                ' any earlier ErrorMessage.
                If ParameterList IsNot Nothing AndAlso ParameterList.Count >= 1 Then ImportData(sat.CurrentProcess, sat.DownloadPath, True)
            Catch ex As Exception
                ErrorMessage = $"SyncDownloadUUID: {ex.Message}"
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Expects ParameterList(0) as the type, ParameterList(1) and ParameterList(2) as the start and
    ''' end dates, and ParameterList(3) as the download directory. With fewer than four parameters
    ''' the dates are not set, and Start runs with the object's initial settings.
    ''' </summary>
    Public Sub SyncDownloadDate(ParameterList As Object)
        Try
            If ParameterList Is Nothing OrElse ParameterList.Count = 0 Then
                Throw New Exception("No se recibieron los parámetros necesarios: DOWNLOADATE  [TIPO] 0=EMITIDOS O 1=RECIBIDOS [FECHA INICIO] [FECHA FINAL] [DIRECTORIO]")
            End If
            Dim DirectoryDownload As String = If(ParameterList.Count > 3, ParameterList(3).ToString(), String.Empty)
            Dim sat = New CLS_SATCFDI()
            If ParameterList.Count > 3 Then
                ' Convert.ToDateTime parses with the current culture. Because ExecuteOption splits
                ' on spaces, each date must be a single token with no time part.
                Dim dateInitial As DateTime = Convert.ToDateTime(ParameterList(1))
                Dim dateFinal As DateTime = Convert.ToDateTime(ParameterList(2))
                ' Moves the end date to 23:59:59 of the same day, so a date given without a time
                ' covers that whole day.
                dateFinal = dateFinal.AddHours(23)
                dateFinal = dateFinal.AddMinutes(59)
                dateFinal = dateFinal.AddSeconds(59)

                sat.InitialDate = dateInitial
                sat.EndDate = dateFinal
                sat.UUIDS = Nothing
                sat.CurrentProcess = If(Convert.ToInt32(ParameterList(0)) = 0, CLS_SATCFDI.Process.InvoicesIssued, CLS_SATCFDI.Process.InvoicesReceived)
                sat.DownloadPath = DirectoryDownload
            End If

            sat.Start()
            If Not String.IsNullOrEmpty(sat.ErrorMessage) Then Throw New Exception(sat.ErrorMessage)
        Catch ex As Exception
            ErrorMessage = $"SyncDownloadDate: {ex.Message}"
        End Try
    End Sub
    ''' <summary>
    ''' Imports the XML files found directly in the download folder. When no folder is given, it
    ''' uses CancelaNETemp beside the assembly, with a FacturasEmitidas subfolder for type 0 and
    ''' FacturasRecibidas for any other type.
    ''' </summary>
    Public Sub ImportData(Tipo As Integer, Optional DownloadPath As String = "", Optional DeleteFile As Boolean = True)
        Dim info As FileInfo() = Nothing
        Try
            If String.IsNullOrWhiteSpace(DownloadPath) Then
                DownloadPath = Path.Combine($"{Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)}\\CancelaNETemp", If(Tipo = 0, "FacturasEmitidas", "FacturasRecibidas"))
            End If

            If Directory.Exists(DownloadPath) Then
                Dim directorytmp As New DirectoryInfo(DownloadPath)
                ' The file list is taken before the import, so DeleteFile removes exactly these
                ' files and not files that appear in the folder later.
                info = directorytmp.GetFiles("*.xml", SearchOption.TopDirectoryOnly)
                If info IsNot Nothing AndAlso info.Count > 0 Then
                    Dim ImportCFDS As New CLS_ImportarCFDISATv2("")
                    Dim solicitud As New Satelites.AuditaNET.Core.EntityObjects.SATWSProcess.CLS_SolicitudInfo

                    ' Existing records are not overwritten, and the importer is told to keep its
                    ' files. Cleanup is done here instead, through DeleteFile.
                    solicitud.Overwrite = False
                    solicitud.KeepFiles = True

                    ImportCFDS.StartImport(solicitud, DownloadPath)
                End If
            End If
        Catch ex As Exception
            Throw New Exception($"ImportData:{ex.Message}")
        Finally
            ' Runs even when the import throws, so the listed XML files are deleted on failure as
            ' well whenever DeleteFile is True.
            If DeleteFile AndAlso Not info Is Nothing AndAlso info.Count > 0 Then
                For Each FileTmp As FileInfo In info
                    FileTmp.Delete()
                Next
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the cancellation consultation with the data source from the project's cancellation
    ''' settings file, imports what it returns from the download folder, and always sets
    ''' ExistNewData from the SAT object, even after an error.
    ''' </summary>
    Public Sub SyncConsultationCancellation(ParameterList As Object)
        Dim sat = New CLS_SATCFDI()
        Dim DownloadPath As String = String.Empty
        Try
            If Not ParameterList Is Nothing AndAlso ParameterList.Count > 2 Then
                DownloadPath = ParameterList(2).ToString
            End If
            Dim editor As CLS_CancelacionConfig_Info = New CLS_CancelacionConfig_Info
            ' The file name includes PROCNASA.GLOBAL.CONFIG.ProjectCode, which VerifySelectProject
            ' sets when a project is selected, so each project has its own settings file.
            editor = editor.LoadOrSaveFromFile($"CancelacionConfig_{PROCNASA.GLOBAL.CONFIG.ProjectCode}.xml")
            ' If the settings object or its GeneralConfig is Nothing, the null-conditional chain
            ' gives Nothing as the data source instead of throwing.
            Dim DataSource As String = editor?.GeneralConfig?.DataSource
            sat.DataSource = DataSource
            sat.InitialDate = Date.MinValue
            sat.EndDate = Date.MinValue
            sat.UUIDS = Nothing
            sat.CurrentProcess = CLS_SATCFDI.Process.ConsultationCancellation
            sat.DownloadPath = DownloadPath

            sat.Start()
            If Not String.IsNullOrEmpty(sat.ErrorMessage) Then Throw New Exception(sat.ErrorMessage)
        Catch ex As Exception
            ErrorMessage = $"SyncConsultationCancellation: {ex.Message}"
        Finally
            Try
                ImportData(sat.CurrentProcess, sat.DownloadPath, True)
            Catch ex As Exception
                ErrorMessage = $"SyncConsultationCancellation: {ex.Message}"
            End Try
        End Try
        ' Placed after the Try block, so the flag is updated whether the consultation succeeded or
        ' failed.
        ExistNewData = sat.NewData
    End Sub

    ''' <summary>
    ''' Adds the caption and description of a progress event as one timestamped line of
    ''' MessageProgress.
    ''' </summary>
    Private Shared Sub OnProgressChanged(sender As Object, e As CLS_WebBrowser.ProgressEventArgs)
        Try
            SetMessage(e.Caption, e.Description)
        Catch ex As Exception
            Throw New Exception($"OnProgressChanged: {ex.Message}")
        End Try
    End Sub

    Private Shared Sub OnFinishedView(sender As Object, e As EventArgs)
        Try
            MessageProgress += $"{ DateTime.Now}: Finalizado Correctamente{ Environment.NewLine}"
        Catch ex As Exception
            Throw New Exception($"OnFinished: {ex.Message}")
        End Try
    End Sub

    Private Shared Sub OnError(sender As Object, e As EventArgs)
        ' The sender must be a CLS_SATCancelados, or DirectCast throws an InvalidCastException.
        ' Otherwise the SAT object's own error message is rethrown as an exception.
        Throw New Exception(DirectCast(sender, CLS_SATCancelados).ErrorMessage)
    End Sub

    ''' <summary>
    ''' The Catch appends the failure itself to MessageProgress, so a logging error never escapes to
    ''' the event source.
    ''' </summary>
    Private Shared Sub SetMessage(Caption As String, Description As String)
        Try
            MessageProgress +=
                $"{ DateTime.Now}: {Caption} - {Description}{ Environment.NewLine}"
        Catch ex As Exception
            MessageProgress += $"SetMessage = {ex.Message}{Environment.NewLine}"
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' A first parameter of exactly "RA" turns on the pending-invoices mode. A True result from the
    ''' multicompany query means it ended with errors, and the exception sends that outcome to
    ''' ExecuteOption as a failed response.
    ''' </summary>
    Private Sub DownloadCancellationRequests()
        Dim bal As New CLS_CancellationRequests_BAL()
        bal.AssemblyFeedBack = AssemblyFeedBack
        bal.CurrentDirectory = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim FacPendientes As Boolean = False

        If Not ParameterList Is Nothing AndAlso ParameterList.Count > 0 AndAlso ParameterList(0).ToString = "RA" Then
            FacPendientes = True
        End If

        If bal.GetCancellationRequestsMulticompany(FacPendientes) Then
            Throw New Exception(
                "La consulta finalizó con errores. Revise los archivos log que se encuentran en la carpeta CancelaNetTemp para más información.")
        End If
    End Sub


    Private Sub DownloadCancellationVouchers()
        ' Uses the same feedback object and assembly directory as DownloadCancellationRequests,
        ' and likewise treats a True result as a run that ended with errors.
        Dim bal As New CLS_CancellationRequests_BAL() With {.AssemblyFeedBack = AssemblyFeedBack, .CurrentDirectory = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)}
        If bal.GetCancellationVouchersMulticompany() Then
            Throw New Exception(
                "La consulta finalizó con errores. Revise los archivos log que se encuentran en la carpeta CancelaNetTemp para más información.")
        End If
    End Sub

End Class
