Imports System.Runtime.CompilerServices
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports FacturasCancelacionBAL = LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL

Namespace BusinessLayer

    ''' <summary>
    ''' What the CancelaNET forms ask of the cancellation book (Facturak's CLS_FacturasCancelacion_BAL,
    ''' the one class of that name) in this layer's terms; 005's DataLayer.CLS_FacturasCancelacion_DAL
    ''' does the work.
    ''' </summary>
    Public Module CLS_FacturasCancelacion_Extensions

        ''' <summary>The requests of the type whose date column (e.g. FechaSolicitud) falls in the range.</summary>
        <Extension()>
        Public Function GetCancellationRequestsByRangeDate(bal As FacturasCancelacionBAL, dInicio As Date, dFinal As Date, TipoComprobante As Integer, filterDateColumn As String) As List(Of CLS_Facturas_Cancelacion_Info)
            Return New DataLayer.CLS_FacturasCancelacion_DAL().GetCancellationRequestsByRangeDate(dInicio, dFinal, filterDateColumn, TipoComprobante)
        End Function

        ''' <summary>The supplier's request for the UUID with its query history; Nothing when there is none.</summary>
        <Extension()>
        Public Function GetSupplierCancellationRequest(bal As FacturasCancelacionBAL, uuid As String) As CLS_Facturas_Cancelacion_Info
            Return New DataLayer.CLS_FacturasCancelacion_DAL().GetSupplierCancellationRequest(uuid)
        End Function

        ''' <summary>
        ''' The statement that reads the PDF attached to a field (AcuseCancelacionSolicitud or
        ''' AcuseCancelacionFinal) of request Id; the caller runs it and gets the file's bytes.
        ''' </summary>
        <Extension()>
        Public Function GetCancellationRequestPDFPath(bal As FacturasCancelacionBAL, Id As Integer, FieldName As String, TipoComprobante As Integer) As String
            Dim bookId As Integer = New CoreFoundation.eBOOK.BusinessLayer.CLS_Book With {.ConnectionString = bal.ConnectionString}.GetBookId(bal.BookName)
            Return String.Format("SELECT FileData FROM dbFilesUploaded WHERE Cve_Bloq = {0} AND Seccion = 'E' AND Enc_Det = {1} AND Campo = '{2}'",
                                 bookId, Id, If(FieldName, String.Empty).Replace("'", "''"))
        End Function

        ''' <summary>
        ''' The pending requests of the type whose invoice belongs to one of the classifications
        ''' (the department kept in the invoice's observations, gMaestraObservaciones); none for no classification.
        ''' </summary>
        <Extension()>
        Public Function GetCancelacionesPendientesPorClasificacion(bal As FacturasCancelacionBAL, TipoPendiente As Integer, Clasificaciones As List(Of String), OnlyInProcess As Boolean) As DataTable
            Dim pending As DataTable = bal.GetCancelacionesPendientes(CType(TipoPendiente, Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion), OnlyInProcess)
            Dim result As DataTable = pending.Clone()
            If Clasificaciones Is Nothing OrElse Clasificaciones.Count = 0 Then Return result
            Dim observaciones As New Facturak.Business.CLS_gMaestraObservaciones_BAL
            For Each row As DataRow In pending.Rows
                Dim info = observaciones.GetEntityObjectByUUID(Convert.ToString(row("UUID")), Nothing)
                If info IsNot Nothing AndAlso Clasificaciones.Contains(info.Observaciones1, StringComparer.OrdinalIgnoreCase) Then result.ImportRow(row)
            Next
            Return result
        End Function

    End Module

End Namespace
