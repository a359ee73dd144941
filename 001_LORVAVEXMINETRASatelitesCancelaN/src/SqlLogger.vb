' Writes a log row for the CancelaNET application to the Log table through one batched SQL
' statement. Both text values have their single quotes doubled before they are placed in the
' statement.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Module SqlLogger

    Public Sub InsertLogEntry(ByVal ModuleName As String, ByVal Message As String, ByVal Length As Integer)
        Try
            ' If the module name or message is blank, or Length is zero or less, nothing is
            ' written and no error is raised.
            If Not String.IsNullOrWhiteSpace(ModuleName) AndAlso _
               Not String.IsNullOrWhiteSpace(Message) AndAlso _
               Length > 0 Then

                Dim SqlStr As String = "INSERT INTO Log (Fecha, Aplicacion, Modulo, Only_Message, Mensaje, Longitud) VALUES (GETDATE(), 'CancelaNET'"
                ' Doubling the quotes keeps each value inside its T-SQL literal, e.g. A'B is
                ' written as 'A''B'.
                SqlStr += String.Format(",'{0}','{1}'", ModuleName.Replace("'", "''"), Message.Replace("'", "''"))

                ' Up to 4000, the row is inserted with a one-off placeholder Mensaje and then filled by the
                ' UPDATE. Longer entries record Longitud 500 and keep Mensaje empty.
                If Length <= 4000 Then
                    ' The DECLARE is placed first so the NEWID marker is in scope for both the
                    ' INSERT and the UPDATE in the same batch.
                    SqlStr = "DECLARE @Marker nvarchar(36) = CONVERT(nvarchar(36), NEWID());" & SqlStr
                    SqlStr += String.Format(",@Marker,{0});", Length)
                    ' The UPDATE matches on the unique marker, so only the row just inserted gets
                    ' its Mensaje filled.
                    SqlStr += String.Format("UPDATE Log SET Mensaje = '{1}' WHERE Modulo = '{0}' AND Longitud = {2} AND Mensaje = @Marker;", ModuleName.Replace("'", "''"), Message.Replace("'", "''"), Length)
                Else
                    SqlStr += ",'',500);"
                    SqlStr += String.Format("UPDATE Log SET Mensaje = '' WHERE Modulo = '{0}' AND Only_Message = '{1}' AND Longitud = 500;", ModuleName.Replace("'", "''"), Message.Replace("'", "''"))
                End If

                SqlHelper.ExecuteNonQuery(SqlStr, CONFIG.SystemConnectionString)

            End If
        Catch ex As Exception
            Throw New Exception(String.Format("modAddOn.InsertDBLog => {0}", ex.Message))
        End Try

    End Sub

End Module
