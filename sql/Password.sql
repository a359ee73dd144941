-- Password catalog: the users of the suite (LORVAVEX.PROCNASA.Classes.CLS_USUARIO).
-- LOGINPW login, PASSPW password, INICPW initials, NOMBREPW name.
CREATE TABLE dbUsuarios (
    LOGINPW nvarchar(50) NOT NULL PRIMARY KEY,
    PASSPW nvarchar(100) NOT NULL,
    INICPW nvarchar(10) NOT NULL,
    NOMBREPW nvarchar(100) NULL
);
