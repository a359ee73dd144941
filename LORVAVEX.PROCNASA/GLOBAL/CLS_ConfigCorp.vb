''' <summary>
''' Corporate settings: New CLS_ConfigCorp("MinetraCorp", folder).Read() loads
''' folder\MinetraCorp.ini (Server, Username, Password, DbMinetraDataBase).
''' </summary>
Public Class CLS_ConfigCorp

    Private ReadOnly m_Name As String
    Private ReadOnly m_Path As String

    ''' <summary>
    ''' Only the name and folder are kept; nothing is read until Read.
    ''' </summary>
    Public Sub New(name As String, path As String)
        m_Name = name
        m_Path = path
    End Sub

    Public Property Server As String = String.Empty
    Public Property Username As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property DbMinetraDataBase As String = String.Empty

    ''' <summary>
    ''' Loads folder\name.ini through SettingsFile, so a missing file or a line without "=" raises.
    ''' A key that is absent or empty sets its property to an empty string.
    ''' </summary>
    Public Sub Read()
        Dim values = SettingsFile.ReadValues(m_Name, m_Path)
        Server = SettingsFile.GetValue(values, "Server")
        Username = SettingsFile.GetValue(values, "Username")
        Password = SettingsFile.GetValue(values, "Password")
        DbMinetraDataBase = SettingsFile.GetValue(values, "DbMinetraDataBase")
    End Sub

End Class
