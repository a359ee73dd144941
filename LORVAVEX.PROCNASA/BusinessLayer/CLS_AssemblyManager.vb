Namespace BusinessLayer

    ''' <summary>Support for assemblies run by a host that follows their progress.</summary>
    Public Class CLS_AssemblyManager

        ''' <summary>One progress note sent to the host.</summary>
        Public Class FeedBackInfo
            Public Property Description As String = String.Empty
        End Class

        ''' <summary>The channel an assembly reports progress through; the host handles FeedBackSent.</summary>
        Public Class FeedBack
            Public Event FeedBackSent(sender As Object, info As FeedBackInfo)

            Public Sub SendFeedBack(info As FeedBackInfo)
                RaiseEvent FeedBackSent(Me, info)
            End Sub
        End Class

    End Class

End Namespace
