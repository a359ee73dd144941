-- System/eBook catalog: the tables the book layer (LORVAVEX.MINETRA.CoreFoundation) needs before
-- the table check (CHK) creates the books themselves.

-- Book registry: one row per book. FOL_ACT is the NUM_DOC the next document gets.
CREATE TABLE dbCONF_BLOQ (
    CVE_BLOQ int NOT NULL PRIMARY KEY,
    DES_BLOQ nvarchar(100) NOT NULL,
    DESCRIPCION nvarchar(500) NULL,
    FOL_ACT int NOT NULL,
    FOL_INI int NOT NULL,
    ESTATUS char(1) NOT NULL,
    INTERNO int NULL,
    ENSAMBLADO nvarchar(100) NULL,
    VERSION nvarchar(30) NULL,
    ULTIMOUSR nvarchar(50) NULL,
    FHA_ALTA datetime NULL
);

-- Physical tables of each book: header (TAB_ENC) and detail (TAB_DET, empty when none).
CREATE TABLE dbMAESTRA (
    CVE_BLOQ int NOT NULL PRIMARY KEY,
    TAB_ENC nvarchar(128) NOT NULL,
    TAB_DET nvarchar(128) NULL
);

-- Files attached to a field of a book document (Seccion 'E' header, 'D' detail).
CREATE TABLE dbFilesUploaded (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Cve_Bloq int NOT NULL,
    Seccion char(1) NOT NULL,
    Enc_Det int NOT NULL,
    Campo nvarchar(128) NOT NULL,
    FileName nvarchar(255) NULL,
    FileData varbinary(max) NULL,
    Usuario nvarchar(50) NULL,
    FHA_ALTA datetime NULL
);

-- Files attached to a row of a configuration table (reports' and dashboards' files, icons).
CREATE TABLE dbFileAttach (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TableName nvarchar(128) NOT NULL,
    RecordId int NOT NULL,
    FileName nvarchar(255) NULL,
    FileData varbinary(max) NULL,
    Usuario nvarchar(50) NULL
);

-- Reports; tablero is the book of the dashboard the report serves.
CREATE TABLE dbConf_Reportes (
    id int NOT NULL PRIMARY KEY,
    nombre nvarchar(150) NOT NULL,
    descripcion nvarchar(500) NULL,
    tipo int NULL,
    sqlstatement nvarchar(max) NULL,
    storedprocedure nvarchar(150) NULL,
    tablero int NULL,
    actualizarporchk int NULL,
    estatus char(1) NULL
);

-- Questions of reports (Tipo 'R') and dashboards (Tipo 'D').
CREATE TABLE dbPreguntas (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Tipo char(1) NOT NULL,
    IdPadre int NOT NULL,
    Orden int NOT NULL,
    FilterName nvarchar(100) NULL,
    FilterPrompt nvarchar(200) NULL,
    FieldType nvarchar(20) NULL,
    CompareOperator nvarchar(50) NULL,
    DefaultValue nvarchar(200) NULL,
    Obligatorio int NULL,
    SoloLectura int NULL,
    HelpId int NULL
);

-- Help lists.
CREATE TABLE dbTabEst (
    Id int NOT NULL PRIMARY KEY,
    Descripcion nvarchar(150) NOT NULL,
    SqlStatement nvarchar(max) NULL,
    KeyField nvarchar(128) NULL
);

-- Dashboards (forrep20 'D' DAP, 'R' report; cvebloq20 the book of its lines).
CREATE TABLE dbEfConf20 (
    id int NOT NULL PRIMARY KEY,
    cvebloq20 int NULL,
    estatus char(1) NULL,
    nombre20 nvarchar(150) NULL,
    forrep20 char(1) NULL,
    nomrep20 nvarchar(150) NULL,
    descri20 nvarchar(500) NULL,
    xmlname20 nvarchar(200) NULL,
    xmlcontent20 nvarchar(max) NULL,
    tipo20 int NULL,
    actchk20 int NULL,
    prompt20 nvarchar(250) NULL,
    maxdeterp20 int NULL,
    idreperp20 int NULL
);

-- Dashboard buttons.
CREATE TABLE dbEfConf20Btn (
    Id int NOT NULL PRIMARY KEY,
    IdConfiguracion int NOT NULL,
    Code nvarchar(50) NULL,
    Prompt nvarchar(100) NULL,
    Description nvarchar(500) NULL,
    ProcessType int NULL,
    ExeFullPath nvarchar(500) NULL,
    ExeParameters nvarchar(500) NULL,
    Orden int NULL,
    ProgramName nvarchar(100) NULL,
    ProgramSectionName nvarchar(100) NULL,
    IconPath nvarchar(500) NULL,
    MinetraOptionType int NULL,
    Enabled int NULL
);

-- Session values a user keeps per report.
CREATE TABLE dbSessWorkSpace (
    id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    wsreport_id int NOT NULL,
    user_ini nvarchar(10) NOT NULL,
    aditional_info1 nvarchar(250) NULL,
    aditional_info2 nvarchar(250) NULL,
    aditional_info3 nvarchar(250) NULL
);
