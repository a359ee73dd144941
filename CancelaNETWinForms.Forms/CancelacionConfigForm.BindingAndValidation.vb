' Edits the CLS_CancelacionConfig_Info held in CancelacionConfigInfo. FillControls copies its
' general settings, daily hours and project list into the editors and grids, and ReadControls
' writes the editors back into GeneralConfig. Projects are added in memory through a side panel
' that EnableControls opens and DisableControls collapses and clears; OkSimpleButton_Click rejects
' a project id or RFC already in ProjectsConfig. LoadProjectsFromLicense feeds the project id
' lookup from deserialized projects. Handlers share the bEnableEvents flag to ignore events that
' fire while another handler is running.
Imports DevExpress.Data.ODataLinq.Helpers
Imports DevExpress.XtraEditors
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Shared
Imports LORVAVEX.MINETRA.Satelites.eFacturas.WinForms
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.GUARDATA.CORE.LINQ.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.EntityObjects
Imports ASP = LORVAVEX.MINETRA.Presentation.WinForms

Partial Public Class CancelacionConfigForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Bound to CancelacionConfigInfo.ProjectsConfig in FillControls and refreshed after each
    ''' project is added.
    ''' </summary>
    Private WithEvents ProjectsGridControl As DevExpress.XtraGrid.GridControl

#Region "Controls"

