' Opens an attached dashboard when a user clicks the attachment column of the dashboard grid. The
' handler reads the current row's "Anexo" cell and treats it as a numeric Id or as a name to look
' up, builds the matching CLS_DashBoard, and shows it in a modal frmSucursales flagged as an
' attachment. The inherited flag bContinua blocks re-entry while one click is being handled.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.WinForms

Public Class ctrlDashBoard
    Inherits CTRL_DashBoard


    ''' <summary>
    ''' Runs only while bContinua is True and sets it to False at once, so a second click during the
    ''' dialog is ignored. The Finally block resets it, so an exception cannot leave the grid
    ''' locked.
    ''' </summary>
    Protected Overrides Sub dgvDashBoard_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)

        Dim lDashBoardAnexoId As Integer
        Dim oDashBoardAnexo As CLS_DashBoard = Nothing
        If bContinua Then

            Try
                bContinua = False
                Me.Cursor = Cursors.WaitCursor

                ' Acts only on data rows, only when the clicked column is the Anexxe column (names
                ' compared trimmed and case-insensitively), and only when the current row's
                ' "Anexo" cell has text.
                If e.RowIndex >= 0 AndAlso Me.dgvDashBoard.CurrentRow IsNot Nothing AndAlso dgvDashBoard.Columns(e.ColumnIndex).Name.Trim.ToUpper = Anexxe.Name.Trim.ToUpper AndAlso
                    Not String.IsNullOrEmpty(Me.dgvDashBoard.CurrentRow.Cells("Anexo").Value.ToString.Trim) Then

                    ' A positive numeric text is taken directly as the Id, so "12" loads dashboard
                    ' 12. Any other text, including "0" or a negative number, is searched as a
                    ' name among DAP-type dashboards with status Alta, and the first match is
                    ' used.
                    If IsNumeric(Me.dgvDashBoard.CurrentRow.Cells("Anexo").Value.ToString.Trim) AndAlso CInt(Me.dgvDashBoard.CurrentRow.Cells("Anexo").Value.ToString.Trim) > 0 Then
                        lDashBoardAnexoId = CInt(Me.dgvDashBoard.CurrentRow.Cells("Anexo").Value.ToString.Trim)
                        oDashBoardAnexo = New CLS_DashBoard(lDashBoardAnexoId)
                    Else
                        Dim oDashBoardAnexoLst As List(Of CLS_DashBoard) = CLS_DashBoard.FindBy(New CLS_DashBoard With {.Name = Me.dgvDashBoard.CurrentRow.Cells("Anexo").Value.ToString.Trim, .MenuType = CLS_DashBoard.eMenuType.DAP, .Status = CLS_DashBoard.eStatus.Alta})
                        If oDashBoardAnexoLst IsNot Nothing AndAlso oDashBoardAnexoLst.Count > 0 Then
                            lDashBoardAnexoId = oDashBoardAnexoLst(0).Id
                            oDashBoardAnexo = oDashBoardAnexoLst(0)
                        End If
                    End If

                    ' lDashBoardAnexoId stays 0 when neither path finds a dashboard, and then
                    ' nothing opens.
                    If lDashBoardAnexoId > 0 Then
                        Using frmAnexo As New frmSucursales
                            With frmAnexo

                                ' For parent dashboards whose Id is in this fixed list, the
                                ' attachment takes the parent's workspace, workspace Id and column
                                ' configuration instead of its own.
                                If DashBoard.Id = 524 Or DashBoard.Id = 525 Or DashBoard.Id = 533 Or
                               DashBoard.Id = 534 Or DashBoard.Id = 530 Or DashBoard.Id = 531 Or
                               DashBoard.Id = 377 Or DashBoard.Id = 379 Or
                               DashBoard.Id = 381 Or DashBoard.Id = 382 Or
                               DashBoard.Id = 387 Or DashBoard.Id = 388 Or DashBoard.Id = 389 Or
                               DashBoard.Id = 403 Or DashBoard.Id = 404 Or DashBoard.Id = 405 Or DashBoard.Id = 383 Then
                                    oDashBoardAnexo.WorkSpace = DashBoard.WorkSpace
                                    oDashBoardAnexo.WorkSpaceId = DashBoard.WorkSpace.Id
                                    oDashBoardAnexo.ColumnsConfiguration = DashBoard.ColumnsConfiguration
                                End If

                                .DashBoard = oDashBoardAnexo
                                ' DirectCast requires the hosting form to be a frmSucursales; any
                                ' other host raises InvalidCastException, which the Catch reports.
                                .DashBoardType = DirectCast(Me.FindForm, frmSucursales).DashBoardType
                                .DashBoardAnexo = True
                                ' ShowDialog blocks until the attachment form closes; the Using
                                ' block then disposes it.
                                .ShowDialog()

                            End With
                        End Using
                        Me.dgvDashBoard.ClearSelection()
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("dgvDashBoard_CellContentClick: " & ex.Message)
            Finally
                Me.Cursor = Cursors.Default
                bContinua = True
            End Try

        End If

    End Sub
End Class
