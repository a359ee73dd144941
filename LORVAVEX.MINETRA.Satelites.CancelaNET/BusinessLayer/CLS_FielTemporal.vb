' Creates a temporary e.firma record once the certificate and key files are confirmed on disk. It
' copies this object's RFC, paths and secrets into a new entity and adds the certificate serial
' number. The entity then goes to the inherited Internal_CreateNew, which fills in app settings
' and inserts it through the data layer.
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.SecurityAuditing.EntityObjects

Namespace BusinessLayer

Partial Public Class CLS_FielTemporal
    Inherits CLS_FielTemporalAutoGen

    Public Overrides Function CreateNew() As Integer
        Dim CLS_Audit As New CoreFoundation.SecurityAuditing.BusinessLayer.CLS_Audit
        Dim lint_Result As Integer
        Dim lobj_FielTemporal As New CLS_FielTemporalInfo

        CLS_Audit.ConnectionString = Me.ConnectionString

        ' An empty RFC is stored as "?" on both this object and the entity; any other value is
        ' trimmed only on the entity copy.
        If Me.RFC = "" Then
            Me.RFC = "?"
            lobj_FielTemporal.RFC = "?"
        Else
            lobj_FielTemporal.RFC = Me.RFC.Trim
        End If

        If Not System.IO.File.Exists(Me.RutaCertificado) Then
            Throw New Exception("El certificado no existe, favor de verificar la ruta")
        End If

        If Not System.IO.File.Exists(Me.RutaKey) Then
            Throw New Exception("El key no existe, favor de verificar la ruta")
        End If

        'Obtiene el No. de Serie, si no existe el certificado lanza excepcion
        lobj_FielTemporal.NoSerie = Certificate.GetNumSerieByName(Me.RutaCertificado)

        If lobj_FielTemporal.RutaCertificado Is Nothing Then
            lobj_FielTemporal.RutaCertificado = ""
        End If

        lobj_FielTemporal.RutaCertificado = Me.RutaCertificado

        If lobj_FielTemporal.RutaKey Is Nothing Then
            lobj_FielTemporal.RutaKey = ""
        End If

        lobj_FielTemporal.RutaKey = Me.RutaKey

        lobj_FielTemporal.ClavePrivada = Me.ClavePrivada
        ' Every record created here starts with automatic deactivation turned off.
        lobj_FielTemporal.DesActivaAuto = False
        lobj_FielTemporal.ContrasenaSAT = Me.ContrasenaSAT

        lint_Result = Internal_CreateNew(lobj_FielTemporal)

        Return lint_Result
    End Function

End Class

End Namespace
