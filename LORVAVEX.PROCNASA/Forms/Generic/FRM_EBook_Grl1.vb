Namespace Forms.Generic

    ''' <summary>
    ''' Base window of the data-capture screens: a title on top, a work area (grpAreaTrabajo)
    ''' and a button strip (grpBotones, holding btnCancelar) inside pnlPantalla, and a status
    ''' bar with a status panel and a message panel.
    ''' </summary>
    Public Class FRM_EBook_Grl1
        Inherits Form

        Protected Friend WithEvents lblTitulo As Label
        Protected Friend WithEvents pnlPantalla As Panel
        Protected Friend WithEvents grpAreaTrabajo As GroupBox
        Protected Friend WithEvents grpBotones As GroupBox
        Public WithEvents btnCancelar As Button
        Protected Friend WithEvents stbEstatus As StatusBar
        Protected Friend WithEvents StbpnlEstatus As StatusBarPanel
        Protected Friend WithEvents StbpnlMensaje As StatusBarPanel

        Public Sub New()
            lblTitulo = New Label()
            pnlPantalla = New Panel()
            grpAreaTrabajo = New GroupBox()
            grpBotones = New GroupBox()
            btnCancelar = New Button()
            stbEstatus = New StatusBar()
            StbpnlEstatus = New StatusBarPanel()
            StbpnlMensaje = New StatusBarPanel()

            Me.SuspendLayout()

            lblTitulo.Name = "lblTitulo"
            lblTitulo.Dock = DockStyle.Top
            lblTitulo.Height = 32
            lblTitulo.TextAlign = ContentAlignment.MiddleCenter
            lblTitulo.Font = New Font("Arial", 12.0!, FontStyle.Bold)

            btnCancelar.Name = "btnCancelar"
            btnCancelar.Text = "&Cancelar"
            btnCancelar.Size = New Size(104, 32)
            btnCancelar.Location = New Point(648, 16)
            btnCancelar.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            btnCancelar.Font = New Font("Arial", 8.25!, FontStyle.Bold)

            grpBotones.Name = "grpBotones"
            grpBotones.Dock = DockStyle.Bottom
            grpBotones.Height = 56
            grpBotones.Controls.Add(btnCancelar)

            grpAreaTrabajo.Name = "grpAreaTrabajo"
            grpAreaTrabajo.Dock = DockStyle.Fill

            pnlPantalla.Name = "pnlPantalla"
            pnlPantalla.Dock = DockStyle.Fill
            pnlPantalla.Controls.Add(grpAreaTrabajo)
            pnlPantalla.Controls.Add(grpBotones)

            StbpnlEstatus.Name = "StbpnlEstatus"
            StbpnlEstatus.Width = 150
            StbpnlMensaje.Name = "StbpnlMensaje"
            StbpnlMensaje.AutoSize = StatusBarPanelAutoSize.Spring
            stbEstatus.Name = "stbEstatus"
            stbEstatus.ShowPanels = True
            stbEstatus.Panels.AddRange(New StatusBarPanel() {StbpnlEstatus, StbpnlMensaje})

            Me.Controls.Add(pnlPantalla)
            Me.Controls.Add(lblTitulo)
            Me.Controls.Add(stbEstatus)
            Me.ClientSize = New Size(774, 544)
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' A form that disposes itself while shown by ShowDialog is closed instead (Mono leaves its
        ''' owner disabled otherwise); the caller's Dispose after ShowDialog releases it.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso Me.Modal Then
                Me.Close()
                Return
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
