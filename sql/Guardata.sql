-- Guardata (008) books in the System/eBook catalog of a project that keeps its CFDIs, run after
-- eBook.sql: the master of the CFDIs (gMaestra) and the customer book (eClient) that 008's top-20
-- procedures join, with the columns the code reads. The table check (CHK) makes the other books.

-- Master of the issued and received CFDIs (Origen 'Clientes' / 'Proveedores')
CREATE TABLE gMaestra (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    UUID nvarchar(50) NULL,
    Serie nvarchar(25) NULL,
    Folio nvarchar(40) NULL,
    RFCEmisor nvarchar(15) NULL,
    RazonSocialEmisor nvarchar(254) NULL,
    RFCReceptor nvarchar(15) NULL,
    RazonSocialReceptor nvarchar(254) NULL,
    Origen nvarchar(50) NULL,
    TipoComprobante nvarchar(20) NULL,
    FechaFacturacion datetime NULL,
    FechaTimbrado datetime NULL,
    FechaCancelacion datetime NULL,
    FormaDePago nvarchar(50) NULL,
    MetodoDePago nvarchar(50) NULL,
    Moneda nvarchar(10) NULL,
    TipoCambio float NULL,
    Subtotal float NULL,
    Descuento float NULL,
    Iva float NULL,
    Total float NULL,
    Anio float NULL,
    Mes nvarchar(20) NULL,
    Version nvarchar(10) NULL,
    Cancelado bit NULL,
    XML nvarchar(max) NULL,
    AcuseCancelado nvarchar(max) NULL,
    AgrupacionId float NULL,
    IdPDF float NULL,
    ISHImporte float NULL,
    ISHPorcentaje float NULL,
    IsValid bit NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (8001, 'gMaestra', 'Maestra de CFDI emitidos y recibidos.', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (8001, 'gMaestra', '');

-- Customers: the receivers whose invoices the customers' top 20 counts
CREATE TABLE eClient (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    RFC nvarchar(15) NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (8002, 'eClient', 'Clientes.', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (8002, 'eClient', '');
