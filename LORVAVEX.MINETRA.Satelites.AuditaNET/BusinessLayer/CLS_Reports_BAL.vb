Imports System.Text
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataLayer

Namespace Core.BusinessLayer

    ''' <summary>The stored procedures behind AuditaNET's reports (print formats of a CFDI by its master number).</summary>
    Public Class CLS_Reports_BAL

        ''' <summary>
        ''' Creates, or alters to the current text, GetComprobantesSAT and GetRecibosSAT (the CFDI
        ''' with its header or payroll receipt) and AuditaNET_GetGenericPayments (the payments of
        ''' a payment-complement CFDI with the documents they pay), each taking @Id.
        ''' </summary>
        Public Sub VerifyDefaultProcedures()
            Dim dal As New CLS_gMaestraSAT_DAL()
            Dim maestra As String = dal.GetTableName()
            Create(dal, "GetComprobantesSAT", String.Format(
                "select GM.*, C.* from {0} GM left join gComprobanteSATENC C on C.IdgMaestraSAT = GM.NUM_DOC and C.NUM_DOC > 0 where GM.NUM_DOC = @Id", maestra))
            Create(dal, "GetRecibosSAT", String.Format(
                "select GM.*, R.* from {0} GM left join gReciboSAT R on R.IdgMaestraSAT = GM.NUM_DOC and R.NUM_DOC > 0 where GM.NUM_DOC = @Id", maestra))
            Create(dal, "AuditaNET_GetGenericPayments", String.Format(
                "select GM.UUIDSAT, P.FechaPagoSAT, P.FormaDePagoPSAT, P.MonedaPSAT, P.MontoSAT, D.IdDocumentoSAT, D.SerieSAT, D.FolioSAT, " &
                "D.NumParcialidadSAT, D.ImpSaldoAntSAT, D.ImpPagadoSAT, D.ImpSaldoInsolutoSAT " &
                "from {0} GM inner join gPagosSAT P on P.IdgMaestraSAT = GM.NUM_DOC and P.NUM_DOC > 0 " &
                "left join gDoctoRelacionadoSAT D on D.IdPagoSAT = P.NUM_DOC and D.NUM_DOC > 0 where GM.NUM_DOC = @Id", maestra))
        End Sub

        Private Shared Sub Create(dal As CLS_gMaestraSAT_DAL, Name As String, Body As String)
            Dim sb As New StringBuilder
            sb.AppendLine(String.Format("{0} PROCEDURE [dbo].[{1}]", If(dal.VerifyIfStoredExist(Name), "ALTER", "CREATE"), Name))
            sb.AppendLine("      @Id int")
            sb.AppendLine("AS")
            sb.AppendLine("BEGIN")
            sb.AppendLine("SET NOCOUNT ON;")
            sb.AppendLine(Body)
            sb.AppendLine("END")
            dal.ExecuteNonQuery(sb.ToString(), Nothing, Nothing)
        End Sub

    End Class

    ''' <summary>The FIEL record (book Aud_FielTemporal) as AuditaNET's entity.</summary>
    Public Class CLS_FielTemporal_BAL
        Inherits LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer.CLS_FielTemporal_BAL

        Public Shadows Function GetFIELInfo() As EntityObjects.CLS_FielTemporalInfo
            Dim fiel = MyBase.GetFIELInfo()
            If fiel Is Nothing Then Return Nothing
            Return New EntityObjects.CLS_FielTemporalInfo With {
                .Id = fiel.Id, .RutaCertificado = fiel.RutaCertificado, .RutaKey = fiel.RutaKey, .ClavePrivada = fiel.ClavePrivada,
                .RFC = fiel.RFC, .ValidoDe = fiel.ValidoDe, .ValidoHasta = fiel.ValidoHasta, .Notificar = fiel.Notificar}
        End Function

    End Class

End Namespace
