Namespace BusinessLayer

    ''' <summary>The general configuration (one definition: CoreFoundation's, under the name the Facturak callers use).</summary>
    Public Class CLS_GeneralConfigBAL
        Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
    End Class

End Namespace
