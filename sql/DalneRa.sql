-- DalneRa (013) tables in the System/eBook catalog, run after eBook.sql: its books (registered in
-- dbCONF_BLOQ/dbMAESTRA, header table = book name, except the books BackofficeCore (006) names:
-- FormulasTempo, Empresas and "Tipo de Datos") and the accounting account catalog.
-- Each company also has three financial books per year, named <codNumPlantilla><R|P|H + 3 spaces>
-- <ClaveHotel><yy> (real, plan, previous-year history), with the standard book columns plus
-- anio, tipoinf, cuenta, depto, sucursal, cuentadepto (nvarchar), sal00, t00, tmes, tacu, tmesant,
-- Ene..Dic, TendMovtosMes01..12, TBALANCE1..3, TRESULTADOS1..3 (float) and nombremes (nvarchar);
-- they are created with the company.

-- DalneRa configuration: ids of its books and dashboards, template code, statistics accounts
CREATE TABLE BackOffice_Config (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    BkCatMesesFormu int NULL,
    BkCatEmpresas int NULL,
    BkCatUENs int NULL,
    BkTendenciasTem int NULL,
    BkCatCompara int NULL,
    BkTmpVariation int NULL,
    idDashBordMenuT int NULL,
    IdDashbordMnSuc int NULL,
    IdDashMnConsej int NULL,
    codNumPlantilla nvarchar(10) NULL,
    CtasEstadistic nvarchar(500) NULL,
    CtaEstadHabDisp nvarchar(30) NULL,
    CtaEstadHabOcup nvarchar(30) NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9001, 'BackOffice_Config', 'DalneRa configuration: ids of its books and dashboards, template code, statistics accounts', 2, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9001, 'BackOffice_Config', '');

-- Months (cvemes 01..12) with the SET formulas of the month close
CREATE TABLE CAT_MESES_FORMULAS (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    cvemes nvarchar(2) NULL,
    nombremes nvarchar(20) NULL,
    t00 nvarchar(1000) NULL,
    tmes nvarchar(1000) NULL,
    tacu nvarchar(1000) NULL,
    tmesant nvarchar(1000) NULL,
    tnombremes nvarchar(1000) NULL,
    TBalance1 nvarchar(1000) NULL,
    TBalance2 nvarchar(1000) NULL,
    TBalance3 nvarchar(1000) NULL,
    TResultados1 nvarchar(1000) NULL,
    TResultados2 nvarchar(1000) NULL,
    TResultados3 nvarchar(1000) NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9002, 'FormulasTempo', 'Months (cvemes 01..12) with the SET formulas of the month close', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9002, 'CAT_MESES_FORMULAS', '');

-- Companies (branches)
CREATE TABLE CAT_EMPRESAS (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    ClaveHotel nvarchar(20) NULL,
    DescripcionHote nvarchar(100) NULL,
    DescripcionLarg nvarchar(250) NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9003, 'Empresas', 'Companies (branches)', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9003, 'CAT_EMPRESAS', '');

-- Business units (UEN): the companies they add up and the book that receives the sum
CREATE TABLE CAT_UENS (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    CveUEN nvarchar(20) NULL,
    Descripcion nvarchar(100) NULL,
    Descripcion_3 nvarchar(100) NULL,
    Descripcion_4 nvarchar(100) NULL,
    Descripcion_5 nvarchar(100) NULL,
    Descripcion_6 nvarchar(100) NULL,
    Descripcion_7 nvarchar(100) NULL,
    Empresa6 nvarchar(100) NULL,
    Empresa7 nvarchar(100) NULL,
    Empresa8 nvarchar(100) NULL,
    Empresa9 nvarchar(100) NULL,
    Empresa10 nvarchar(100) NULL,
    Empresa11 nvarchar(100) NULL,
    Empresa12 nvarchar(100) NULL,
    Empresa13 nvarchar(100) NULL,
    Empresa14 nvarchar(100) NULL,
    Empresa15 nvarchar(100) NULL,
    Empresa16 nvarchar(100) NULL,
    Empresa17 nvarchar(100) NULL,
    Empresa18 nvarchar(100) NULL,
    Empresa19 nvarchar(100) NULL,
    Empresa20 nvarchar(100) NULL,
    Empresa21 nvarchar(100) NULL,
    Empresa22 nvarchar(100) NULL,
    Empresa23 nvarchar(100) NULL,
    Empresa24 nvarchar(100) NULL,
    Empresa25 nvarchar(100) NULL,
    Empresa26 nvarchar(100) NULL,
    Empresa27 nvarchar(100) NULL,
    Empresa28 nvarchar(100) NULL,
    Empresa29 nvarchar(100) NULL,
    Empresa30 nvarchar(100) NULL,
    Nombrebook nvarchar(100) NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9004, 'CAT_UENS', 'Business units (UEN): the companies they add up and the book that receives the sum', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9004, 'CAT_UENS', '');

