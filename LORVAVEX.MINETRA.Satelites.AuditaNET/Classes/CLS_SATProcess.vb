Namespace Global.AuditaNET.Classes

    ''' <summary>
    ''' State of the SAT portal session that the hidden browser walks through: the step reached
    ''' and the page it is on. Shared, so every screen and the browser's DocumentCompleted
    ''' handlers see the same step.
    ''' </summary>
    Public Class CLS_SATProcess

        Public Enum SATStep
            Ninguno
            URLAccess
            Login
            LoginOK
            LoginCompleted
            Step1
            Busqueda
            SearchPendings
            ConsultaCancelacion
            ConsultandoCancelacionesPendientes
            RecuperandoPendientes
            ListaUUIDs
            Descargando
            Finish
            TerminarProceso
            Logout
            MError
            [Error]
        End Enum

        Public Shared Property CurrentStep As SATStep = SATStep.Ninguno

        Public Shared Property CurrentLink As String = String.Empty

    End Class

End Namespace
