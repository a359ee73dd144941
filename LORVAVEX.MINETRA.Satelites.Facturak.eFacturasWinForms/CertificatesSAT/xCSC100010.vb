Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer

Namespace Global.LORVAVEX.MINETRA.Satelites.CertificatesSAT.WinForms.Forms
    ''' <summary>
    ''' FIEL settings screen (CancelaNET option J): the FIEL's .cer, .key and password are checked and
    ''' stored as the temporary FIEL that CertificatesSAT keeps (book Aud_FielTemporal), with both files
    ''' attached to its fields where the SAT portal code reads them; the grid shows the stored one.
    ''' Placed in 002's project: no part holds CertificatesSAT's WinForms.
    ''' </summary>
    Public Class xCSC100010
        Inherits LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.BookListForm
        Public ReadOnly CerTextBox As TextBox = AddInput("CerTextBox", "Certificado FIEL (.cer)", "Certificado (*.cer)|*.cer")
        Public ReadOnly KeyTextBox As TextBox = AddInput("KeyTextBox", "Llave privada (.key)", "Llave privada (*.key)|*.key")
        Public ReadOnly PasswordTextBox As TextBox = AddInput("PasswordTextBox", "Contraseña", Password:=True)
        Public ReadOnly RfcTextBox As TextBox = AddInput("RfcTextBox", "RFC")
        Public ReadOnly SaveButton As Button = AddButton("SaveButton", "Guardar", Sub() Perform(AddressOf SaveFiel))

        Public Sub New()
            MyBase.New("xCSC100010", "Configuración FIEL", CLS_FielTemporal_DAL.BookName, "", "NUM_DOC, RFC, ValidoDe, ValidoHasta")
        End Sub

        Private Sub SaveFiel()
            Dim Fiels As New CLS_FielTemporal_BAL()
            Dim Fiel = Fiels.GetFIELInfoByTempFile(0, CerTextBox.Text, KeyTextBox.Text, PasswordTextBox.Text)
            Dim Stored = Fiels.GetFIELInfo()
            Fiel.Id = If(Stored Is Nothing, 0, Stored.Id)
            Fiel.RFC = RfcTextBox.Text.Trim().ToUpper()
            Fiel.RutaCertificado = CerTextBox.Text
            Fiel.RutaKey = KeyTextBox.Text
            Fiel.ClavePrivada = PasswordTextBox.Text
            Dim Id As Integer = Fiels.Save(Fiel)
            Dim BookId As Integer = New CLS_Book().GetId(CLS_FielTemporal_DAL.BookName)
            Dim Files As New CLS_FileFieldAttachmentBAL()
            Files.UploadFile(BookId, "E", Id, "RutaCertificado", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales, CerTextBox.Text)
            Files.UploadFile(BookId, "E", Id, "RutaKey", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales, KeyTextBox.Text)
            PasswordTextBox.Text = String.Empty
        End Sub
    End Class
End Namespace
