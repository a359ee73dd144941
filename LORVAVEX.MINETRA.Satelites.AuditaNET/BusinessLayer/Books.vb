Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports GDAL = LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer.CLS_gMaestraDAL

Namespace Core.BusinessLayer

    ''' <summary>
    ''' A book of AuditaNET whose structure the table check (CHK) creates: its name, description
    ''' and fields ("Name|TYPE|Length", see CLS_BookStructureBuilder).
    ''' </summary>
    Public MustInherit Class CLS_SATBookBase
        Protected MustOverride ReadOnly Property Book As String
        Protected MustOverride ReadOnly Property Description As String
        ''' <summary>
        ''' Each entry is Name|TYPE|Length, for example ClaveSAT|TEXTO|5; the NUMERO and FECHA
        ''' entries in this file all carry length 0.
        ''' </summary>
        Protected MustOverride ReadOnly Property FieldList As String()

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructureBuilder.Build(AssemblyName, Book, Description, "3.3.0.1", FieldList)
        End Function
    End Class

    ''' <summary>AuditaNET's log of downloads and imports (book gBitacoraSAT, same columns as Guardata's).</summary>
    Public Class CLS_Bitacora_BAL
        Inherits CLS_BitacoraBAL

        ''' <summary>
        ''' Shadows is not polymorphic: code inside CLS_BitacoraBAL, or a call through a base-typed
        ''' reference, still sees the base's BookName, so this class passes its own constant
        ''' explicitly.
        ''' </summary>
        Public Shadows Const BookName As String = "gBitacoraSAT"

        ''' <summary>
        ''' Also shadows the base member; it forwards gBitacoraSAT to the base's shared two-argument
        ''' overload, so the structure belongs to this log and not to the base's book.
        ''' </summary>
        Public Shadows Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Return CLS_BitacoraBAL.GetBookStructure(AssemblyName, BookName)
        End Function

        ''' <summary>Adds to an existing log the columns that later versions write, when they are missing.</summary>
        Public Sub AltergBitacora()
            ' The system connection serves both the book lookup and the table change.
            Dim cs As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Dim table As String = New CLS_MAESTRA() With {.ConnectionString = cs}.GetHeaderTableName(BookName)
            ' An unregistered book yields an empty table name, and the method returns without
            ' touching the database.
            If String.IsNullOrEmpty(table) Then Return
            ' Each argument is one column definition, name then SQL type, for example
            ' Observaciones nvarchar(max).
            CLS_gMaestraSAT_BAL.AddMissingColumns(cs, table, "UUID nvarchar(50)", "Tipo nvarchar(100)", "Observaciones nvarchar(max)")
        End Sub

        ''' <summary>Adds an entry to AuditaNET's log; returns the new entry's number.</summary>
        Public Shared Function pushBitacoraSAT(Proceso As String, Archivo As String, UUID As String, Registros As Integer, Resultado As String, Tipo As String, Observaciones As String) As Integer
            ' Push comes from the base; passing BookName here resolves to this class's
            ' gBitacoraSAT, which the base's own constant would not.
            Return Push(BookName, Proceso, Archivo, UUID, Registros, Resultado, Tipo, Observaciones)
        End Function
    End Class

    ''' <summary>Headers of AuditaNET's CFDIs (book gComprobanteSATENC).</summary>
    Public Class CLS_gComproanteSAT_BAL
        Inherits CLS_gComprobanteBAL

        ''' <summary>
        ''' These are Overrides, unlike the log's Shadows constant, so base-class members reading
        ''' BookName, FormatPrintName or Suffix through this object get the SAT values.
        ''' </summary>
        Public Overrides ReadOnly Property BookName As String = "gComprobanteSATENC"
        Public Overrides ReadOnly Property FormatPrintName As String = "GetComprobantesSAT"
        Protected Overrides ReadOnly Property Suffix As String = "SAT"

        ''' <summary>The header of the master CFDI with that number, or Nothing.</summary>
        Public Function GetEntityObject(IdgMaestra As Integer) As CLS_gComprobanteInfo
            ' Supplies the SAT header's column names; the same object names the filter column and
            ' the columns read from the row, so both stay in step.
            Dim f As New CLS_gComprobanteSATFieldNames()
            Dim dal As New GDAL()
            ' The book is resolved on the data layer's own connection string, so the lookup and
            ' the query hit the same database.
            Dim table As String = New CLS_MAESTRA() With {.ConnectionString = dal.ConnectionString}.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(table) Then Return Nothing
            ' The table name comes from the book registry and is formatted in, while IdgMaestra is
            ' bound as @id. NUM_DOC > 0 skips deleted documents and the descending order picks the
            ' newest: with live documents 3 and 9 for the same CFDI, 9 is returned.
            Dim rows As DataTable = dal.ExecuteDatatable(String.Format("select top 1 * from {0} where {1} = @id and NUM_DOC > 0 order by NUM_DOC desc", table, f.IdgMaestra), "@id", IdgMaestra)
            If rows.Rows.Count = 0 Then Return Nothing
            Dim row As DataRow = rows.Rows(0)
            Dim n As Func(Of String, Double) = Function(c) If(IsDBNull(row(c)), 0, Convert.ToDouble(row(c)))
            ' SelloCFD goes through ToString, so a NULL seal becomes an empty string; members not
            ' listed keep the defaults CLS_gComprobanteInfo gives them.
            Return New CLS_gComprobanteInfo With {
                .ID = Convert.ToInt32(row("NUM_DOC")),
                .IdgMaestra = IdgMaestra,
                .Subtotal = n(f.Subtotal), .Descuento = n(f.Descuento), .Iva = n(f.Iva), .Total = n(f.Total),
                .SelloCFD = row(f.SelloCFD).ToString()}
        End Function
    End Class

    ''' <summary>AuditaNET's general settings (book Aud_GeneralConfig).</summary>
    Public Class CLS_GeneralConfig_BAL
        Inherits CLS_SATBookBase

        ''' <summary>
        ''' BookName is a public constant, so callers can name the book without an instance, and
        ''' Book hands the same value to the structure builder.
        ''' </summary>
        Public Const BookName As String = "Aud_GeneralConfig"
        Protected Overrides ReadOnly Property Book As String = BookName
        Protected Overrides ReadOnly Property Description As String = "Configuración general de AuditaNET."
        Protected Overrides ReadOnly Property FieldList As String() = {"FormatOutputName|TEXTO|250"}

        ''' <summary>The current settings (the newest row); a new object when none is stored.</summary>
        Public Function GetGeneralConfigInfo() As CLS_GeneralConfig_Info
            Dim dal As New GDAL()
            Dim info As New CLS_GeneralConfig_Info
            ' Looked up on the data layer's connection, so the registry and the settings table are
            ' read from the same database.
            Dim table As String = New CLS_MAESTRA() With {.ConnectionString = dal.ConnectionString}.GetHeaderTableName(BookName)
            ' Unregistered book: the caller gets the freshly constructed object.
            If String.IsNullOrEmpty(table) Then Return info
            ' Only the newest live row counts; older rows and those with NUM_DOC <= 0 are ignored.
            Dim rows As DataTable = dal.ExecuteDatatable(String.Format("select top 1 * from {0} where NUM_DOC > 0 order by NUM_DOC desc", table), Nothing, Nothing)
            If rows.Rows.Count > 0 Then
                info.Id = Convert.ToInt32(rows.Rows(0)("NUM_DOC"))
                ' ToString turns a NULL into an empty string rather than Nothing.
                info.FormatOutputName = rows.Rows(0)("FormatOutputName").ToString()
            End If
            Return info
        End Function
    End Class

    ''' <summary>Payroll receipts of AuditaNET's CFDIs (book gReciboSAT).</summary>
    Public Class CLS_ReciboSAT_BAL
        Inherits CLS_ReciboBAL
        ''' <summary>
        ''' These are Overrides, so inherited members that read BookName or Suffix get the SAT
        ''' values.
        ''' </summary>
        Public Overrides ReadOnly Property BookName As String = "gReciboSAT"
        Protected Overrides ReadOnly Property Suffix As String = "SAT"
    End Class

    ''' <summary>AuditaNET's groups of CFDIs (book gAgrupacionesSAT).</summary>
    Public Class CLS_AgrupacionesSAT_BAL
        Inherits CLS_AgrupacionesBAL
        ''' <summary>
        ''' Overrides as well, so the inherited group logic works on gAgrupacionesSAT.
        ''' </summary>
        Public Overrides ReadOnly Property BookName As String = "gAgrupacionesSAT"
        Protected Overrides ReadOnly Property Suffix As String = "SAT"
    End Class

    ''' <summary>
    ''' Payment complement 2.0 of AuditaNET's CFDIs, one book per node: Pago, DoctoRelacionado,
    ''' RetencionesDR, TrasladosDR, RetencionesP, TrasladosP and Totales.
    ''' </summary>
    Public Class CLS_ComplementosPagosSATBAL
        Inherits CLS_ComplementosPagosBAL

        ''' <summary>
        ''' Only the Pagos and DoctoRelacionado names are overridable properties; the other five
        ''' books are named by literals in GetBookStructure3 to 7.
        ''' </summary>
        Public Overrides ReadOnly Property BookNamePagos As String = "gPagosSAT"
        Public Overrides ReadOnly Property BookNameDoctoRelacionado As String = "gDoctoRelacionadoSAT"

        ''' <summary>
        ''' A private copy of the CLS_SATBookBase builder call, needed because this class already
        ''' inherits CLS_ComplementosPagosBAL; it passes the same fixed string.
        ''' </summary>
        Private Shared Function Build(AssemblyName As String, Book As String, Description As String, ParamArray Fields As String()) As CLS_BookStructure
            Return CLS_BookStructureBuilder.Build(AssemblyName, Book, Description, "3.3.0.1", Fields)
        End Function

        ''' <summary>
        ''' Each numbered method builds one book, and none calls another, so every book needs its
        ''' own call; this one reads its name from BookNamePagos.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Return Build(AssemblyName, BookNamePagos, "Complemento de pagos: pagos.", "IdgMaestraSAT|NUMERO|0", "FechaPagoSAT|FECHA|0",
                         "FormaDePagoPSAT|TEXTO|10", "MonedaPSAT|TEXTO|10", "TipoCambioPSAT|NUMERO|0", "MontoSAT|NUMERO|0", "NumOperacionSAT|TEXTO|100")
        End Function

        ''' <summary>
        ''' The name comes from BookNameDoctoRelacionado, so an override changes the book built here
        ''' too.
        ''' </summary>
        Public Function GetBookStructure2(AssemblyName As String) As CLS_BookStructure
            Return Build(AssemblyName, BookNameDoctoRelacionado, "Complemento de pagos: documentos relacionados.", "IdPagoSAT|NUMERO|0",
                         "IdDocumentoSAT|TEXTO|50", "SerieSAT|TEXTO|25", "FolioSAT|TEXTO|40", "MonedaDRSAT|TEXTO|10", "EquivalenciaDRSAT|NUMERO|0",
                         "NumParcialidadSAT|NUMERO|0", "ImpSaldoAntSAT|NUMERO|0", "ImpPagadoSAT|NUMERO|0", "ImpSaldoInsolutoSAT|NUMERO|0", "ObjetoImpDRSAT|TEXTO|5")
        End Function

        ''' <summary>
        ''' The related document's retenciones and traslados have identical field lists; only the
        ''' book name and description differ.
        ''' </summary>
        Public Function GetBookStructure3(AssemblyName As String) As CLS_BookStructure
            Return Build(AssemblyName, "gRetencionesDRSAT", "Complemento de pagos: retenciones del documento.", "IdDoctoRelacionadoSAT|NUMERO|0",
                         "BaseDRSAT|NUMERO|0", "ImpuestoDRSAT|TEXTO|5", "TipoFactorDRSAT|TEXTO|10", "TasaOCuotaDRSAT|NUMERO|0", "ImporteDRSAT|NUMERO|0")
        End Function

        Public Function GetBookStructure4(AssemblyName As String) As CLS_BookStructure
            Return Build(AssemblyName, "gTrasladosDRSAT", "Complemento de pagos: traslados del documento.", "IdDoctoRelacionadoSAT|NUMERO|0",
                         "BaseDRSAT|NUMERO|0", "ImpuestoDRSAT|TEXTO|5", "TipoFactorDRSAT|TEXTO|10", "TasaOCuotaDRSAT|NUMERO|0", "ImporteDRSAT|NUMERO|0")
        End Function

        ''' <summary>
        ''' Payment-level withholdings keep three fields, while the traslados below add BasePSAT,
        ''' TipoFactorPSAT and TasaOCuotaPSAT.
        ''' </summary>
        Public Function GetBookStructure5(AssemblyName As String) As CLS_BookStructure
            Return Build(AssemblyName, "gRetencionesPSAT", "Complemento de pagos: retenciones del pago.", "IdPagoSAT|NUMERO|0",
                         "ImpuestoPSAT|TEXTO|5", "ImportePSAT|NUMERO|0")
        End Function

        Public Function GetBookStructure6(AssemblyName As String) As CLS_BookStructure
            Return Build(AssemblyName, "gTrasladosPSAT", "Complemento de pagos: traslados del pago.", "IdPagoSAT|NUMERO|0",
                         "BasePSAT|NUMERO|0", "ImpuestoPSAT|TEXTO|5", "TipoFactorPSAT|TEXTO|10", "TasaOCuotaPSAT|NUMERO|0", "ImportePSAT|NUMERO|0")
        End Function

        ''' <summary>
        ''' Totals start with IdgMaestraSAT, the same first field as the Pagos book, rather than
        ''' IdPagoSAT.
        ''' </summary>
        Public Function GetBookStructure7(AssemblyName As String) As CLS_BookStructure
            Return Build(AssemblyName, "gTotalesPagosSAT", "Complemento de pagos: totales.", "IdgMaestraSAT|NUMERO|0",
                         "TotalRetencionesIVASAT|NUMERO|0", "TotalRetencionesISRSAT|NUMERO|0", "TotalRetencionesIEPSSAT|NUMERO|0",
                         "TotalTrasladosBaseIVA16SAT|NUMERO|0", "TotalTrasladosImpuestoIVA16SAT|NUMERO|0", "MontoTotalPagosSAT|NUMERO|0")
        End Function
    End Class

    ''' <summary>Taxes of each concept of AuditaNET's CFDIs (book gImpuestoProductoSAT).</summary>
    Public Class CLS_ImpuestoProductoBAL
        Inherits CLS_SATBookBase
        Protected Overrides ReadOnly Property Book As String = "gImpuestoProductoSAT"
        Protected Overrides ReadOnly Property Description As String = "Impuestos por concepto."
        ''' <summary>
        ''' The only tax book here that also records ClaveProdServSAT and TipoSAT.
        ''' </summary>
        Protected Overrides ReadOnly Property FieldList As String() = {"IdgMaestraSAT|NUMERO|0", "ClaveProdServSAT|TEXTO|10", "TipoSAT|TEXTO|15",
            "ImpuestoSAT|TEXTO|5", "TipoFactorSAT|TEXTO|10", "TasaOCuotaSAT|NUMERO|0", "BaseSAT|NUMERO|0", "ImporteSAT|NUMERO|0"}
    End Class

    ''' <summary>Transferred taxes of AuditaNET's CFDIs (book gImpuestosTrasladosSAT).</summary>
    Public Class CLS_ImpuestosTrasladosBAL
        Inherits CLS_SATBookBase
        Protected Overrides ReadOnly Property Book As String = "gImpuestosTrasladosSAT"
        Protected Overrides ReadOnly Property Description As String = "Impuestos trasladados."
        ''' <summary>
        ''' Same fields as the per-concept tax book, without ClaveProdServSAT and TipoSAT.
        ''' </summary>
        Protected Overrides ReadOnly Property FieldList As String() = {"IdgMaestraSAT|NUMERO|0", "ImpuestoSAT|TEXTO|5", "TipoFactorSAT|TEXTO|10",
            "TasaOCuotaSAT|NUMERO|0", "BaseSAT|NUMERO|0", "ImporteSAT|NUMERO|0"}
    End Class

    ''' <summary>Withheld taxes of AuditaNET's CFDIs (book gImpuestosRetencionesSAT).</summary>
    Public Class CLS_ImpuestosRetencionesBAL
        Inherits CLS_SATBookBase
        Protected Overrides ReadOnly Property Book As String = "gImpuestosRetencionesSAT"
        Protected Overrides ReadOnly Property Description As String = "Impuestos retenidos."
        ''' <summary>
        ''' Withholdings carry only the tax and the amount, with no base, factor type or rate.
        ''' </summary>
        Protected Overrides ReadOnly Property FieldList As String() = {"IdgMaestraSAT|NUMERO|0", "ImpuestoSAT|TEXTO|5", "ImporteSAT|NUMERO|0"}
    End Class

    ''' <summary>Food-voucher complement of AuditaNET's CFDIs (book gValesDeDespensaSAT).</summary>
    Public Class CLS_ValesDeDespensa_BAL
        Inherits CLS_SATBookBase
        Protected Overrides ReadOnly Property Book As String = "gValesDeDespensaSAT"
        Protected Overrides ReadOnly Property Description As String = "Complemento de vales de despensa."
        Protected Overrides ReadOnly Property FieldList As String() = {"IdgMaestraSAT|NUMERO|0", "TipoOperacionSAT|TEXTO|20", "RegistroPatronalSAT|TEXTO|20",
            "NumeroDeCuentaSAT|TEXTO|20", "TotalSAT|NUMERO|0"}
    End Class

    ''' <summary>Third-party (a cuenta de terceros) data of AuditaNET's concepts (book gACuentaTercerosSAT).</summary>
    Public Class CLS_ACuentaTerceros_BAL
        Inherits CLS_SATBookBase
        Protected Overrides ReadOnly Property Book As String = "gACuentaTercerosSAT"
        Protected Overrides ReadOnly Property Description As String = "Conceptos a cuenta de terceros."
        Protected Overrides ReadOnly Property FieldList As String() = {"IdgMaestraSAT|NUMERO|0", "RfcACuentaTercerosSAT|TEXTO|15",
            "NombreACuentaTercerosSAT|TEXTO|254", "RegimenFiscalACuentaTercerosSAT|TEXTO|5", "DomicilioFiscalACuentaTercerosSAT|TEXTO|5"}
    End Class

    ''' <summary>Catalog of CFDI relationship types (c_TipoRelacion), book gTipoRelacionCFDI.</summary>
    Public Class CLS_TipoRelacionCFDI_BAL
        Inherits CLS_SATBookBase
        Protected Overrides ReadOnly Property Book As String = "gTipoRelacionCFDI"
        Protected Overrides ReadOnly Property Description As String = "Catálogo de tipos de relación entre CFDI."
        ''' <summary>
        ''' Unlike the per-CFDI books here, its fields include no IdgMaestraSAT.
        ''' </summary>
        Protected Overrides ReadOnly Property FieldList As String() = {"ClaveSAT|TEXTO|5", "DescripcionSAT|TEXTO|250"}
    End Class

    ''' <summary>CFDIs related by each CFDI (CfdiRelacionados): book gUUIDRelacionadoSAT; Guardata's is gUUIDRelacionado.</summary>
    Public Class CLS_UUIDRelacionadoCFDI_BAL
        Inherits CLS_SATBookBase
        Public Const BookName As String = "gUUIDRelacionadoSAT"
        Public Const BookNameGuardata As String = "gUUIDRelacionado"
        ''' <summary>
        ''' Book returns the public constant, so callers can use BookName without an instance.
        ''' </summary>
        Protected Overrides ReadOnly Property Book As String = BookName
        Protected Overrides ReadOnly Property Description As String = "UUID relacionados de los CFDI."
        Protected Overrides ReadOnly Property FieldList As String() = {"IdgMaestraSAT|NUMERO|0", "TipoRelacionSAT|TEXTO|5", "UUIDSAT|TEXTO|50"}
    End Class

