' Members of CancelacionCfdiForm that its other pieces call: CreateAndLoadInProcessGrid, which
' loads the pending client cancellations of every configured project into the grid.
Partial Public Class CancelacionCfdiForm

    ''' <summary>
    ''' Loads the pending (or, with OnlyInProcess, the in-process) client cancellations of every
    ''' configured project into the grid, through LoadPendientesClosure.
    ''' </summary>
    Private Sub CreateAndLoadInProcessGrid(OnlyInProcess As Boolean)
        Dim closure As New LoadPendientesClosure(Nothing) With {.IncludePending = OnlyInProcess, .Owner = Me}
        closure.LoadPendingCancelations()
    End Sub

End Class
