Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer

''' <summary>
''' Base of the eFacturas screens CancelaNET opens from its menu (certificates, folios, series, pre
''' invoices): the documents of one book in a grid, read when the form loads. Written for 002:
''' the screens' own designers are not in the tree.
''' </summary>
Public Class BookListForm
    Inherits DevExpress.XtraEditors.XtraForm

    Protected ReadOnly BookName As String
    Protected ReadOnly Filter As String
    Protected ReadOnly Columns As String
    Public ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AutoGenerateColumns = True, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}
    ''' <summary>The screen's inputs and buttons, above the grid (AddInput, AddButton).</summary>
    Public ReadOnly Inputs As New Panel With {.Dock = DockStyle.Top, .Height = 0}

    Protected Sub New(Name As String, Caption As String, BookName As String, Optional Filter As String = "", Optional Columns As String = "*")
        Me.Name = Name
        Me.Text = Caption
        Me.BookName = BookName
        Me.Filter = Filter
        Me.Columns = Columns
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(800, 450)
        Me.Controls.Add(Grid)
        Me.Controls.Add(Inputs)
    End Sub

    ''' <summary>A captioned text box on a new line of Inputs; with a file filter, a button to pick the file.</summary>
    Protected Function AddInput(Name As String, Caption As String, Optional FileFilter As String = Nothing, Optional Password As Boolean = False) As TextBox
        Dim Top As Integer = Inputs.Height + 6
        Inputs.Controls.Add(New Label With {.Text = Caption, .Location = New Point(8, Top + 3), .AutoSize = True})
        Dim Box As New TextBox With {.Name = Name, .Location = New Point(150, Top), .Width = 520, .UseSystemPasswordChar = Password}
        Inputs.Controls.Add(Box)
        If FileFilter IsNot Nothing Then
            Dim Pick As New Button With {.Text = "...", .Location = New Point(676, Top - 1), .Width = 32}
            AddHandler Pick.Click, Sub()
                                       Using Dialog As New OpenFileDialog With {.Filter = FileFilter}
                                           If Dialog.ShowDialog(Me) = DialogResult.OK Then Box.Text = Dialog.FileName
                                       End Using
                                   End Sub
            Inputs.Controls.Add(Pick)
        End If
        Inputs.Height = Top + 26
        Return Box
    End Function

    ''' <summary>A button on the line below the inputs, after the buttons already there.</summary>
    Protected Function AddButton(Name As String, Caption As String, Click As EventHandler) As Button
        Dim Buttons = Inputs.Controls.OfType(Of Button)().Where(Function(b) b.Text <> "...").ToList()
        If Buttons.Count = 0 Then Inputs.Height += 34
        Dim NewButton As New Button With {.Name = Name, .Text = Caption, .Location = New Point(150 + Buttons.Count * 110, Inputs.Height - 30), .Width = 100}
        AddHandler NewButton.Click, Click
        Inputs.Controls.Add(NewButton)
        Return NewButton
    End Function

    ''' <summary>Runs a job of the screen, shows its error in a message and reloads the grid.</summary>
    Protected Sub Perform(Job As Action)
        Try
            Job()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        BookListForm_Load(Me, EventArgs.Empty)
    End Sub

    ''' <summary>The book's documents (NUM_DOC > 0, plus the screen's filter); empty when the book doesn't exist yet.</summary>
    Public Function LoadDocuments() As DataTable
        Dim table As String = New CLS_MAESTRA With {.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString}.GetHeaderTableName(BookName)
        If String.IsNullOrEmpty(table) Then Return New DataTable(BookName)
        Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT {2} FROM [{0}] WHERE NUM_DOC > 0{1}", table, Filter, Columns),
                                                                     LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
    End Function

    Private Sub BookListForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Grid.DataSource = LoadDocuments()
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}: {1}", Me.Name, ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class

