Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports GDAL = LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer.CLS_gMaestraDAL

Namespace Core.BusinessLayer.SATProcess

    ''' <summary>
    ''' Layout of the SAT metadata file (one row per CFDI, fields separated by "~"): each
    ''' position's field name and the gMaestraSAT column it fills (book Aud_FieldsImport).
    ''' </summary>
    Public Class CLS_FieldsImport_BAL
        Inherits CLS_SATBookBase

        Public Const BookName As String = "Aud_FieldsImport"
        Protected Overrides ReadOnly Property Book As String = BookName
        Protected Overrides ReadOnly Property Description As String = "Campos del archivo de metadatos del SAT."
        Protected Overrides ReadOnly Property FieldList As String() = {"Posicion|NUMERO|0", "CampoArchivo|TEXTO|100", "CampoTabla|TEXTO|100"}

        ''' <summary>The SAT metadata layout: field of the file and column of gMaestraSAT, by position.</summary>
        Private Shared ReadOnly DefaultLayout As String(,) = {
            {"Uuid", "UUIDSAT"}, {"RfcEmisor", "RFCEmisorSAT"}, {"NombreEmisor", "RazonSocialEmisorSAT"},
            {"RfcReceptor", "RFCReceptorSAT"}, {"NombreReceptor", "RazonSocialReceptorSAT"}, {"RfcPac", ""},
            {"FechaEmision", "FechaFacturacionSAT"}, {"FechaCertificacionSat", "FechaTimbradoSAT"}, {"Monto", "TotalSAT"},
            {"EfectoComprobante", "TipoComprobanteSAT"}, {"Estatus", "EstatusSAT"}, {"FechaCancelacion", "FechaCancelacionSAT"}}

        ''' <summary>Stores every field of the default layout that the book doesn't hold yet (by file field name).</summary>
        Public Sub ImportarCSV()
            Dim dal As New GDAL()
            Dim table As String = New CLS_MAESTRA() With {.ConnectionString = dal.ConnectionString}.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(table) Then Throw New Exception(String.Format("No encontré la tabla de encabezado del book {0}", BookName))
            For i As Integer = 0 To DefaultLayout.GetLength(0) - 1
                Dim exists = dal.ExecuteScalar(String.Format("select count(*) from {0} where CampoArchivo = @campo and NUM_DOC > 0", table), "@campo", DefaultLayout(i, 0))
                If Convert.ToInt32(exists) = 0 Then
                    Dim values As New List(Of CLS_FieldValues) From {
                        New CLS_FieldValues("Posicion", (i + 1).ToString(), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numeric),
                        New CLS_FieldValues("CampoArchivo", DefaultLayout(i, 0)),
                        New CLS_FieldValues("CampoTabla", DefaultLayout(i, 1))}
                    Functions.InsertinBook(BookName, values, Nothing)
                End If
            Next
        End Sub
    End Class

    ''' <summary>Files or CFDIs that an import could not store, with the reason (book Aud_FailsImport).</summary>
    Public Class CLS_FailsImport_BAL
        Inherits CLS_SATBookBase
        Protected Overrides ReadOnly Property Book As String = "Aud_FailsImport"
        Protected Overrides ReadOnly Property Description As String = "Errores de importación."
        Protected Overrides ReadOnly Property FieldList As String() = {"Archivo|TEXTO|500", "UUID|TEXTO|50", "Mensaje|MEMO|0", "Fecha|FECHA|0"}
    End Class

End Namespace
