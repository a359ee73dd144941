Imports System.Data.SqlClient

Namespace Classes

    ''' <summary>
    ''' A user of the suite, kept in the table dbUsuarios of the Password catalog
    ''' (CONFIG.PassConnectionString): LOGINPW login, PASSPW password, INICPW initials, NOMBREPW name.
    ''' The logged-in user is kept in GLOBAL.gUsuario.
    ''' </summary>
    Public Class CLS_USUARIO

        Public Property Login As String
        Public Property Password As String
        Public Property Iniciales As String

        ''' <summary>
        ''' True when a user with this login is stored with exactly this password. The password is
        ''' compared here, case-sensitive, because the server's collation ignores case.
        ''' </summary>
        Public Shared Function ExistUsuario_(login As String, password As String) As Boolean
            Dim user = GetUsuaurioByLogin_(login)
            Return user IsNot Nothing AndAlso String.Equals(user.Password, If(password, String.Empty), StringComparison.Ordinal)
        End Function

        ''' <summary>The stored user with this login, or Nothing.</summary>
        Public Shared Function GetUsuaurioByLogin_(login As String) As CLS_USUARIO
            Dim table = Query("SELECT LOGINPW, PASSPW, INICPW FROM dbUsuarios WHERE LOGINPW = @login",
                              New SqlParameter("@login", If(login, String.Empty)))
            If table.Rows.Count = 0 Then Return Nothing
            Dim row As DataRow = table.Rows(0)
            Return New CLS_USUARIO With {
                .Login = CStr(row("LOGINPW")).Trim(),
                .Password = CStr(row("PASSPW")),
                .Iniciales = CStr(row("INICPW")).Trim()}
        End Function

        ''' <summary>Every user (login, initials, name; no passwords), ordered by initials.</summary>
        Public Shared Function GetAllUsuario_() As DataTable
            Return Query("SELECT LOGINPW, INICPW, NOMBREPW FROM dbUsuarios ORDER BY INICPW")
        End Function

        Private Shared Function Query(commandText As String, ParamArray parameters As SqlParameter()) As DataTable
            Try
                Using connection As New SqlConnection([GLOBAL].CONFIG.PassConnectionString),
                      cmd As New SqlCommand(commandText, connection),
                      adapter As New SqlDataAdapter(cmd)
                    cmd.Parameters.AddRange(parameters)
                    Dim table As New DataTable()
                    adapter.Fill(table)
                    Return table
                End Using
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_USUARIO: {0}", ex.Message), ex)
            End Try
        End Function

    End Class

End Namespace
