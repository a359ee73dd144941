' Runs the main menu form. On its first activation it checks the global user's login and ends the
' application if the login is missing or empty. Each enabled menu item builds a MenuOptions with a
' code and a parameter list and runs it. The shared bContinua flag blocks a second click while an
' option is running. The month-close and silent-generation items only show a message box.
Imports Consoft.CLogic
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA
Imports System.Data.SqlClient
Public Class BM101110
    Private Sub BM101110_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' bInicio is cleared at once, so the login check runs only on the first activation while
        ' the flag is set.
        If Not bInicio Then Return
        bInicio = False
        Try
            Cursor = Cursors.WaitCursor

            ' End stops the whole process, not just this form, when there is no user, no login or
            ' an empty login.
            If gUsuario Is Nothing OrElse _
                gUsuario.Login Is Nothing OrElse _
                gUsuario.Login = "" Then End

        Catch ex As Exception
            MessageBox.Show("PM100010_Activated: " & ex.Message)
        Finally
            ' This sits in Finally, so the progress bar is hidden and the cursor restored even
            ' when the check throws.
            stapgbProgress.Visible = False
            Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub mnuSucursales_Click(sender As Object, e As EventArgs) Handles mnuSucursales.Click
        ' This returns at once if another option is still running, because bContinua is false
        ' while one runs.
        If Not bContinua Then Return


        Try
            bContinua = False
            Cursor = Cursors.WaitCursor

            Dim oOption As New MenuOptions("AA")
            oOption.ParameterList = New List(Of String)
            oOption.ParameterList.Add("S")
            oOption.ParameterList.Add("326")
            oOption.PerformOption()

        Catch ex As Exception
            MessageBox.Show("mnuSucursales_Click: " & ex.Message)
        Finally
            Cursor = Cursors.Default
            ' bContinua is restored in Finally, so a failing option does not leave every menu item
            ' disabled.
            bContinua = True
        End Try
    End Sub

    Private Sub mnuCierreMes_Click(sender As Object, e As EventArgs) Handles mnuCierreMes.Click
        MessageBox.Show("PerformCalculaBooksCierreMes")

    End Sub

    Private Sub mnuGeneraSilencioso_Click(sender As Object, e As EventArgs) Handles mnuGeneraSilencioso.Click
        MessageBox.Show("PerformGeneraCuadernoEnSilencioso")
    End Sub

    Private Sub mnuRepConsejo_Click(sender As Object, e As EventArgs) Handles mnuRepConsejo.Click
        If Not bContinua Then Return

        Try
            bContinua = False
            Cursor = Cursors.WaitCursor


            Dim oOption As New MenuOptions("AD")

            ' The list is created empty, so option AD runs with no parameters.
            oOption.ParameterList = New List(Of String)

            oOption.PerformOption()

        Catch ex As Exception
            MessageBox.Show("mnuRepConsejo_Click: " & ex.Message)
        Finally
            Cursor = Cursors.Default
            bContinua = True
        End Try

    End Sub
    Private Sub mnuTableroStandard_Click(sender As Object, e As EventArgs) Handles mnuTableroStandard.Click
        If Not bContinua Then Return

        Try
            bContinua = False
            Cursor = Cursors.WaitCursor


            Dim oOption As New MenuOptions("AZ")

            oOption.ParameterList = New List(Of String)
            oOption.ParameterList.Add("326") 'Depto TI 

            oOption.PerformOption()

        Catch ex As Exception
            MessageBox.Show("mnuTableroStandard_Click: " & ex.Message)
        Finally
            Cursor = Cursors.Default
            bContinua = True
        End Try
    End Sub

End Class
