Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' The header rows of a book that match a WHERE condition, for editing in memory;
    ''' Update writes the changed rows back.
    ''' </summary>
    Public Class CLS_BookDataset

        ''' <summary>
        ''' The connection and table are resolved once in the constructor, and Update writes back to
        ''' that same table.
        ''' </summary>
        Private ReadOnly m_ConnectionString As String
        Private ReadOnly m_TableName As String

        Public ReadOnly Property HeaderTable As DataTable

        Public Sub New(BookName As String, WhereCondition As String)
            m_ConnectionString = Db.SystemCs(Nothing)
            ' An empty name means the book is not registered, which makes the constructor throw.
            m_TableName = New CLS_MAESTRA With {.ConnectionString = m_ConnectionString}.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(m_TableName) Then Throw New Exception(String.Format("No existe el book '{0}'.", BookName))
            Dim sql = "SELECT * FROM " & Db.Q(m_TableName)
            ' The condition is appended as raw SQL text, and a blank one loads every row.
            If Not String.IsNullOrWhiteSpace(WhereCondition) Then sql &= " WHERE " & WhereCondition
            HeaderTable = Db.Table(m_ConnectionString, sql)
        End Sub

        ''' <summary>Writes every modified row back by its CVE_ENC; returns the number of rows written.</summary>
        Public Function Update() As Integer
            Dim written As Integer = 0
            For Each row As DataRow In HeaderTable.Rows
                ' Only modified rows are written, so added and deleted rows never reach the
                ' database.
                If row.RowState <> DataRowState.Modified Then Continue For
                Dim sets As New List(Of String)
                ' The key is taken from the original version, and CVE_ENC itself is never set
                ' below.
                Dim args As New List(Of Object) From {"@key", row("CVE_ENC", DataRowVersion.Original)}
                For Each col As DataColumn In HeaderTable.Columns
                    If String.Equals(col.ColumnName, "CVE_ENC", StringComparison.OrdinalIgnoreCase) Then Continue For
                    ' Only changed columns are written. For example, Importe going from 10 to 12
                    ' with Nombre unchanged produces "SET Importe = @p0".
                    If Object.Equals(row(col, DataRowVersion.Original), row(col, DataRowVersion.Current)) Then Continue For
                    sets.Add(Db.Q(col.ColumnName) & " = @p" & sets.Count)
                    ' sets.Count - 1 is the same index used for the name just added, which keeps
                    ' each @pN paired with its value.
                    args.AddRange({"@p" & (sets.Count - 1), row(col)})
                Next
                ' Rows whose edits ended on their original values produce no statement.
                If sets.Count = 0 Then Continue For
                written += Db.NonQuery(m_ConnectionString, String.Format("UPDATE {0} SET {1} WHERE CVE_ENC = @key", Db.Q(m_TableName), String.Join(", ", sets)), args.ToArray())
            Next
            ' Accepting every change afterwards means the next Update sends only later edits. It
            ' also commits unwritten added and deleted rows in memory.
            HeaderTable.AcceptChanges()
            Return written
        End Function

    End Class

End Namespace
