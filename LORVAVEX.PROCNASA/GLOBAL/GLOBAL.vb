''' <summary>
''' Process-wide state shared by every screen and job: the connection settings of the current
''' project (CONFIG), the corporate settings (CONFIG_CORP) and the logged-in user (gUsuario).
''' A module, so "Imports LORVAVEX.PROCNASA" or "Imports LORVAVEX.PROCNASA.GLOBAL" reach the
''' members unqualified and "[GLOBAL].CONFIG" / "PROCNASA.GLOBAL.CONFIG" reach them qualified.
''' </summary>
Public Module [GLOBAL]

    ''' <summary>
    ''' Starts as an empty, unread configuration (the login code reads CONFIG.SystemConnectionString
    ''' before it replaces CONFIG with the one read from the settings file).
    ''' </summary>
    Public CONFIG As CLS_Config99 = New CLS_Config99()

    Public CONFIG_CORP As CLS_ConfigCorp

    Public gUsuario As Classes.CLS_USUARIO

End Module
