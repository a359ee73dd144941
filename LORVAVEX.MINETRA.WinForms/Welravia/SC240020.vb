Namespace Welravia

    ''' <summary>
    ''' Task list number TaskListId: tasks are added, checked off and removed, and kept for the
    ''' user between sessions (one file per list under the user's local application data).
    ''' </summary>
    Public Class SC240020
        Inherits DevExpress.XtraEditors.XtraForm

        Public ReadOnly Property TaskListId As Integer
        ''' <summary>
        ''' CheckOnClick makes a single click toggle a task instead of first selecting it.
        ''' </summary>
        Private ReadOnly clbTasks As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
        Private ReadOnly txtTask As New TextBox With {.Dock = DockStyle.Fill}
        Private WithEvents btnAdd As New Button With {.Text = "Agregar", .Dock = DockStyle.Right}
        Private WithEvents btnRemove As New Button With {.Text = "Quitar", .Dock = DockStyle.Right}

        Public Sub New(ByVal TaskListId As Integer)
            MyBase.New()
            ' The id is fixed for the form's life, and ListFile builds the file name from it.
            Me.TaskListId = TaskListId
            Me.Name = "SC240020"
            Me.Text = String.Format("Lista de tareas {0}", TaskListId)
            Me.ClientSize = New Size(420, 360)
            Me.StartPosition = FormStartPosition.CenterScreen
            ' Inside this bottom panel the control added last docks first. So btnRemove sits at
            ' the far right, btnAdd to its left, and txtTask fills what is left.
            Dim pnlNew As New Panel With {.Dock = DockStyle.Bottom, .Height = 26}
            pnlNew.Controls.Add(Me.txtTask)
            pnlNew.Controls.Add(Me.btnAdd)
            pnlNew.Controls.Add(Me.btnRemove)
            Me.Controls.Add(Me.clbTasks)
            Me.Controls.Add(pnlNew)
        End Sub

        Private ReadOnly Property ListFile As String
            Get
                ' One file per list: TaskListId 7 gives Tareas_7.txt in LORVAVEX\Welravia under
                ' local application data.
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "LORVAVEX", "Welravia", String.Format("Tareas_{0}.txt", Me.TaskListId))
            End Get
        End Property

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            ' A list never saved before opens empty.
            If Not IO.File.Exists(Me.ListFile) Then Return
            For Each Line As String In IO.File.ReadAllLines(Me.ListFile)
                ' Each line is a flag character, a separator and the task text. A line shorter
                ' than two characters has no text and is skipped.
                If Line.Length < 2 Then Continue For
                ' "1 Pagar" loads as "Pagar" checked, and "0 Pagar" loads as "Pagar" unchecked.
                Me.clbTasks.Items.Add(Line.Substring(2), Line.StartsWith("1"))
            Next
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            ' The folder may not exist yet the first time a list is saved.
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Me.ListFile))
            ' The whole file is rewritten with one line per item, in list order, using the same
            ' format OnLoad reads. An emptied list leaves an empty file.
            IO.File.WriteAllLines(Me.ListFile, Enumerable.Range(0, Me.clbTasks.Items.Count).Select(Function(i) String.Format("{0} {1}", If(Me.clbTasks.GetItemChecked(i), "1", "0"), Me.clbTasks.Items(i))))
            MyBase.OnFormClosed(e)
        End Sub

        Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
            ' Blank or whitespace-only text adds nothing. The trimmed text is added unchecked, and
            ' duplicates are allowed.
            If Me.txtTask.Text.Trim = String.Empty Then Return
            Me.clbTasks.Items.Add(Me.txtTask.Text.Trim, False)
            Me.txtTask.Clear()
        End Sub

        Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
            ' With no item selected, SelectedIndex is -1 and nothing is removed.
            If Me.clbTasks.SelectedIndex >= 0 Then Me.clbTasks.Items.RemoveAt(Me.clbTasks.SelectedIndex)
        End Sub
    End Class
End Namespace
