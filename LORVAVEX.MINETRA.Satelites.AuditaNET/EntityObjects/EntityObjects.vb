Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace Core.EntityObjects

    ''' <summary>Column names of AuditaNET's master book gMaestraSAT: Guardata's names with the suffix "SAT".</summary>
    Public Class CLS_gMaestraSATFieldNames
        Inherits CLS_gMaestraInfo.FieldNames
        ''' <summary>
        ''' Each override is a read-only auto-property set when the object is built, so these names
        ''' are fixed strings. Any column that the base FieldNames declares and that is not
        ''' overridden here keeps Guardata's name in gMaestraSAT.
        ''' </summary>
        Public Overrides ReadOnly Property UUID As String = "UUIDSAT"
        Public Overrides ReadOnly Property Serie As String = "SerieSAT"
        Public Overrides ReadOnly Property Folio As String = "FolioSAT"
        Public Overrides ReadOnly Property RFCEmisor As String = "RFCEmisorSAT"
        Public Overrides ReadOnly Property RazonSocialEmisor As String = "RazonSocialEmisorSAT"
        Public Overrides ReadOnly Property RFCReceptor As String = "RFCReceptorSAT"
        Public Overrides ReadOnly Property RazonSocialReceptor As String = "RazonSocialReceptorSAT"
        Public Overrides ReadOnly Property Origen As String = "OrigenSAT"
        Public Overrides ReadOnly Property TipoComprobante As String = "TipoComprobanteSAT"
        Public Overrides ReadOnly Property FechaFacturacion As String = "FechaFacturacionSAT"
        Public Overrides ReadOnly Property FechaTimbrado As String = "FechaTimbradoSAT"
        Public Overrides ReadOnly Property FechaCancelacion As String = "FechaCancelacionSAT"
        Public Overrides ReadOnly Property FormaDePago As String = "FormaDePagoSAT"
        Public Overrides ReadOnly Property MetodoDePago As String = "MetodoDePagoSAT"
        Public Overrides ReadOnly Property Moneda As String = "MonedaSAT"
        ''' <summary>
        ''' The column is TipoCambioSAT, which differs from the property name by more than the
        ''' suffix. Queries must use this value, not the property's name, to reach the column.
        ''' </summary>
        Public Overrides ReadOnly Property TipoDeCambio As String = "TipoCambioSAT"
        Public Overrides ReadOnly Property Subtotal As String = "SubtotalSAT"
        Public Overrides ReadOnly Property Descuento As String = "DescuentoSAT"
        Public Overrides ReadOnly Property Iva As String = "IvaSAT"
        Public Overrides ReadOnly Property Total As String = "TotalSAT"
        Public Overrides ReadOnly Property Anio As String = "AnioSAT"
        Public Overrides ReadOnly Property Mes As String = "MesSAT"
        Public Overrides ReadOnly Property Version As String = "VersionSAT"
        Public Overrides ReadOnly Property Cancelado As String = "CanceladoSAT"
        Public Overrides ReadOnly Property XML As String = "XMLSAT"
        ''' <summary>
        ''' Like the other overrides, this only renames the column. Reading or writing the acuse
        ''' itself is left to the inherited queries.
        ''' </summary>
        Public Overrides ReadOnly Property AcuseCancelado As String = "AcuseCanceladoSAT"
        Public Overrides ReadOnly Property AgrupacionId As String = "AgrupacionIdSAT"
        Public Overrides ReadOnly Property IdPDF As String = "IdPDFSAT"
        Public Overrides ReadOnly Property ISHImporte As String = "ISHImporteSAT"
        Public Overrides ReadOnly Property ISHPorcentaje As String = "ISHPorcentajeSAT"
        Public Overrides ReadOnly Property IsValid As String = "IsValidSAT"
    End Class

    ''' <summary>Column names of AuditaNET's comprobante header book gComprobanteSATENC.</summary>
    Public Class CLS_gComprobanteSATFieldNames
        Inherits CLS_gComprobanteInfo.FieldNames
        ''' <summary>
        ''' Only these six columns are overridden. Any other header column that the base FieldNames
        ''' declares keeps its base name in gComprobanteSATENC.
        ''' </summary>
        Public Overrides ReadOnly Property IdgMaestra As String = "IdgMaestraSAT"
        Public Overrides ReadOnly Property Subtotal As String = "SubtotalSAT"
        Public Overrides ReadOnly Property Descuento As String = "DescuentoSAT"
        Public Overrides ReadOnly Property Iva As String = "IvaSAT"
        Public Overrides ReadOnly Property Total As String = "TotalSAT"
        Public Overrides ReadOnly Property SelloCFD As String = "SelloCFDSAT"
    End Class

    ''' <summary>The FIEL record (book Aud_FielTemporal) as the SAT login screens read it.</summary>
    Public Class CLS_FielTemporalInfo
        Inherits LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.EntityObjects.CLS_FielTemporalInfo
    End Class

    ''' <summary>A named value a program keeps per project (for example the date of its last consult).</summary>
    Public Class CLS_ProjectVariableInfo
        ''' <summary>
        ''' Unset, Id is 0, the Integer default.
        ''' </summary>
        Public Property Id As Integer
        ''' <summary>
        ''' The three names start as empty strings rather than Nothing, so string methods such as
        ''' Trim can be called on an unset record without a null error.
        ''' </summary>
        Public Property ProgramName As String = String.Empty
        Public Property SectionName As String = String.Empty
        Public Property VariableName As String = String.Empty
        ''' <summary>
        ''' Unset, this holds Date's default value (Date.MinValue). Callers that need to tell "never
        ''' set" apart must test for that value.
        ''' </summary>
        Public Property FechaValue As Date
    End Class

    ''' <summary>AuditaNET's general settings (book Aud_GeneralConfig).</summary>
    Public Class CLS_GeneralConfig_Info
        ''' <summary>
        ''' Unset, Id is 0.
        ''' </summary>
        Public Property Id As Integer
        ''' <summary>Name given to downloaded XML/PDF files, with tokens such as [UUID], [Serie], [Folio].</summary>
        Public Property FormatOutputName As String = String.Empty
    End Class

End Namespace

Namespace Core.EntityObjects.SATWSProcess

    ''' <summary>What an import of downloaded CFDIs does besides storing them.</summary>
    Public Class CLS_SolicitudInfo
        ''' <summary>
        ''' Every flag is a Boolean and starts False, so a fresh instance overwrites nothing and
        ''' asks for none of the extra imports or the report.
        ''' </summary>
        Public Property Overwrite As Boolean
        Public Property KeepFiles As Boolean
        Public Property ImportClients As Boolean
        Public Property ImportSuppliers As Boolean
        Public Property ImportSuplierProduct As Boolean
        Public Property ImportProducts As Boolean
        Public Property ImportEmployes As Boolean
        Public Property ImportEmployesProduct As Boolean
        Public Property VerReporte As Boolean
    End Class

