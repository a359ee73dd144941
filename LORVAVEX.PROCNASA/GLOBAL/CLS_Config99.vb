''' <summary>
''' Connection settings of the current project: one server login and three catalogs
''' (System/eBook, Estuder, Password), the project name and code and the licence values.
''' New CLS_Config99("Lorvavex", folder).Read() loads them from folder\Lorvavex.ini and builds
''' the three connection strings. Estuder and Password catalogs may sit on their own server
''' (ServerEstuder, UsernameEstuder, ...); when those keys are absent the main server login is used.
''' </summary>
Public Class CLS_Config99

    Private ReadOnly m_Name As String
    Private ReadOnly m_Path As String

    Friend Sub New()
        Me.New(String.Empty, String.Empty)
    End Sub

    Public Sub New(name As String, path As String)
        m_Name = name
        m_Path = path
    End Sub

    Public Property Server As String = String.Empty
    Public Property Username As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property ServerEstuder As String = String.Empty
    Public Property UsernameEstuder As String = String.Empty
    Public Property PasswordEstuder As String = String.Empty
    Public Property ServerPassword As String = String.Empty
    Public Property UsernamePassword As String = String.Empty
    Public Property PasswordPassword As String = String.Empty
    Public Property DbSystem As String = String.Empty
    Public Property DbEstuder As String = String.Empty
    Public Property DbPass As String = String.Empty
    Public Property ProjectName As String = String.Empty
    Public Property ProjectCode As String = String.Empty
    Public Property LicenseSerial As String = String.Empty
    Public Property LicenseObjectId As String = String.Empty
    Public Property LicenseCode As String = String.Empty
    Public Property CLAVE_SISTEMA As String = String.Empty

    Public Property SystemConnectionString As String = String.Empty
    Public Property EstuderConnectionString As String = String.Empty
    Public Property PassConnectionString As String = String.Empty

    ''' <summary>Legacy names: SIST holds the Estuder string, PASS the Password one, BOOK the System one.</summary>
    Public Property CONN_STRING_SIST As String = String.Empty
    Public Property CONN_STRING_PASS As String = String.Empty
    Public Property CONN_STRING_BOOK As String = String.Empty

    ''' <summary>
    ''' Loads the settings file and builds the connection strings. A missing file or a line
    ''' without "=" raises an exception naming the file.
    ''' </summary>
    Public Sub Read()
        Dim values = SettingsFile.ReadValues(m_Name, m_Path)
        Server = SettingsFile.GetValue(values, "Server")
        Username = SettingsFile.GetValue(values, "Username")
        Password = SettingsFile.GetValue(values, "Password")
        ServerEstuder = SettingsFile.GetValue(values, "ServerEstuder", Server)
        UsernameEstuder = SettingsFile.GetValue(values, "UsernameEstuder", Username)
        PasswordEstuder = SettingsFile.GetValue(values, "PasswordEstuder", Password)
        ServerPassword = SettingsFile.GetValue(values, "ServerPassword", Server)
        UsernamePassword = SettingsFile.GetValue(values, "UsernamePassword", Username)
        PasswordPassword = SettingsFile.GetValue(values, "PasswordPassword", Password)
        DbSystem = SettingsFile.GetValue(values, "DbSystem")
        DbEstuder = SettingsFile.GetValue(values, "DbEstuder")
        DbPass = SettingsFile.GetValue(values, "DbPass")
        ProjectName = SettingsFile.GetValue(values, "ProjectName")
        ProjectCode = SettingsFile.GetValue(values, "ProjectCode")
        LicenseSerial = SettingsFile.GetValue(values, "LicenseSerial")
        LicenseObjectId = SettingsFile.GetValue(values, "LicenseObjectId")
        LicenseCode = SettingsFile.GetValue(values, "LicenseCode")

        SystemConnectionString = DataAccess.SqlHelper.BuildSQLConnectionString(Server, Username, Password, DbSystem)
        EstuderConnectionString = DataAccess.SqlHelper.BuildSQLConnectionString(ServerEstuder, UsernameEstuder, PasswordEstuder, DbEstuder)
        PassConnectionString = DataAccess.SqlHelper.BuildSQLConnectionString(ServerPassword, UsernamePassword, PasswordPassword, DbPass)
        CONN_STRING_SIST = EstuderConnectionString
        CONN_STRING_PASS = PassConnectionString
        CONN_STRING_BOOK = SystemConnectionString
    End Sub

End Class
