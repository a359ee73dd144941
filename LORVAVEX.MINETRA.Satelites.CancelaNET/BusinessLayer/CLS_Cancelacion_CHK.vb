' Prepares and checks the database for a cancellation module when the host runs its table
' verification. ExecuteAssemblyBookStructure opens a set of connections and places them on
' SqlHelper. It then runs the base check followed by a long, fixed sequence of schema, catalog,
' report, dashboard, menu, ribbon and configuration steps, and commits only if every step returns
' without throwing. GetDefaultBookStruct returns the module's list of book structures. Menu and
' ribbon entries go through get-or-create helpers: menu entries are looked up by caption, and
' ribbon entries by program code, description and item type. Ribbon repairs change both the
' in-memory configuration table and the database, and the later lookups depend on those changes
' having been made first.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace BusinessLayer
    ''' <summary>
    ''' Plugs the module into the host through the CLS_AssemblyStructure overrides. Apart from its
    ''' constants, the only state it carries is the DLL name fixed when the instance is built.
    ''' </summary>
    Public Class CLS_Cancelacion_CHK
        Inherits CLS_AssemblyStructure

#Region "Constants & Attributes"
        ''' <summary>
        ''' Serves as the displayed module name and as the ProgramCode written on menu items, ribbon
        ''' elements and book structures. The SQL and filter text in FixRibbonPageName repeat this
        ''' same literal, so changing this value makes those statements stop matching.
        ''' </summary>
        Private Const m_AssemblyName As String = "CancelaNet"
        Private Const AssemblyDescription As String = "Módulo Integral de Cancelacón de Facturas Electrónicas."
        ''' <summary>
        ''' This is the target of the table-verification option. In VerifyMenu it is the only option
        ''' registered with type EXE; every other option opens the WinForms DLL.
        ''' </summary>
        Private Const DefaultApplicationExe As String = "CancelaNET.exe"
        ''' <summary>
        ''' Taken from Assembly.GetCallingAssembly when the instance is created, so the value
        ''' depends on which assembly constructs this object. Every DLL menu option and every
        ''' MenuFix update writes this file name.
        ''' </summary>
        Private DefaultWinFormsDLL As String = $"{System.Reflection.Assembly.GetCallingAssembly().GetName().Name}.dll"
        Public ApplicationPath As String = String.Empty
