' Lets the user pick a user classification, change which users belong to it, and save that list
' through CLS_ClasificacionUsuario_BAL. A two-column DataTable of initials and names is created on
' load, bound to the grid, and is the one working copy that every handler reads or changes. The
' chosen classification's id is kept in the button editor's Tag. Picking a classification refills
' the table from the stored entity, the add and remove buttons edit it, and saving rebuilds the
' entity's user list from it. The Modified flag tracks unsaved edits so that switching
' classification or closing can offer to save first, and the shared bEnableEvents flag keeps
' handlers from running inside one another.
Imports LORVAVEX.MINETRA.Satelites.CancelaNET
Imports LORVAVEX.PROCNASA

Namespace Forms
Public Class UsersByClassificationForm

#Region "Form"

    ''' <summary>
    ''' Working list of the classification's members. Columns.Add with only a name creates String
    ''' columns, so INICPW and NOMBREPW are strings. Rows added here appear in UsuariosGridControl
    ''' because the grid is bound to this same table.
    ''' </summary>
    Dim dtUsuariosClasificacion As DataTable
    ''' <summary>
    ''' True after an add or remove that has not been saved. It is cleared by a successful save, by
    ''' loading a classification, and by clearing the editor with Delete or Backspace.
    ''' </summary>
    Dim Modified As Boolean

    ''' <summary>
    ''' Builds and binds the empty working table before any classification can be chosen, so the
    ''' other handlers can rely on dtUsuariosClasificacion existing.
    ''' </summary>
    Private Sub xCNC130010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Each guarded handler follows the same pattern: leave if bEnableEvents is already taken,
        ' take it, and give it back in Finally, so an exception or an early Exit Sub still
        ' re-enables events.
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        Try
            FormNameBarStaticItem.Caption = Me.Name
            dtUsuariosClasificacion = New DataTable()
            dtUsuariosClasificacion.Columns.Add("INICPW")
            dtUsuariosClasificacion.Columns.Add("NOMBREPW")
            UsuariosGridControl.DataSource = dtUsuariosClasificacion
        Catch ex As Exception
            MessageBox.Show(String.Format("xCNC130010_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            SetProgramMessage(String.Empty)
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

#End Region

#Region "GridControl"

    Private Sub AgregarSimpleButton_Click(sender As Object, e As EventArgs) Handles AgregarSimpleButton.Click
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        Try
            SetProgramMessage("Cargando usuarios...")
            ' Tag is an Object that is empty or Nothing until a classification is picked, and both
            ' count as blank here.
            If String.IsNullOrWhiteSpace(ClasificacionesButtonEdit.Tag) Then
                MessageBox.Show("Primero seleccione una clasificación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' ayudaF4x_ receives the full user table, an empty current key, a title, and the
            ' INICPW/NOMBREPW column and caption pairs. It returns the chosen row, or Nothing when
            ' none is chosen.
            Dim dtUsuario As DataTable = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetAllUsuario_()
            Dim drUsuarioSeleccionado As DataRow = Funciones.ayudaF4x_(dtUsuario, String.Empty, "Ayuda de usuarios", "INICPW",
                                                                       "Iniciales", "NOMBREPW", "Nombre", "", "", "", "")
            If drUsuarioSeleccionado IsNot Nothing Then
                ' Duplicate check by initials. Single quotes are doubled so the filter stays a
                ' valid literal; for example, O'NEIL becomes 'O''NEIL'.
                Dim drSearchUsuario() As DataRow = dtUsuariosClasificacion.Select(String.Format("INICPW = '{0}'", drUsuarioSeleccionado("INICPW").ToString().Replace("'", "''")))
                If drSearchUsuario IsNot Nothing AndAlso drSearchUsuario.Length > 0 Then
                    MessageBox.Show(String.Format("Ya existe el usuario {0}.", drUsuarioSeleccionado("NOMBREPW").ToString().Trim()), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                dtUsuariosClasificacion.Rows.Add(drUsuarioSeleccionado("INICPW").ToString().Trim(), drUsuarioSeleccionado("NOMBREPW").ToString().Trim())
                Modified = True
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("AgregarSimpleButton_Click: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            SetProgramMessage(String.Empty)
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    Private Sub QuitarSimpleButton_Click(sender As Object, e As EventArgs) Handles QuitarSimpleButton.Click
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        Try
            SetProgramMessage("Quitando registro...")
            ' Group rows in the grid are not data rows, so they are left out of the selection.
            Dim selected_rows As New List(Of Integer)
            For Each row As Integer In UsuariosGridView.GetSelectedRows()
                If Not UsuariosGridView.IsGroupRow(row) Then
                    selected_rows.Add(row)
                End If
            Next
            If selected_rows.Count > 0 Then
                ' Only the first remaining selected row is confirmed and removed, even when
                ' several rows are selected.
                If MessageBox.Show(String.Format("¿Quitar al usuario {0}?", UsuariosGridView.GetRowCellValue(selected_rows(0), "NOMBREPW").ToString()), "Usuario", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' Deleting through the view removes the row from the bound table. These rows
                    ' were never accepted, so they leave Rows entirely and are not included in the
                    ' next save.
                    UsuariosGridView.DeleteRow(selected_rows(0))
                    Modified = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("QuitarSimpleButton_Click: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            SetProgramMessage(String.Empty)
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

#End Region

#Region "RibbonControl"

    Private Sub GuardarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles GuardarBarButtonItem.ItemClick
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        Try
            SetProgramMessage("Guardando...")
            ' Both a classification and at least one member are required, so this form never saves
            ' an empty member list.
            If String.IsNullOrWhiteSpace(ClasificacionesButtonEdit.Tag) Then
                MessageBox.Show("No se ha seleccionado una clasificación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If dtUsuariosClasificacion Is Nothing OrElse dtUsuariosClasificacion.Rows.Count <= 0 Then
                MessageBox.Show(String.Format("No se ha incluido ningún usuario en la clasificación <{0}>.", ClasificacionesButtonEdit.Text), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' Tag holds the NUM_DOC value stored when the classification was picked, and CInt
            ' turns it into the entity id. The entity is reloaded here so its other fields are
            ' kept and only the user list is replaced.
            Dim clasificacionId As Integer = CInt(ClasificacionesButtonEdit.Tag)
            Dim cls_clasificacion_bus As New BusinessLayer.CLS_ClasificacionUsuario_BAL()
            Dim clasificacion As EntityObjects.CLS_ClasificacionUsuario_Info = cls_clasificacion_bus.GetEntityObject(clasificacionId)
            If clasificacion Is Nothing Then
                MessageBox.Show(String.Format("No se encontro la clasificación <{0}>", ClasificacionesButtonEdit.Text), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If dtUsuariosClasificacion IsNot Nothing AndAlso dtUsuariosClasificacion.Rows.Count > 0 Then
                ' The list is rebuilt from scratch, so the saved membership is exactly the table's
                ' rows in table order. Only the initials are stored; names are looked up again
                ' when the classification is loaded.
                clasificacion.Usuarios = New List(Of EntityObjects.CLS_ClasificacionUsuario_Info.DetailsInfo)
                For Each DataRow As DataRow In dtUsuariosClasificacion.Rows
                    Dim newDetail As New EntityObjects.CLS_ClasificacionUsuario_Info.DetailsInfo
                    newDetail.Usuario_ = DataRow.Item("INICPW")
                    clasificacion.Usuarios.Add(newDetail)
                Next
            End If
            cls_clasificacion_bus.Save(clasificacion)
            ' Reached only if Save did not throw. A failure leaves Modified set, so the save
            ' prompts still appear later.
            Modified = False
            MessageBox.Show("Guardado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(String.Format("GuardarBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            SetProgramMessage(String.Empty)
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

#End Region

#Region "Editors"

    Private Sub ClasificacionesButtonEdit_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ClasificacionesButtonEdit.ButtonClick
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        Try
            ' Answering Yes saves and then returns without opening the picker, so the user must
            ' click again to switch. Answering No continues, and the unsaved edits are lost when a
            ' new choice refills the table.
            If Modified Then
                Dim result As DialogResult = MessageBox.Show(String.Format("Se han modificado los usuarios de la clasificación <{0}>. ¿Desea guardar los cambios?", ClasificacionesButtonEdit.Text), "Guardar", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result = Windows.Forms.DialogResult.Yes Then
                    ' The save handler checks bEnableEvents itself, so the flag is released around
                    ' PerformClick and taken back afterwards. Finally restores it in the end.
                    bEnableEvents = True
                    GuardarBarButtonItem.PerformClick()
                    bEnableEvents = False
                    Exit Sub
                End If
            End If
            SetProgramMessage("Cargando clasificaciones...")
            Dim cls_clasificacion_bus As New BusinessLayer.CLS_ClasificacionUsuario_BAL()
            Dim dtClasificaciones As DataTable = cls_clasificacion_bus.GetSimpleHelpTable()
            ' Tag starts as Nothing, so it is replaced with an empty string before being passed to
            ' the lookup as the current key.
            If ClasificacionesButtonEdit.Tag Is Nothing Then ClasificacionesButtonEdit.Tag = String.Empty
            Dim drClasificacionSeleccionada As DataRow = Funciones.ayudaF4x_(dtClasificaciones, ClasificacionesButtonEdit.Tag, "AYUDA DE CLASIFICACIONES", "NUM_DOC", "Folio",
                                                                             "Clasificacion", "Clasificación", "", "", "", "")
            If drClasificacionSeleccionada IsNot Nothing Then
                ClasificacionesButtonEdit.Tag = drClasificacionSeleccionada("NUM_DOC")
                ClasificacionesButtonEdit.Text = CStr(drClasificacionSeleccionada("Clasificacion"))
                ' The old members are cleared before loading, so the table only ever holds one
                ' classification's users.
                dtUsuariosClasificacion.Rows.Clear()
                Dim clasificacionId As Integer = CInt(ClasificacionesButtonEdit.Tag)
                Dim clasificacion As EntityObjects.CLS_ClasificacionUsuario_Info = cls_clasificacion_bus.GetEntityObject(clasificacionId)
                If clasificacion IsNot Nothing AndAlso clasificacion.Usuarios IsNot Nothing AndAlso clasificacion.Usuarios.Count > 0 Then
                    ' All users are fetched once to resolve the names of every stored initial. An
                    ' initial with no match is still added, with an empty name, so it is kept on
                    ' the next save.
                    Dim dtAllUsuarios As DataTable = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetAllUsuario_()
                    For Each userDetail As EntityObjects.CLS_ClasificacionUsuario_Info.DetailsInfo In clasificacion.Usuarios
                        Dim nombreUsuario As String = String.Empty
                        If dtAllUsuarios IsNot Nothing AndAlso dtAllUsuarios.Rows.Count > 0 Then
                            Dim arrSearchUsuarios() As DataRow = dtAllUsuarios.Select(String.Format("INICPW = '{0}'", Replace(userDetail.Usuario_, "'", "''")))
                            If arrSearchUsuarios IsNot Nothing AndAlso arrSearchUsuarios.Length > 0 Then
                                nombreUsuario = CStr(arrSearchUsuarios(0)("NOMBREPW"))
                            End If
                        End If
                        dtUsuariosClasificacion.Rows.Add(userDetail.Usuario_, nombreUsuario)
                    Next
                End If
                Modified = False
            End If
        Catch ex As Exception
            ' On any failure the selection and the list are reset together, so Tag and the table
            ' never refer to different classifications.
            ClasificacionesButtonEdit.Tag = String.Empty
            ClasificacionesButtonEdit.Text = String.Empty
            dtUsuariosClasificacion.Rows.Clear()
            MessageBox.Show(String.Format("ClasificacionesButtonEdit_ButtonClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            SetProgramMessage(String.Empty)
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Double-click and F4 both raise the button's click, so they go through the same guarded
    ''' handler and save prompt.
    ''' </summary>
    Private Sub ClasificacionesButtonEdit_DoubleClick(sender As Object, e As EventArgs) Handles ClasificacionesButtonEdit.DoubleClick
        ClasificacionesButtonEdit.PerformClick(Nothing)
    End Sub

    Private Sub ClasificacionesButtonEdit_KeyDown(sender As Object, e As KeyEventArgs) Handles ClasificacionesButtonEdit.KeyDown
        Select Case e.KeyCode
            Case Keys.F4
                ClasificacionesButtonEdit.PerformClick(Nothing)
                Exit Select
            ' Delete and Backspace clear the selection and the member list at once and reset
            ' Modified, discarding unsaved edits without a prompt. This handler does not check
            ' bEnableEvents.
            Case Keys.Delete, Keys.Back
                ClasificacionesButtonEdit.Text = String.Empty
                ClasificacionesButtonEdit.Tag = String.Empty
                dtUsuariosClasificacion.Rows.Clear()
                Modified = False
                Exit Select
            Case Else
                Exit Select
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Offers to save pending edits before closing. e.Cancel is never set, so the form still closes
    ''' if the user answers No or the save fails, and those edits are lost.
    ''' </summary>
    Private Sub xCNC130010_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Try
            If Modified Then
                Dim result As DialogResult = MessageBox.Show(String.Format("Se han modificado los usuarios de la clasificación <{0}>. ¿Desea guardar los cambios?", ClasificacionesButtonEdit.Text), "Guardar", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result = Windows.Forms.DialogResult.Yes Then
                    ' Releases and retakes bEnableEvents around the save, as in the classification
                    ' picker, so the save handler's own guard lets it run.
                    bEnableEvents = True
                    GuardarBarButtonItem.PerformClick()
                    bEnableEvents = False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("xCNC130010_FormClosing: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            bEnableEvents = True
        End Try
    End Sub
End Class
End Namespace
