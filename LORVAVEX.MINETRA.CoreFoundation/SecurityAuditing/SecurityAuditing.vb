Imports System.Security.Cryptography.X509Certificates

Namespace SecurityAuditing.EntityObjects

    Public Enum enum_BooleanOperators
        IsFalse = 0
        IsTrue = 1
    End Enum

    Public Enum enum_ConcatenateConditions
        AndCondition = 0
        OrCondition = 1
    End Enum

    Public Class CLS_DBBaseInfo

        ''' <summary>A value used as a search criterion for one column.</summary>
        Public Class Field(Of T)
            Public Property Value As T

            Public Sub New()
            End Sub

            Public Sub New(value As T)
                Me.Value = value
            End Sub
        End Class

    End Class

    ''' <summary>Reads data out of certificate (.cer) files.</summary>
    Public Class CLS_CertificateReader

        ''' <summary>
        ''' The certificate number as SAT prints it: the serial's bytes read as ASCII digits
        ''' (serial 3030...31 gives 00...1).
        ''' </summary>
        Public Function GetNumSerieByName(CertificatePath As String) As String
            If Not IO.File.Exists(CertificatePath) Then Throw New IO.FileNotFoundException("No existe el certificado.", CertificatePath)
            Dim serial = New X509Certificate2(CertificatePath).GetSerialNumber()
            Array.Reverse(serial)
            Return Text.Encoding.ASCII.GetString(serial)
        End Function

    End Class

    ''' <summary>Base of the audited business classes: the application and configuration they act for.</summary>
    Public MustInherit Class CLS_BaseBAL

        Public Property AppName As String
        Public Property Configuration As String
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        Protected ReadOnly Property Certificate As New CLS_CertificateReader()

        Protected Sub New(AppName As String, Configuration As String)
            Me.AppName = AppName
            Me.Configuration = Configuration
        End Sub

    End Class

End Namespace

Namespace SecurityAuditing.BusinessLayer

    ''' <summary>Audit trail of the audited business classes.</summary>
    Public Class CLS_Audit
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
    End Class

End Namespace
