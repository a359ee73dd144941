Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook

    ''' <summary>
    ''' The F4 help of an editor (007 InternalCancellationForm): runs the help definition's
    ''' SqlStatement (table dbTabEst) on the system database, lists its rows and writes the
    ''' KeyField of the row the user picks into the editor that asked (sender). With MultiSelect
    ''' the picked keys are joined with commas; Filter, when given, narrows the rows (DataView
    ''' RowFilter); ConnectionString defaults to the system database.
    ''' </summary>
    Public Class CLS_PERFORMHELP

        Public ReadOnly Property Sender As Object
        Public ReadOnly Property HelpInfo As CLS_TabEstInfo
        Public ReadOnly Property MultiSelect As Boolean
        Public ReadOnly Property Filter As String
        Public ReadOnly Property KeyColumnIndex As Integer
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <param name="keyColumnIndex">Column of the result written back when the help has no KeyField.</param>
        Public Sub New(sender As Object, helpInfo As CLS_TabEstInfo, multiSelect As Boolean, filter As String, keyColumnIndex As Integer)
            Me.Sender = sender
            Me.HelpInfo = helpInfo
            Me.MultiSelect = multiSelect
            Me.Filter = filter
            Me.KeyColumnIndex = keyColumnIndex
        End Sub

        ''' <summary>The rows the help lists.</summary>
        Public Function GetRows() As DataTable
            Dim table As DataTable = SqlHelper.ExecuteDatatable(HelpInfo.SqlStatement, ConnectionString)
            If Not String.IsNullOrWhiteSpace(Filter) Then
                Dim view As New DataView(table) With {.RowFilter = Filter}
                table = view.ToTable()
            End If
            Return table
        End Function

        ''' <summary>Shows the rows; OK (or a double click) writes the picked key into Sender. Returns the key, or Nothing when cancelled.</summary>
        Public Function PerformHelp() As String
            Dim table As DataTable = GetRows()
            Dim keyColumn As String = If(Not String.IsNullOrWhiteSpace(HelpInfo.KeyField) AndAlso table.Columns.Contains(HelpInfo.KeyField),
                                         HelpInfo.KeyField, table.Columns(Math.Min(Math.Max(KeyColumnIndex, 0), table.Columns.Count - 1)).ColumnName)
            Using dialog As New Form With {.Text = HelpInfo.Description, .StartPosition = FormStartPosition.CenterParent, .Size = New Size(600, 400), .Name = "PerformHelpForm"}
                Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .MultiSelect = MultiSelect,
                                                   .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .DataSource = table, .Name = "HelpGrid"}
                Dim ok As New Button With {.Text = "Aceptar", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                AddHandler grid.CellDoubleClick, Sub() dialog.DialogResult = DialogResult.OK
                dialog.Controls.Add(grid)
                dialog.Controls.Add(ok)
                dialog.AcceptButton = ok
                If dialog.ShowDialog() <> DialogResult.OK OrElse grid.SelectedRows.Count = 0 Then Return Nothing
                Dim keys = grid.SelectedRows.Cast(Of DataGridViewRow)().OrderBy(Function(r) r.Index).
                    Select(Function(r) Convert.ToString(DirectCast(r.DataBoundItem, DataRowView)(keyColumn))).ToList()
                Dim value As String = If(MultiSelect, String.Join(",", keys), keys(0))
                If TypeOf Sender Is DevExpress.XtraEditors.BaseEdit Then
                    DirectCast(Sender, DevExpress.XtraEditors.BaseEdit).EditValue = value
                ElseIf TypeOf Sender Is Control Then
                    DirectCast(Sender, Control).Text = value
                End If
                Return value
            End Using
        End Function

    End Class

End Namespace
