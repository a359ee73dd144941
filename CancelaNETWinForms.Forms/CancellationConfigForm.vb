' Edits and saves the general configuration used for cancellations: a PAC for queries, a CFD
' version and a production flag. On load, the form creates the business-layer object, loads the
' configuration into the shared MOD_General.gGeneralConfig and copies it into the controls. On
' save, the form validates first. ReadControls then writes the controls back into that same shared
' object, and the business layer persists it before the form closes. The bEnableEvents flag keeps
' a second save click from running while one is in progress.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.WinForms

Public Class CancellationConfigForm


    ''' <summary>
    ''' Created in the load handler and reused by the save handler, so saving depends on load having
    ''' run first.
    ''' </summary>
    Public GralConfigBal As BusinessLayer.CLS_GeneralConfigBAL

    ''' <summary>
    ''' PACs accepted by FormIsValid, which compares the PAC combo's selected index against these
    ''' enum values.
    ''' </summary>
    Private availablePACs() As ePSECFDI = {ePSECFDI.InvoiceONE, ePSECFDI.WebSiempre}

    Private Sub xFEC115010_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            FormNameBarStaticItem.Caption = Me.Name

            'Initializing 
            GralConfigBal = New BusinessLayer.CLS_GeneralConfigBAL
            ' Replaces the shared configuration object, so any code reading gGeneralConfig
            ' afterwards sees what was loaded here.
            MOD_General.gGeneralConfig = GralConfigBal.LoadGeneralConfiguracion()

            FillControls()
        Catch ex As Exception
            MessageBox.Show(String.Format("xFEC115010_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub


    Private Sub GuardarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles GuardarBarButtonItem.ItemClick
        If Not bEnableEvents Then
            Exit Sub
        End If
        ' Cleared before any exit path is taken; the Finally block sets it back even when
        ' validation fails and Exit Sub runs.
        Me.bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        ' A new wait-form manager is made on each click and is shown only after validation passes,
        ' which is why every close is guarded by IsSplashFormVisible.
        Dim SplashScreenManager1 As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
        Try
            If Not FormIsValid() Then
                Exit Sub
            Else
                SplashScreenManager1.ShowWaitForm()
                SplashScreenManager1.SetWaitFormCaption("Espere un momento...")
                SplashScreenManager1.SetWaitFormDescription("Guardando...")

                SetProgramMessage("Guardando cambios en BD")
                ' Copies the control values into gGeneralConfig before Save, so the object passed
                ' to Save holds the edited values.
                ReadControls()

                GralConfigBal.Save(MOD_General.gGeneralConfig)
                If SplashScreenManager1.IsSplashFormVisible Then
                    SplashScreenManager1.CloseWaitForm()
                End If
                MessageBox.Show("Configuración guardada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Close()
            End If
        Catch ex As Exception
            If SplashScreenManager1.IsSplashFormVisible Then
                SplashScreenManager1.CloseWaitForm()
            End If
            MessageBox.Show(String.Format("GuardarBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            If SplashScreenManager1.IsSplashFormVisible Then
                SplashScreenManager1.CloseWaitForm()
            End If
            SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub


    Private Sub FillControls()
        Try
            Dim EnumValues As String()
            ' Combo items are the enum names in the order GetNames returns them. The stored
            ' numeric setting is used directly as the selected index, and ReadControls stores the
            ' index back the same way.
            EnumValues = System.Enum.GetNames(GetType(ePSECFDI))
            PSECFDIComboBoxEdit.Properties.Items.AddRange(EnumValues)
            PSECFDIComboBoxEdit.SelectedIndex = MOD_General.gGeneralConfig.PSECFDIconsultas

            EnumValues = System.Enum.GetNames(GetType(eCFDVersion))
            VersionCFDComboBoxEdit.Properties.Items.AddRange(EnumValues)
            VersionCFDComboBoxEdit.SelectedIndex = MOD_General.gGeneralConfig.CFDVersion

            EnProduccionCheckEdit.Checked = MOD_General.gGeneralConfig.CFDIEnProduccion
        Catch ex As Exception
            MessageBox.Show(String.Format("FillControls: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub


    Private Sub ReadControls()
        Try
            MOD_General.gGeneralConfig.PSECFDIconsultas = PSECFDIComboBoxEdit.SelectedIndex
            MOD_General.gGeneralConfig.CFDVersion = VersionCFDComboBoxEdit.SelectedIndex
            MOD_General.gGeneralConfig.CFDIEnProduccion = EnProduccionCheckEdit.Checked

        Catch ex As Exception
            MessageBox.Show(String.Format("ReadControls: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Function FormIsValid() As Boolean
        Try
            ErrorProvider1.Clear()
            ' Rejects both no selection (-1) and the first entry (0).
            If VersionCFDComboBoxEdit.SelectedIndex <= 0 Then
                VersionCFDComboBoxEdit.Focus()
                ErrorProvider1.SetError(VersionCFDComboBoxEdit, "Campo obligatorio")
                MessageBox.Show("No se ha seleccionado la versión de CFD. Es necesario para poder realizar las cancelaciones en el SAT.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            ' Only index 5 passes; for example, index 3 clears the first check but stops here.
            If Not VersionCFDComboBoxEdit.SelectedIndex = 5 Then
                VersionCFDComboBoxEdit.Focus()
                ErrorProvider1.SetError(VersionCFDComboBoxEdit, "Requerido Version_4_0_CFDI_PAC_2022")
                MessageBox.Show("Actualmente la versión requerida por el SAT es Version_4_0_CFDI_PAC_2022.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            If PSECFDIComboBoxEdit.SelectedIndex < 0 Then
                PSECFDIComboBoxEdit.Focus()
                ErrorProvider1.SetError(PSECFDIComboBoxEdit, "Campo obligatorio")
                MessageBox.Show("No se ha seleccionado un PAC. Es necesario para poder realizar las consultas en el SAT.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            ' Passes only when the selected index equals the numeric value of InvoiceONE or
            ' WebSiempre; any other index gives a count of 0.
            If availablePACs.ToList.FindAll(Function(x) x = PSECFDIComboBoxEdit.SelectedIndex).Count <= 0 Then
                PSECFDIComboBoxEdit.Focus()
                ErrorProvider1.SetError(PSECFDIComboBoxEdit, "Requerido InvoiceOne o WsSmarter")
                MessageBox.Show("Por el momento solo InvoiceOne y WsSmarter cuenta con los servicios requeridos.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            Return True
        Catch ex As Exception
            ' The error is wrapped with the method name and rethrown, so the save handler's Catch
            ' shows it and nothing is saved.
            Throw New Exception(String.Format("FormIsValid: {0}", ex.Message))
        End Try


    End Function

End Class
