Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak

''' <summary>Values the Facturak screens and classes share.</summary>
Public Module MOD_General

    Private _gGeneralConfig As CLS_GeneralConfigInfo

    ''' <summary>The general configuration of the current project, read on first use.</summary>
    Public Property gGeneralConfig As CLS_GeneralConfigInfo
        Get
            If _gGeneralConfig Is Nothing Then
                _gGeneralConfig = New CLS_GeneralConfigBAL With {.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString}.LoadGeneralConfiguracion()
            End If
            Return _gGeneralConfig
        End Get
        Set(value As CLS_GeneralConfigInfo)
            _gGeneralConfig = value
        End Set
    End Property

End Module