End Namespace

Namespace Core.BussinesLayer

    ''' <summary>Fuel account-statement complement of AuditaNET's CFDIs (book gEstadoDeCuentaCombustibleSAT).</summary>
    Public Class CLS_EstadoDeCuentaCombustibleBAL
        Inherits Core.BusinessLayer.CLS_SATBookBase
        ''' <summary>
        ''' Declared in the Core.BussinesLayer namespace, so the base is named through
        ''' Core.BusinessLayer, and callers must import this namespace's spelling.
        ''' </summary>
        Protected Overrides ReadOnly Property Book As String = "gEstadoDeCuentaCombustibleSAT"
        Protected Overrides ReadOnly Property Description As String = "Complemento de estado de cuenta de combustibles."
        ''' <summary>
        ''' Same layout as the food-voucher book but with SubTotalSAT and a NumeroDeCuentaSAT of
        ''' length 50.
        ''' </summary>
        Protected Overrides ReadOnly Property FieldList As String() = {"IdgMaestraSAT|NUMERO|0", "TipoOperacionSAT|TEXTO|20", "NumeroDeCuentaSAT|TEXTO|50",
            "SubTotalSAT|NUMERO|0", "TotalSAT|NUMERO|0"}
    End Class

End Namespace

Namespace Core.BusinessLayer.Complementos.ComercioExterior

    ''' <summary>Foreign-trade complement of AuditaNET's CFDIs: header, goods and their descriptions.</summary>
    Public Class CLS_ComercioExteriorSAT_BAL
        ''' <summary>
        ''' This class inherits nothing, so it has no Book or FieldList overrides and uses its own
        ''' private builder with the same fixed string.
        ''' </summary>
        Private Shared Function Build(AssemblyName As String, Book As String, Description As String, ParamArray Fields As String()) As CLS_BookStructure
            Return CLS_BookStructureBuilder.Build(AssemblyName, Book, Description, "3.3.0.1", Fields)
        End Function

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Return Build(AssemblyName, "gComercioExteriorSAT", "Complemento de comercio exterior.", "IdgMaestraSAT|NUMERO|0",
                         "ClaveDePedimentoSAT|TEXTO|5", "IncotermSAT|TEXTO|5", "TipoCambioUSDSAT|NUMERO|0", "TotalUSDSAT|NUMERO|0")
        End Function

        Public Function GetBookStructure2(AssemblyName As String) As CLS_BookStructure
            ' Goods rows start with IdComercioExteriorSAT instead of IdgMaestraSAT.
            Return Build(AssemblyName, "gCEMercanciasSAT", "Comercio exterior: mercancías.", "IdComercioExteriorSAT|NUMERO|0",
                         "NoIdentificacionSAT|TEXTO|100", "FraccionArancelariaSAT|TEXTO|20", "CantidadAduanaSAT|NUMERO|0",
                         "UnidadAduanaSAT|TEXTO|5", "ValorUnitarioAduanaSAT|NUMERO|0", "ValorDolaresSAT|NUMERO|0")
        End Function

        Public Function GetBookStructure3(AssemblyName As String) As CLS_BookStructure
            ' Description rows start with IdMercanciaSAT.
            Return Build(AssemblyName, "gCEDescripcionesEspecificasSAT", "Comercio exterior: descripciones específicas.", "IdMercanciaSAT|NUMERO|0",
                         "MarcaSAT|TEXTO|35", "ModeloSAT|TEXTO|80", "SubModeloSAT|TEXTO|50", "NumeroSerieSAT|TEXTO|40")
        End Function
    End Class