#Region "Buttons"

    ''' <summary>
    ''' Validates the side-panel input, adds one RFC/project pair to ProjectsConfig in memory,
    ''' refreshes the grid and closes the panel; any failed check shows a message and leaves the
    ''' entry open for correction.
    ''' </summary>
    Private Sub OkSimpleButton_Click(sender As Object, e As EventArgs) Handles OkSimpleButton.Click
        If bEnableEvents = True Then
            Try
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                If String.IsNullOrEmpty(RFCTextEdit.Text) Then
                    MessageBox.Show("Falta capturar RFC", "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ' The IsNumeric check keeps the CInt calls below from failing on text; because the
                ' lookup's DisplayMember is "Id", its Text is the project id itself, e.g. "12"
                ' becomes 12.
                If String.IsNullOrEmpty(IdProjectLookUpEdit.Text) OrElse Not IsNumeric(IdProjectLookUpEdit.Text) Then
                    MessageBox.Show("Falta capturar IdProyecto", "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                'validar si IdProject ya está en uso
                If CancelacionConfigInfo.ProjectsConfig.Exists(Function(x As CancelacionConfigProjectsConfig) x.ProjectId = CInt(IdProjectLookUpEdit.Text)) Then
                    MessageBox.Show($"El IdProyecto [{IdProjectLookUpEdit.Text}] ya está en uso", "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                'validar si RFC ya está en uso
                If CancelacionConfigInfo.ProjectsConfig.Exists(Function(x As CancelacionConfigProjectsConfig) x.RFC = RFCTextEdit.Text) Then
                    MessageBox.Show($"La empresa [{RFCTextEdit.Text}] ya está en uso", "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                'grabar la info en memoria
                CancelacionConfigInfo.ProjectsConfig.Add(
                    New CancelacionConfigProjectsConfig() With {
                        .RFC = RFCTextEdit.Text,
                        .ProjectId = CInt(IdProjectLookUpEdit.Text)
                    })
                ' Without this refresh the grid would not show the newly added entry.
                ProjectsGridControl.RefreshDataSource()

                ' Clears both inputs, collapses the entry panel and re-enables Add/Remove, so the
                ' next Add starts from empty fields.
                DisableControls()
            Catch ex As Exception
                MessageBox.Show("OkSimpleButton_Click:" & ex.Message, "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                Me.Cursor = System.Windows.Forms.Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Discards whatever was typed in the entry panel; nothing is added to ProjectsConfig.
    ''' </summary>
    Private Sub CancelSimpleButton_Click(sender As Object, e As EventArgs) Handles CancelSimpleButton.Click
        If bEnableEvents = True Then
            Try
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                DisableControls()
            Catch ex As Exception
                MessageBox.Show("Error en CancelSimpleButton_Click:" & ex.Message, "Información",
              MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens the SMTP dialog preloaded with the current EmailConfig and copies its values back only
    ''' when the dialog returns OK.
    ''' </summary>
    Private Sub ConfigEmailSimpleButton_Click(sender As Object, e As EventArgs) Handles ConfigEmailSimpleButton.Click
        If bEnableEvents = True Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            Dim frmSender As EmailSenderForm
            Try
                SetProgramMessage("Configurando correo")

                frmSender = New EmailSenderForm
                frmSender.EmailSenderInfo = New CLS_EmailSenderInfo
                With frmSender.EmailSenderInfo
                    ' With no EmailConfig the dialog starts from a new, empty CLS_EmailSenderInfo.
                    If Not CancelacionConfigInfo.EmailConfig Is Nothing Then
                        .SmtpServer = CancelacionConfigInfo.EmailConfig.Server
                        .SmtpPort = CancelacionConfigInfo.EmailConfig.Port
                        .EnableSSL = CancelacionConfigInfo.EmailConfig.EnableSSL
                        .SmtpLogin = CancelacionConfigInfo.EmailConfig.Login
                        ' The stored password is ciphertext; it is decrypted only so the dialog
                        ' can show it.
                        .SmtpPassword = CLS_Encryption.Decrypt(CancelacionConfigInfo.EmailConfig.Password)
                    End If
                End With
                If frmSender.ShowDialog = DialogResult.OK Then
                    With frmSender.EmailSenderInfo
                        CancelacionConfigInfo.EmailConfig.Server = .SmtpServer
                        CancelacionConfigInfo.EmailConfig.Port = .SmtpPort
                        CancelacionConfigInfo.EmailConfig.EnableSSL = .EnableSSL
                        CancelacionConfigInfo.EmailConfig.Login = .SmtpLogin
                        ' Re-encrypted before storing, so EmailConfig keeps only the encrypted
                        ' form.
                        CancelacionConfigInfo.EmailConfig.Password = CLS_Encryption.Encrypt(.SmtpPassword)
                    End With
                End If
            Catch ex As Exception
                MessageBox.Show($"ConfigEmailSimpleButton_Click: {ex.Message}", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                ' Disposed in Finally so the dialog is released even when showing or copying
                ' throws; the Nothing check covers a failure before it was created.
                If frmSender IsNot Nothing Then frmSender.Dispose()

                SetProgramMessage(String.Empty)
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Choosing this option zeroes the previous-period count and locks both it and the period
    ''' selector.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton1.CheckedChanged
        If RadioButton1.Checked Then
            RejectPreviousMonthsSpinEdit.Value = 0
            RejectPreviousMonthsSpinEdit.Enabled = False
            cmbPeriodo.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Unlocks the previous-period count and period selector, raising the count to at least 1: a
    ''' value of 0 becomes 1, while 3 stays 3.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked Then
            If RejectPreviousMonthsSpinEdit.Value < 1 Then
                RejectPreviousMonthsSpinEdit.Value = 1
            End If
            RejectPreviousMonthsSpinEdit.Enabled = True
            cmbPeriodo.Enabled = True
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Copies every setting from CancelacionConfigInfo into the controls; CancelacionConfigInfo and
    ''' its GeneralConfig must be set first. Any error is rethrown as a new Exception whose message
    ''' starts with "FillControls:".
    ''' </summary>
    Private Sub FillControls()
        Try
            'Notificaciones
            HorasGridControl.DataSource = CancelacionConfigInfo.DailyHours

            ReintentosCSpinEdit.Value = CancelacionConfigInfo.GeneralConfig.TimeAttemp
            AttempsSpinEdit.Value = CancelacionConfigInfo.GeneralConfig.Attemps
            TimeIntervalSpinEdit.Value = CancelacionConfigInfo.GeneralConfig.TimeInterval
            AutomaticEnabledCheckEdit.Checked = CancelacionConfigInfo.GeneralConfig.AutomaticEnabled

            AfterHourSpinEdit.Value = CancelacionConfigInfo.GeneralConfig.AfterHour
            SearchForSupplierCancellationCheckEdit.Checked =
                CancelacionConfigInfo.GeneralConfig.SearchForSupplierCancellation
            SearchForClientCancellationCheckEdit.Checked = CancelacionConfigInfo.GeneralConfig.SearchForClientCancellation

            AdminEmailTextEdit.Text = CancelacionConfigInfo.GeneralConfig.AdminEmail.Trim()

            ' The grid is bound to the live collection, so entries added by OkSimpleButton_Click
            ' appear in it after RefreshDataSource.
            ProjectsGridControl.DataSource = CancelacionConfigInfo.ProjectsConfig
            ProjectsGridControl.RefreshDataSource()

            cmbOrigen.Text = CancelacionConfigInfo.GeneralConfig.DataSource '--origen


            ' EditValue and SelectedItem receive the stored objects directly, so the saved values
            ' must match what these editors hold.
            RejectPreviousMonthsSpinEdit.EditValue = CancelacionConfigInfo.GeneralConfig.RejectPrevious
            cmbPeriodo.SelectedItem = CancelacionConfigInfo.GeneralConfig.TypeRejectPrevious
            RejectAfterHoursSpinEdit.EditValue = CancelacionConfigInfo.GeneralConfig.RejectAfterHours

            MultipleSelectionCheckEdit.Checked = CancelacionConfigInfo.GeneralConfig.MultipleSelectionMode
            UniqueSupplierCheckEdit.Checked = CancelacionConfigInfo.GeneralConfig.UniqueSupplierSelection
            ' Processes pending window messages so the newly filled controls can repaint before
            ' the method returns.
            Application.DoEvents()

        Catch ex As Exception
            Throw New Exception($"FillControls: {ex.Message} ")
        End Try
    End Sub

    ''' <summary>
    ''' The reverse of FillControls, writing each control's value back into GeneralConfig;
    ''' DailyHours and ProjectsConfig are not read here because their grids are bound to those
    ''' collections directly.
    ''' </summary>
    Private Sub ReadControls()
        Try
            'notificaciones
            CancelacionConfigInfo.GeneralConfig.TimeAttemp = ReintentosCSpinEdit.Value
            CancelacionConfigInfo.GeneralConfig.Attemps = AttempsSpinEdit.Value
            CancelacionConfigInfo.GeneralConfig.AutomaticEnabled = AutomaticEnabledCheckEdit.Checked
            CancelacionConfigInfo.GeneralConfig.TimeInterval = TimeIntervalSpinEdit.Value

            CancelacionConfigInfo.GeneralConfig.AfterHour = AfterHourSpinEdit.Value
            CancelacionConfigInfo.GeneralConfig.SearchForSupplierCancellation =
                SearchForSupplierCancellationCheckEdit.Checked
            CancelacionConfigInfo.GeneralConfig.SearchForClientCancellation = SearchForClientCancellationCheckEdit.Checked

            CancelacionConfigInfo.GeneralConfig.AdminEmail = AdminEmailTextEdit.Text.Trim()

            ' Origin and admin email are trimmed before storing, so leading or trailing spaces
            ' typed by the user are not saved.
            CancelacionConfigInfo.GeneralConfig.DataSource = cmbOrigen.Text.Trim()
            ' EditValue and SelectedItem are untyped objects, assigned straight through without
            ' conversion.
            CancelacionConfigInfo.GeneralConfig.RejectPrevious = RejectPreviousMonthsSpinEdit.EditValue
            CancelacionConfigInfo.GeneralConfig.TypeRejectPrevious = cmbPeriodo.SelectedItem
            CancelacionConfigInfo.GeneralConfig.RejectAfterHours = RejectAfterHoursSpinEdit.EditValue

            CancelacionConfigInfo.GeneralConfig.MultipleSelectionMode = MultipleSelectionCheckEdit.Checked
            CancelacionConfigInfo.GeneralConfig.UniqueSupplierSelection = UniqueSupplierCheckEdit.Checked

        Catch ex As Exception
            Throw New Exception($"ReadControls: {ex.Message}")
        End Try
    End Sub

#Region "property object"
    ''' <summary>
    ''' Must be assigned before FillControls, ReadControls or any handler here runs, since all of
    ''' them read it without a Nothing check.
    ''' </summary>
    Public Property CancelacionConfigInfo As CLS_CancelacionConfig_Info

#End Region

    ''' <summary>
    ''' Returns False after switching to XtraTabPage2 and focusing the admin email field, so the
    ''' user lands on the field that failed; otherwise returns True.
    ''' </summary>
    Public Function FormIsValid()
        Try
            If String.IsNullOrWhiteSpace(AdminEmailTextEdit.Text.Trim()) Then
                XtraTabControl1.SelectedTabPage = XtraTabPage2
                AdminEmailTextEdit.Focus()
                MessageBox.Show("El correo del administrador es obligatorio.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            ' Runs only after the blank check above, so an empty address always gets the
            ' "obligatorio" message instead of this one.
            If Not CLS_Email.IsValidEmailAddress(AdminEmailTextEdit.Text.Trim()) Then
                XtraTabControl1.SelectedTabPage = XtraTabPage2
                AdminEmailTextEdit.Focus()
                MessageBox.Show("El correo del administrador no es correcto. Favor de introducir un correo válido.",
                                "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            ' Unique supplier selection forces multiple selection on; if FormIsValid runs before
            ' ReadControls, this forced value is the one written to MultipleSelectionMode.
            If UniqueSupplierCheckEdit.Checked() Then
                MultipleSelectionCheckEdit.Checked = True
            End If
            Return True

        Catch ex As Exception
            Throw New Exception($"FormIsValid: {ex.Message} ")
        End Try
    End Function


    ''' <summary>
    ''' Closes the project entry panel: locks and clears the RFC and project inputs and re-enables
    ''' Add and Remove.
    ''' </summary>
    Private Sub DisableControls()
        RFCTextEdit.Enabled = False
        IdProjectLookUpEdit.Enabled = False

        RFCTextEdit.Text = String.Empty
        IdProjectLookUpEdit.EditValue = Nothing

        SplitContainerControl1.Collapsed = True
        AddProjectSimpleButton.Enabled = True
        RemoveProjectSimpleButton.Enabled = True
    End Sub
    ''' <summary>
    ''' Opens the project entry panel with empty, editable inputs, disabling Add and Remove until OK
    ''' or Cancel closes it again.
    ''' </summary>
    Private Sub EnableControls()
        RFCTextEdit.Enabled = True
        IdProjectLookUpEdit.Enabled = True

        RFCTextEdit.Text = String.Empty
        IdProjectLookUpEdit.EditValue = Nothing

        SplitContainerControl1.Collapsed = False
        AddProjectSimpleButton.Enabled = False
        RemoveProjectSimpleButton.Enabled = False

        RFCTextEdit.Focus()
    End Sub

    ''' <summary>
    ''' Builds an Id/ConfigurationName table from the deserialized projects and binds it to the
    ''' project lookup; when the list is Nothing or empty the lookup keeps whatever data source it
    ''' had.
    ''' </summary>
    Private Sub LoadProjectsFromLicense()
        Dim projectsInfo As List(Of CLS_ProjectInfo) = Nothing
        Dim dt As DataTable

        projectsInfo = New CLS_Project().DeserializeProjects()

        If (Not projectsInfo Is Nothing AndAlso projectsInfo.Count > 0) Then
            dt = New DataTable()
            dt.Columns.Add("Id", GetType(Integer))
            dt.Columns.Add("ConfigurationName", GetType(String))

            For Each item As CLS_ProjectInfo In projectsInfo
                dt.Rows.Add(item.Id, item.ConfigurationName)
            Next

            IdProjectLookUpEdit.Properties.DataSource = dt
            IdProjectLookUpEdit.Properties.ValueMember = "Id"
            ' Displaying the Id makes the lookup's Text numeric, which the OK button's IsNumeric
            ' check and CInt depend on.
            IdProjectLookUpEdit.Properties.DisplayMember = "Id"
            IdProjectLookUpEdit.Properties.BestFitMode = DevExpress.XtraEditors.Controls.BestFitMode.BestFitResizePopup
            ' Sizes the drop-down to show every project with no scrolling, e.g. five projects give
            ' five visible rows.
            IdProjectLookUpEdit.Properties.DropDownRows = projectsInfo.Count
            IdProjectLookUpEdit.Properties.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoComplete
            ' Autocomplete searches column 1, ConfigurationName, so typing part of a name finds
            ' the project while the shown value stays the Id.
            IdProjectLookUpEdit.Properties.AutoSearchColumnIndex = 1
        End If
    End Sub
End Class
