' Loads one month of issued CFDIs with their payment and credit-note child rows into a
' master-detail grid, and lets the user open the XML of a checked invoice. The search click
' validates year, month and origin, copies the form's BAL and field-name objects into locals, and
' starts LoadCFDIs on a new thread through CallBack. LoadCFDIs reports progress as
' CLS_BackgroundResponseInfo steps, and EventCallBackGral turns them into grid binding, splash and
' message updates. The Load, closing, search and XML-view handlers act only while bEnableEvents is
' True, and WAITGRID/NOWAITGRID hold it False for the whole background load. LoadConfig, run from
' Load, creates CallBack and the BAL objects the other methods use.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.Complementos.Pagos
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.Classes
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace Forms
Partial Public Class CfdiCancellationForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Declarations"

#End Region
#Region "Methods"

#Region "Sub Methods"
#Region "Private"

        ''' <summary>
        ''' Runs on the thread started by SearchSimpleButton_Click and never touches controls
        ''' directly: every UI effect is sent as a step through CallBack. Several parameters are
        ''' passed in but only _anio, _mes, _mesNumero, _origen, _showCancelled, _FieldsMaestra and
        ''' _m_gMaestraBAL are read here.
        ''' </summary>
        Private Sub LoadCFDIs(ByVal _anio As Integer, ByVal _mes As String, ByVal _mesNumero As Integer, ByVal _origen As String, ByVal _showCancelled As Boolean, ByVal _FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal _FieldsPago As CLS_Pago.FieldNames, ByVal _FieldsDocto As CLS_DoctoRelacionado.FieldNames, ByVal _FieldsComprobante As CLS_gComprobanteInfo.FieldNames, ByVal _ReportInfo As CLS_ReportInfo, ByVal _ReportBAL As CLS_ReportBAL, ByVal _m_gMaestraBAL As CLS_gMaestraBAL, ByVal _PagosBAL As CLS_ComplementosPagosBAL, ByVal _ReportNameGenericPayments As String)
            ' The connection is opened inside Try, so an Open failure still reaches Finally. At that point
            ' no splash or WAITGRID has been sent yet.
            Dim conn As New SqlConnection(CONFIG.CONN_STRING_BOOK)
            Try
                conn.Open()
                ' Times everything from the open connection to the final grid binding; the result
                ' goes to the program message.
                Dim sw As New Stopwatch
                sw.Start()
                ' Binding Nothing first empties the grid, so a load that fails later leaves an
                ' empty grid rather than the previous month's rows.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADGRID", .TableValue = Nothing})
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "WAITGRID"})

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWSPLASH", .MssgGral = "Espere un momento porfavor...", .MssgDet = "Obteniendo datos del mes seleccionado"})
                ' All gMaestraSAT_BAL calls run in this fixed order on the same open connection.
                ' Only the tables returned by GetPagosCancelaciones, GetNotasCreditoCancelaciones
                ' and GetDtTotalesCalculado are kept and shown.
                gMaestraSAT_BAL.GetDTbyMesAñoCalculado2(_mes, _anio, _showCancelled, _origen, conn)

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWSPLASH", .MssgGral = "Espere un momento porfavor...", .MssgDet = "Obteniendo datos del mes (Guardata)"})
                gMaestraSAT_BAL.GetComprobantesGuardata(_mes, _anio, _showCancelled, _origen, _FieldsMaestra, conn)

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWSPLASH", .MssgGral = "Espere un momento porfavor...", .MssgDet = "Obteniendo los complementos de pagos"})
                gMaestraSAT_BAL.GetPagosAuditaNet(conn)

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWSPLASH", .MssgGral = "Espere un momento porfavor...", .MssgDet = "Obteniendo complementos pagos (Guardata)"})
                gMaestraSAT_BAL.GetPagosGuardata(conn)
                ' The payments child table; its UUIDDoctoRel column links each payment to a master
                ' uuid.
                Dim dtPagos As DataTable = gMaestraSAT_BAL.GetPagosCancelaciones(conn)

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWSPLASH", .MssgGral = "Espere un momento porfavor...", .MssgDet = "Obteniendo notas de crédito (AuditaNet)"})
                gMaestraSAT_BAL.GetNotasCreditoAuditaNet(_anio, _mesNumero, conn)

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWSPLASH", .MssgGral = "Espere un momento porfavor...", .MssgDet = "Obteniendo notas de crédito (Guardata)"})
                gMaestraSAT_BAL.GetNotasCreditoGuardata(_anio, _mesNumero, conn)
                ' Credit notes are queried by year and month number, not by month name, and link
                ' to the master through UUIDDoctoRelNC.
                Dim dtNotasCredito As DataTable = gMaestraSAT_BAL.GetNotasCreditoCancelaciones(conn)

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWSPLASH", .MssgGral = "Espere un momento porfavor...", .MssgDet = "Obteniendo saldos"})
                ' The master table comes from the BAL passed in by the caller, which is the form's
                ' m_gMaestraBAL, not gMaestraSAT_BAL.
                Dim dtMaestra As DataTable = _m_gMaestraBAL.GetDtTotalesCalculado(conn)

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWSPLASH", .MssgGral = "Espere un momento porfavor...", .MssgDet = "Estableciendo origen de datos"})
                Dim ds As New DataSet
                ' The table names must be set before adding them to the DataSet, since a DataSet
                ' rejects two tables with the same name.
                dtMaestra.TableName = "gMaestra"
                dtPagos.TableName = "Pag"
                dtNotasCredito.TableName = "DocRel"
                ds.Tables.Add(dtMaestra)
                ds.Tables.Add(dtPagos)
                ds.Tables.Add(dtNotasCredito)

                ' With createConstraints False, ADO.NET adds no unique constraint on the master
                ' uuid and no foreign key. Duplicate master uuids or payments with no matching
                ' invoice therefore load without throwing.
                Dim relPagos As New DataRelation("Pagos", dtMaestra.Columns("uuid"), dtPagos.Columns("UUIDDoctoRel"), False)
                Dim relNotasCredito As New DataRelation("Notas de Crédito", dtMaestra.Columns("uuid"), dtNotasCredito.Columns("UUIDDoctoRelNC"), False)
                ds.Relations.Add(relPagos)
                ds.Relations.Add(relNotasCredito)

                ' Only the master table is bound; the grid reaches the payment and credit-note
                ' rows through the two relations of its DataSet.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADGRID", .TableValue = ds.Tables("gMaestra")})
                sw.Stop()
                ' Duration() keeps the elapsed time positive, so a 3.5 second load shows as
                ' "Tiempo: 00:00:03.5000000".
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRAMMESSAGE", .MssgGral = String.Format("Tiempo: {0}", sw.Elapsed.Duration().ToString())})
            Catch ex As Exception
                ' Any failure, including the Open, ends as a message box and program message
                ' instead of escaping the thread.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWMSSG", .MssgGral = ex.Message})
            Finally
                ' Always sends HIDESPLASH and NOWAITGRID. NOWAITGRID turns bEnableEvents back on,
                ' which SearchSimpleButton_Click turned off before starting the thread.
                conn.Close()
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDESPLASH"})
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "NOWAITGRID", .MssgGral = String.Empty})
            End Try
        End Sub

        ''' <summary>
        ''' Handler for CallBack.GralCallBack, wired in LoadConfig. It dispatches on the StepCustom
        ''' text; a null Response and unknown step names do nothing.
        ''' </summary>
        Private Sub EventCallBackGral(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)
            If e.Response IsNot Nothing Then
                Select Case e.Response.StepCustom
                    Case "LOADGRID"
                        Me.ImportGrid2Control1.DataSource = e.Response.TableValue
                        ' Set after each binding so that expand buttons take every relation into
                        ' account, both payments and credit notes.
                        Me.ImportGrid1View.OptionsDetail.SmartDetailExpandButtonMode = DevExpress.XtraGrid.Views.Grid.DetailExpandButtonMode.CheckAllDetails
                    Case "WAITGRID"
                        ' bEnableEvents is the guard the form's handlers check before acting.
                        ' Clearing it here blocks new searches and XML views while the grid is
                        ' being loaded.
                        bEnableEvents = False
                    Case "NOWAITGRID"
                        bEnableEvents = True
                    Case "CLEARSELECTION"
                        TempGridCheckMarkSelection.ClearSelection()
                    Case "PROGRAMMESSAGE"
                        Me.SetProgramMessage(e.Response.MssgGral)
                    Case "SHOWMSSG"
                        Me.SetProgramMessage(e.Response.MssgGral)
                        ' SHOWMSSG updates the status bar and also shows a modal box;
                        ' PROGRAMMESSAGE only updates the status bar.
                        MessageBox.Show(e.Response.MssgGral, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Case "SHOWSPLASH"
                        LoadingSplash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    Case "HIDESPLASH"
                        LoadingSplash.Hide()
                End Select
            End If
        End Sub

#End Region

#End Region
#Region "Functions"
#Region "Private"


        ''' <summary>
        ''' Disables the XML, PDF and print-format buttons when the general config's import source
        ''' is anything other than WEBSERVICE_SAT. When no config is returned, or the source is
        ''' WEBSERVICE_SAT, the buttons keep their current state. Nothing here turns them back on.
        ''' </summary>
        Private Sub ActDesButton()
            Dim m_generalConfigInfo As CLS_GeneralConfigInfo
            Dim gralConfigBal As New CLS_GeneralConfigBAL
            Dim m_bool As Boolean
            m_generalConfigInfo = gralConfigBal.GetGeneralConfig()

            If Not m_generalConfigInfo Is Nothing AndAlso Not m_generalConfigInfo.ImportSource = CLS_GeneralConfigInfo.IMPORT_SOURCES.WEBSERVICE_SAT Then
                m_bool = False
                Me.VerXMLBarButtonItem.Enabled = m_bool
                Me.DownloadPDFBarButtonItem.Enabled = m_bool
                Me.DownloadXMLBarButtonItem.Enabled = m_bool
                Me.VerPrintFormatBarButtonItem.Enabled = m_bool
            End If

        End Sub

        ''' <summary>
        ''' Builds a CLS_gMaestraInfo from a grid row passed as a DataRowView. The ID comes from the
        ''' row's first column; each property is then read from the row in the same table whose ID
        ''' matches. For an ID of 42, the filter is "ID=42".
        ''' </summary>
        Private Function GetMaestraFromGrid(ByVal RowObject As Object) As CLS_gMaestraInfo
            Try
                'Local variables
                Dim m_gMaestraInfo As CLS_gMaestraInfo = New CLS_gMaestraInfo
                Dim drv As System.Data.DataRowView
                Dim m_where As String

                'Inizilize Objects
                drv = CType(RowObject, DataRowView)
                ' Assumes the first column of the table holds the numeric ID. A non-numeric or
                ' empty value throws a FormatException, which is rewrapped below.
                m_gMaestraInfo.ID = Convert.ToInt32(drv.Row.ItemArray(0).ToString)

                'Obtain Where statement
                m_where = String.Format("ID={0}", m_gMaestraInfo.ID)
                'Obtain Properties from DataRow
                m_gMaestraInfo.uuid = drv.Row.Table.Select(m_where)(0)("UUID").ToString

                ' Each property runs the same Select again. Select(...)(0) throws if no row
                ' matches the ID.
                m_gMaestraInfo.Serie = drv.Row.Table.Select(m_where)(0)("Serie").ToString
                m_gMaestraInfo.Folio = drv.Row.Table.Select(m_where)(0)("Folio").ToString
                m_gMaestraInfo.RFCEmisor = drv.Row.Table.Select(m_where)(0)("RFCEmisor").ToString
                m_gMaestraInfo.RazonSocialEmisor = drv.Row.Table.Select(m_where)(0)("RazonSocialEmisor").ToString
                m_gMaestraInfo.RFCReceptor = drv.Row.Table.Select(m_where)(0)("RFCReceptor").ToString
                m_gMaestraInfo.RazonSocialReceptor = drv.Row.Table.Select(m_where)(0)("RazonSocialReceptor").ToString
                m_gMaestraInfo.Origen = drv.Row.Table.Select(m_where)(0)("Origen").ToString
                m_gMaestraInfo.TipoComprobante = drv.Row.Table.Select(m_where)(0)("TipoComprobante").ToString

                ' CDate and CDbl throw on DBNull, so a null date, exchange rate or amount in the
                ' row makes the whole lookup fail.
                m_gMaestraInfo.FechaFacturacion = CDate(drv.Row.Table.Select(m_where)(0)("FechaFacturacion"))
                m_gMaestraInfo.FechaTimbrado = CDate(drv.Row.Table.Select(m_where)(0)("FechaTimbrado"))
                m_gMaestraInfo.FormaDePago = drv.Row.Table.Select(m_where)(0)("FormaDePago").ToString
                m_gMaestraInfo.MetodoDePago = drv.Row.Table.Select(m_where)(0)("MetodoDePago").ToString
                m_gMaestraInfo.Moneda = drv.Row.Table.Select(m_where)(0)("Moneda").ToString
                m_gMaestraInfo.TipoDeCambio = CDbl(drv.Row.Table.Select(m_where)(0)("TipoCambio"))

                m_gMaestraInfo.Subtotal = CDbl(drv.Row.Table.Select(m_where)(0)("Subtotal"))
                m_gMaestraInfo.Iva = CDbl(drv.Row.Table.Select(m_where)(0)("Iva"))
                m_gMaestraInfo.Total = CDbl(drv.Row.Table.Select(m_where)(0)("Total"))
                m_gMaestraInfo.Año = Convert.ToInt32(drv.Row.Table.Select(m_where)(0)("Anio").ToString)
                m_gMaestraInfo.Mes = drv.Row.Table.Select(m_where)(0)("Mes").ToString

                Dim dt As Date
                ' FechaPago is the one optional date: an empty or unparsable value leaves dt at
                ' Date.MinValue instead of throwing.
                DateTime.TryParse(Convert.ToString(drv.Row.Table.Select(m_where)(0)("FechaPago")), dt)
                m_gMaestraInfo.FechaPago = dt
                m_gMaestraInfo.ClaveNomina = drv.Row.Table.Select(m_where)(0)("ClaveNomina").ToString
                m_gMaestraInfo.TipoNomina = drv.Row.Table.Select(m_where)(0)("TipoNomina").ToString
                m_gMaestraInfo.PeriodicidadPago = drv.Row.Table.Select(m_where)(0)("PeriodicidadPago").ToString
                m_gMaestraInfo.VersionCFDI = drv.Row.Table.Select(m_where)(0)("Version").ToString
                ' AgrupacionId and IdPDF go through Convert.ToInt32 on text, so a null value
                ' (empty text) throws.
                m_gMaestraInfo.AgrupacionId = Convert.ToInt32(drv.Row.Table.Select(m_where)(0)("AgrupacionId").ToString)
                ' Cancelado and IsValid are True only when the column's text is exactly "1"; "0",
                ' "True" or an empty value all give False.
                m_gMaestraInfo.Cancelado = If(drv.Row.Table.Select(m_where)(0)("Cancelado").ToString = "1", True, False)

                m_gMaestraInfo.Descuento = CDbl(drv.Row.Table.Select(m_where)(0)("Descuento"))
                m_gMaestraInfo.IdPDF = Convert.ToInt32(drv.Row.Table.Select(m_where)(0)("IdPDF").ToString)
                m_gMaestraInfo.ISHImporte = CDbl(drv.Row.Table.Select(m_where)(0)("ISHImporte"))
                m_gMaestraInfo.ISHPorcentaje = CDbl(drv.Row.Table.Select(m_where)(0)("ISHPorcentaje"))
                m_gMaestraInfo.IsValid = If(drv.Row.Table.Select(m_where)(0)("IsValid").ToString = "1", True, False)

                Return m_gMaestraInfo
            Catch ex As Exception
                ' The caller gets a new Exception carrying only the original message.
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Creates the field-name sets, BAL objects, report settings, callback and splash used by
        ''' the rest of the form. Load calls it last, after the selector, date, buttons and
        ''' permissions are set up.
        ''' </summary>
        Private Sub LoadConfig()
            Try
                FieldsComprobante = New CLS_gComprobanteSATFieldNames
                FieldsMaestra = New CLS_gMaestraSATFieldNames
                FieldsPago = New CLS_PagoSATFieldsName
                FieldsDocto = New CLS_DoctoRelacionadoSATFieldsName

                ' m_gMaestraBAL and gMaestraSAT_BAL are two separate CLS_gMaestraSAT_BAL
                ' instances. LoadCFDIs uses gMaestraSAT_BAL for the month queries and the instance
                ' passed as m_gMaestraBAL for the totals. m_gmaestraGuardataBAL is the fallback
                ' XML source in VerXMLBarButtonItem_ItemClick.
                m_gMaestraBAL = New CLS_gMaestraSAT_BAL
                m_gmaestraGuardataBAL = New CLS_gMaestraBAL()

                gMaestraSAT_BAL = New CLS_gMaestraSAT_BAL
                PagosBAL = New CLS_ComplementosPagosSATBAL

                Dim cfg As New CLS_GeneralConfig_BAL
                Dim cfgInfo As CLS_GeneralConfig_Info = cfg.GetGeneralConfigInfo
                Me.OutputNameFormat = cfgInfo.FormatOutputName

                Me.ReportNameComprobante = "GetComprobantesSAT"
                Me.ReportNameRecibo = "GetRecibosSAT"
                ReportNameGenericPayments = "AuditaNET_GetGenericPayments"
                ' ReportInfo is fetched once here and passed to LoadCFDIs on every search.
                Me.ReportInfo = Me.ReportBal.GetReport(ReportNameGenericPayments)

                ' The handler must be attached before any background step is fired, or those steps
                ' would reach no UI code.
                CallBack = New CLS_BackgroundCallBack
                AddHandler CallBack.GralCallBack, AddressOf EventCallBackGral
                LoadingSplash = New CTRL_LoadingSplash(Me)
                splashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager

                'CancelaNET
                CancelacionBAL = New CLS_Cancelaciones
            Catch ex As Exception
                ' Any setup failure is rethrown with a "LoadConfig:" prefix, so Load's message box
                ' shows where it came from.
                Throw New Exception($"LoadConfig: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Returns (True, "") when the CFDI may be cancelled, otherwise (False, reason). Every
        ''' failure inside, including the status query and null status texts, is caught and returned
        ''' as the reason instead of thrown.
        ''' </summary>
        Private Function ValidateCFDI(ByVal gMaestraInfo As CLS_gMaestraInfo, Optional ByVal cfdiStatusInfo As CLS_CfdiStatusInfo = Nothing) As Tuple(Of Boolean, String)
            Try
                ' The SAT status is queried only when the caller did not already supply one.
                If cfdiStatusInfo Is Nothing Then
                    cfdiStatusInfo = CancelacionBAL.ConsultaEstatusCFDI(gMaestraInfo, CStr(7))
                End If

                CLS_Cancelaciones.Logs(gMaestraInfo.uuid, String.Format(String.Format("Estatus CFDI Estado:{0}, EstatusCancelacion: {1}, EsCancelable:{2}", cfdiStatusInfo.Estado, cfdiStatusInfo.EstatusCancelacion, cfdiStatusInfo.EsCancelable)))

                ' Checks run in this order and stop at the first hit. The "No Encontrado"
                ' comparison is case-sensitive; the Estado and EstatusCancelacion checks compare
                ' upper-cased text.
                If String.Equals(cfdiStatusInfo.Estado, "No Encontrado") Then
                    Throw New Exception(String.Format("El Comprobante Serie: {0} Folio: {1} no se puede Cancelar, porque no se encuenta en el SAT.", gMaestraInfo.Serie, gMaestraInfo.Folio))
                End If
                If cfdiStatusInfo.Estado.ToUpper() = "CANCELADO" Then
                    Throw New Exception(String.Format("El Comprobante Serie: {0} Folio: {1} ya se encuentra cancelado.", gMaestraInfo.Serie, gMaestraInfo.Folio))
                End If
                If cfdiStatusInfo.EstatusCancelacion.ToUpper() = "EN PROCESO" Then
                    Throw New Exception(String.Format("El Comprobante Serie: {0} Folio: {1} ya se encuentra en proceso de cancelación.", gMaestraInfo.Serie, gMaestraInfo.Folio))
                End If
                ' Also rejects when the grid's EstatusCancelacion is exactly "En proceso". This
                ' reads the first checked grid row, not gMaestraInfo, and throws if no row is
                ' checked; that exception is caught like the others.
                If String.Equals(TryCast(TempGridCheckMarkSelection.GetSelectedRow(0), DataRowView)("EstatusCancelacion").ToString(), "En proceso") Then
                    Throw New Exception(String.Format("El Comprobante Serie: {0} Folio: {1} ya se encuentra en proceso de cancelación.", gMaestraInfo.Serie, gMaestraInfo.Folio))
                End If

                Return New Tuple(Of Boolean, String)(True, String.Empty)
            Catch ex As Exception
                ' Only the message is kept. The Boolean is False for any rejection or error.
                Return New Tuple(Of Boolean, String)(False, ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Shows Total, Subtotal and Iva as en-US currency with two decimals, whatever the
        ''' machine's culture. Other columns keep their default text.
        ''' </summary>
        Private Sub ImportGrid1View_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs)
            Dim enUsCulture = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
            Dim numberFormat As NumberFormatInfo = CType(enUsCulture.NumberFormat.Clone(), NumberFormatInfo)
            ' The culture's NumberFormat is read-only, so it is cloned before changing it. Pattern
            ' 14 shows negatives in parentheses with a space, e.g. -1234.5 as ($ 1,234.50), while
            ' 1234.5 shows as $1,234.50.
            numberFormat.CurrencyNegativePattern = 14

            ' Computed for every cell but used only for the three money columns. A null value
            ' formats to an empty string.
            Dim moneyVal As String = String.Format(numberFormat, "{0:c2}", e.Value)

            Select Case e.Column.FieldName.ToString
                Case "Total", "Subtotal", "Iva"
                    e.DisplayText = moneyVal
            End Select
        End Sub


        ''' <summary>
        ''' Saves the main grid view's layout under the form's name and key "1". Errors are only
        ''' shown, so the form still closes. Nothing is saved if another action holds bEnableEvents
        ''' False.
        ''' </summary>
        Private Sub CfdiCancellationForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
            If bEnableEvents = True Then
                bEnableEvents = False
                Try
                    Me.Cursor = Cursors.WaitCursor
                    Me.SetProgramMessage("Guardando el layout del grid principal...")
                    Dim clsGridControl As New CLS_xtraGridControl
                    'Save ExportGrid Layout
                    clsGridControl.SaveDevexpressLayout(Me.Name, (1).ToString(), Me.ImportGrid1View)
                Catch ex As Exception
                    ' The stack trace is shown along with the message.
                    MessageBox.Show(ex.Message & Environment.NewLine() & ex.StackTrace, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Finally
                    bEnableEvents = True
                    Me.Cursor = Cursors.Default
                    Me.SetProgramMessage("")
                End Try
            End If
        End Sub


        ''' <summary>
        ''' Runs the form's setup once under the bEnableEvents guard. A failure at any step skips
        ''' the remaining steps but still re-enables events.
        ''' </summary>
        Private Sub CfdiCancellationForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

            If bEnableEvents = True Then
                bEnableEvents = False
                Try
                    Me.SetProgramMessage("Cargando información")
                    ' The checkbox row selector must exist before any search or XML view, since
                    ' both read the checked rows through it.
                    TempGridCheckMarkSelection = New GridCheckBoxRowSelector(Me.ImportGrid1View)
                    Me.FormNameBarStaticItem.Caption = Me.Name
                    loadActualDate()
                    ActDesButton()
                    LoadUserPermissions()
                    Me.Text = "Facturas Emitidas con sus Documentos Relacionados - Clientes [SAT]"
                    ' LoadConfig runs last, so a failure in an earlier step leaves CallBack and
                    ' the BAL objects unset.
                    LoadConfig()
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Finally
                    bEnableEvents = True
                    Me.SetProgramMessage("")
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Validates the inputs, clears the grid and starts the background load. Events stay
        ''' disabled until LoadCFDIs sends NOWAITGRID.
        ''' </summary>
        Private Sub SearchSimpleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            If bEnableEvents = True Then
                Try
                    ' An empty origin label means the user lacks the AuditaNET "Clientes"
                    ' permission.
                    If String.IsNullOrEmpty(Me.OrigenlabelControl.Text) Then Throw New Exception("Para poder visualizar los datos, debe tener el permiso en AuditaNET: " & Environment.NewLine & "-Clientes")
                    ' The year must be 2011 or later.
                    If Convert.ToInt32(Me.AnioSpinEdit.EditValue) < 2011 Then Throw New Exception("Debe establecer un año superior al 2010")
                    ' With no month selected, SelectedItem is Nothing and the month-required
                    ' message ends in the message box below.
                    If Me.MonthComboBoxEdit.SelectedItem Is Nothing OrElse String.IsNullOrEmpty(Me.MonthComboBoxEdit.SelectedItem.ToString()) Then Throw New Exception("Debe establecer un mes")

                    ' Clears the grid on the UI thread right away, before the background thread
                    ' sends its own LOADGRID with Nothing.
                    Me.ImportGrid2Control1.DataSource = Nothing
                    Me.ImportGrid2Control1.RefreshDataSource()
                    Me.ImportGrid1View.BestFitColumns()

                    Dim mv_anio As Integer = Convert.ToInt32(Me.AnioSpinEdit.EditValue)
                    Dim mv_mesNombre As String = Me.MonthComboBoxEdit.SelectedItem.ToString()
                    ' The month number is the list position plus one, so the combo must list
                    ' January to December in order; the third item (index 2) gives 3.
                    Dim mv_mesNumero As Integer = Me.MonthComboBoxEdit.SelectedIndex + 1
                    Dim mv_origen As String = Me.OrigenlabelControl.Text
                    Dim mv_showCancelled As Boolean = True
                    ' Form fields are copied into locals so the thread's lambda captures the
                    ' values as of this click, not whatever the fields hold when it runs.
                    ' Cancelled CFDIs are always included.
                    Dim mv_fieldsMaestra = FieldsMaestra
                    Dim mv_fieldsPago = FieldsPago
                    Dim mv_fieldsDocto = FieldsDocto
                    Dim mv_fieldsComprobante = FieldsComprobante
                    Dim mv_reportInfo = ReportInfo
                    Dim mv_reportBal = ReportBal
                    Dim mv_gMaestraBAL = m_gMaestraBAL
                    Dim mv_pagosBAL = PagosBAL
                    Dim mv_reportNameGenericPayments = ReportNameGenericPayments

                    ' Cleared before the thread starts, so a second click cannot start a
                    ' concurrent load.
                    bEnableEvents = False
                    ' CallBack.RunMethod receives an unstarted Thread wrapping LoadCFDIs.
                    CallBack.RunMethod(New Thread(Sub() LoadCFDIs(mv_anio, mv_mesNombre, mv_mesNumero, mv_origen, mv_showCancelled, mv_fieldsMaestra, mv_fieldsPago, mv_fieldsDocto, mv_fieldsComprobante, mv_reportInfo, mv_reportBal, mv_gMaestraBAL, mv_pagosBAL, mv_reportNameGenericPayments)))

                Catch ex As Exception
                    ' Reached only if validation or thread start-up fails, so events are
                    ' re-enabled here instead of by NOWAITGRID.
                    bEnableEvents = True
                    MessageBox.Show($"SearchSimpleButton_Click {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Shows the XML of the first checked row in a modal viewer. The checkbox selection is
        ''' cleared afterwards whether or not this succeeds.
        ''' </summary>
        Private Sub VerXMLBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
            If bEnableEvents Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                Try
                    If TempGridCheckMarkSelection IsNot Nothing AndAlso TempGridCheckMarkSelection.SelectedCount > 0 Then
                        ' Only the first checked row is used, however many are checked.
                        Dim currentMaestra As CLS_gMaestraInfo = GetMaestraFromGrid(TempGridCheckMarkSelection.GetSelectedRow(0))

                        ' Tries the SAT source first and falls back to the Guardata BAL only when
                        ' the first result is null, empty or whitespace.
                        currentMaestra.XML = m_gMaestraBAL.GetGenericXML(currentMaestra.uuid)
                        If String.IsNullOrWhiteSpace(currentMaestra.XML) Then
                            currentMaestra.XML = m_gmaestraGuardataBAL.GetGenericXML(currentMaestra.uuid)
                        End If
                        ' Rejects an XML that is missing or only whitespace after both sources.
                        If String.IsNullOrEmpty(currentMaestra.XML) OrElse String.Compare(currentMaestra.XML.Trim(), String.Empty, True) = 0 Then
                            Throw New Exception("El registro seleccionado no contiene el XML. Algunas ocaciones el SAT no regresa el XML verique el UUID seleccionado en el portal de contribuyente del SAT.")
                        End If

                        ' The viewer is opened modally, so the finally block runs only after it
                        ' closes.
                        Dim frmView As Form = New xFEC750010(New CLS_ComprobanteInfo With {.CFDXML = currentMaestra.XML})
                        frmView.StartPosition = FormStartPosition.CenterParent
                        frmView.ShowDialog()
                    Else
                        MessageBox.Show("Favor de seleccionar un xml para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Finally
                    bEnableEvents = True
                    Me.Cursor = Cursors.Default
                    ' Clearing the selection here means every XML view needs a fresh check.
                    TempGridCheckMarkSelection.ClearSelection()
                End Try
            End If
        End Sub
#End Region

#End Region
#End Region
End Class
End Namespace