End Namespace

Namespace Core.BusinessLayer.Complementos.ImpLocal

    ''' <summary>Local-taxes complement totals of AuditaNET's CFDIs (book gImpuestosLocalesSAT).</summary>
    Public Class CLS_ImpuestosLocalesBAL
        Inherits Core.BusinessLayer.CLS_SATBookBase
        Protected Overrides ReadOnly Property Book As String = "gImpuestosLocalesSAT"
        Protected Overrides ReadOnly Property Description As String = "Complemento de impuestos locales."
        ''' <summary>
        ''' Holds the two totals per CFDI, while the next two books hold rows with a text name, a
        ''' rate and an amount each.
        ''' </summary>
        Protected Overrides ReadOnly Property FieldList As String() = {"IdgMaestraSAT|NUMERO|0", "TotaldeRetencionesSAT|NUMERO|0", "TotaldeTrasladosSAT|NUMERO|0"}
    End Class

    ''' <summary>Local withholdings (book gRetencionesLocalesSAT).</summary>
    Public Class CLS_RetencionesLocalesBAL
        Inherits Core.BusinessLayer.CLS_SATBookBase
        Protected Overrides ReadOnly Property Book As String = "gRetencionesLocalesSAT"
        Protected Overrides ReadOnly Property Description As String = "Impuestos locales retenidos."
        Protected Overrides ReadOnly Property FieldList As String() = {"IdgMaestraSAT|NUMERO|0", "ImpLocRetenidoSAT|TEXTO|50", "TasadeRetencionSAT|NUMERO|0", "ImporteSAT|NUMERO|0"}
    End Class

    ''' <summary>Local transferred taxes (book gTrasladosLocalesSAT).</summary>
    Public Class CLS_TrasladosLocalesBAL
        Inherits Core.BusinessLayer.CLS_SATBookBase
        Protected Overrides ReadOnly Property Book As String = "gTrasladosLocalesSAT"
        Protected Overrides ReadOnly Property Description As String = "Impuestos locales trasladados."
        Protected Overrides ReadOnly Property FieldList As String() = {"IdgMaestraSAT|NUMERO|0", "ImpLocTrasladadoSAT|TEXTO|50", "TasadeTrasladoSAT|NUMERO|0", "ImporteSAT|NUMERO|0"}
    End Class

End Namespace
