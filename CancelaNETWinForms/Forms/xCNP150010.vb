' Shows the support documents for one receipt UUID in a grid with a find panel, and lets the user
' add, edit, delete and download them. The caller must set UUID before the form loads. Load then
' creates the business-layer object, and every later action uses that same instance. Add and Edit
' pass the UUID (and, for Edit, the focused row) to an xCNP160010 dialog and reload the grid only
' when it returns OK. Delete and Download call the business layer directly.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects

Namespace Forms
Public Class xCNP150010
    ''' <summary>
    ''' Assigned only in the Load handler; LoadSupportsDocuments and the Delete and Download
    ''' handlers depend on it.
    ''' </summary>
    Private SupportDocumentBAL As CLS_SupportDocument_BAL

#Region "Properties"
    ''' <summary>
    ''' The only filter used when querying documents, and it is passed on to the xCNP160010 dialog;
    ''' if it is null or empty, LoadSupportsDocuments throws.
    ''' </summary>
    Public Property UUID As String
#End Region

#Region "Methods"
    ''' <summary>
    ''' Sends the business layer a filter object that carries only the UUID and binds the returned
    ''' list straight to the grid. Any failure is rethrown with the method name prefixed, so a
    ''' caller's handler shows text such as "xCNP150010_Load: LoadSupportsDocuments: Se debe
    ''' especificar...".
    ''' </summary>
    Private Sub LoadSupportsDocuments()
        Try
            If String.IsNullOrEmpty(Me.UUID) Then
                Throw New Exception("Se debe especificar el UUID del comprobante del cual desplegar sus documentos")
            End If
            Dim oSupportDocumentInfo As New CLS_SupportDocument_Info With {
                .UUID = Me.UUID
            }
            Dim oListSupportDocumentInfo As List(Of CLS_SupportDocument_Info) = SupportDocumentBAL.FindBy(oSupportDocumentInfo)
            SupportDocumentGridControl.DataSource = oListSupportDocumentInfo
            ' Makes the view re-read the list just assigned, which matters on each reload
            ' triggered by Add, Edit or Delete.
            SupportDocumentGridControl.RefreshDataSource()
        Catch ex As Exception
            Throw New Exception(String.Format("LoadSupportsDocuments: {0}", ex.Message))
        End Try
    End Sub
#End Region

#Region "Form Events"
    Private Sub xCNP150010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Both flags are lowered while the body runs and raised again in Finally, even after an
        ' error, so the button handlers are not left disabled.
        If Me.bStart Then
            Me.bStart = False
            If Me.bEnableEvents Then
                Try
                    bEnableEvents = False
                    Me.Cursor = Cursors.WaitCursor
                    Me.FormNameBarStaticItem.Caption = Me.Name
                    SetProgramMessage("Obteniendo informacion de los documentos de soporte")
                    ' Must be assigned before LoadSupportsDocuments, which calls FindBy on it.
                    SupportDocumentBAL = New CLS_SupportDocument_BAL
                    SupportDocumentGridView.ShowFindPanel()
                    Me.LoadSupportsDocuments()

                Catch ex As Exception
                    ' Load errors, including an empty UUID, end up in this information box; the
                    ' form still opens, just without grid data.
                    MessageBox.Show("xCNP150010_Load: " & ex.Message, "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                Finally
                    Me.bStart = True
                    Me.bEnableEvents = True
                    Me.SetProgramMessage("")
                    Me.Cursor = Cursors.Default
                End Try
            End If
        End If
    End Sub
#End Region

#Region "Buttons"
    Private Sub AgregarBarButton_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AgregarBarButton.ItemClick
        ' While another handler has cleared bEnableEvents, this click is ignored rather than
        ' queued.
        If bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            Try
                Using oNewxCNP160010 As New xCNP160010
                    oNewxCNP160010.UUID = UUID
                    ' The grid is reloaded only on OK, so a cancelled dialog triggers no query.
                    If oNewxCNP160010.ShowDialog() = DialogResult.OK Then
                        LoadSupportsDocuments()
                    End If
                End Using
            Catch ex As Exception
                MessageBox.Show("AgregarBarButton_ItemClick: " & ex.Message, "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub EditarBarButton_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles EditarBarButton.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            Try
                ' With no focused row, for example on an empty grid, the click does nothing.
                If SupportDocumentGridView.GetFocusedRow() IsNot Nothing Then
                    Using oNewxCNP160010 As New xCNP160010
                        oNewxCNP160010.UUID = UUID
                        ' GetFocusedRow returns the bound list item, which is cast back to the
                        ' entity type that LoadSupportsDocuments bound.
                        oNewxCNP160010.SupportDocumentInfo = CType(SupportDocumentGridView.GetFocusedRow(), CLS_SupportDocument_Info)
                        If oNewxCNP160010.ShowDialog() = DialogResult.OK Then
                            LoadSupportsDocuments()
                        End If
                    End Using
                End If
            Catch ex As Exception
                MessageBox.Show("EditarBarButton_ItemClick : " & ex.Message, "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub EliminarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles EliminarBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            Try
                If SupportDocumentGridView.GetFocusedRow() IsNot Nothing Then
                    Dim oSupportDocumentInfo As CLS_SupportDocument_Info = CType(SupportDocumentGridView.GetFocusedRow(), CLS_SupportDocument_Info)
                    If MessageBox.Show("¿Realmente desea eliminar el documento?", "Confirmación", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        ' Deletes by Id only. The grid is reloaded before the success message so
                        ' the row is gone when the message appears. If the reload fails, the error
                        ' box shows even though Delete has already run.
                        SupportDocumentBAL.Delete(oSupportDocumentInfo.Id)
                        LoadSupportsDocuments()
                        MessageBox.Show("Registro Eliminado Correctamente", "Información",
                                   MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("EliminarBarButtonItem_ItemClick : " & ex.Message, "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub DescargarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles DescargarBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            Try
                If SupportDocumentGridView.GetFocusedRow() IsNot Nothing Then
                    Dim oSupportDocumentInfo As CLS_SupportDocument_Info = CType(SupportDocumentGridView.GetFocusedRow(), CLS_SupportDocument_Info)
                    Dim sDocument As String = oSupportDocumentInfo.Document
                    ' A row without stored content raises an exception that the Catch turns into
                    ' an information box, so no save dialog opens.
                    If String.IsNullOrEmpty(sDocument) Then
                        Throw New Exception("El registro seleccionado no contiene un documento cargado")
                    End If
                    ' The save dialog's suggested name comes from GetFileName applied to the
                    ' Document value; the user may change it before DownloadFile writes to the
                    ' chosen path.
                    Dim sFileName As String = SupportDocumentBAL.GetFileName(sDocument)
                    SaveFileDialog1.Title = "Guardar"
                    SaveFileDialog1.FileName = String.Format("{0}", sFileName)
                    SaveFileDialog1.Filter = "Todos los archivos (*.*)|*.*"
                    If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                        SupportDocumentBAL.DownloadFile(oSupportDocumentInfo.Id, SaveFileDialog1.FileName)
                        MessageBox.Show("Archivo descargado exitosamente", "Información",
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("DescargarBarButtonItem_ItemClick : " & ex.Message, "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                Cursor = Cursors.Default
            End Try
        End If
    End Sub
#End Region

End Class
End Namespace