#End Region

        ''' <summary>
        ''' Returns 0 and does nothing more when no connection could be opened. Otherwise it returns
        ''' the base class's result, but only after every module step below has finished inside the
        ''' shared connections.
        ''' </summary>
        Public Overrides Function ExecuteAssemblyBookStructure() As Integer
            ' Declared outside the Try so the Catch can still reach it for the rollback.
            Dim m_CHKConnexions As PROCNASA.Clases.CLS_CHKConnections
            Try
                m_CHKConnexions = New PROCNASA.Clases.CLS_CHKConnections()
                m_CHKConnexions.StartConnectionsAndTransactions()
                'If there is not any connection is due to no connection string were created.
                If m_CHKConnexions.GetType().GetProperties().All(Function(p) p.GetValue(m_CHKConnexions) Is Nothing) Then Return 0
                ' Assigned before any BAL call, so the steps below find the connections on
                ' SqlHelper. The run ends with either CloseWithCommit at the bottom or
                ' CloseWithRollBack in the Catch.
                SqlHelper.CHKConnections = m_CHKConnexions

                ' The base verification runs before the module steps. Its result is held in aux
                ' and returned only if all later steps succeed.
                Dim aux As Integer = MyBase.ExecuteAssemblyBookStructure
                VerificationScripts()
                Dim objCertificadoBAL As New CLS_CertificadoBAL
                ' An existing certificate book only has its fields checked, while a missing one is
                ' created. Both paths then go on to the certificate table alteration.
                If objCertificadoBAL.CheckIfBookExists Then
                    objCertificadoBAL.CheckFields()
                Else
                    objCertificadoBAL.CreateBook()
                End If
                objCertificadoBAL.AlterTableCertificateTable()
                Dim objGeneralBAL As New Facturak.BusinessLayer.CLS_GeneralConfigBAL
                objGeneralBAL.VerifyGuardataSetup()
                ' Shared call that writes the PAC configuration defaults. It takes no instance and
                ' runs on every verification.
                Facturak.BusinessLayer.CLS_ConfiguracionPacBAL.DefaultValue()
                Dim objTipoComprobanteBAL As New CLS_TipoComprobanteBAL
                objTipoComprobanteBAL.AlterTableFieldReport()
                objTipoComprobanteBAL.VerifyDefaultCFDTypes()
                Dim objFoliosControlBAL As New Facturak.BusinessLayer.CLS_FoliosControlBAL
                objFoliosControlBAL.SetFoliosControl()

                'Foliar cancelaciones recibidas
                Facturak.BusinessLayer.CLS_CancelacionCFDI.VerifySeriesCancelacionRecibidas()
                ' Ensures the mail template used for cancellations, right after the series for
                ' received cancellations has been checked.
                Facturak.BusinessLayer.CLS_CancelacionCFDI.VerifyMailTemplate()

                'Cancelaciones pendientes
                If CONFIG.LicenseSerial = "CLNT-DEMO-ABC0-0000" Then

                    ' Both branches create the pending-cancellations stored procedure before
                    ' fetching or creating the pending-cancellations report, so the procedure is
                    ' in place when the report is looked up.
                    Dim CancelacionesBAL As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()
                    CancelacionesBAL.CreateStoredProcedureCancelacionesPendientes()
                    CLS_FacturasCancelacion_BAL.GetOrCreateReportCancelacionesPendientes()

                Else
                    Dim CancelacionesBAL As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()
                    CancelacionesBAL.CreateStoredProcedureCancelacionesPendientes()
                    Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL.GetOrCreateReportCancelacionesPendientes()

                End If
                ' The rows from GetData of the CFDI cancellation-reason BAL are saved into the
                ' catalog under the key "MotivoCancelacion". This happens before the module's own
                ' default reasons are inserted below.
                Dim m_CatalogoSAT As New CLS_CatalogoSAT_BAL()
                Dim objCFDIMotivoCancelacion As New Facturak.Business.CLS_CFDIMotivoCancelacionBAL
                m_CatalogoSAT.SaveCatalog("MotivoCancelacion", objCFDIMotivoCancelacion.GetData)

                'Motivos de cancelacion
                Dim motivoCancelacionBAL As New CLS_MotivoCancelacionBAL
                ' Inserts the default cancellation reasons, then AyudaMotivoCancelacion runs on a
                ' fresh cancellation BAL instance.
                motivoCancelacionBAL.InsertarRegistrosDefault()

                Dim CancelacionesBAL2 As New CLS_FacturasCancelacion_BAL
                CancelacionesBAL2.AyudaMotivoCancelacion()

                ' Table alterations for the master and log tables, followed by get-or-create of
                ' the default print formats for both comprobante BALs.
                Dim _AlterTable As New AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL()
                _AlterTable.AltergMaestra()
                Dim objAlter As New AuditaNET.Core.BusinessLayer.CLS_Bitacora_BAL()
                objAlter.AltergBitacora()
                Dim objComprobanteSAT As New AuditaNET.Core.BusinessLayer.CLS_gComproanteSAT_BAL
                objComprobanteSAT.GetOrCreateDefaultFormatPrint()
                Dim objComprobante As New Guardata.Core.BusinessLayer.CLS_gComprobanteBAL
                objComprobante.GetOrCreateDefaultFormatPrint()
                Facturak.BusinessLayer.CLS_QRCodeBAL.AlterTableFieldQRCode()
                ' Imports the default CSV data source through the fields-import BAL. A failure
                ' there aborts the whole run, because fillDefaultDataSource rethrows.
                fillDefaultDataSource()

                ' The report procedures are verified before any dashboard, report or menu entry is
                ' built.
                VerifyDefaultProcedures()
                ' The dashboards come before VerifyMenu, whose dashboard options take their ids.
                VerifyDefaultDashboard()
                ' VerifyMenu must run before VerifyRibbon. RibbonAddItems finds each ribbon item
                ' by its menu option caption and throws when that option does not exist yet.
                VerifyMenu()
                VerifyRibbon()
                VerifyDefaultReport()
                ' Rewrites the local parameters file from the embedded resource. Errors here are
                ' swallowed, so this step can never abort the run.
                DownloadLocalXmlParameters()

                verifyDefaultNotifications()
                verifyDefaultNotificationsMinetraCorp()

                ' Overwrites the CFD version in the general configuration on every run, whatever
                ' value was stored before.
                SetDefaultVersionCFD()
                FixCancellationRequests()
                ' Reached only when every previous step returned normally, so the commit covers
                ' the whole sequence.
                m_CHKConnexions.CloseWithCommit()
                Return aux
            Catch ex As Exception
                ' The rollback happens only when both SqlHelper's connections and the local
                ' variable are set. The rethrown exception carries only the original message, not
                ' its type or stack trace.
                If SqlHelper.CHKConnections IsNot Nothing AndAlso m_CHKConnexions IsNot Nothing Then
                    m_CHKConnexions.CloseWithRollBack()
                End If
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Recreates a parameter file from an embedded resource each time it runs.
        ''' </summary>
        Private Sub DownloadLocalXmlParameters()
            Try
                ' Built from Environment.CurrentDirectory, so the file is written in the process's
                ' working directory, which need not be the executable's folder.
                Dim m_PathParametersXml As String = $"{Environment.CurrentDirectory}\ParametrosCancelaNET.xml"
                ' Any existing copy is deleted and written again from the resource, so local edits
                ' to the file do not survive a verification run.
                If IO.File.Exists(m_PathParametersXml) Then IO.File.Delete(m_PathParametersXml)
                Dim m_swFile As New IO.StreamWriter(m_PathParametersXml)
                m_swFile.Write(My.Resources.ParametrosCancelaNET)
                m_swFile.Close()
            Catch ex As Exception

            End Try
        End Sub

        Public Overrides Function GetAssemblyDescription() As String
            Return AssemblyDescription
        End Function

        ''' <summary>
        ''' No icon and no URL are supplied: callers receive Nothing here and an empty string from
        ''' GetAssemblyUrl.
        ''' </summary>
        Public Overrides Function GetAssemblyIcon() As Drawing.Image
            Return Nothing
        End Function

        Public Overrides Function GetAssemblyName() As String
            Return m_AssemblyName
        End Function

        Public Overrides Function GetAssemblyUrl() As String
            Return String.Empty
        End Function

        ''' <summary>
        ''' Builds a new list on each call, one entry per GetBookStructure-style call in the order
        ''' below. Every entry receives the module name except the document-type structure, whose
        ''' getter takes no argument.
        ''' </summary>
        Public Overrides Function GetDefaultBookStruct() As List(Of CoreFoundation.eBook.BusinessLayer.CLS_BookStructure)
            Try
                Dim m_Structures As New List(Of CoreFoundation.eBook.BusinessLayer.CLS_BookStructure)

                Dim objConfiguration As New Facturak.BusinessLayer.CLS_GeneralConfigBAL()
                m_Structures.Add(objConfiguration.GetBookStructure(m_AssemblyName))
                m_Structures.Add(Facturak.BusinessLayer.CLS_ConfiguracionPacBAL.GetBookStructure(m_AssemblyName))
                Dim objCertificadoBAL As New CLS_CertificadoBAL
                m_Structures.Add(objCertificadoBAL.GetCertificateBookStructure(m_AssemblyName))
                Dim certificateBAL As New CertificatesSAT.Core.BusinessLayer.DBS.CLS_BookStructure_FielTemporal_BAL()
                m_Structures.Add(certificateBAL.GetBookStructure(m_AssemblyName))
                Dim objSerieBAL As New Facturak.BusinessLayer.CLS_SerieBAL()
                m_Structures.Add(objSerieBAL.GetSeriesBookStructure(m_AssemblyName))
                Dim objControlFoliosBAL As New Facturak.BusinessLayer.CLS_FoliosControlBAL()
                m_Structures.Add(objControlFoliosBAL.GetBookStructure(m_AssemblyName))

                ' Used only by the Else branch below; the other branch builds its own instance of
                ' the same BAL type.
                Dim CanceladoBAL As New CLS_FacturasCancelacion_BAL()
                Dim objFoliosConsumidosBAL As New Facturak.BusinessLayer.CLS_FoliosConsumidos_BAL
                m_Structures.Add(objFoliosConsumidosBAL.GetBookStructure(m_AssemblyName))

                'Proveedores por cancelar
                If CONFIG.LicenseSerial = "CLNT-DEMO-ABC0-0000" Then

                    ' Either branch adds the book structure of a CLS_FacturasCancelacion_BAL
                    ' instance for the module name.
                    Dim CancelacionesBAL As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()
                    m_Structures.Add(CancelacionesBAL.GetBookStructure(m_AssemblyName))
                Else
                    m_Structures.Add(CanceladoBAL.GetBookStructure(m_AssemblyName))
                End If
                'Tipos de documento
                Dim objTipoComprobanteBAL As New CLS_TipoComprobanteBAL
                ' The only structure requested without the assembly name.
                m_Structures.Add(objTipoComprobanteBAL.GetTipoOperacionBookStructure())

                Dim ClasificaiconUsuario As New CLS_ClasificacionUsuario_BAL
                m_Structures.Add(ClasificaiconUsuario.GetBookStructure(m_AssemblyName))

                Dim webServiceConfigBAL As New CLS_WebServiceConfig_BAL()
                m_Structures.Add(webServiceConfigBAL.GetBookStructure(m_AssemblyName))

                Dim comprobanteBAL As New CLS_ComprobantesACancelar_BAL()
                m_Structures.Add(comprobanteBAL.GetBookStructure(m_AssemblyName))

                Dim companyBAL As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL()
                m_Structures.Add(companyBAL.GetCompanyInfoBookStructure(m_AssemblyName))

                Dim objSupportDocument As New CLS_SupportDocument_BAL
                m_Structures.Add(objSupportDocument.GetBookStructure(m_AssemblyName))

                ' Runs a resource script on the system connection string in the middle of building
                ' the list. Calling this getter therefore has a database side effect, and any
                ' failure there surfaces as an exception from the whole method.
                SqlHelper.ExecuteNonQuery(My.Resources.CreateTableSATsellos, CONFIG.SystemConnectionString)

                Dim cfdiMotivoCancelacionBAL As New Facturak.Business.CLS_CFDIMotivoCancelacionBAL
                m_Structures.Add(cfdiMotivoCancelacionBAL.GetBookStructure(m_AssemblyName))

                Dim motivoCancelacionBAL As New CLS_MotivoCancelacionBAL
                m_Structures.Add(motivoCancelacionBAL.GetBookStructure(m_AssemblyName))

                'eAuditaNet
                Dim objaudit As New AuditaNET.Core.BusinessLayer.CLS_GeneralConfig_BAL
                m_Structures.Add(objaudit.GetBookStructure(m_AssemblyName))
                Dim objFields As New AuditaNET.Core.BusinessLayer.SATProcess.CLS_FieldsImport_BAL
                m_Structures.Add(objFields.GetBookStructure(m_AssemblyName))
                Dim objComprobanteSAT As New AuditaNET.Core.BusinessLayer.CLS_gComproanteSAT_BAL
                m_Structures.Add(objComprobanteSAT.GetBookStructure(m_AssemblyName))
                Dim objComprobante As New Guardata.Core.BusinessLayer.CLS_gComprobanteBAL
                m_Structures.Add(objComprobante.GetBookStructure(m_AssemblyName))

                Dim objMaster As New AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL
                m_Structures.Add(objMaster.GetBookStructure(m_AssemblyName))
                Dim objMaster2 As New AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL
                m_Structures.Add(objMaster2.GetBookStructure(m_AssemblyName))
                Dim objBitacora As New AuditaNET.Core.BusinessLayer.CLS_Bitacora_BAL
                m_Structures.Add(objBitacora.GetBookStructure(m_AssemblyName))
                Dim objBitacora2 As New Guardata.Core.BusinessLayer.CLS_BitacoraBAL
                m_Structures.Add(objBitacora2.GetBookStructure(m_AssemblyName))
                Dim objQRcode As New Facturak.BusinessLayer.CLS_QRCodeBAL
                m_Structures.Add(objQRcode.GetBookStructure(m_AssemblyName))

                Dim RECIBO_SATBAL As New AuditaNET.Core.BusinessLayer.CLS_ReciboSAT_BAL
                m_Structures.Add(RECIBO_SATBAL.GetBookStructure(m_AssemblyName))
                Dim ReciboBAL As New Guardata.Core.BusinessLayer.CLS_ReciboBAL()
                m_Structures.Add(ReciboBAL.GetBookStructure(m_AssemblyName))
                Dim ReciboSATBAL As New AuditaNET.Core.BusinessLayer.CLS_ReciboSAT_BAL
                m_Structures.Add(ReciboSATBAL.GetBookStructure(m_AssemblyName))

                Dim ValesDeDespensa_ValesDeDespensaBAL As New AuditaNET.Core.BusinessLayer.CLS_ValesDeDespensa_BAL()
                m_Structures.Add(ValesDeDespensa_ValesDeDespensaBAL.GetBookStructure(m_AssemblyName))

                'eAuditaNet 3.3 - Complementos Pago
                Dim Complementos_PagosSATBAL As New AuditaNET.Core.BusinessLayer.CLS_ComplementosPagosSATBAL()
                ' One BAL supplies seven structures through its numbered getters, added in numeric
                ' order; the foreign-trade BAL below does the same with three.
                m_Structures.Add(Complementos_PagosSATBAL.GetBookStructure(m_AssemblyName))
                m_Structures.Add(Complementos_PagosSATBAL.GetBookStructure2(m_AssemblyName)) 'SAT
                m_Structures.Add(Complementos_PagosSATBAL.GetBookStructure3(m_AssemblyName)) 'SAT
                m_Structures.Add(Complementos_PagosSATBAL.GetBookStructure4(m_AssemblyName)) 'SAT
                m_Structures.Add(Complementos_PagosSATBAL.GetBookStructure5(m_AssemblyName)) 'SAT
                m_Structures.Add(Complementos_PagosSATBAL.GetBookStructure6(m_AssemblyName)) 'SAT
                m_Structures.Add(Complementos_PagosSATBAL.GetBookStructure7(m_AssemblyName)) 'SAT
                Dim gComercioExteriorBAL As New AuditaNET.Core.BusinessLayer.Complementos.ComercioExterior.CLS_ComercioExteriorSAT_BAL()
                m_Structures.Add(gComercioExteriorBAL.GetBookStructure(m_AssemblyName)) 'SAT
                m_Structures.Add(gComercioExteriorBAL.GetBookStructure2(m_AssemblyName)) 'SAT
                m_Structures.Add(gComercioExteriorBAL.GetBookStructure3(m_AssemblyName)) 'SAT
                Dim impProductoBAL As New AuditaNET.Core.BusinessLayer.CLS_ImpuestoProductoBAL()
                m_Structures.Add(impProductoBAL.GetBookStructure(m_AssemblyName))
                Dim impTrasladosBAL As New AuditaNET.Core.BusinessLayer.CLS_ImpuestosTrasladosBAL()
                m_Structures.Add(impTrasladosBAL.GetBookStructure(m_AssemblyName))
                Dim impRetencionesBAL As New AuditaNET.Core.BusinessLayer.CLS_ImpuestosRetencionesBAL()
                m_Structures.Add(impRetencionesBAL.GetBookStructure(m_AssemblyName))
                Dim impLocalesBAL As New AuditaNET.Core.BusinessLayer.Complementos.ImpLocal.CLS_ImpuestosLocalesBAL()
                m_Structures.Add(impLocalesBAL.GetBookStructure(m_AssemblyName))
                Dim retencionesLocalesBAL As New AuditaNET.Core.BusinessLayer.Complementos.ImpLocal.CLS_RetencionesLocalesBAL()
                m_Structures.Add(retencionesLocalesBAL.GetBookStructure(m_AssemblyName))
                Dim trasladosLocalesBAL As New AuditaNET.Core.BusinessLayer.Complementos.ImpLocal.CLS_TrasladosLocalesBAL()
                m_Structures.Add(trasladosLocalesBAL.GetBookStructure(m_AssemblyName))


                Dim Agrupaciones_SAT As New AuditaNET.Core.BusinessLayer.CLS_AgrupacionesSAT_BAL()
                m_Structures.Add(Agrupaciones_SAT.GetBookStructure(m_AssemblyName))

                Dim Agrupaciones As New Guardata.Core.BusinessLayer.CLS_AgrupacionesBAL()
                m_Structures.Add(Agrupaciones.GetBookStructure(m_AssemblyName))

                ' This BAL lives under the BussinesLayer namespace, spelled as shown, unlike its
                ' neighbours.
                Dim EstadoDeCuentaCombustibleBAL As New AuditaNET.Core.BussinesLayer.CLS_EstadoDeCuentaCombustibleBAL()
                m_Structures.Add(EstadoDeCuentaCombustibleBAL.GetBookStructure(m_AssemblyName))

                Dim CuentaTercerosBAL As New AuditaNET.Core.BusinessLayer.CLS_ACuentaTerceros_BAL()
                m_Structures.Add(CuentaTercerosBAL.GetBookStructure(m_AssemblyName))

                Dim FailsImportBAL As New AuditaNET.Core.BusinessLayer.SATProcess.CLS_FailsImport_BAL()
                m_Structures.Add(FailsImportBAL.GetBookStructure(m_AssemblyName))

                Dim _CfdiRelacionadoBAL As New AuditaNET.Core.BusinessLayer.CLS_TipoRelacionCFDI_BAL
                m_Structures.Add(_CfdiRelacionadoBAL.GetBookStructure(m_AssemblyName))
                Dim _UUIDRelacionadoBAL As New AuditaNET.Core.BusinessLayer.CLS_UUIDRelacionadoCFDI_BAL
                m_Structures.Add(_UUIDRelacionadoBAL.GetBookStructure(m_AssemblyName))

                'Proveedores
                Dim objSupplierBAL As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL()
                m_Structures.Add(objSupplierBAL.GetBookStructure(m_AssemblyName))

                ' Returned only if every getter and the script succeeded; any failure is rethrown
                ' below with its message alone.
                Return m_Structures
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Builds the module's menu tree under fixed option codes, then adds report and dashboard
        ''' entries through the caption-checked overloads. Obsolete options are removed, and MenuFix
        ''' then updates stored parameters.
        ''' </summary>
        Public Sub VerifyMenu()
            Try
                ' FindBy receives a template with the module name as option name and parent id 0.
                ' The returned list is the snapshot the local overloads search by caption, and it
                ' is not refreshed as items are added during this call.
                Dim Option2Find As New CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo()
                Option2Find.OptionName = m_AssemblyName
                Option2Find.ParentId = 0

                Dim menuBAL As New CoreFoundation.Estuder.BusinessLayer.CLS_MENU()
                Dim mOptions As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo) = menuBAL.FindBy(Option2Find)

                Dim booksBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim ebook As New CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                ' Used below only to remove two obsolete dashboard captions.
                Dim fix = New BusinessLayer.CLS_Fixes_BAL

                ' Menú raiz
                Dim mnuCNCRoot As Integer = menuBAL.CreateMenuItem("2400010001", 0, m_AssemblyName, "", m_AssemblyName)
                Dim mnuCNCSetup As Integer = menuBAL.CreateMenuItem("2401010002", mnuCNCRoot, "Configuración", "", m_AssemblyName)
                Dim mnuCNCBasicSetup As Integer = menuBAL.CreateMenuItem("2401010003", mnuCNCSetup, "Configuración Básica", "", m_AssemblyName)
                ' Each DLL option opens DefaultWinFormsDLL with its own parameter string. The
                ' icons are resources converted to PNG byte arrays before storage.
                menuBAL.CreateMenuOption("2401020004", mnuCNCBasicSetup, "Configuración General", "", "DLL", DefaultWinFormsDLL, "&USR &PASS A", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Configuration_Wizard, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)
                menuBAL.CreateMenuOption("2401020005", mnuCNCBasicSetup, "Certificados", "", "DLL", DefaultWinFormsDLL, "&USR &PASS F", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.NewContact_32x32, System.Drawing.Imaging.ImageFormat.Png), "https://tutoriales.example/media/certificados", m_AssemblyName)
                menuBAL.CreateMenuOption("2401020006", mnuCNCBasicSetup, "Series/Folios", "", "DLL", DefaultWinFormsDLL, "&USR &PASS H", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.CreateFromSelection_32x32, System.Drawing.Imaging.ImageFormat.Png), "https://tutoriales.example/media/series-folios", m_AssemblyName)
                menuBAL.CreateMenuOption("2401020007", mnuCNCBasicSetup, "Control de Folios", "", "DLL", DefaultWinFormsDLL, "&USR &PASS G", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.CustomizeGrid_32x32, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)
                menuBAL.CreateMenuOption("2401020008", mnuCNCBasicSetup, "Configuración Multiempresa", "", "DLL", DefaultWinFormsDLL, "&USR &PASS CFGA", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.MultiCompany_2, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)
                menuBAL.CreateMenuOption("2401020009", mnuCNCBasicSetup, "Datos de la Empresa", "", "DLL", DefaultWinFormsDLL, "&USR &PASS E", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Company, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)
                menuBAL.CreateMenuOption("2401020010", mnuCNCBasicSetup, "Configuración FIEL", "", "DLL", DefaultWinFormsDLL, "&USR &PASS J", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Configuration_Wizard, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)


                Dim mnuCNCOperation As Integer = menuBAL.CreateMenuItem("2402010011", mnuCNCRoot, "Operación", "", m_AssemblyName)

                ' Menú de proveedores
                Dim mnuCNCProviders As Integer = menuBAL.CreateMenuItem("2402010012", mnuCNCOperation, "Proveedores", "", m_AssemblyName)
                ' Supplier options carry the captions that VerifyRibbon later lists for its
                ' supplier group, so a caption changed here must change there too.
                menuBAL.CreateMenuOption("2402020013", mnuCNCProviders, "Cancelaciones Pendientes Prov", "", "DLL", DefaultWinFormsDLL, "&USR &PASS CNAA", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Document, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)
                menuBAL.CreateMenuOption("2402020014", mnuCNCProviders, "Histórico de Cancelaciones Prov", "", "DLL", DefaultWinFormsDLL, "&USR &PASS REP 1", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Search_Document, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)

                ' Menú de clientes
                Dim mnuCNCClients As Integer = menuBAL.CreateMenuItem("2402010015", mnuCNCOperation, "Clientes", "", m_AssemblyName)
                ' Client options; their captions are likewise repeated in the ribbon's client
                ' group.
                menuBAL.CreateMenuOption("2402020016", mnuCNCClients, "Cancelaciones Pendientes Clientes", "", "DLL", DefaultWinFormsDLL, "&USR &PASS PCAN 0", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Document, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)
                menuBAL.CreateMenuOption("2402020017", mnuCNCClients, "Histórico de Cancelaciones Clientes", "", "DLL", DefaultWinFormsDLL, "&USR &PASS REP 0", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Search_Document, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)

                ' The issued-pending option sits under the clients submenu, while the
                ' mass-cancellation option below hangs directly off Operación; that is also the
                ' caption the ribbon's mass-cancellation group looks up.
                menuBAL.CreateMenuOption("2402020018", mnuCNCClients, "Cancelaciones Pendientes Emitidas", "", "DLL", DefaultWinFormsDLL, "&USR &PASS PCANC", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.InsertTableOfCaptions_32x32, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)
                menuBAL.CreateMenuOption("2402020019", mnuCNCOperation, "Cancelación Masiva", "", "DLL", DefaultWinFormsDLL, "&USR &PASS C", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Masive, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)

                ' Report menus have no fixed code and go through the local overload. If mOptions
                ' already holds an option captioned "Reportes" with Id 57, this returns 57 and
                ' menuBAL is not called.
                Dim mnuReportsCN As Integer = CreateMenuItem(menuBAL, mOptions, mnuCNCRoot, "Reportes", "", m_AssemblyName)
                Dim mnuReportsGerencialCN As Integer = CreateMenuItem(menuBAL, mOptions, mnuReportsCN, "Gerenciales", "", m_AssemblyName)
                ' Removes the older dashboard captions by program code and option name before the
                ' current dashboard options are added.
                fix.RemoveMenuOptionByEntityObject(New CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo With {.ProgramCode = m_AssemblyName, .OptionName = "Cancelaciones Historico Proveedores"})
                fix.RemoveMenuOptionByEntityObject(New CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo With {.ProgramCode = m_AssemblyName, .OptionName = "Cancelaciones Historico Clientes"})

                ' Uses the OptionId overload: the option points at the dashboard id that
                ' CLS_DashboardBAL.GetId returns for the given name, rather than at an assembly
                ' and parameter string.
                CreateMenuOption(menuBAL, mOptions, mnuReportsGerencialCN, "Cancelaciones EnProceso Proveedores",
                   "Dashboard cancelaciones pendientes a proveedor", "DASHBOARD", New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_DashboardBAL().GetId("Dashboard_CN_EnProceso_Respuesta_a_Proveedor"),
                                                                                          ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.chart, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)

                CreateMenuOption(menuBAL, mOptions, mnuReportsGerencialCN, "Cancelaciones Histórico Proveedores",
                                   "Dashboard Histórico de cancelaciones a proveedor", "DASHBOARD", New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_DashboardBAL().GetId("Dashboard_CN_Historico_a_Proveedor"),
                                                                                          ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.chart, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)

                CreateMenuOption(menuBAL, mOptions, mnuReportsGerencialCN, "Cancelaciones EnProceso Clientes",
                   "Dashboard cancelaciones pendientes de cliente", "DASHBOARD", New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_DashboardBAL().GetId("Dashboard_CN_EnProceso_Respuesta_de_Cliente"),
                                                                                          ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.chart, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)

                CreateMenuOption(menuBAL, mOptions, mnuReportsGerencialCN, "Cancelaciones Histórico Clientes",
                                   "Dashboard Histórico de cancelaciones de cliente", "DASHBOARD", New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_DashboardBAL().GetId("Dashboard_CN_Historico_de_Cliente"),
                                                                                          ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.chart, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)

                ' Menú de procesos
                Dim mnuCNCProcess As Integer = menuBAL.CreateMenuItem("2404010020", mnuCNCRoot, "Procesos", "", m_AssemblyName)
                ' The single EXE-type option, launching DefaultApplicationExe with its own
                ' parameter string.
                menuBAL.CreateMenuOption("2404020021", mnuCNCProcess, "Verificación de Tablas", "", "EXE", DefaultApplicationExe, "&USR &PASS CHK", ProcLorvavex.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Verification, System.Drawing.Imaging.ImageFormat.Png), "", m_AssemblyName)

                ' Runs after all options exist, so every row of this module in the options table
                ' is checked for old parameter strings.
                MenuFix()

            Catch ex As Exception
                ' Wraps any failure with the method name, keeping only the inner message.
                Throw New Exception($"VerifyMenu:  {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Repairs older ribbon rows, then gets or creates the module page, its three groups and
        ''' their items, all tied to menu options by caption.
        ''' </summary>
        Public Sub VerifyRibbon()
            Try
                Dim m_RibbonConfigurationBAL As New CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration
                ' Loaded once. The fix helpers edit its rows in memory, but rows inserted later
                ' are not added to it, so lookups see only the repaired state from before any
                ' insert.
                Dim dtRibbonConfig As DataTable = m_RibbonConfigurationBAL.GetSimpleTable

                ' Primero se corrige los ProgramCode inconsistentes
                RibbonFixProgramCode("Cancelaciones", dtRibbonConfig)
                ' Relies on RibbonFixProgramCode having already set the page's ProgramCode in
                ' memory, because its filter requires that program code. It also has to run before
                ' RibbonAddPage, so the renamed page is found rather than a second page being
                ' inserted.
                FixRibbonPageName(dtRibbonConfig)

                ' Create the Ribbon Page
                Dim ribbonPageId As Integer = RibbonAddPage("CancelaNET", m_RibbonConfigurationBAL, dtRibbonConfig)

                ' Create groups and items
                Dim parentId As Integer = 0
                Dim itemsList As List(Of String)

                ' Each group id becomes the parent of its items. The item strings must match menu
                ' option captions created in VerifyMenu, or RibbonAddItems throws.
                parentId = RibbonAddGroup("Proveedores", ribbonPageId, m_RibbonConfigurationBAL, dtRibbonConfig)
                itemsList = New List(Of String) From {"Cancelaciones Pendientes Prov", "Histórico de Cancelaciones Prov"}
                RibbonAddItems(itemsList, parentId, m_RibbonConfigurationBAL, dtRibbonConfig)

                parentId = RibbonAddGroup("Clientes", ribbonPageId, m_RibbonConfigurationBAL, dtRibbonConfig)
                itemsList = New List(Of String) From {"Cancelaciones Pendientes Clientes", "Histórico de Cancelaciones Clientes"}
                RibbonAddItems(itemsList, parentId, m_RibbonConfigurationBAL, dtRibbonConfig)

                parentId = RibbonAddGroup("Cancelación masiva", ribbonPageId, m_RibbonConfigurationBAL, dtRibbonConfig)
                itemsList = New List(Of String) From {"Cancelación Masiva"}
                RibbonAddItems(itemsList, parentId, m_RibbonConfigurationBAL, dtRibbonConfig)

            Catch ex As Exception
                Throw New Exception($"VerifyRibbon: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Crea un elemento del menú revisando si existe de acuerdo al path del MenuBAL
        ''' </summary>
        ''' <param name="MenuBAL">Antes de crear el elemento, revisa si existe de acuerdo al path del MenuBAL</param>
        ''' <param name="Menus"></param>
        ''' <param name="MenuConfig">Nombre del menú</param>
        ''' <param name="OptionConfig">Nombre de la opción</param>
        ''' <returns></returns>
        Public Function CreateMenuItem(ByVal MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU, ByVal Menus As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo),
                                       ByVal MenuConfig As CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo, ByVal OptionConfig As CoreFoundation.Estuder.EntityObjects.CLS_MenuOptionInfo) As Integer
            ' The lookup uses MenuConfig.OptionName across the whole list, so an option with the
            ' same name under any parent counts as existing and its id is returned.
            Dim idItem As Integer = MenuFindOptionId(MenuConfig.OptionName, Menus)
            If idItem > 0 Then Return idItem
            Return MenuBAL.CreateMenuItem(MenuConfig, OptionConfig)
        End Function
        ''' <summary>
        ''' Same get-or-create rule keyed on Caption; ParentId is used only when a new item has to
        ''' be created.
        ''' </summary>
        Public Function CreateMenuItem(ByVal MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU, ByVal Menus As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo),
                                       ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal ProgramCode As String) As Integer
            Dim idItem As Integer = MenuFindOptionId(Caption, Menus)
            If idItem > 0 Then Return idItem
            Return MenuBAL.CreateMenuItem(ParentId, Caption, Description, ProgramCode)
        End Function
        ''' <summary>
        ''' Variant for options that refer to an entity by integer id, such as dashboards. It passes
        ''' an empty string as the last argument to MenuBAL.
        ''' </summary>
        Public Function CreateMenuOption(ByVal MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU, ByVal Menus As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo),
                                         ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal OptionType As String,
                                         ByVal OptionId As Integer, ByVal Icon() As Byte, ByVal UrlDocumentation As String, ByVal ProgramCode As String) As Integer
            Dim idItem As Integer = MenuFindOptionId(Caption, Menus)
            If idItem > 0 Then Return idItem
            Return MenuBAL.CreateMenuOption(ParentId, Caption, Description, OptionType, OptionId, Icon, UrlDocumentation, ProgramCode, "")
        End Function
        ''' <summary>
        ''' Variant for options launched from an assembly with a parameter string, with the same
        ''' caption check before creation.
        ''' </summary>
        Public Function CreateMenuOption(ByVal MenuBAL As CoreFoundation.Estuder.BusinessLayer.CLS_MENU, ByVal Menus As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo),
                                         ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal OptionType As String, ByVal AssemblyPath As String, ByVal Parameters As String, ByVal Icon() As Byte, ByVal UrlDocumentacion As String, ByVal ProgramCode As String) As Integer
            Dim idItem As Integer = MenuFindOptionId(Caption, Menus)
            If idItem > 0 Then Return idItem
            Return MenuBAL.CreateMenuOption(ParentId, Caption, Description, OptionType, AssemblyPath, Parameters, Icon, UrlDocumentacion, ProgramCode, "")
        End Function

        ''' <summary>
        ''' Returns the Id of the first entry whose OptionName equals the name exactly, or 0 for a
        ''' null list or no match. Callers treat only values above 0 as found.
        ''' </summary>
        Public Function MenuFindOptionId(ByVal OptionName As String, ByVal Menus As List(Of CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo)) As Integer
            If Menus IsNot Nothing Then
                Dim menuOption As CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo
                menuOption = Menus.Find(Function(x) x.OptionName = OptionName)
                If menuOption IsNot Nothing Then Return menuOption.Id
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Pages are ItemType 0 with parent 0. With an existing row for this module and description
        ''' holding Id 15, it returns 15; otherwise it inserts the page and returns the id
        ''' InsertParent gives back.
        ''' </summary>
        Private Function RibbonAddPage(ByVal PageName As String, ByVal RibbonConfigurationBAL As CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration, dtRibbonConfig As DataTable) As Integer
            Dim ribbonPage As New CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo()
            ribbonPage.Descripcion = PageName
            ribbonPage.ParentId = 0
            ribbonPage.Order = 0
            ribbonPage.ItemType = 0
            ribbonPage.ProgramCode = m_AssemblyName
            Dim id As Integer = RibbonFindElementId(dtRibbonConfig, ribbonPage)
            If id > 0 Then Return id
            Return RibbonConfigurationBAL.InsertParent(ribbonPage)
        End Function

        ''' <summary>
        ''' Groups are ItemType 1, placed under PageId. They are found or inserted the same way as
        ''' pages, and the lookup ignores the parent id.
        ''' </summary>
        Private Function RibbonAddGroup(ByVal GroupName As String, ByVal PageId As Integer, ByVal RibbonConfigurationBAL As CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration, dtRibbonConfig As DataTable) As Integer
            Dim ribbonGroup As New CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo()
            ribbonGroup.Descripcion = GroupName
            ribbonGroup.ParentId = PageId
            ribbonGroup.Order = 0
            ribbonGroup.ItemType = 1
            ribbonGroup.ProgramCode = m_AssemblyName
            Dim id As Integer = RibbonFindElementId(dtRibbonConfig, ribbonGroup)
            If id > 0 Then Return id
            Return RibbonConfigurationBAL.InsertParent(ribbonGroup)
        End Function

        ''' <summary>
        ''' Adds the items of one group. Items already present for this module, description and type
        ''' are skipped, and nothing is returned to the caller.
        ''' </summary>
        Private Sub RibbonAddItems(ByVal MenuOption As List(Of String), ByVal GroupId As Integer, ByVal RibbonConfigurationBAL As CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration, ByVal dtRibbonConfig As DataTable)
            ' The option-menu table is read once per group and reused for every caption in the
            ' list.
            Dim dtRibbonOptions As DataTable = RibbonConfigurationBAL.GetOptionMenu

            For Each ribbonItem As String In MenuOption
                'Buscar Id
                Dim dr As DataRow = dtRibbonOptions.Select(String.Format("Opcion = '{0}'", ribbonItem)).GetValue(0)

                ' The lookup above takes the first row whose Opcion equals the caption.
                ' GetValue(0) on an empty result throws, so every caption must already exist as a
                ' menu option. Column 0 is read as the option id and column 1 as the description.
                Dim miId As Integer = dr(0)
                Dim miDescripcion As String = dr(1)

                ' Items are ItemType 2. They are matched on the description taken from the option
                ' table, not on the caption passed in.
                Dim ribbonItemEO As New CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo()
                ribbonItemEO.MenuOptionId = miId
                ribbonItemEO.Descripcion = miDescripcion
                ribbonItemEO.ItemType = 2
                ribbonItemEO.Order = 0
                ribbonItemEO.ParentId = GroupId
                ribbonItemEO.ProgramCode = m_AssemblyName
                Dim id As Integer = RibbonFindElementId(dtRibbonConfig, ribbonItemEO)
                ' Only missing items are inserted through InsertChild. The in-memory table is not
                ' updated, so a repeated caption in one list would be inserted twice.
                If id <= 0 Then
                    RibbonConfigurationBAL.InsertChild(ribbonItemEO)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Matches on program code, description and item type and returns the first row's Id. A
        ''' null or empty table, or no match, yields 0, which callers read as "create it".
        ''' </summary>
        Public Function RibbonFindElementId(ByVal dtRibbonConfig As DataTable, ByVal RibbonConfigurationInfo As CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo) As Integer
            If dtRibbonConfig IsNot Nothing AndAlso dtRibbonConfig.Rows.Count > 0 Then
                Dim drDataRows As DataRow() = dtRibbonConfig.Select(String.Format("ProgramCode = '{0}' and Description = '{1}' and ItemType = '{2}'", RibbonConfigurationInfo.ProgramCode, RibbonConfigurationInfo.Descripcion, RibbonConfigurationInfo.ItemType))
                If drDataRows IsNot Nothing AndAlso drDataRows.Length > 0 Then Return drDataRows(0)("Id")
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Renames an old page and deletes an old group and old items in the database. Only the
        ''' rename is mirrored into the in-memory table; deleted rows stay in dtRibbonConfig.
        ''' </summary>
        Public Sub FixRibbonPageName(ByVal dtRibbonConfig As DataTable)
            Dim filter As String = "[ProgramCode] = 'CancelaNet' and ItemType = '0' and [Description] = 'Cancelaciones'"
            Dim drDataRows As DataRow() = dtRibbonConfig.Select(filter)

            ' Nothing is sent to the database unless the old page row is present. When it is, the
            ' rename and both deletes go out in one batch on the Estuder connection.
            If drDataRows IsNot Nothing AndAlso drDataRows.Length > 0 Then
                For Each drRow As DataRow In drDataRows
                    drRow("Description") = "CancelaNET"
                Next

                Dim cmd As New Text.StringBuilder
                cmd.AppendLine(String.Format("update dbRibbonConfiguration set [Description] = 'CancelaNET' where {0};", filter))
                cmd.AppendLine("delete from dbRibbonConfiguration where [ProgramCode] = 'CancelaNet' and ItemType = '1' and [Description] = 'Operación Diaria';")
                cmd.AppendLine("delete from dbRibbonConfiguration where [ProgramCode] = 'CancelaNet' and ItemType = '2' and ([Description] = 'Cancelaciones Pendientes' or [Description] = 'Histórico de Cancelaciones');")

                SqlHelper.ExecuteNonQuery(cmd.ToString, CONFIG.EstuderConnectionString)
            End If
        End Sub

        ''' <summary>
        ''' Reassigns the module program code to a page found by description, and to its groups and
        ''' their items, in both the table rows and the database. It returns the rows updated, or 0
        ''' when no page matches.
        ''' </summary>
        Public Function RibbonFixProgramCode(ByVal PageName As String, ByRef dtRibbonConfig As DataTable) As Integer
            Try
                Dim idPageParent As Integer = 0
                Dim strQuery As String = String.Empty

                ' Matches any ItemType 0 row with that description, regardless of program code,
                ' and uses only the first match.
                Dim drDataRows As DataRow() = dtRibbonConfig.Select(String.Format("ItemType = 0 and Description = '{0}'", PageName))
                If drDataRows IsNot Nothing AndAlso drDataRows.Length > 0 Then
                    idPageParent = drDataRows(0)("Id")
                    ' Se obtiene el id de los padres del RibbonOption
                    Dim strIdsRibbonOptionGroupParent As String = String.Empty
                    ' Direct children of the page, that is its groups.
                    drDataRows = dtRibbonConfig.Select(String.Format("ParentId = {0}", idPageParent))
                    If drDataRows IsNot Nothing AndAlso drDataRows.Length > 0 Then
                        For Each drRow As DataRow In drDataRows
                            If String.IsNullOrEmpty(strIdsRibbonOptionGroupParent) Then
                                strIdsRibbonOptionGroupParent += drRow("Id").ToString
                            Else
                                strIdsRibbonOptionGroupParent += String.Format(",{0}", drRow("Id").ToString)
                            End If
                        Next
                    End If

                    If Not String.IsNullOrEmpty(strIdsRibbonOptionGroupParent) Then
                        ' The grandchildren, meaning the items of those groups, are appended to
                        ' the same id list. drDataRows was reassigned before the loop, so
                        ' appending does not change the rows being walked.
                        drDataRows = dtRibbonConfig.Select(String.Format("ParentId in ({0})", strIdsRibbonOptionGroupParent))
                        If drDataRows IsNot Nothing AndAlso drDataRows.Length > 0 Then
                            For Each drRow As DataRow In drDataRows
                                If String.IsNullOrEmpty(strIdsRibbonOptionGroupParent) Then
                                    strIdsRibbonOptionGroupParent += drRow("Id").ToString
                                Else
                                    strIdsRibbonOptionGroupParent += String.Format(",{0}", drRow("Id").ToString)
                                End If
                            Next
                        End If
                    End If

                    ' The page id goes last. With page 10, groups 11 and 12, and items 20 and 21,
                    ' the list reads "11,12,20,21,10".
                    If String.IsNullOrEmpty(strIdsRibbonOptionGroupParent) Then
                        strIdsRibbonOptionGroupParent &= idPageParent
                    Else
                        strIdsRibbonOptionGroupParent += String.Format(",{0}", idPageParent)
                    End If

                    If Not String.IsNullOrEmpty(strIdsRibbonOptionGroupParent) Then
                        drDataRows = dtRibbonConfig.Select(String.Format("Id in ({0})", strIdsRibbonOptionGroupParent))
                        If drDataRows IsNot Nothing AndAlso drDataRows.Length > 0 Then
                            For Each drRow As DataRow In drDataRows
                                drRow("ProgramCode") = m_AssemblyName
                            Next

                            strQuery = $"update dbRibbonConfiguration set ProgramCode = '{m_AssemblyName}' where Id in ({strIdsRibbonOptionGroupParent})"

                            ' The same id list drives both the in-memory edit above and this
                            ' update, so the table and the database agree afterwards.
                            Return SqlHelper.ExecuteNonQuery(strQuery, CONFIG.EstuderConnectionString)
                        End If
                    End If

                End If
                Return 0
            Catch ex As Exception
                Throw New Exception($"RibbonFixProgramCode: {ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Moves old parameter strings on this module's options to their new values and points
        ''' those rows at the WinForms DLL. It returns the rows affected, or 0 when nothing needed
        ''' changing.
        ''' </summary>
        Public Function MenuFix() As Int16
            Try
                ' The whole table is read once and filtered in memory below; an empty or missing
                ' table ends the method with 0.
                Dim dtDBFILE01 As Data.DataTable = SqlHelper.ExecuteDatatable("select * from dbdbfile01;", CONFIG.EstuderConnectionString)
                If dtDBFILE01 Is Nothing OrElse dtDBFILE01.Rows.Count = 0 Then Return 0

                Dim sbfix As New Text.StringBuilder()
                Dim strParameters As String = String.Empty

                ' Only rows with Tipo01 equal to 1 and this module's ProgramCode are examined.
                Dim drDataRows As DataRow() = dtDBFILE01.Select(String.Format("Tipo01=1 AND ProgramCode = '{0}'", m_AssemblyName))
                If drDataRows IsNot Nothing AndAlso drDataRows.Length > 0 Then
                    For Each drRow As DataRow In drDataRows
                        strParameters = GetNewParameters(drRow("PARAM01").ToString)
                        If Not String.IsNullOrEmpty(strParameters) Then
                            ' The placeholders are the new parameters, row id, newline and DLL
                            ' name. A row with Id 42 and PARAM01 "&USR &PASS AD" produces an
                            ' update setting PARAM01 to "&USR &PASS F" and ARCHIVO01 to the DLL
                            ' name where id=42.
                            sbfix.AppendFormat("update dbDBFILE01 set PARAM01='{0}', ARCHIVO01='{3}' where id={1};{2}", strParameters, drRow("Id"), vbNewLine, DefaultWinFormsDLL)
                        End If
                    Next

                    ' All updates go out as one batch, and no command is sent when no row mapped.
                    If Not String.IsNullOrEmpty(sbfix.ToString) Then
                        Return SqlHelper.ExecuteNonQuery(sbfix.ToString, CONFIG.EstuderConnectionString)
                    End If
                End If

                Return 0
            Catch ex As Exception
                Throw New Exception($"NIVMEN00ProgramCode: {ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Exact-match table of four old parameter strings; anything else returns empty and leaves
        ''' its row alone. None of the new values is itself a key, so a second run maps nothing and
        ''' MenuFix sends no update.
        ''' </summary>
        Private Function GetNewParameters(ByVal parametro As String) As String
            Select Case parametro
                Case "&USR &PASS AD"
                    Return "&USR &PASS F"
                Case "&USR &PASS AE3"
                    Return "&USR &PASS G"
                Case "&USR &PASS D"
                    Return "&USR &PASS E"
                Case "&USR &PASS AE"
                    Return "&USR &PASS H"
                Case Else
                    Return String.Empty
            End Select
        End Function
        ''' <summary>
        ''' Gets or creates the three default cancellation reports: master, in-process and history.
        ''' </summary>
        Public Sub VerifyDefaultReport()
            Dim DefaultReports As New BusinessLayer.CLS_ReportDefault_BAL
            DefaultReports.GetOrCreateReportCancelacionesMaster()
            DefaultReports.GetOrCreateReportCancelacionesEnProceso()
            DefaultReports.GetOrCreateReportCancelacionesHistorico()
        End Sub
        ''' <summary>
        ''' Each dashboard type is built once for suppliers and once for clients, giving four
        ''' get-or-create calls.
        ''' </summary>
        Public Sub VerifyDefaultDashboard()
            Dim DefaultDashboards As New BusinessLayer.CLS_DashboardDefault_BAL
            DefaultDashboards.GetOrCreateDashboardCancelacionesEnProceso(Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.PROVEEDOR)
            DefaultDashboards.GetOrCreateDashboardCancelacionesEnProceso(Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.CLIENTE)

            DefaultDashboards.GetOrCreateDashboardCancelacionesHistorico(Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.PROVEEDOR)
            DefaultDashboards.GetOrCreateDashboardCancelacionesHistorico(Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.CLIENTE)
        End Sub

        ''' <summary>
        ''' Returns True on success. On failure, the message gets a fixed prefix, is written to the
        ''' console and is thrown again, which aborts ExecuteAssemblyBookStructure.
        ''' </summary>
        Private Function VerificationScripts() As Boolean
            Try
                Dim BAL As New BusinessLayer.CLS_Fixes_BAL
                BAL.AlterEmailTemplateBody()

                Return True
            Catch ex As Exception
                Dim StrError As String = String.Format("CLS_Cancelacion_CHK.EbookVerificationScript: {0}", ex.Message)

                Console.WriteLine(StrError)
                Throw New Exception(StrError)
            End Try
        End Function

        ''' <summary>
        ''' Runs the CSV import of the fields-import BAL and wraps any failure with the method name.
        ''' </summary>
        Private Sub fillDefaultDataSource()
            Try
                Dim fImport As AuditaNET.Core.BusinessLayer.SATProcess.CLS_FieldsImport_BAL
                fImport = New AuditaNET.Core.BusinessLayer.SATProcess.CLS_FieldsImport_BAL
                fImport.ImportarCSV()
            Catch ex As Exception
                Throw New Exception($"fillDefaultDataSource:{ex.Message}")
            End Try
        End Sub
        ''' <summary>
        ''' Delegates to the reports BAL and adds the method name to any failure.
        ''' </summary>
        Public Sub VerifyDefaultProcedures()
            Try
                Dim VProcedures As New AuditaNET.Core.BusinessLayer.CLS_Reports_BAL
                VProcedures.VerifyDefaultProcedures()
            Catch ex As Exception
                Throw New Exception($"VerifyDefaultProcedures:{ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' The general and the corporate notification defaults are verified by separate calls, each
        ''' on its own BAL instance.
        ''' </summary>
        Private Sub verifyDefaultNotifications()
            Dim NotificationsBAL As New BusinessLayer.CLS_Notifications_BAL()
            NotificationsBAL.verifyDefaultNotifications()
        End Sub

        Private Sub verifyDefaultNotificationsMinetraCorp()
            Dim NotificationsBAL As New BusinessLayer.CLS_Notifications_BAL()
            NotificationsBAL.verifyDefaultNotificationsMinetraCorp()
        End Sub

        ''' <summary>
        ''' Loads the general configuration, sets only the CFD version and saves the whole entity
        ''' back, so the other fields are stored as they were loaded.
        ''' </summary>
        Private Sub SetDefaultVersionCFD()
            Dim business As New Facturak.BusinessLayer.CLS_GeneralConfigBAL
            Dim entity As CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = business.LoadGeneralConfiguracion()
            entity.CFDVersion = CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo.eCFDVersion.Version_4_0_CFDI_PAC_2022
            business.Save(entity)
        End Sub

        ''' <summary>
        ''' Delegates to the fixes BAL. This is the last step before the commit in
        ''' ExecuteAssemblyBookStructure.
        ''' </summary>
        Private Sub FixCancellationRequests()
            Dim business = New BusinessLayer.CLS_Fixes_BAL
            business.FixCancellationRequests()
        End Sub

    End Class

End Namespace
