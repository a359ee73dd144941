Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak

Namespace eBook.EntityObjects.Facturak

    ''' <summary>Facturak's general configuration (book eFact_GeneralConfig, one document).</summary>
    Public Class CLS_GeneralConfigInfo

        ''' <summary>
        ''' CFDI version issued. Values run 0, 1, 2... without gaps or aliases: the configuration form
        ''' lists Enum.GetNames and stores the list index, and accepts only index 5.
        ''' </summary>
        Public Enum eCFDVersion
            CFD = 0
            CFDi = 1
            AddendaGCE = 2
            Cfdi_3_3 = 3
            Cfdi_4_0 = 4
            Version_4_0_CFDI_PAC_2022 = 5
        End Enum

        ''' <summary>PAC (proveedor de servicios de certificación) used. Values run 0, 1, 2... like the form's list.</summary>
        Public Enum ePSECFDI
            InvoiceOne = 0
            WebSiempre = 1
            Edicom = 2
            ConsultoriaEnSistemas = 3
            ComercioDigital = 4
            Finkok = 5
            IsIsis = 6
            QuadrumTI = 7
            PROFACT = 8
            Comercial = 9
        End Enum

        ''' <summary>Where received CFDI are imported from.</summary>
        Public Enum IMPORT_SOURCES
            XML_FILES = 0
            WEBSERVICE_SAT = 1
        End Enum

        Public Property Id As Integer
        Public Property CFDIEnProduccion As Boolean
        Public Property CFDVersion As eCFDVersion = eCFDVersion.Version_4_0_CFDI_PAC_2022
        ''' <summary>PAC used to cancel.</summary>
        Public Property PSECFDI As ePSECFDI
        ''' <summary>PAC used to consult a CFDI's status.</summary>
        Public Property PSECFDIconsultas As ePSECFDI
        ''' <summary>Project (Projects.sys id) holding the Guardata data; 0 none.</summary>
        Public Property IdGuardataProject As Integer
        Public Property ImportSource As IMPORT_SOURCES
        Public Property SavePDFInDB As Boolean

    End Class

End Namespace

Namespace eBook.BusinessLayer.Facturak

    Public Class CLS_GeneralConfigBAL

        Public Const BookName As String = "eFact_GeneralConfig"
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Return BookDocuments.Structure_(AssemblyName, BookName, "Configuración general", "1.0.0.0",
                                            BookDocuments.Field("CFDIEnProduccion", "CFDI en producción", "SINO", 0, 0),
                                            BookDocuments.Field("CFDVersion", "Versión CFD", "NUMERO", 0, 1),
                                            BookDocuments.Field("PSECFDI", "PAC de cancelación", "NUMERO", 0, 2),
                                            BookDocuments.Field("PSECFDIconsultas", "PAC de consultas", "NUMERO", 0, 3),
                                            BookDocuments.Field("IdGuardataProject", "Proyecto Guardata", "NUMERO", 0, 4),
                                            BookDocuments.Field("ImportSource", "Origen de importación", "NUMERO", 0, 5),
                                            BookDocuments.Field("SavePDFInDB", "Guardar PDF en la base de datos", "SINO", 0, 6))
        End Function

        ''' <summary>The stored configuration, or Nothing when none was saved yet.</summary>
        Public Function GetGeneralConfig() As CLS_GeneralConfigInfo
            Dim row = BookDocuments.First(ConnectionString, BookName)
            If row Is Nothing Then Return Nothing
            Return New CLS_GeneralConfigInfo With {
                .Id = Db.ToInt(row("NUM_DOC")),
                .CFDIEnProduccion = Flag(row("CFDIEnProduccion")),
                .CFDVersion = CType(Db.ToInt(row("CFDVersion")), CLS_GeneralConfigInfo.eCFDVersion),
                .PSECFDI = CType(Db.ToInt(row("PSECFDI")), CLS_GeneralConfigInfo.ePSECFDI),
                .PSECFDIconsultas = CType(Db.ToInt(row("PSECFDIconsultas")), CLS_GeneralConfigInfo.ePSECFDI),
                .IdGuardataProject = Db.ToInt(row("IdGuardataProject")),
                .ImportSource = CType(Db.ToInt(row("ImportSource")), CLS_GeneralConfigInfo.IMPORT_SOURCES),
                .SavePDFInDB = Flag(row("SavePDFInDB"))}
        End Function

        ''' <summary>The stored configuration, or the defaults (Id 0) when none was saved yet.</summary>
        Public Function LoadGeneralConfiguracion() As CLS_GeneralConfigInfo
            Return If(GetGeneralConfig(), New CLS_GeneralConfigInfo())
        End Function

        ''' <summary>Stores the configuration (the first save creates its document); returns its Id.</summary>
        Public Function Save(Info As CLS_GeneralConfigInfo) As Integer
            Dim fields As New List(Of CLS_FieldValues) From {
                New CLS_FieldValues("CFDIEnProduccion", Info.CFDIEnProduccion, ModEnums.FieldType.YesNo),
                New CLS_FieldValues("CFDVersion", CInt(Info.CFDVersion), ModEnums.FieldType.Numerico),
                New CLS_FieldValues("PSECFDI", CInt(Info.PSECFDI), ModEnums.FieldType.Numerico),
                New CLS_FieldValues("PSECFDIconsultas", CInt(Info.PSECFDIconsultas), ModEnums.FieldType.Numerico),
                New CLS_FieldValues("IdGuardataProject", Info.IdGuardataProject, ModEnums.FieldType.Numerico),
                New CLS_FieldValues("ImportSource", CInt(Info.ImportSource), ModEnums.FieldType.Numerico),
                New CLS_FieldValues("SavePDFInDB", Info.SavePDFInDB, ModEnums.FieldType.YesNo)}
            If Info.Id <= 0 Then
                Dim stored = GetGeneralConfig()
                If stored IsNot Nothing Then Info.Id = stored.Id
            End If
            If Info.Id > 0 Then
                Functions.UpdateinBook(BookName, fields, Nothing, Info.Id, ConnectionString)
            Else
                Info.Id = Functions.InsertinBook(BookName, fields, Nothing, ConnectionString)
            End If
            Return Info.Id
        End Function

        ''' <summary>
        ''' Makes sure the configuration is stored and, when it names no Guardata project while this
        ''' catalog holds a master book the data sources read (gMaestra or gMaestraSAT), points it at
        ''' the current project.
        ''' </summary>
        Public Sub VerifyGuardataSetup()
            Dim info = LoadGeneralConfiguracion()
            Dim book As New eBOOK.BusinessLayer.CLS_Book With {.ConnectionString = ConnectionString}
            If info.IdGuardataProject <= 0 AndAlso (book.ChkifBookExists("gMaestra") OrElse book.ChkifBookExists("gMaestraSAT")) Then
                Integer.TryParse(PROCNASA.GLOBAL.CONFIG.ProjectCode, info.IdGuardataProject)
            End If
            Save(info)
        End Sub

        Private Shared Function Flag(value As Object) As Boolean
            If value Is Nothing OrElse IsDBNull(value) Then Return False
            If TypeOf value Is Boolean Then Return CBool(value)
            Return Convert.ToDecimal(value) <> 0
        End Function

    End Class

End Namespace
