' Opens a voucher when the user clicks a non-empty cell in either voucher column of the grid. It
' reads the row's receptor and id, then awaits DownloadAndOpenVoucher with the clicked column's
' field name while a splash is shown. The bEnableEvents flag and the disabled buttons block
' further clicks until the outer Finally restores both.
Imports CancelaNET
Imports CancelaNET.Comun
Imports CancelaNET.Tipos
Imports CancelaNETCORE

Imports LORVAVEX.MINETRA

Imports LORVAVEX.MINETRA.Tipos

Imports LORVAVEX.Data

Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraLayout
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Data.Filtering

Partial Public Class CancellationForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Eventos"

    Private Async Sub ComprobantesGridView_Click(sender As Object, e As EventArgs) Handles ComprobantesGridView.Click
        ' The Await lets the UI keep running, so this flag drops re-entrant clicks until the
        ' handler finishes.
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Try
            EnableButtons(False)
            Dim view As GridView = TryCast(sender, GridView)
            ' Click carries no coordinates, so the cursor's screen position is converted to grid
            ' coordinates for hit testing.
            Dim point As Point = view.GridControl.PointToClient(Control.MousePosition)
            Dim hitInfo As GridHitInfo = view.CalcHitInfo(point)
            If hitInfo.InRowCell AndAlso (hitInfo.Column Is HasRequestVoucherGridColumn OrElse hitInfo.Column Is HasCancellationVoucherGridColumn) Then
                Dim cellValue As Object = view.GetRowCellValue(hitInfo.RowInfo.RowHandle, hitInfo.Column)
                ' An empty or whitespace cell means there is no voucher to open.
                If cellValue IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(cellValue.ToString()) Then
                    Dim receptorValue As Object = view.GetRowCellValue(hitInfo.RowInfo.RowHandle, ReceptorGridColumn)
                    Dim receptor As String = If(receptorValue Is Nothing, "", receptorValue.ToString())
                    Dim idValue As Object = view.GetRowCellValue(hitInfo.RowInfo.RowHandle, IdGridColumn)
                    Dim voucherId As Integer = If(idValue Is Nothing AndAlso IsNumeric(idValue), 0, Convert.ToInt32(idValue))
                    splash.Show("Espere un momento", "Cargando acuse...")
                    Try
                        ' A Nothing task is skipped instead of awaited.
                        Dim downloadTask As Task = DownloadAndOpenVoucher(receptor, voucherId, hitInfo.Column.FieldName)
                        If downloadTask IsNot Nothing Then
                            Await downloadTask
                        End If
                    Finally
                        ' Runs even when the download throws; the exception then reaches the outer
                        ' Catch.
                        splash.Hide()
                    End Try
                End If
            End If
        Catch ex As Exception
            ' Errors are shown here because an Async Sub has no caller that could catch them.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            EnableButtons(True)
            bEnableEvents = True
        End Try
    End Sub

#End Region

End Class
