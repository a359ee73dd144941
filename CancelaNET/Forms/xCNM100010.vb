' A menu form whose ribbon buttons either start a new instance of this same executable with an
' option key, or run an option in this process through CLS_Execute. Every handler follows one
' pattern. It checks bEnableEvents and clears it while it runs, so a second click that arrives
' before it finishes is ignored. It then shows a wait cursor and usually a DevExpress wait form,
' does its work inside Try, and reports any exception in a message box. In Finally it closes the
' wait form, clears the program message, and restores the cursor and the flag. The launchers pass
' the login and an option key as arguments and the password through an environment variable.
Imports CancelaNETWinForms
Imports CancelaNETWinForms.Classes
Imports DevExpress.XtraBars
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA
Namespace Forms
''' <summary>
''' Holds only ribbon and load event handlers; each handler drives its own wait form and restores
''' the shared bEnableEvents flag itself.
''' </summary>
Public Class xCNM100010

#Region "Events"

    ''' <summary>
    ''' The guard also applies at load: if bEnableEvents is already False when the form loads, the
    ''' caption is not set at all.
    ''' </summary>
    Private Sub xCNM100010_Load(sender As Object, e As EventArgs) Handles Me.Load
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Try
                'Agrego el ending de ejecucion
                ProgramMessageBarStaticItem.Caption = Me.Name

            Catch ex As Exception
                ' Every handler puts its own name in front of the exception text, so the message
                ' box shows which handler raised it.
                MessageBox.Show(String.Format("xCNM100010_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)


            Finally
                ' Finally runs on success and on failure. Without it, an exception would leave
                ' bEnableEvents False, and every handler on the form would silently ignore clicks
                ' from then on.
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub
    Private Sub MonitorCancelacionesBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles MonitorCancelacionesBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            ' The manager is created before Try so that the Catch and Finally blocks can still
            ' reach it to close and dispose it.
            Dim splashScreenManager1 As New SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                SetProgramMessage("Cargando formulario")
                'Generando el splach
                splashScreenManager1.ShowWaitForm()
                splashScreenManager1.SetWaitFormCaption("Espere un momento...")
                splashScreenManager1.SetWaitFormDescription("Cargando Formulario...")
                ' Starts another instance of this same executable and does not wait for it. It
                ' passes login and option key as one space-separated string with no quoting, so a
                ' value containing a space arrives as more than one argument; the password goes in
                ' the CANCELANET_PASSWORD variable, off the command line.
                Dim startInfo As New ProcessStartInfo(My.Application.Info.AssemblyName, String.Format("{0} MCAN", [GLOBAL].gUsuario.Login)) With {.UseShellExecute = False}
                ' The EnvironmentVariables set on ProcessStartInfo only reach the child process
                ' when UseShellExecute is False, which is why the constructor sets it that way.
                startInfo.EnvironmentVariables("CANCELANET_PASSWORD") = [GLOBAL].gUsuario.Password
                ' Process.Start returns as soon as the child is launched. The wait form is
                ' therefore closed in Finally right after the launch, not when the new window
                ' appears.
                Process.Start(startInfo)
            Catch ex As Exception
                ' The wait form is closed before the message box is shown so it cannot sit over
                ' the box. Finally checks IsSplashFormVisible again, so the form is not closed
                ' twice.
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                MessageBox.Show(String.Format("MonitorCancelacionesBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                ' The form is closed before Dispose. Dispose runs on every path, because each
                ' click builds a new manager.
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                splashScreenManager1.Dispose()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub
    Private Sub PendientesClientesBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles PendientesClientesBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim splashScreenManager1 As New SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                SetProgramMessage("Cargando formulario")
                'Generando el splach
                splashScreenManager1.ShowWaitForm()
                splashScreenManager1.SetWaitFormCaption("Espere un momento...")
                splashScreenManager1.SetWaitFormDescription("Cargando Formulario...")
                ' This launcher adds a third argument. For a login ABC, the child receives the
                ' arguments "ABC PCAN 0", split on spaces like the other launchers.
                Dim startInfo As New ProcessStartInfo(My.Application.Info.AssemblyName, String.Format("{0} PCAN {1}", [GLOBAL].gUsuario.Login, 0)) With {.UseShellExecute = False}
                startInfo.EnvironmentVariables("CANCELANET_PASSWORD") = [GLOBAL].gUsuario.Password
                Process.Start(startInfo)
            Catch ex As Exception
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                MessageBox.Show(String.Format("PendientesClientesBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                splashScreenManager1.Dispose()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub
    Private Sub PendientesProveedorBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles PendientesProveedorBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim splashScreenManager1 As New SplashScreenManager(Me, GetType(WaitForm1), True, False)


            Try

                SetProgramMessage("Cargando formulario")
                'Generando el splach
                splashScreenManager1.ShowWaitForm()
                splashScreenManager1.SetWaitFormCaption("Espere un momento...")
                splashScreenManager1.SetWaitFormDescription("Cargando Formulario...")
                ' Unlike the other two launchers, this one closes the wait form before
                ' Process.Start runs. The check in Finally then finds it already hidden and does
                ' nothing.
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()

                ' For a login ABC the argument string is "ABC CNAA", with no third value.
                Dim startInfo As New ProcessStartInfo(My.Application.Info.AssemblyName, String.Format("{0} CNAA", [GLOBAL].gUsuario.Login)) With {.UseShellExecute = False}
                startInfo.EnvironmentVariables("CANCELANET_PASSWORD") = [GLOBAL].gUsuario.Password
                Process.Start(startInfo)
            Catch ex As Exception
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                MessageBox.Show(String.Format("PendientesProveedorBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                splashScreenManager1.Dispose()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Runs the CHK option in this process with no wait form. The interface is blocked until
    ''' ExecuteOption returns, and bEnableEvents stays False for that whole time.
    ''' </summary>
    Private Sub CHKBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles CHKBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Try
                SetProgramMessage("Verificando tablas.")

                ' No ParameterList is set here. The report handler below uses the same CHK key but
                ' adds a parameter.
                Dim ObjCLS As New CLS_Execute With {.OptionKey = "CHK"}
                'Verifico
                ObjCLS.ExecuteOption()

            Catch ex As Exception
                MessageBox.Show(String.Format("CHKBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    Private Sub CfgBasicBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles CfgBasicBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim splashScreenManager1 As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SetProgramMessage("Abriendo configuración")
                'Generando el splach
                splashScreenManager1.ShowWaitForm()
                splashScreenManager1.SetWaitFormCaption("Espere un momento...")
                splashScreenManager1.SetWaitFormDescription("Cargando...")

                ' The wait form covers only the setup before ExecuteOption. It is closed on the
                ' next line, so it is not on screen while the option runs or shows anything.
                Dim ObjCLS As New CLS_Execute With {.OptionKey = "CFGA"}
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                ObjCLS.ExecuteOption()

            Catch ex As Exception
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                MessageBox.Show(String.Format("CfgBasicBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
                ' Here Dispose comes after the flag and cursor are restored rather than before.
                ' Every step in Finally still runs, in the order listed.
                splashScreenManager1.Dispose()
            End Try
        End If
    End Sub
    Private Sub ConfigFIELBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ConfigFIELBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim splashScreenManager1 As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SetProgramMessage("Abriendo configuración")
                'Generando el splach
                splashScreenManager1.ShowWaitForm()
                splashScreenManager1.SetWaitFormCaption("Espere un momento...")
                splashScreenManager1.SetWaitFormDescription("Cargando...")

                ' Same sequence as the basic configuration handler, but with option key J.
                Dim ObjCLS As New CLS_Execute With {.OptionKey = "J"}
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                ObjCLS.ExecuteOption()

            Catch ex As Exception
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                ' The message prefix is the same text that the basic configuration handler uses.
                MessageBox.Show(String.Format("CfgBasicBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
                splashScreenManager1.Dispose()
            End Try
        End If
    End Sub
    Private Sub ConfiguracionPacBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ConfiguracionPacBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim splashScreenManager1 As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SetProgramMessage("Abriendo configuración")
                'Generando el splach
                splashScreenManager1.ShowWaitForm()
                splashScreenManager1.SetWaitFormCaption("Espere un momento...")
                splashScreenManager1.SetWaitFormDescription("Cargando...")

                ' Same sequence again, with option key A. The wait form is closed before
                ' ExecuteOption runs.
                Dim ObjCLS As New CLS_Execute With {.OptionKey = "A"}
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                ObjCLS.ExecuteOption()

            Catch ex As Exception
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                MessageBox.Show(String.Format("CfgBasicBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
                splashScreenManager1.Dispose()
            End Try
        End If
    End Sub

    Private Sub ReporteCanceladosBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ReporteCanceladosBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim splashScreenManager1 As New SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                SetProgramMessage("Abriendo Reporte")
                'Generando el splach
                splashScreenManager1.ShowWaitForm()
                splashScreenManager1.SetWaitFormCaption("Espere un momento...")
                splashScreenManager1.SetWaitFormDescription("Cargando...")
                ' Uses the same CHK key as the table check, but with a ParameterList holding the
                ' single string "1". That list is the only difference between the two calls to
                ' CLS_Execute.
                Dim ObjCLS As New CLS_Execute With {.OptionKey = "CHK"}
                ObjCLS.ParameterList = New List(Of String) From {"1"}
                ' As in the configuration handlers, the wait form is closed before ExecuteOption.
                ' It shows only while the object and its parameters are being set up.
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                ObjCLS.ExecuteOption()
            Catch ex As Exception
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                ' This handler reports failures with the Information icon. The other handlers on
                ' the form use Warning.
                MessageBox.Show(String.Format("ReporteCanceladosBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                If splashScreenManager1.IsSplashFormVisible Then splashScreenManager1.CloseWaitForm()
                ' Dispose comes before the message and cursor are reset. The Finally order differs
                ' between handlers, but each one disposes its manager.
                splashScreenManager1.Dispose()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                ' Restoring the flag last means no other handler can start until this one has
                ' closed its wait form and cleaned up.
                bEnableEvents = True
            End Try
        End If
    End Sub

#End Region

End Class
End Namespace
