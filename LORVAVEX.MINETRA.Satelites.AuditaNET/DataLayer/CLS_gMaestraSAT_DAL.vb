Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace Core.DataLayer

    ''' <summary>Guardata's master-book queries run on AuditaNET's book gMaestraSAT and its column names.</summary>
    Public Class CLS_gMaestraSAT_DAL
        Inherits LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer.CLS_gMaestraDAL

        ''' <summary>
        ''' Declared as a constant so callers can name the book without creating the data layer.
        ''' </summary>
        Public Const BookNameSAT As String = "gMaestraSAT"

        Public Overrides ReadOnly Property BookName As String
            Get
                Return BookNameSAT
            End Get
        End Property

        ''' <summary>
        ''' A new field-name object is built on each read, so the inherited queries always get the
        ''' SAT-suffixed column names.
        ''' </summary>
        Public Overrides ReadOnly Property Fields As CLS_gMaestraInfo.FieldNames
            Get
                Return New CLS_gMaestraSATFieldNames()
            End Get
        End Property

    End Class

End Namespace