''' <summary>
''' CSD certificates of the issuer (book eFact_Certificates): a .cer, its .key and the key's password
''' are checked and stored; the stored ones are listed and the selected one can be deleted.
''' </summary>
Public Class xFEC230011
    Inherits BookListForm
    Public ReadOnly CerTextBox As TextBox = AddInput("CerTextBox", "Certificado (.cer)", "Certificado (*.cer)|*.cer")
    Public ReadOnly KeyTextBox As TextBox = AddInput("KeyTextBox", "Llave privada (.key)", "Llave privada (*.key)|*.key")
    Public ReadOnly PasswordTextBox As TextBox = AddInput("PasswordTextBox", "Contraseña", Password:=True)
    Public ReadOnly SaveButton As Button = AddButton("SaveButton", "Guardar", Sub() Perform(AddressOf SaveCertificate))
    Public ReadOnly DeleteButton As Button = AddButton("DeleteButton", "Eliminar", Sub() Perform(AddressOf DeleteCertificate))

    Public Sub New()
        MyBase.New("xFEC230011", "Certificados", "eFact_Certificates", "", "NUM_DOC, SerialNumber, ValidFrom, ValidTo")
    End Sub

    Private Sub SaveCertificate()
        Call New CLS_Certificate_BAL().Save(New CLS_FielTemporal_BAL().ProcessCertificatePrivateFile(CerTextBox.Text, KeyTextBox.Text, PasswordTextBox.Text))
        PasswordTextBox.Text = String.Empty
    End Sub

    Private Sub DeleteCertificate()
        If Grid.CurrentRow Is Nothing Then Return
        Dim Certificates As New CLS_Certificate_BAL()
        Certificates.Delete(Certificates.GetCertificado(CInt(CType(Grid.CurrentRow.DataBoundItem, DataRowView)("NUM_DOC"))))
    End Sub
End Class

''' <summary>Folio control: the folios bought from the PAC, the ones used and the ones left.</summary>
Public Class xFEC260010
    Inherits DevExpress.XtraEditors.XtraForm
    Public ReadOnly FoliosLabel As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(12)}

    Public Sub New()
        Me.Name = "xFEC260010"
        Me.Text = "Control de folios"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(360, 110)
        Me.Controls.Add(FoliosLabel)
    End Sub

    Private Sub xFEC260010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim Folios As CLS_FoliosControlInfo = New BusinessLayer.CLS_FoliosControlBAL().GetFoliosControl()
            If Folios Is Nothing Then Folios = New CLS_FoliosControlInfo()
            FoliosLabel.Text = String.Format("Folios comprados: {0}{3}Folios consumidos: {1}{3}Folios disponibles: {2}",
                                             Folios.FoliosComprados, Folios.FolioConsumidos, Folios.FoliosComprados - Folios.FolioConsumidos, Environment.NewLine)
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}: {1}", Me.Name, ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class

''' <summary>Series and their folios (book eFact_Series): the series text and its next folio are edited in the grid.</summary>
Public Class xFEC240012
    Inherits BookListForm
    Public ReadOnly SaveButton As Button = AddButton("SaveButton", "Guardar", Sub() Perform(AddressOf SaveSeries))

    Public Sub New()
        MyBase.New("xFEC240012", "Series y folios", DataLayer.CLS_SerieDAO.BookName, "", "NUM_DOC, Serie, Descripcion, NextFolio")
        Grid.ReadOnly = False
        AddHandler Grid.DataBindingComplete, AddressOf Grid_DataBindingComplete
    End Sub

    Private Sub Grid_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs)
        For Each Column As DataGridViewColumn In Grid.Columns
            Column.ReadOnly = Not {"Serie", "NextFolio"}.Contains(Column.DataPropertyName, StringComparer.OrdinalIgnoreCase)
        Next
    End Sub

    Private Sub SaveSeries()
        Grid.EndEdit()
        Me.BindingContext(Grid.DataSource).EndCurrentEdit()
        For Each Row As DataRow In CType(Grid.DataSource, DataTable).Rows
            If Row.RowState <> DataRowState.Modified Then Continue For
            Functions.UpdateinBook(BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("Serie", Row("Serie")), New CLS_FieldValues("NextFolio", Row("NextFolio"))}, Nothing, CInt(Row("NUM_DOC")))
        Next
    End Sub
End Class

''' <summary>Pre invoices: issued-book documents that have no UUID yet.</summary>
Public Class xFEC500010
    Inherits BookListForm
    Public Sub New()
        MyBase.New("xFEC500010", "Prefacturas", DataLayer.CLS_ComprobanteDAL.IssuedBookName, " AND (UUID IS NULL OR UUID = '')")
    End Sub
End Class
