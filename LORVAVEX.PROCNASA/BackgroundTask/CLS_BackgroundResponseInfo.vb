Namespace BackgroundTask

    ''' <summary>
    ''' One message from a background job to the window that started it. StepCustom names the
    ''' step (PROGRESS, ERROR, FINISHED, ...); the other fields carry what that step needs.
    ''' </summary>
    Public Class CLS_BackgroundResponseInfo
        Public Property StepCustom As String = String.Empty
        Public Property MssgGral As String = String.Empty
        Public Property MssgDet As String = String.Empty
        Public Property MssgError As String = String.Empty
        Public Property StrValue As String = String.Empty
        Public Property IntValue As Integer
        Public Property Obj As Object
        Public Property TableValue As DataTable
    End Class

End Namespace