-- Trends: twelve months back from the chosen month for each account
CREATE TABLE TENDENCIAS (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    anio nvarchar(30) NULL,
    tipoinf nvarchar(30) NULL,
    cuenta nvarchar(30) NULL,
    depto nvarchar(30) NULL,
    sucursal nvarchar(30) NULL,
    cuentadepto nvarchar(30) NULL,
    Mes01 float NULL,
    Mes02 float NULL,
    Mes03 float NULL,
    Mes04 float NULL,
    Mes05 float NULL,
    Mes06 float NULL,
    Mes07 float NULL,
    Mes08 float NULL,
    Mes09 float NULL,
    Mes10 float NULL,
    Mes11 float NULL,
    Mes12 float NULL,
    Mes01acum float NULL,
    Mes02acum float NULL,
    Mes03acum float NULL,
    Mes04acum float NULL,
    Mes05acum float NULL,
    Mes06acum float NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9005, 'TENDENCIAS', 'Trends: twelve months back from the chosen month for each account', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9005, 'TENDENCIAS', '');

-- Brands: the companies compared
CREATE TABLE CAT_COMPARATIVOS (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    CveMarca nvarchar(20) NULL,
    Descripcion nvarchar(100) NULL,
    Empresa1 nvarchar(100) NULL,
    Empresa2 nvarchar(100) NULL,
    Empresa3 nvarchar(100) NULL,
    Empresa4 nvarchar(100) NULL,
    Empresa5 nvarchar(100) NULL,
    Empresa6 nvarchar(100) NULL,
    Empresa7 nvarchar(100) NULL,
    Empresa8 nvarchar(100) NULL,
    Empresa9 nvarchar(100) NULL,
    Empresa10 nvarchar(100) NULL,
    Empresa11 nvarchar(100) NULL,
    Empresa12 nvarchar(100) NULL,
    Empresa13 nvarchar(100) NULL,
    Empresa14 nvarchar(100) NULL,
    Empresa15 nvarchar(100) NULL,
    Empresa16 nvarchar(100) NULL,
    Empresa17 nvarchar(100) NULL,
    Empresa18 nvarchar(100) NULL,
    Empresa19 nvarchar(100) NULL,
    Empresa20 nvarchar(100) NULL,
    Nombrebook nvarchar(100) NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9006, 'CAT_COMPARATIVOS', 'Brands: the companies compared', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9006, 'CAT_COMPARATIVOS', '');

-- Real against plan per account (variation)
CREATE TABLE TEMP_VARIACION (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    anio nvarchar(30) NULL,
    tipoinf nvarchar(30) NULL,
    cuenta nvarchar(30) NULL,
    depto nvarchar(30) NULL,
    sucursal nvarchar(30) NULL,
    cuentadepto nvarchar(30) NULL,
    tmesreal float NULL,
    tacureal float NULL,
    sal00real float NULL,
    tmesplan float NULL,
    tacuplan float NULL,
    sal00plan float NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9007, 'TEMP_VARIACION', 'Real against plan per account (variation)', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9007, 'TEMP_VARIACION', '');

-- Sum of the companies of a UEN (CAT_UENS.Nombrebook)
CREATE TABLE UEN_CONSOLIDADO (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    anio nvarchar(30) NULL,
    tipoinf nvarchar(30) NULL,
    cuenta nvarchar(30) NULL,
    depto nvarchar(30) NULL,
    sucursal nvarchar(30) NULL,
    cuentadepto nvarchar(30) NULL,
    t00real float NULL,
    tmesreal float NULL,
    tacureal float NULL,
    tmesantreal float NULL,
    sal00real float NULL,
    t00plan float NULL,
    tmesplan float NULL,
    tacuplan float NULL,
    tmesantplan float NULL,
    sal00plan float NULL,
    tmesAnioAnt float NULL,
    tacuAnioAnt float NULL,
    nombremes nvarchar(20) NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9008, 'UEN_CONSOLIDADO', 'Sum of the companies of a UEN (CAT_UENS.Nombrebook)', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9008, 'UEN_CONSOLIDADO', '');

