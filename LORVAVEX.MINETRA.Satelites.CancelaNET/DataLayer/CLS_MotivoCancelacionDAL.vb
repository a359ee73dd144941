' Keeps the cancellation reason table MotivoCancelacionCFDIv4 in step with a supplied DataTable
' and lists its keys. The constructor takes the system connection string from CONFIG, and
' VerifyData and GetCatalogo both run on it.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text

Namespace DataLayer

Public Class CLS_MotivoCancelacionDAL
    Dim m_BookName As String = "MotivoCancelacionCFDIv4"

    Public Property ConnectionString As String
#Region "Constructors"
    ''' <summary>
    ''' When CONFIG or its connection string is missing, ConnectionString stays Nothing until a
    ''' caller sets it.
    ''' </summary>
    Public Sub New()
        If CONFIG IsNot Nothing AndAlso
            Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
            ConnectionString = CONFIG.SystemConnectionString
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Builds one batch that inserts each row whose Clave is not yet stored, stamped with the
    ''' current user's initials, then fills missing numbers and sets the folio counter; it returns
    ''' True whenever no exception is thrown.
    ''' </summary>
    Public Function VerifyData(TablaMotivoCancelacion As DataTable) As Boolean
        Dim strSql As New StringBuilder

        If TablaMotivoCancelacion IsNot Nothing AndAlso TablaMotivoCancelacion.Rows.Count > 0 Then

            For Each row As DataRow In TablaMotivoCancelacion.Rows
                strSql.AppendLine(String.Format("IF NOT EXISTS(SELECT NUM_DOC FROM {2} WHERE {0} = '{1}') ",
                                                "Clave",
                                                row("Clave").ToString.Replace("'", "''"),
                                                m_BookName))
                strSql.AppendLine(String.Format("INSERT INTO {0}(USUARIO, {1}, {2}) ",
                                                m_BookName,
                                                "Clave",
                                                "Descripcion"))
                strSql.AppendLine(String.Format("VALUES ('{0}', '{1}', '{2}') ",
                                                gUsuario.Iniciales,
                                                row("Clave").ToString.Replace("'", "''"),
                                                row("Descripcion").ToString.Replace("'", "''")))

            Next
        End If
        ' These steps run even for a null or empty table: rows lacking NUM_DOC take CVE_ENC, and
        ' the book's FOL_ACT becomes the highest NUM_DOC plus one, so a maximum of 12 gives 13.
        strSql.AppendLine(String.Format("UPDATE {0} SET NUM_DOC = CVE_ENC WHERE NUM_DOC IS NULL ",
                                         m_BookName))

        strSql.AppendLine(String.Format("DECLARE @NEXTFOLIO INT "))
        strSql.AppendLine(String.Format("SELECT @NEXTFOLIO = MAX(NUM_DOC) FROM {0} ", m_BookName))
        strSql.AppendLine(String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT =  @NEXTFOLIO + 1 WHERE DES_BLOQ = '{0}'",
                                         m_BookName))
        SqlHelper.ExecuteNonQuery(strSql.ToString, ConnectionString)

        Return True
    End Function

    ''' <summary>
    ''' Returns only the Clave column of rows with a positive NUM_DOC.
    ''' </summary>
    Public Function GetCatalogo() As DataTable
        Return SqlHelper.ExecuteDatatable(String.Format("SELECT {1} FROM {0} WHERE NUM_DOC > 0 ",
                                                        m_BookName,
                                                        "Clave"),
                                                        ConnectionString)
    End Function

End Class
End Namespace
