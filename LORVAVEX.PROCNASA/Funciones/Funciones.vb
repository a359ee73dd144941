Imports System.Globalization
Imports System.Text

''' <summary>General text, path and look-up helpers (imported with the LORVAVEX.PROCNASA namespace).</summary>
Public Module Funciones

    ''' <summary>
    ''' Drops accents (Ó becomes O, Ñ becomes N) and every character that is not a letter,
    ''' digit, underscore or space, e.g. "CANCELADO_SIN_ACEPTACIÓN" gives "CANCELADO_SIN_ACEPTACION".
    ''' </summary>
    Public Function RemoveSpecialCharacters(text As String) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty
        Dim sb As New StringBuilder(text.Length)
        For Each c As Char In text.Normalize(NormalizationForm.FormD)
            If CharUnicodeInfo.GetUnicodeCategory(c) = UnicodeCategory.NonSpacingMark Then Continue For
            If (c >= "A"c AndAlso c <= "Z"c) OrElse (c >= "a"c AndAlso c <= "z"c) OrElse (c >= "0"c AndAlso c <= "9"c) OrElse c = "_"c OrElse c = " "c Then
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The text cut to at most maxLength characters; a cut text ends with the suffix, which
    ''' counts in the length, e.g. StringLimit("abcdef", 5, "...") gives "ab...".
    ''' </summary>
    Public Function StringLimit(text As String, maxLength As Integer, Optional suffix As String = "") As String
        If text Is Nothing OrElse text.Length <= maxLength Then Return text
        suffix = If(suffix, String.Empty)
        If suffix.Length >= maxLength Then Return text.Substring(0, maxLength)
        Return text.Substring(0, maxLength - suffix.Length) & suffix
    End Function

    ''' <summary>True when the text is well-formed Base64 (blank text is not).</summary>
    Public Function IsBase64String(text As String) As Boolean
        If String.IsNullOrWhiteSpace(text) Then Return False
        Dim value = text.Trim()
        If value.Length Mod 4 <> 0 Then Return False
        Try
            Convert.FromBase64String(value)
            Return True
        Catch ex As FormatException
            Return False
        End Try
    End Function

    ''' <summary>The folder path ending with the directory separator.</summary>
    Public Function mod_path_(path As String) As String
        If String.IsNullOrEmpty(path) Then Return path
        If path.EndsWith(IO.Path.DirectorySeparatorChar) OrElse path.EndsWith(IO.Path.AltDirectorySeparatorChar) Then Return path
        Return path & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Look-up help (F4): shows the table's rows in the named columns (up to four, each with its
    ''' caption; a blank name is skipped) and returns the row the user picks, or Nothing when the
    ''' window is closed without a choice. The row whose first column equals currentValue starts
    ''' selected.
    ''' </summary>
    Public Function ayudaF4x_(table As DataTable, currentValue As Object, title As String,
                              column1 As String, caption1 As String, column2 As String, caption2 As String,
                              column3 As String, caption3 As String, column4 As String, caption4 As String) As DataRow
        If table Is Nothing Then Return Nothing
        Dim columns As New List(Of KeyValuePair(Of String, String))
        For Each pair In {New KeyValuePair(Of String, String)(column1, caption1), New KeyValuePair(Of String, String)(column2, caption2),
                          New KeyValuePair(Of String, String)(column3, caption3), New KeyValuePair(Of String, String)(column4, caption4)}
            If Not String.IsNullOrWhiteSpace(pair.Key) AndAlso table.Columns.Contains(pair.Key) Then columns.Add(pair)
        Next
        Using form As New FRM_AyudaF4(table, currentValue, title, columns)
            If form.ShowDialog() = DialogResult.OK Then Return form.SelectedRow
        End Using
        Return Nothing
    End Function

    ''' <summary>The window of ayudaF4x_.</summary>
    Private Class FRM_AyudaF4
        Inherits Form

        Private ReadOnly _grid As New DataGridView()
        Private ReadOnly _view As DataView
        Public Property SelectedRow As DataRow

        Public Sub New(table As DataTable, currentValue As Object, title As String, columns As List(Of KeyValuePair(Of String, String)))
            Me.Text = title
            Me.StartPosition = FormStartPosition.CenterParent
            Me.Size = New Size(560, 420)
            Me.KeyPreview = True
            _view = New DataView(table)

            _grid.Dock = DockStyle.Fill
            _grid.ReadOnly = True
            _grid.AllowUserToAddRows = False
            _grid.AllowUserToDeleteRows = False
            _grid.MultiSelect = False
            _grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            _grid.AutoGenerateColumns = False
            For Each column In columns
                _grid.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = column.Key, .HeaderText = column.Value, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
            Next
            _grid.DataSource = _view
            Me.Controls.Add(_grid)

            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            Dim cancelButton As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}
            Dim acceptButton As New Button With {.Text = "Aceptar"}
            AddHandler acceptButton.Click, Sub() Accept()
            buttons.Controls.Add(cancelButton)
            buttons.Controls.Add(acceptButton)
            Me.Controls.Add(buttons)
            Me.CancelButton = cancelButton

            AddHandler _grid.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 Then Accept()
            AddHandler Me.KeyDown, Sub(s, e)
                                       If e.KeyCode = Keys.Enter Then e.Handled = True : Accept()
                                   End Sub
            AddHandler Me.Shown, Sub() SelectCurrent(currentValue, columns)
        End Sub

        Private Sub SelectCurrent(currentValue As Object, columns As List(Of KeyValuePair(Of String, String)))
            If currentValue Is Nothing OrElse IsDBNull(currentValue) OrElse columns.Count = 0 Then Exit Sub
            Dim wanted = currentValue.ToString().Trim()
            If wanted = String.Empty Then Exit Sub
            For i = 0 To _view.Count - 1
                If _view(i)(columns(0).Key).ToString().Trim() = wanted Then
                    _grid.ClearSelection()
                    _grid.Rows(i).Selected = True
                    _grid.CurrentCell = _grid.Rows(i).Cells(0)
                    Exit For
                End If
            Next
        End Sub

        Private Sub Accept()
            If _grid.CurrentRow Is Nothing OrElse _grid.CurrentRow.Index < 0 Then Exit Sub
            SelectedRow = _view(_grid.CurrentRow.Index).Row
            Me.DialogResult = DialogResult.OK
        End Sub
    End Class

End Module
