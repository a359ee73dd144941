Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects

Namespace Forms
''' <summary>
''' Editor of one supporting document of a receipt, opened by xCNP150010 (Agregar / Editar). No
''' class of the program answers this code, so it is written from its callers: UUID is set before
''' it opens, SupportDocumentInfo only when an existing document is edited; OK stores the
''' description and the chosen file in the book SupportDocument and closes with DialogResult.OK.
''' </summary>
Public Class xCNP160010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Save throws when this is Nothing or empty, and it is written into the UUID field on both
    ''' insert and update.
    ''' </summary>
    Public Property UUID As String
    ''' <summary>
    ''' Nothing makes Save insert a new row; otherwise its Id selects the row to update, and Load
    ''' copies its Description and Document into the text boxes.
    ''' </summary>
    Public Property SupportDocumentInfo As CLS_SupportDocument_Info

    Friend WithEvents DescriptionTextBox As New TextBox With {.Left = 110, .Top = 12, .Width = 330}
    ''' <summary>
    ''' Read-only, so the text changes only through Load or the browse dialog. Save treats it as a
    ''' new file only when it names a file that exists.
    ''' </summary>
    Friend WithEvents DocumentTextBox As New TextBox With {.Left = 110, .Top = 42, .Width = 290, .ReadOnly = True}
    Friend WithEvents BrowseButton As New Button With {.Left = 405, .Top = 41, .Width = 35, .Text = "..."}
    Friend WithEvents OkButton As New Button With {.Left = 284, .Top = 80, .Width = 75, .Text = "Aceptar"}
    ''' <summary>
    ''' Its DialogResult closes the dialog without calling Save. OkButton has none, so the form
    ''' stays open when Save fails.
    ''' </summary>
    Friend WithEvents CancelButton1 As New Button With {.Left = 365, .Top = 80, .Width = 75, .Text = "Cancelar", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "xCNP160010"
        Me.Text = "Documento de soporte"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(455, 115)
        Me.Controls.AddRange({New Label With {.Left = 10, .Top = 15, .Width = 95, .Text = "Descripción"}, DescriptionTextBox,
                              New Label With {.Left = 10, .Top = 45, .Width = 95, .Text = "Documento"}, DocumentTextBox, BrowseButton,
                              OkButton, CancelButton1})
        ' Enter clicks OkButton and Esc clicks CancelButton1, so both keys follow the same paths
        ' as the buttons.
        Me.AcceptButton = OkButton
        Me.CancelButton = CancelButton1
    End Sub

    Private Sub xCNP160010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Load runs before the form is shown, so SupportDocumentInfo must be assigned before
        ' ShowDialog for the fields to be filled.
        If SupportDocumentInfo IsNot Nothing Then
            DescriptionTextBox.Text = SupportDocumentInfo.Description
            DocumentTextBox.Text = SupportDocumentInfo.Document
        End If
    End Sub

    Private Sub BrowseButton_Click(sender As Object, e As EventArgs) Handles BrowseButton.Click
        Using dialog As New OpenFileDialog With {.Filter = "Todos los archivos (*.*)|*.*"}
            ' Cancelling the dialog keeps whatever path was already in the box.
            If dialog.ShowDialog(Me) = DialogResult.OK Then DocumentTextBox.Text = dialog.FileName
        End Using
    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        Try
            Save()
            ' Reached only when Save returns without throwing. Setting DialogResult closes the
            ' modal form.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ' The validation errors from Save arrive here too, and the dialog stays open so the
            ' user can correct the input.
            MessageBox.Show("xCNP160010: " & ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>Inserts or updates the document; a newly chosen file is attached to its Document field.</summary>
    Public Sub Save()
        If String.IsNullOrEmpty(UUID) Then Throw New Exception("Se debe especificar el UUID del comprobante")
        ' On edit, the box holds the stored Document text. If that text is not an existing file,
        ' nothing is uploaded and the text is written back unchanged.
        Dim isNewFile As Boolean = IO.File.Exists(DocumentTextBox.Text)
        ' A new document needs a real file, while an edit may keep the stored one.
        If SupportDocumentInfo Is Nothing AndAlso Not isNewFile Then Throw New Exception("Seleccione el documento a cargar")
        ' All three fields are sent on every save, so an update also rewrites Document with the
        ' box text.
        Dim values As New List(Of CLS_FieldValues) From {
            New CLS_FieldValues(CLS_SupportDocument_Info.FieldNames.UUID, UUID),
            New CLS_FieldValues(CLS_SupportDocument_Info.FieldNames.Description, DescriptionTextBox.Text),
            New CLS_FieldValues(CLS_SupportDocument_Info.FieldNames.Document, DocumentTextBox.Text)}
        Dim bal As New CLS_SupportDocument_BAL
        Dim id As Integer
        If SupportDocumentInfo Is Nothing Then
            ' The returned id keys the file upload below.
            id = Functions.InsertinBook(CLS_SupportDocument_BAL.BookName, values, Nothing, bal.ConnectionString)
        Else
            id = Functions.UpdateinBook(CLS_SupportDocument_BAL.BookName, values, Nothing, SupportDocumentInfo.Id, bal.ConnectionString)
        End If
        If isNewFile Then
            ' The book id is looked up by name on each save that uploads a file.
            Dim bookId As Integer = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book With {.ConnectionString = bal.ConnectionString}.GetId(CLS_SupportDocument_BAL.BookName)
            Dim attachments As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_FileFieldAttachmentBAL With {.ConnectionString = bal.ConnectionString}
            ' The current user's initials are passed, or an empty string when no global user is
            ' set.
            attachments.UploadFile(bookId, "E", id, CLS_SupportDocument_Info.FieldNames.Document,
                                   If(LORVAVEX.PROCNASA.GLOBAL.gUsuario IsNot Nothing, LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales, String.Empty), DocumentTextBox.Text)
        End If
    End Sub
End Class
End Namespace
