Namespace EntityObjects

    ''' <summary>Start of a notified process run (CLS_Notifications_BAL.StartProcess).</summary>
    Public Class CLS_StartProcess_Info
        Public Property ExecutionKey As String
        Public Property StartDate As Date
    End Class

    ''' <summary>
    ''' Result of a notified process run (CNDP, CNCSA): outcome, two counters, the attached files
    ''' (paths each ended by ";") and up to ten values per detail row.
    ''' </summary>
    Public Class CLS_ResultadoProceso_Info
        Public Sub New(processKey As String)
            Me.ProcessKey = processKey
        End Sub

        Public Property ProcessKey As String
        Public Property Description As String
        Public Property SuccessExecution As Boolean
        Public Property Data0 As String
        Public Property Data1 As String
        Public Property AttachedFiles As String = String.Empty
        Public Property FieldsRelations As New List(Of CLS_FieldRelation_Info)

        Public Class CLS_FieldRelation_Info
            Public Property DetExecutionKey As String
            Public Property DetData0 As String
            Public Property DetData1 As String
            Public Property DetData2 As String
            Public Property DetData3 As String
            Public Property DetData4 As String
            Public Property DetData5 As String
            Public Property DetData6 As String
            Public Property DetData7 As String
            Public Property DetData8 As String
            Public Property DetData9 As String
        End Class
    End Class

End Namespace
