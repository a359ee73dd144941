-- SAT's list of issuer seal certificates (CSD): serial number, validity, RFC and status,
-- queried by RFC. Runs on every table check, so it only creates the table when it is missing.
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'SATsellos')
CREATE TABLE SATsellos (
    no_serie nvarchar(20) NOT NULL,
    fec_inicial_cert datetime NULL,
    fec_final_cert datetime NULL,
    rfc nvarchar(13) NOT NULL,
    edo_certificado nvarchar(1) NULL
);
