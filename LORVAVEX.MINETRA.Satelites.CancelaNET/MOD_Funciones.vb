' Widens a SQL Server column to nvarchar of a requested length by sending one T-SQL batch over the
' system connection string. The batch reads the column's current length from information_schema
' and alters only a narrower column, so it never shrinks one or touches nvarchar(max) (-1).
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Module MOD_Funciones

#Region "DataModel"

    Public Sub AlterColumnVarchar(ByVal TableName As String, ByVal ColumnName As String,
                            ByVal NewLength As Integer)
        Try
            ' Blank names or a non-positive length make the call a silent no-op.
            If Not String.IsNullOrWhiteSpace(TableName) AndAlso
               Not String.IsNullOrWhiteSpace(ColumnName) AndAlso
               NewLength > 0 Then
                Dim TableLiteral As String = TableName.Replace("'", "''")
                Dim ColumnLiteral As String = ColumnName.Replace("'", "''")
                ' Names are escaped twice: quotes doubled for the lookup literals, ] doubled
                ' inside brackets for identifiers.
                Dim TableIdentifier As String = "[" & TableName.Replace("]", "]]") & "]"
                Dim ColumnIdentifier As String = "[" & ColumnName.Replace("]", "]]") & "]"
                Dim SqlStr As String = "declare @length int "
                SqlStr &= String.Format("select @length = character_maximum_length from information_schema.columns where table_name = '{0}' and column_name = '{1}' ", TableLiteral, ColumnLiteral)
                ' Above 4000 the type becomes nvarchar(max); e.g. 200 over a 100-length column
                ' alters it, over 300 does nothing.
                If NewLength <= 4000 Then
                    SqlStr &= String.Format("if @length <> -1 and @length < {0} ", NewLength)
                    SqlStr &= String.Format("alter table {0} alter column {1} nvarchar({2}) ", TableIdentifier, ColumnIdentifier, NewLength)
                Else
                    SqlStr &= "if @length <> -1 "
                    SqlStr &= String.Format("alter table {0} alter column {1} nvarchar(max) ", TableIdentifier, ColumnIdentifier)
                End If
                SqlHelper.ExecuteNonQuery(SqlStr, [GLOBAL].CONFIG.SystemConnectionString)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("AlterColumnVarchar: {0}", ex.Message))
        End Try
    End Sub

#End Region


End Module
