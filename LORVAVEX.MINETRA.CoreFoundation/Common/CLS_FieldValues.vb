Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums

Namespace Common.DataLayer

    ''' <summary>
    ''' One field of a document written by Functions.InsertinBook/UpdateinBook: the column name,
    ''' its value and, optionally, how the value is to be stored (FieldType).
    ''' </summary>
    Public Class CLS_FieldValues

        Public Property FieldName As String
        Public Property Value As Object
        Public Property FieldType As FieldType
        Public Property HasFieldType As Boolean

        Public Sub New(fieldName As String, value As Object)
            Me.FieldName = fieldName
            Me.Value = value
        End Sub

        Public Sub New(fieldName As String, value As Object, fieldType As FieldType)
            Me.New(fieldName, value)
            Me.FieldType = fieldType
            HasFieldType = True
        End Sub

    End Class

End Namespace
