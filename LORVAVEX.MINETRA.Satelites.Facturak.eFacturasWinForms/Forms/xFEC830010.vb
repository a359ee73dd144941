Namespace Forms
    ''' <summary>
    ''' Cancellation motive dialog (007 CancelacionComprobantesForm asks it once for every invoice
    ''' without its own motive): one of SAT's motives and, for motive 01 (issued with errors, with
    ''' a relation), the UUID of the invoice that replaces it. Written for 002.
    ''' </summary>
    Public Class xFEC830010
        Inherits DevExpress.XtraEditors.XtraForm

        Public ReadOnly MotivoComboBox As New ComboBox With {.Left = 130, .Top = 12, .Width = 330, .DropDownStyle = ComboBoxStyle.DropDownList}
        Public ReadOnly UUIDTextBox As New TextBox With {.Left = 130, .Top = 42, .Width = 330}
        Public WithEvents AceptarButton As New Button With {.Left = 304, .Top = 78, .Width = 75, .Text = "Aceptar"}
        Private ReadOnly CancelarButton As New Button With {.Left = 385, .Top = 78, .Width = 75, .Text = "Cancelar", .DialogResult = DialogResult.Cancel}
        Private ReadOnly Motivos As DataTable = New Business.CLS_CFDIMotivoCancelacionBAL().GetData()

        ''' <summary>The SAT key of the chosen motive ("01".."04").</summary>
        Public Property MotivoCancelacion As String
        ''' <summary>The replacing invoice's UUID (motive 01 only, else empty).</summary>
        Public Property UUID As String = String.Empty

        Public Sub New()
            Me.Name = "xFEC830010"
            Me.Text = "Motivo de cancelación"
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ClientSize = New Size(475, 115)
            For Each row As DataRow In Motivos.Rows
                MotivoComboBox.Items.Add(String.Format("{0} - {1}", row("Clave"), row("Descripcion")))
            Next
            Me.Controls.AddRange({New Label With {.Left = 10, .Top = 15, .Width = 115, .Text = "Motivo"}, MotivoComboBox,
                                  New Label With {.Left = 10, .Top = 45, .Width = 115, .Text = "UUID sustitución"}, UUIDTextBox,
                                  AceptarButton, CancelarButton})
            Me.CancelButton = CancelarButton
        End Sub

        Private Sub AceptarButton_Click(sender As Object, e As EventArgs) Handles AceptarButton.Click
            If MotivoComboBox.SelectedIndex < 0 Then
                MessageBox.Show("Seleccione el motivo de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim clave As String = CStr(Motivos.Rows(MotivoComboBox.SelectedIndex)("Clave"))
            If clave = "01" AndAlso String.IsNullOrWhiteSpace(UUIDTextBox.Text) Then
                MessageBox.Show("El motivo 01 requiere el UUID del comprobante que sustituye al cancelado.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            MotivoCancelacion = clave
            UUID = If(clave = "01", UUIDTextBox.Text.Trim(), String.Empty)
            Me.DialogResult = DialogResult.OK
        End Sub
    End Class
End Namespace