End Namespace

Namespace Core.EntityObjects.Complementos.Pagos

    ''' <summary>Column names of AuditaNET's payments book gPagosSAT.</summary>
    Public Class CLS_PagoSATFieldsName
        Inherits CLS_Pago.FieldNames
        ''' <summary>
        ''' This follows the same pattern as the master book: five payment columns carry the SAT
        ''' suffix. Any other column of the base FieldNames keeps its name in gPagosSAT.
        ''' </summary>
        Public Overrides ReadOnly Property IdgMaestra As String = "IdgMaestraSAT"
        Public Overrides ReadOnly Property FechaPago As String = "FechaPagoSAT"
        Public Overrides ReadOnly Property FormaDePagoP As String = "FormaDePagoPSAT"
        Public Overrides ReadOnly Property MonedaP As String = "MonedaPSAT"
        Public Overrides ReadOnly Property Monto As String = "MontoSAT"
    End Class

    ''' <summary>Column names of AuditaNET's paid-documents book gDoctoRelacionadoSAT.</summary>
    Public Class CLS_DoctoRelacionadoSATFieldsName
        Inherits CLS_DoctoRelacionado.FieldNames
        ''' <summary>
        ''' Six paid-document columns carry the SAT suffix. Any other base column keeps its name in
        ''' gDoctoRelacionadoSAT.
        ''' </summary>
        Public Overrides ReadOnly Property IdPago As String = "IdPagoSAT"
        Public Overrides ReadOnly Property IdDocumento As String = "IdDocumentoSAT"
        Public Overrides ReadOnly Property NumParcialidad As String = "NumParcialidadSAT"
        Public Overrides ReadOnly Property ImpSaldoAnt As String = "ImpSaldoAntSAT"
        Public Overrides ReadOnly Property ImpPagado As String = "ImpPagadoSAT"
        Public Overrides ReadOnly Property ImpSaldoInsoluto As String = "ImpSaldoInsolutoSAT"
    End Class

End Namespace
