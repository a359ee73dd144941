Imports LORVAVEX.PROCNASA.BackgroundTask

' Members of CancelacionFacturasForm that its other pieces call: AssingRowsMssgs, which gives
' the overdue requests still in process their row message.
Partial Public Class CancelacionFacturasForm

    ''' <summary>
    ''' Background pass after the first load (callback "SHOWFORM"): every request still in process
    ''' (status 6) that was made 24 hours ago or more and has no message yet gets the overdue note,
    ''' sent row by row as SETROWMESSAGE - the same rule RowStyle paints in yellow.
    ''' </summary>
    Private Sub AssingRowsMssgs()
        Try
            Dim table As DataTable = Nothing
            FacturasGridControl.Invoke(Sub() table = TryCast(FacturasGridControl.DataSource, DataTable))
            If table Is Nothing OrElse Not table.Columns.Contains("MENSAJE") Then Exit Sub
            For Each row As DataRow In table.Rows
                If IsDBNull(row("EstatusCancelacion".ToUpper)) OrElse CInt(row("EstatusCancelacion".ToUpper)) <> 6 Then Continue For
                If IsDBNull(row("FechaSolicitudCancelacion".ToUpper)) OrElse Not String.IsNullOrWhiteSpace(row("MENSAJE").ToString) Then Continue For
                If Now.Subtract(CDate(row("FechaSolicitudCancelacion".ToUpper))) >= New TimeSpan(24, 0, 0) Then
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SETROWMESSAGE", .Obj = row, .StrValue = "Ya pasaron más de 24 horas sin responder."})
                End If
            Next
        Catch ex As Exception
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = String.Format("AssingRowsMssgs: {0}", ex.Message)})
        End Try
    End Sub

End Class
