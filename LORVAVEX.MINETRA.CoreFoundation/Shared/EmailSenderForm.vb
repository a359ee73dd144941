Imports LORVAVEX.PROCNASA.EntityObjects

Namespace [Shared]

    ''' <summary>
    ''' Dialog that edits the mail server settings of a CLS_EmailSenderInfo (server, port, SSL,
    ''' login, password). OK copies the fields back into EmailSenderInfo; Cancel leaves it as it was.
    ''' </summary>
    Public Class EmailSenderForm
        Inherits Form

        ''' <summary>
        ''' Set before showing the dialog. If it is Nothing, OnLoad creates an empty instance, and
        ''' OK writes into that instance.
        ''' </summary>
        Public Property EmailSenderInfo As CLS_EmailSenderInfo

        Friend ReadOnly ServerTextBox As New TextBox With {.Name = "ServerTextBox", .Width = 220}
        ''' <summary>
        ''' The range is the range of TCP port numbers. OnLoad clamps the stored port into it.
        ''' </summary>
        Friend ReadOnly PortUpDown As New NumericUpDown With {.Name = "PortUpDown", .Minimum = 1, .Maximum = 65535, .Width = 80}
        Friend ReadOnly SslCheckBox As New CheckBox With {.Name = "SslCheckBox", .Text = "Usar SSL", .AutoSize = True}
        Friend ReadOnly LoginTextBox As New TextBox With {.Name = "LoginTextBox", .Width = 220}
        Friend ReadOnly PasswordTextBox As New TextBox With {.Name = "PasswordTextBox", .Width = 220, .UseSystemPasswordChar = True}
        ''' <summary>
        ''' Giving the buttons a DialogResult makes a click set the form's DialogResult and close
        ''' the modal dialog.
        ''' </summary>
        Friend ReadOnly OkButton As New Button With {.Name = "OkButton", .Text = "Aceptar", .DialogResult = DialogResult.OK}
        ''' <summary>
        ''' The underscore avoids a clash with the Form.CancelButton property, which is assigned
        ''' from this field in the constructor.
        ''' </summary>
        Friend ReadOnly CancelButton_ As New Button With {.Name = "CancelButton", .Text = "Cancelar", .DialogResult = DialogResult.Cancel}

        Public Sub New()
            Text = "Configuración de correo"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink
            ' With two columns, each AddRow fills one row: the caption on the left, the editor on
            ' the right.
            Dim layout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(10)}
            AddRow(layout, "Servidor SMTP:", ServerTextBox)
            AddRow(layout, "Puerto:", PortUpDown)
            ' The empty caption keeps the check box in the editor column.
            AddRow(layout, "", SslCheckBox)
            AddRow(layout, "Usuario:", LoginTextBox)
            AddRow(layout, "Contraseña:", PasswordTextBox)
            Dim buttons As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Fill}
            ' With right-to-left flow the first control added, Cancel, sits at the right edge and
            ' OK sits to its left.
            buttons.Controls.AddRange({CancelButton_, OkButton})
            layout.Controls.Add(buttons)
            ' The button row spans both columns, so it sits under the caption and editor columns
            ' together.
            layout.SetColumnSpan(buttons, 2)
            Controls.Add(layout)
            ' Enter triggers OK and Escape triggers Cancel.
            AcceptButton = OkButton
            CancelButton = CancelButton_
        End Sub

        Private Shared Sub AddRow(layout As TableLayoutPanel, caption As String, editor As Control)
            layout.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
            layout.Controls.Add(editor)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If EmailSenderInfo Is Nothing Then EmailSenderInfo = New CLS_EmailSenderInfo()
            ServerTextBox.Text = EmailSenderInfo.SmtpServer
            ' NumericUpDown.Value throws outside Minimum..Maximum, so the stored port is clamped
            ' first. An unset port 0 shows as 1, and 70000 shows as 65535.
            PortUpDown.Value = Math.Min(Math.Max(EmailSenderInfo.SmtpPort, 1), 65535)
            SslCheckBox.Checked = EmailSenderInfo.EnableSSL
            LoginTextBox.Text = EmailSenderInfo.SmtpLogin
            PasswordTextBox.Text = EmailSenderInfo.SmtpPassword
        End Sub

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            ' Closing with the title-bar X leaves DialogResult at Cancel, so only OK copies the
            ' fields back.
            If DialogResult = DialogResult.OK Then
                EmailSenderInfo.SmtpServer = ServerTextBox.Text.Trim()
                EmailSenderInfo.SmtpPort = CInt(PortUpDown.Value)
                EmailSenderInfo.EnableSSL = SslCheckBox.Checked
                EmailSenderInfo.SmtpLogin = LoginTextBox.Text.Trim()
                ' Server and login are trimmed, but the password is copied as typed, so leading or
                ' trailing spaces in it are kept.
                EmailSenderInfo.SmtpPassword = PasswordTextBox.Text
            End If
            ' The base call comes after the copy, so FormClosing handlers already see the updated
            ' settings.
            MyBase.OnFormClosing(e)
        End Sub

    End Class

End Namespace
