-- Estuder catalog: project settings, the menu tree and the ribbon that the table check (CHK)
-- fills and the host menu reads (LORVAVEX.MINETRA.CoreFoundation.Estuder).

-- Client and mail server settings (one row).
CREATE TABLE dbCONFIG99 (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientName nvarchar(150) NULL,
    SmtpServer nvarchar(150) NULL,
    SmtpPort int NULL,
    SmtpLogin nvarchar(150) NULL,
    SmtpPass nvarchar(150) NULL,
    SmtpSSL int NULL,
    AdministratorEmail nvarchar(500) NULL,
    LicenseSerial nvarchar(50) NULL
);

-- Menu entries: TIPO00 0 a menu item (folder), 1 an option.
CREATE TABLE DBNIVMEN00 (
    ID int NOT NULL PRIMARY KEY,
    IDPADRE00 int NOT NULL,
    CLAVES00 nvarchar(20) NULL,
    OPCION00 nvarchar(150) NOT NULL,
    DESCRI00 nvarchar(500) NULL,
    PROGRAMCODE00 nvarchar(50) NULL,
    UNIQUENAME00 nvarchar(150) NULL,
    TIPO00 int NOT NULL,
    ICONO00 varbinary(max) NULL,
    URLDOC00 nvarchar(500) NULL
);

-- What an option runs: Tipo01 1 an assembly (DLL/EXE, ARCHIVO01 with PARAM01), 2 an element by id.
CREATE TABLE dbdbfile01 (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IDPADRE01 int NOT NULL,
    Tipo01 int NOT NULL,
    TIPOOPC01 nvarchar(20) NULL,
    ARCHIVO01 nvarchar(500) NULL,
    PARAM01 nvarchar(500) NULL,
    IDOPCION01 int NULL,
    ProgramCode nvarchar(50) NULL
);

-- Ribbon: ItemType 0 page, 1 group, 2 item (MenuOptionId = DBNIVMEN00.ID).
CREATE TABLE dbRibbonConfiguration (
    Id int NOT NULL PRIMARY KEY,
    ParentId int NOT NULL,
    ItemType int NOT NULL,
    [Description] nvarchar(150) NULL,
    ProgramCode nvarchar(50) NULL,
    MenuOptionId int NULL,
    [Order] int NULL
);
