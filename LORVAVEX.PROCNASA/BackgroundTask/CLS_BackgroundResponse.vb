Namespace BackgroundTask

    ''' <summary>
    ''' Event data of CLS_BackgroundCallBack.GralCallBack: the message the job fired.
    ''' </summary>
    Public Class CLS_BackgroundResponse
        Inherits EventArgs

        Public Sub New(response As CLS_BackgroundResponseInfo)
            Me.Response = response
        End Sub

        Public ReadOnly Property Response As CLS_BackgroundResponseInfo
    End Class

End Namespace
