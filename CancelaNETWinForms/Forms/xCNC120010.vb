' Dialog that asks for a supplier email and comments under a caller-supplied question. The caller
' sets Email, Comments and QuestionMssg before showing the form, because Load copies them into the
' controls only once. OK validates the input, writes it back to the same properties and closes
' with DialogResult.Yes.
Imports DevExpress.XtraBars
Imports LORVAVEX.PROCNASA.BusinessLayer
Namespace Forms

Public Class xCNC120010
    Public Property Email As String
    Public Property Comments As String
    Public Property QuestionMssg As String


    ''' <summary>
    ''' Gathers every problem into one message so the user sees all of them in a single box, and
    ''' returns False if any check failed.
    ''' </summary>
    Private Function IsFormValid() As Boolean
        Dim sMssg As String = String.Empty
        If String.IsNullOrEmpty(MailTextEdit.Text) Then
            sMssg += String.Concat("Falta capturar el correo del proveedor.", vbNewLine)
        End If
        If String.IsNullOrEmpty(CommentsMemoEdit.Text) Then
            sMssg += String.Concat("Falta capturar los comentarios.", vbNewLine)
        End If

        If Not CLS_Email.IsValidEmailAddress(MailTextEdit.Text) Then
            sMssg += String.Concat("No capturó un correo válido.", vbNewLine)
        End If

        If Not String.IsNullOrEmpty(sMssg) Then
            MessageBox.Show(sMssg, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function

    Private Sub OKBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles OKBarButtonItem.ItemClick
        ' bEnableEvents serves as a re-entry guard: it is cleared while the handler runs and
        ' restored in Finally, so an exception cannot leave events disabled.
        If bEnableEvents Then
            bEnableEvents = False
            Try
                Me.Cursor = Cursors.WaitCursor
                If IsFormValid() Then
                    ' The properties change only after validation passes, so a caller that checks
                    ' for Yes reads validated text. Otherwise they keep their incoming values.
                    Me.Email = MailTextEdit.Text
                    Me.Comments = CommentsMemoEdit.Text
                    ' Callers must test for DialogResult.Yes, not OK.
                    Me.DialogResult = DialogResult.Yes
                    Me.Close()
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("OKBarButtonItem_ItemClick:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub xCNC120010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If bEnableEvents Then
            bEnableEvents = False
            Try
                Me.Cursor = Cursors.WaitCursor
                FormNameBarStaticItem.Caption = Me.Name
                MailTextEdit.Text = Email
                CommentsMemoEdit.Text = Comments
                MessageLabelControl.Text = Me.QuestionMssg
            Catch ex As Exception
                MessageBox.Show(String.Format("xCNC120010_Load:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' A failed load closes the dialog rather than showing half-filled controls.
                Me.Close()
            Finally
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub
End Class
End Namespace
