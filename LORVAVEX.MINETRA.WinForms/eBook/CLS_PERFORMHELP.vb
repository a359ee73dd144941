Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook

    ''' <summary>
    ''' The F4 help of an editor (007 InternalCancellationForm): runs the help definition's
    ''' SqlStatement (table dbTabEst) on the system database, lists its rows and writes the
    ''' KeyField of the row the user picks into the editor that asked (sender). With multiSelect
    ''' the picked keys are joined with commas; filter, when given, narrows the rows (DataView
    ''' RowFilter); keyColumnIndex is the column written back when the help has no KeyField.
    ''' </summary>
    Public Class CLS_PERFORMHELP

        Private ReadOnly sender As Object
        Private ReadOnly helpInfo As CLS_TabEstInfo
        Private ReadOnly multiSelect As Boolean
        Private ReadOnly filter As String
        Private ReadOnly keyColumnIndex As Integer

        Public Sub New(sender As Object, helpInfo As CLS_TabEstInfo, multiSelect As Boolean, filter As String, keyColumnIndex As Integer)
            Me.sender = sender
            Me.helpInfo = helpInfo
            Me.multiSelect = multiSelect
            Me.filter = filter
            Me.keyColumnIndex = keyColumnIndex
        End Sub

        ''' <summary>Shows the rows; OK (or a double click) writes the picked key into the sender. Returns the key, or Nothing when cancelled.</summary>
        Public Function PerformHelp() As String
            Dim table As DataTable = SqlHelper.ExecuteDatatable(helpInfo.SqlStatement, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            If Not String.IsNullOrWhiteSpace(filter) Then table = New DataView(table) With {.RowFilter = filter}.ToTable()
            Dim keyColumn As String = If(Not String.IsNullOrWhiteSpace(helpInfo.KeyField) AndAlso table.Columns.Contains(helpInfo.KeyField),
                                         helpInfo.KeyField, table.Columns(Math.Min(Math.Max(keyColumnIndex, 0), table.Columns.Count - 1)).ColumnName)
            Using dialog As New Form With {.Text = helpInfo.Description, .StartPosition = FormStartPosition.CenterParent, .Size = New Size(600, 400), .Name = "PerformHelpForm"}
                Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .MultiSelect = multiSelect,
                                                   .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .DataSource = table, .Name = "HelpGrid"}
                Dim ok As New Button With {.Text = "Aceptar", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                AddHandler grid.CellDoubleClick, Sub() dialog.DialogResult = DialogResult.OK
                dialog.Controls.Add(grid)
                dialog.Controls.Add(ok)
                dialog.AcceptButton = ok
                If dialog.ShowDialog() <> DialogResult.OK OrElse grid.SelectedRows.Count = 0 Then Return Nothing
                Dim keys = grid.SelectedRows.Cast(Of DataGridViewRow)().OrderBy(Function(r) r.Index).
                    Select(Function(r) Convert.ToString(DirectCast(r.DataBoundItem, DataRowView)(keyColumn))).ToList()
                Dim value As String = If(multiSelect, String.Join(",", keys), keys(0))
                If TypeOf sender Is DevExpress.XtraEditors.BaseEdit Then
                    DirectCast(sender, DevExpress.XtraEditors.BaseEdit).EditValue = value
                ElseIf TypeOf sender Is Control Then
                    DirectCast(sender, Control).Text = value
                End If
                Return value
            End Using
        End Function

    End Class

End Namespace
