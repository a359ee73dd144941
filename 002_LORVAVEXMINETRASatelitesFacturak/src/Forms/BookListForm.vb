Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

''' <summary>
''' Base of the eFacturas screens CancelaNET opens from its menu (certificates, folios, series, pre
''' invoices): the documents of one book in a grid, read when the form loads. Written for 002 (H11):
''' the screens' own designers are not in the tree.
''' </summary>
Public Class BookListForm
    Inherits DevExpress.XtraEditors.XtraForm

    Protected ReadOnly BookName As String
    Protected ReadOnly Filter As String
    Public ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AutoGenerateColumns = True}

    Protected Sub New(Name As String, Caption As String, BookName As String, Optional Filter As String = "")
        Me.Name = Name
        Me.Text = Caption
        Me.BookName = BookName
        Me.Filter = Filter
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(800, 450)
        Me.Controls.Add(Grid)
    End Sub

    ''' <summary>The book's documents (NUM_DOC > 0, plus the screen's filter); empty when the book doesn't exist yet.</summary>
    Public Function LoadDocuments() As DataTable
        Dim table As String = New CLS_MAESTRA With {.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString}.GetHeaderTableName(BookName)
        If String.IsNullOrEmpty(table) Then Return New DataTable(BookName)
        Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE NUM_DOC > 0{1}", table, Filter),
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

''' <summary>CSD certificates of the issuer (book eFact_Certificates).</summary>
Public Class xFEC230011
    Inherits BookListForm
    Public Sub New()
        MyBase.New("xFEC230011", "Certificados", "eFact_Certificates")
    End Sub
End Class

''' <summary>Folio control (book eFact_FoliosControl).</summary>
Public Class xFEC260010
    Inherits BookListForm
    Public Sub New()
        MyBase.New("xFEC260010", "Control de folios", BusinessLayer.CLS_FoliosControlBAL.BookName)
    End Sub
End Class

''' <summary>Series and their folios (book eFact_Series).</summary>
Public Class xFEC240012
    Inherits BookListForm
    Public Sub New()
        MyBase.New("xFEC240012", "Series y folios", DataLayer.CLS_SerieDAO.BookName)
    End Sub
End Class

''' <summary>Pre invoices: issued-book documents that have no UUID yet.</summary>
Public Class xFEC500010
    Inherits BookListForm
    Public Sub New()
        MyBase.New("xFEC500010", "Prefacturas", DataLayer.CLS_ComprobanteDAL.IssuedBookName, " AND (UUID IS NULL OR UUID = '')")
    End Sub
End Class
