Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace Estuder

    ''' <summary>Menu commands of the Estuder workspaces.</summary>
    Public Class CLS_EXEC_MENU_OPTIONS

        ''' <summary>
        ''' Points the user's session of a workspace at a company and a period; an empty value
        ''' keeps the session's current one.
        ''' </summary>
        Public Shared Sub performModifyWS(ByVal WorkSpaceId As Integer, ByVal SessionId As String, ByVal Company As String, ByVal Period As String)
            Dim WS As New CLS_WorkSpace(WorkSpaceId)
            Dim Session = WS.GetSessionWorkSpaceInfo()
            If Session Is Nothing Then Return
            If Not String.IsNullOrEmpty(Company) Then Session.AditionalInfo1 = Company
            If Not String.IsNullOrEmpty(Period) Then Session.AditionalInfo2 = Period
            Session.Save()
            WS.SessionWorkSpaceInfo = Session
        End Sub
    End Class
End Namespace
