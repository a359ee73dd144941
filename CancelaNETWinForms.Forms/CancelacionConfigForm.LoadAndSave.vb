Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects

' Members of CancelacionConfigForm that load and save its settings: the settings file name, the
' Load handler and the handlers of the "Guardar", hour and company buttons (GuardarBarButtonItem,
' AgregarSimpleButton, QuitarHoraSimpleButton, AddProjectSimpleButton, RemoveProjectSimpleButton).
' They use FillControls, ReadControls and FormIsValid from the form's other pieces.
Partial Public Class CancelacionConfigForm

    ''' <summary>The settings file of this project, as the monitors read it.</summary>
    Private ReadOnly Property ConfigFileName As String
        Get
            Return String.Format("CancelacionConfig_{0}.xml", ProjectId)
        End Get
    End Property

    ''' <summary>
    ''' Uses the configuration the caller set (xCNP100010) or else the project's settings file
    ''' (created with the defaults when missing), fills the project lookup from the license and
    ''' shows the settings in list mode.
    ''' </summary>
    Private Sub CancelacionConfigForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            FormNameBarStaticItem.Caption = Me.Name
            If CancelacionConfigInfo Is Nothing Then
                CancelacionConfigInfo = New CLS_CancelacionConfig_Info().LoadOrSaveFromFile(ConfigFileName)
            End If
            LoadProjectsFromLicense()
            FillControls()
            ' The first option means previous months are never rejected (count 0).
            If CancelacionConfigInfo.GeneralConfig.RejectPrevious > 0 Then
                RadioButton2.Checked = True
            Else
                RadioButton1.Checked = True
            End If
            DisableControls()
        Catch ex As Exception
            MessageBox.Show(String.Format("CancelacionConfigForm_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>Opens the entry panel for a new RFC / project pair (OkSimpleButton adds it).</summary>
    Private Sub AddProjectSimpleButton_Click(sender As Object, e As EventArgs) Handles AddProjectSimpleButton.Click
        If bEnableEvents Then EnableControls()
    End Sub

    ''' <summary>Adds the hour of HoraDiariaTimeEdit to the daily hours at which the monitors query.</summary>
    Private Sub AgregarSimpleButton_Click(sender As Object, e As EventArgs) Handles AgregarSimpleButton.Click
        If Not bEnableEvents Then Exit Sub
        Try
            CancelacionConfigInfo.DailyHours.Add(New CancelacionConfigDailyHours With {.Hour = CDate(HoraDiariaTimeEdit.EditValue)})
            HorasGridControl.RefreshDataSource()
        Catch ex As Exception
            MessageBox.Show(String.Format("AgregarSimpleButton_Click: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>Removes the checked daily hours, or the focused one when none is checked.</summary>
    Private Sub QuitarHoraSimpleButton_Click(sender As Object, e As EventArgs) Handles QuitarHoraSimpleButton.Click
        If Not bEnableEvents Then Exit Sub
        Try
            Dim rowHandles As Integer() = GridView1.GetSelectedRows()
            If rowHandles.Length = 0 Then rowHandles = {GridView1.FocusedRowHandle}
            For Each dailyHour In rowHandles.Select(Function(rowHandle) TryCast(GridView1.GetRow(rowHandle), CancelacionConfigDailyHours)).ToList()
                If dailyHour IsNot Nothing Then CancelacionConfigInfo.DailyHours.Remove(dailyHour)
            Next
            HorasGridControl.RefreshDataSource()
        Catch ex As Exception
            MessageBox.Show(String.Format("QuitarHoraSimpleButton_Click: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>Removes the focused RFC / project pair.</summary>
    Private Sub RemoveProjectSimpleButton_Click(sender As Object, e As EventArgs) Handles RemoveProjectSimpleButton.Click
        If Not bEnableEvents Then Exit Sub
        Try
            Dim project = TryCast(ProjectsGridView.GetFocusedRow(), CancelacionConfigProjectsConfig)
            If project IsNot Nothing Then CancelacionConfigInfo.ProjectsConfig.Remove(project)
            ProjectsGridControl.RefreshDataSource()
        Catch ex As Exception
            MessageBox.Show(String.Format("RemoveProjectSimpleButton_Click: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the form, copies the controls into CancelacionConfigInfo and writes it to the
    ''' project's settings file; an invalid form saves nothing.
    ''' </summary>
    Private Sub GuardarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles GuardarBarButtonItem.ItemClick
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        Try
            If Not FormIsValid() Then Exit Sub
            SetProgramMessage("Guardando configuración")
            ReadControls()
            CancelacionConfigInfo.SaveToFile(ConfigFileName)
            MessageBox.Show("Configuración guardada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(String.Format("GuardarBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            SetProgramMessage(String.Empty)
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

End Class
