Namespace Business

    ''' <summary>Guardata's CFDI master (one definition: Guardata.Core's, under the name the Facturak callers use).</summary>
    Public Class CLS_gMaestraBAL
        Inherits LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gMaestraBAL

        ''' <summary>The CFDI of the UUID in this object's database.</summary>
        Public Overloads Function GetEntityObjectsByUUID(UUID As String) As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo
            Return GetEntityObjectsByUUID(UUID, ConnectionString)
        End Function

    End Class

End Namespace
