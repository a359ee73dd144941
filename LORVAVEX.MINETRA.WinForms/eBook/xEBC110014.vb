Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook

    ''' <summary>
    ''' Captures one document of a book: the fields of its header record (document DocumentNumber
    ''' of book BookId), edited and saved in place; a document that doesn't exist yet shows the
    ''' book's fields empty and is inserted on save. Unless OnlyOneDocument is set, the buttons move
    ''' to the previous and next document of the book.
    ''' </summary>
    Public Class xEBC110014
        Inherits DevExpress.XtraEditors.XtraForm

        ''' <summary>
        ''' OnLoad reads BookId to fetch the book, so it must be set before the form is shown; the
        ''' book supplies the header table and the name used for inserts.
        ''' </summary>
        Public Property BookId As Integer
        ''' <summary>
        ''' The NUM_DOC value that is loaded and updated. The navigation buttons change it by one,
        ''' and an insert replaces it with the number InsertinBook returns.
        ''' </summary>
        Public Property DocumentNumber As Integer
        Public Property OnlyOneDocument As Boolean

        ''' <summary>
        ''' Column names are compared after ToUpper, so "num_doc" also counts as a key. Key rows are
        ''' read-only in the grid and skipped on save, so they never appear in the UPDATE or in the
        ''' insert values.
        ''' </summary>
        Private Shared ReadOnly KeyFields As String() = {"CVE_BLOQ", "NUM_DOC", "ID"}
        Private Book As CLS_BookInfo
        ''' <summary>
        ''' Holds the result of the last LoadDocument. Only the first row is shown, and on save an
        ''' empty row set chooses insert over update.
        ''' </summary>
        Private Document As DataTable
        Private ReadOnly tlbTools As New ToolStrip With {.Dock = DockStyle.Top}
        Private WithEvents tsbPrevious As New ToolStripButton("< Anterior")
        Private WithEvents tsbNext As New ToolStripButton("Siguiente >")
        Private WithEvents tsbSave As New ToolStripButton("Guardar")
        Private ReadOnly tslDocument As New ToolStripLabel()
        ''' <summary>
        ''' Each grid row pairs a header-table column name (Campo) with its value as text (Valor).
        ''' </summary>
        Private ReadOnly dgvFields As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}

        Public Sub New()
            MyBase.New()
            Me.Name = "xEBC110014"
            Me.ClientSize = New Size(560, 480)
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.tlbTools.Items.AddRange(New ToolStripItem() {Me.tsbPrevious, Me.tsbNext, Me.tsbSave, Me.tslDocument})
            Me.dgvFields.Columns.Add("Campo", "Campo")
            Me.dgvFields.Columns.Add("Valor", "Valor")
            Me.dgvFields.Columns("Campo").ReadOnly = True
            Me.Controls.Add(Me.dgvFields)
            Me.Controls.Add(Me.tlbTools)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Me.tsbPrevious.Visible = Not Me.OnlyOneDocument
            Me.tsbNext.Visible = Not Me.OnlyOneDocument
            ' A failure here shows a warning and disables Save, but leaves the form open.
            Try
                ' The book must be loaded before LoadDocument, because the book supplies the
                ' header table name.
                Me.Book = New CLS_Book().GetBook(Me.BookId)
                If Me.Book Is Nothing Then Throw New Exception(String.Format("No existe el libro {0}.", Me.BookId))
                ' The caption is the book's description, or its name when the description is
                ' empty.
                Me.Text = If(String.IsNullOrEmpty(Me.Book.Description), Me.Book.Name, Me.Book.Description)
                LoadDocument()
            Catch ex As Exception
                MessageBox.Show(String.Format("xEBC110014_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.tsbSave.Enabled = False
            End Try
        End Sub

        ''' <summary>
        ''' Each call gives a new, closed connection, which the caller disposes through Using.
        ''' </summary>
        Private Function Connection() As SqlConnection
            Return New SqlConnection(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Function

        Private Sub LoadDocument()
            Me.Document = New DataTable()
            ' Fill opens and closes the closed connection itself. Only NUM_DOC filters the rows;
            ' the table name comes from the book.
            Using Conn = Connection(), Cmd As New SqlCommand(String.Format("SELECT * FROM {0} WHERE NUM_DOC = @NumDoc", Me.Book.HeaderTableName), Conn)
                Cmd.Parameters.AddWithValue("@NumDoc", Me.DocumentNumber)
                Using Adapter As New SqlDataAdapter(Cmd)
                    Adapter.Fill(Me.Document)
                End Using
            End Using
            ' Fill builds the columns from the result schema even when no row matches. A missing
            ' document therefore still lists every field, each with an empty value.
            Me.dgvFields.Rows.Clear()
            Me.tslDocument.Text = String.Format("Documento {0}", Me.DocumentNumber)
            ' A successful load re-enables Save after an OnLoad failure disabled it.
            Me.tsbSave.Enabled = True
            For Each Column As DataColumn In Me.Document.Columns
                Dim Index As Integer = Me.dgvFields.Rows.Add(Column.ColumnName, If(Me.Document.Rows.Count = 0, String.Empty, Convert.ToString(Me.Document.Rows(0)(Column))))
                Me.dgvFields.Rows(Index).ReadOnly = KeyFields.Contains(Column.ColumnName.ToUpper())
            Next
        End Sub

        Private Sub tsbSave_Click(sender As Object, e As EventArgs) Handles tsbSave.Click
            Try
                Dim Sets As New List(Of String)
                Dim Values As New List(Of CLS_FieldValues)
                Using Conn = Connection(), Cmd As New SqlCommand()
                    For Each Row As DataGridViewRow In Me.dgvFields.Rows
                        Dim Field As String = CStr(Row.Cells("Campo").Value)
                        ' Skipping key rows before naming the parameter keeps the numbering
                        ' contiguous: @p0, @p1, and so on.
                        If KeyFields.Contains(Field.ToUpper()) Then Continue For
                        Dim Column As DataColumn = Me.Document.Columns(Field)
                        Dim Text As String = Convert.ToString(Row.Cells("Valor").Value)
                        ' Empty text becomes DBNull in a non-string column and an empty string in
                        ' a string column. Other text is converted with the current culture, e.g.
                        ' "12.5" into a Decimal column gives 12.5. Text that doesn't convert
                        ' throws, so nothing is written.
                        Dim Value As Object = If(Text = String.Empty AndAlso Column.DataType IsNot GetType(String), DBNull.Value, Convert.ChangeType(Text, Column.DataType))
                        ' Only non-empty fields go to the insert. The UPDATE still sets an emptied
                        ' field, to DBNull or to an empty string.
                        If Text <> String.Empty Then Values.Add(New CLS_FieldValues(Field, Value))
                        ' For example, the third non-key field gets "@p2" and the clause "FIELD =
                        ' @p2".
                        Dim Name As String = "@p" & Sets.Count
                        Sets.Add(String.Format("{0} = {1}", Field, Name))
                        Cmd.Parameters.AddWithValue(Name, Value)
                    Next
                    ' No loaded row means the document doesn't exist yet. InsertinBook inserts it
                    ' by book name and its returned number becomes DocumentNumber; the UPDATE
                    ' built above is discarded.
                    If Me.Document.Rows.Count = 0 Then
                        Me.DocumentNumber = Functions.InsertinBook(Me.Book.Name, Values, Nothing)
                        LoadDocument()
                        Return
                    End If
                    ' @NumDoc is added after the loop, so it never collides with the @pN names.
                    Cmd.Parameters.AddWithValue("@NumDoc", Me.DocumentNumber)
                    Cmd.CommandText = String.Format("UPDATE {0} SET {1} WHERE NUM_DOC = @NumDoc", Me.Book.HeaderTableName, String.Join(", ", Sets))
                    Cmd.Connection = Conn
                    ' The connection is opened only here, and Using closes it before the reload
                    ' below.
                    Conn.Open()
                    Cmd.ExecuteNonQuery()
                End Using
                ' Reloading shows the values as the database stored them.
                LoadDocument()
            Catch ex As Exception
                ' On any error no reload runs, so the grid keeps the user's edits.
                MessageBox.Show(String.Format("tsbSave_Click: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        Private Sub tsbPrevious_Click(sender As Object, e As EventArgs) Handles tsbPrevious.Click
            ' The document number never goes below 1.
            If Me.DocumentNumber > 1 Then
                Me.DocumentNumber -= 1
                LoadDocument()
            End If
        End Sub

        Private Sub tsbNext_Click(sender As Object, e As EventArgs) Handles tsbNext.Click
            ' There is no upper bound. Past the last document the fields show empty, and saving
            ' there inserts a new document.
            Me.DocumentNumber += 1
            LoadDocument()
        End Sub
    End Class
End Namespace
