-- Pending cancellations of the book eFactCancelacion (header table eFactCancelacion), with the
-- names the pending-cancellation grids bind to.
-- @Tipo: CLS_Facturas_Cancelacion_Info.eTipoCancelacion (0 = answers pending from customers,
-- 1 = requests pending an answer to suppliers). @SoloEnProceso = 1 keeps only EstatusCancelacion 6
-- (EnProceso).
CREATE PROCEDURE SP_CancelaNet_CancelacionesPendientes
    @Tipo int,
    @SoloEnProceso bit
AS
BEGIN
    SET NOCOUNT ON;
    SELECT *, FHA_ALTA AS FechaAlta, FolioSerie AS Serie, FolioNumber AS Folio, UsuarioContesto AS UsuarioRespondio
    FROM eFactCancelacion
    WHERE NUM_DOC > 0 AND Tipo = @Tipo AND (@SoloEnProceso = 0 OR EstatusCancelacion = 6)
    ORDER BY FechaSolicitud DESC;
END
