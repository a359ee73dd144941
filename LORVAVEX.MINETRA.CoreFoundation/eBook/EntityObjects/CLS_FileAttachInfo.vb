Namespace eBook.EntityObjects

    Public Class CLS_FileAttachInfo
        Public Property Id As Integer
        Public Property TableName As String = String.Empty
        Public Property RecordId As Integer
        Public Property FileName As String = String.Empty
        ''' <summary>
        ''' Unlike the string properties, which start empty, FileData has no initializer and stays
        ''' Nothing until assigned.
        ''' </summary>
        Public Property FileData As Byte()
    End Class

End Namespace
