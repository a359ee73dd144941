''' <summary>
''' Shows the progress table of a long process (the table check) while the process runs on the
''' same thread: every change to the table's rows is painted at once and the row last changed is
''' kept in view.
''' </summary>
Public Class xFrmProgress
    Inherits DevExpress.XtraEditors.XtraForm

    Private WithEvents ProgressTable As DataTable
    Private ReadOnly dgvProgress As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private ReadOnly pgbProgress As New ProgressBar With {.Dock = DockStyle.Bottom, .Height = 18, .Style = ProgressBarStyle.Marquee}

    Public Sub New(ByVal ProgressTable As DataTable)
        MyBase.New()
        Me.ProgressTable = ProgressTable
        Me.Text = "Progreso"
        Me.Name = "xFrmProgress"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(520, 320)
        Me.dgvProgress.DataSource = ProgressTable
        Me.Controls.Add(Me.dgvProgress)
        Me.Controls.Add(Me.pgbProgress)
    End Sub

    Private Sub ProgressTable_RowChanged(sender As Object, e As DataRowChangeEventArgs) Handles ProgressTable.RowChanged
        If Me.IsDisposed OrElse Not Me.Visible Then Return
        Dim Index As Integer = Me.ProgressTable.Rows.IndexOf(e.Row)
        If Index >= 0 AndAlso Index < Me.dgvProgress.RowCount Then Me.dgvProgress.FirstDisplayedScrollingRowIndex = Index
        Me.Refresh()
        Application.DoEvents()
    End Sub
End Class