-- Accounts of the CONTPAQ accounting catalog
CREATE TABLE CONTPAQ_Cuentas (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    Cuenta nvarchar(30) NULL,
    TipoGeneral nvarchar(10) NULL,
    descripcion nvarchar(250) NULL,
    cta1 nvarchar(30) NULL,
    cta2 nvarchar(30) NULL,
    cta3 nvarchar(30) NULL,
    cta4 nvarchar(30) NULL,
    cta5 nvarchar(30) NULL,
    cta6 nvarchar(30) NULL,
    cta7 nvarchar(30) NULL,
    cta8 nvarchar(30) NULL,
    tipo nvarchar(30) NULL,
    nivel int NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9009, 'CONTPAQ_Cuentas', 'Accounts of the CONTPAQ accounting catalog', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9009, 'CONTPAQ_Cuentas', '');

-- Departments (segments) of the CONTPAQ catalog
CREATE TABLE CONTPAQ_Segmentos (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    Codigo int NULL,
    descripcion nvarchar(100) NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9010, 'CONTPAQ_Segmentos', 'Departments (segments) of the CONTPAQ catalog', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9010, 'CONTPAQ_Segmentos', '');

-- Master account catalog: one row per account and department
CREATE TABLE CatalogoMaestro (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    Cuenta nvarchar(30) NULL,
    cuentadepto nvarchar(30) NULL,
    TipoGeneral nvarchar(10) NULL,
    descripcion nvarchar(250) NULL,
    cta1 nvarchar(30) NULL,
    cta2 nvarchar(30) NULL,
    cta3 nvarchar(30) NULL,
    cta4 nvarchar(30) NULL,
    cta5 nvarchar(30) NULL,
    cta6 nvarchar(30) NULL,
    cta7 nvarchar(30) NULL,
    cta8 nvarchar(30) NULL,
    tipo nvarchar(30) NULL,
    Depto int NULL,
    nivel int NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9011, 'CatalogoMaestro', 'Master account catalog: one row per account and department', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9011, 'CatalogoMaestro', '');

-- Accounting systems: balance-sheet report and journal book of each
CREATE TABLE SistemaContable (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    Clave nvarchar(20) NULL,
    Nombre nvarchar(100) NULL,
    IdBalanceGeneral int NULL,
    IdBookPolizas int NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9012, 'SistemaContable', 'Accounting systems: balance-sheet report and journal book of each', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9012, 'SistemaContable', '');

-- Values a program keeps per project (CONSOFT MesProceso/AnioProceso)
CREATE TABLE iProjectVariables (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL,
    ProgramName nvarchar(100) NULL,
    SectionName nvarchar(100) NULL,
    VariableName nvarchar(100) NULL,
    FechaValue datetime NULL,
    NumeroValue float NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9013, 'iProjectVariables', 'Values a program keeps per project (CONSOFT MesProceso/AnioProceso)', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9013, 'iProjectVariables', '');

-- Data types (help list of BackofficeCore's CLS_TipoDeDatos_DAO)
CREATE TABLE TIPO_DE_DATOS (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL);
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO) VALUES (9014, 'Tipo de Datos', 'Data types (help list)', 1, 1, 'A', 0);
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (9014, 'TIPO_DE_DATOS', '');

-- The configuration document, pointing at the books above (statistics accounts '0' = none).
INSERT INTO BackOffice_Config (CVE_BLOQ, NUM_DOC, ACTUALIZADO, BkCatMesesFormu, BkCatEmpresas, BkCatUENs, BkTendenciasTem, BkCatCompara, BkTmpVariation, idDashBordMenuT, IdDashbordMnSuc, IdDashMnConsej, codNumPlantilla, CtasEstadistic, CtaEstadHabDisp, CtaEstadHabOcup)
    VALUES (9001, 1, 0, 9002, 9003, 9004, 9005, 9006, 9007, 0, 0, 0, '1', '', '0', '0');

-- Accounting account catalog (tipocuenta 8 / nivelsum 8 = the result account of the month close).
CREATE TABLE eCuentaContable (
    cvectacontable nvarchar(30) NOT NULL PRIMARY KEY,
    descripcion nvarchar(250) NULL,
    tipocuenta int NULL,
    nivelsum int NULL);
