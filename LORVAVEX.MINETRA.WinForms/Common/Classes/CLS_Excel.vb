Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Namespace Common.Classes

    ''' <summary>
    ''' Exports what a grid shows (visible columns, captions and displayed text, in the grid's
    ''' order) to a spreadsheet file in the temporary folder and opens it in the spreadsheet
    ''' program. The file is written and opened by LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.
    ''' </summary>
    Public Class CLS_Excel

        ''' <summary>Returns the path of the file written.</summary>
        Public Shared Function ExportAndOpenExcelFile(ByVal Grid As GridControl) As String
            ' The grid's main view becomes a table of display text, and that table goes through
            ' the DataTable overload; the written path is returned.
            Return ExportAndOpenExcelFile(GridToTable(Grid))
        End Function

        Public Shared Function ExportAndOpenExcelFile(ByVal Grid As DataGridView) As String
            Return ExportAndOpenExcelFile(GridToTable(Grid))
        End Function

        ''' <summary>
        ''' The caller's table is written as it stands, and its TableName names the file.
        ''' </summary>
        Public Shared Function ExportAndOpenExcelFile(ByVal Table As DataTable) As String
            ' The file name is the table name, or "Export" when it is empty, then an underscore
            ' and the time to the millisecond. A table "gcClientes" gives "gcClientes_" plus 17
            ' digits and ".xlsx" in the temp folder, so repeated exports don't overwrite each
            ' other.
            Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), String.Format("{0}_{1:yyyyMMddHHmmssfff}.xlsx", If(String.IsNullOrEmpty(Table.TableName), "Export", Table.TableName), Now))
            ' Any nonzero result from Save2ExcelFile counts as failure, and the exception is
            ' thrown before anything is opened.
            If LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.Save2ExcelFile(Table, FileName) <> 0 Then
                Throw New Exception(String.Format("No fue posible generar el archivo {0}", FileName))
            End If
            LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.OpenExcelFile(FileName)
            Return FileName
        End Function

        ''' <summary>
        ''' Only a GridView main view is read; other view kinds raise the exception below.
        ''' </summary>
        Private Shared Function GridToTable(ByVal Grid As GridControl) As DataTable
            Dim View As GridView = TryCast(Grid.MainView, GridView)
            If View Is Nothing Then Throw New Exception("El grid no tiene una vista de datos.")
            Dim Table As New DataTable(If(String.IsNullOrEmpty(Grid.Name), "Export", Grid.Name))
            ' VisibleColumns holds only the shown columns, in their on-screen order, so hidden
            ' columns are left out and the sheet's column order matches the grid.
            Dim Columns = View.VisibleColumns.Cast(Of Columns.GridColumn)().ToList()
            For Each Column In Columns
                ' Every column is String because the cells carry display text, not raw values. An
                ' empty caption falls back to FieldName.
                Table.Columns.Add(UniqueName(Table, If(String.IsNullOrEmpty(Column.Caption), Column.FieldName, Column.Caption)), GetType(String))
            Next
            ' Row handles 0 to DataRowCount-1 are the data rows that pass the current filter, in
            ' the view's sort order. Group rows are not included.
            For RowHandle As Integer = 0 To View.DataRowCount - 1
                Table.Rows.Add(Columns.Select(Function(c) CObj(View.GetRowCellDisplayText(RowHandle, c))).ToArray())
            Next
            Return Table
        End Function

        Private Shared Function GridToTable(ByVal Grid As DataGridView) As DataTable
            Dim Table As New DataTable(If(String.IsNullOrEmpty(Grid.Name), "Export", Grid.Name))
            ' The grid's own order is followed here: hidden columns are dropped and the rest are
            ' sorted by DisplayIndex, which may differ from their collection order.
            Dim Columns = Grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
            For Each Column In Columns
                Table.Columns.Add(UniqueName(Table, If(String.IsNullOrEmpty(Column.HeaderText), Column.Name, Column.HeaderText)), GetType(String))
            Next
            For Each Row As DataGridViewRow In Grid.Rows
                ' The blank new-row placeholder at the bottom of an editable grid is not data.
                If Row.IsNewRow Then Continue For
                ' Cells are found by the column's Index in the collection, not its position in the
                ' reordered list. FormattedValue gives the text as the grid shows it.
                Table.Rows.Add(Columns.Select(Function(c) CObj(Convert.ToString(Row.Cells(c.Index).FormattedValue))).ToArray())
            Next
            Return Table
        End Function

        ''' <summary>
        ''' Two columns with the same header would clash in the DataTable, so a number is appended.
        ''' "Total", "Total" and "Total" become "Total", "Total (2)" and "Total (3)".
        ''' </summary>
        Private Shared Function UniqueName(ByVal Table As DataTable, ByVal Name As String) As String
            Dim Result As String = Name
            Dim i As Integer = 1
            While Table.Columns.Contains(Result)
                i += 1
                Result = String.Format("{0} ({1})", Name, i)
            End While
            Return Result
        End Function
    End Class
End Namespace
