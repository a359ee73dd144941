Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace eBook

    ''' <summary>Workspace commands of the eBook screens.</summary>
    Public Class WorkSpace

        ''' <summary>Reloads the workspace's session (company, period, prompts) from the database.</summary>
        Public Shared Sub Refresh(ByVal WorkSpace As CLS_WorkSpace)
            If WorkSpace Is Nothing Then Return
            WorkSpace.SessionWorkSpaceInfo = WorkSpace.GetSessionWorkSpaceInfo()
        End Sub
    End Class
End Namespace
