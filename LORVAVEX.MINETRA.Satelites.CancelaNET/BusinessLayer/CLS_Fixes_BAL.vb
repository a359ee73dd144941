Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace BusinessLayer

    ''' <summary>Repairs the table check applies to older installations (CLS_Fixes_DAL).</summary>
    Public Class CLS_Fixes_BAL

        Public Sub AlterEmailTemplateBody()
            Call New DataLayer.CLS_Fixes_DAL().AlterEmailTemplateBody()
        End Sub

        Public Function RemoveMenuOptionByEntityObject(MenuInfo As CLS_MenuInfo) As Integer
            Return New DataLayer.CLS_Fixes_DAL().RemoveMenuOptionByEntityObject(MenuInfo)
        End Function

        ''' <summary>
        ''' Brings the cancellation requests up to date: their short document-type codes, and the
        ''' pending-requests procedure SP_CancelaNet_CancelacionesPendientes, (re)written from this
        ''' layer's script with the columns the pending grids read.
        ''' </summary>
        Public Sub FixCancellationRequests()
            Call New DataLayer.CLS_Fixes_DAL().FixCancellationRequests()
            Call New DataLayer.CLS_Cancelacion_DAL().CreateStoredProcedureCancelacionesPendientes()
        End Sub

    End Class

End Namespace
