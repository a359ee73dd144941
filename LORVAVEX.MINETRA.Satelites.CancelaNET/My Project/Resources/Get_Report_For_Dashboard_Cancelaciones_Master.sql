--Version: !v1.0.0
-- Body of usp_RPT_REPORT_CN_CANCELACIONES_MASTER: the cancellations of the book eFactCancelacion
-- for the CancelaNET dashboards.
-- @TIPO_DE_CANCELACION 'Cliente' (Tipo 0) or 'Proveedor' (Tipo 1); @SOLO_EN_PROCESO 'SI' keeps the
-- requests still in process (EstatusCancelacion 6) whatever the dates, 'NO' takes those issued
-- between @FECHA_INICIAL and @FECHA_FINAL; @MODULO names the module whose XML/PDF the dashboard
-- buttons open. UUID and _UUID_REL_FIX (the substituting UUID) feed those buttons.
SELECT NUM_DOC, UUID, ISNULL(UUIDSustitucionSAT, '') AS _UUID_REL_FIX, RFCEmisor, EmisorRazonSocial,
       RFCReceptor, ReceptorRazonSocial, FolioSerie, FolioNumber, TipoComprobante, FechaEmision,
       FechaSolicitud, FechaCancelacion, Total, EstatusCancelacion, Estatus, MotivoSAT, @MODULO AS Modulo
FROM eFactCancelacion
WHERE NUM_DOC > 0
  AND Tipo = CASE WHEN @TIPO_DE_CANCELACION = 'Proveedor' THEN 1 ELSE 0 END
  AND ((@SOLO_EN_PROCESO = 'SI' AND EstatusCancelacion = 6)
    OR (@SOLO_EN_PROCESO <> 'SI' AND FechaEmision BETWEEN @FECHA_INICIAL AND @FECHA_FINAL))
ORDER BY FechaEmision DESC
