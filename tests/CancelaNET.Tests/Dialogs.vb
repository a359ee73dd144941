Imports System.Reflection

''' <summary>
''' Answers every modal window (message boxes and dialogs) that opens on this thread while it is in
''' use, with the given result, and records what each one said, so a path that shows a modal
''' dialog can't hang a test.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly answer As DialogResult
    Private ReadOnly timer As New Windows.Forms.Timer With {.Interval = 50}

    Public Sub New(Optional answer As DialogResult = DialogResult.Yes)
        Me.answer = answer
        AddHandler timer.Tick, AddressOf Tick
        timer.Start()
    End Sub

    Public ReadOnly Property All As String
        Get
            Return String.Join(Environment.NewLine & "---" & Environment.NewLine, Shown)
        End Get
    End Property

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If form.Modal AndAlso form.Visible AndAlso form.DialogResult = DialogResult.None Then
                Shown.Add(Describe(form))
                form.DialogResult = answer
            End If
        Next
    End Sub

    ''' <summary>A message box's text (Mono keeps it in a private field), else the dialog's name and the text of its text boxes.</summary>
    Private Shared Function Describe(form As Form) As String
        Dim field As FieldInfo = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If field IsNot Nothing Then Return CStr(field.GetValue(form))
        Return String.Join(Environment.NewLine, {form.Name}.Concat(form.Controls.OfType(Of TextBox)().Select(Function(box) box.Text)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Stop()
        timer.Dispose()
    End Sub
End Class
