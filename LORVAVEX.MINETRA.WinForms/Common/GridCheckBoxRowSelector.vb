Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace Common

    ''' <summary>
    ''' Adds a check box column in front of a grid view's columns; the rows checked in it are the
    ''' selection, kept in the order they were checked.
    ''' </summary>
    Public Class GridCheckBoxRowSelector

        ''' <summary>
        ''' WithEvents is needed so that View_CustomUnboundColumnData below receives this view's
        ''' events.
        ''' </summary>
        Private WithEvents View As GridView
        Private ReadOnly CheckColumn As GridColumn
        ''' <summary>
        ''' Holds the row objects the view passes as e.Row, in the order they were checked. The
        ''' check column's values come only from this list.
        ''' </summary>
        Private ReadOnly Selection As New ArrayList

        Public Sub New(ByVal View As GridView)
            Me.View = View
            ' The column is unbound, so it has no field in the data source; the view asks for and
            ' stores its values through CustomUnboundColumnData. VisibleIndex 0 puts it first.
            Me.CheckColumn = New GridColumn With {
                .FieldName = "CheckMarkSelection",
                .Name = "CheckMarkSelectionGridColumn",
                .Caption = " ",
                .UnboundType = DevExpress.Data.UnboundColumnType.Boolean,
                .ColumnEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit(),
                .Width = 30,
                .Visible = True,
                .VisibleIndex = 0
            }
            View.Columns.Add(Me.CheckColumn)
        End Sub

        Public ReadOnly Property SelectedCount As Integer
            Get
                Return Me.Selection.Count
            End Get
        End Property

        Public Function GetSelectedRow(ByVal Index As Integer) As Object
            ' Index runs from 0 to SelectedCount-1, where 0 is the row checked first; any other
            ' index makes the ArrayList throw.
            Return Me.Selection(Index)
        End Function

        Public Sub ClearSelection()
            Me.Selection.Clear()
            ' RefreshData makes the view read the check column again, so every box shows
            ' unchecked.
            Me.View.RefreshData()
        End Sub

        Private Sub View_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles View.CustomUnboundColumnData
            If e.Column IsNot Me.CheckColumn Then Return
            If e.IsGetData Then
                ' A row is checked exactly when its object is in Selection.
                e.Value = Me.Selection.Contains(e.Row)
            ElseIf e.IsSetData Then
                If CBool(e.Value) Then
                    ' Checking a row already in the list does not add it twice. Unchecking and
                    ' checking again moves the row to the end of the order.
                    If Not Me.Selection.Contains(e.Row) Then Me.Selection.Add(e.Row)
                Else
                    Me.Selection.Remove(e.Row)
                End If
            End If
        End Sub
    End Class
End Namespace
