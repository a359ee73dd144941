Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace BusinessLayer

    ''' <summary>
    ''' Series and folios. Cancellations take their folio from CANC, status queries from CONS and
    ''' answers to received requests from CONSREC.
    ''' </summary>
    Public Class CLS_SerieBAL

        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        Private Function DAO() As DataLayer.CLS_SerieDAO
            Return New DataLayer.CLS_SerieDAO With {.ConnectionString = ConnectionString}
        End Function

        Public Function GetSeriesBookStructure(AssemblyName As String) As CLS_BookStructure
            Return DataLayer.BookTemplates.Build(AssemblyName, DataLayer.CLS_SerieDAO.BookName, "Series y folios", "1.0.0.0",
                                                 "Serie:CLAVE:25", "Descripcion:TEXTO:100", "NextFolio:NUMERO")
        End Function

        Public Function GetSeriesBySerie(Serie As String) As CLS_SerieInfo
            Return DAO().GetSerie(Serie, Nothing)
        End Function

        ''' <summary>The series as the transaction sees it (Nothing when it does not exist).</summary>
        Public Function GetSeriesBySerieWithTransact(Serie As String, Transaction As CLS_SqlCommandWithTransaction) As CLS_SerieInfo
            Return DAO().GetSerie(Serie, Transaction)
        End Function

        ''' <summary>
        ''' Takes a folio of the series inside the transaction: the given folio when it is above 0,
        ''' else the series' next folio, which then advances by one (unless only consulting). Returns
        ''' the series with NextFolio set to the folio taken; Nothing when the series does not exist.
        ''' </summary>
        Public Function GetSerieFolio(Serie As String, Folio As Long, Transaction As CLS_SqlCommandWithTransaction, Optional SoloConsulta As Boolean = False) As CLS_SerieInfo
            Dim dao As DataLayer.CLS_SerieDAO = Me.DAO()
            Dim info As CLS_SerieInfo = dao.GetSerie(Serie, Transaction)
            If info Is Nothing Then Return Nothing
            If Folio > 0 Then
                info.NextFolio = Folio
            ElseIf Not SoloConsulta Then
                dao.SetNextFolio(info.Id, info.NextFolio + 1, Transaction)
            End If
            Return info
        End Function

        ''' <summary>Adds the series when it does not exist yet, starting at folio 1.</summary>
        Public Sub VerifySerie(Serie As String, Descripcion As String)
            If GetSeriesBySerie(Serie) Is Nothing Then
                Functions.InsertinBook(DataLayer.CLS_SerieDAO.BookName, New List(Of CLS_FieldValues) From {
                    New CLS_FieldValues("Serie", Serie), New CLS_FieldValues("Descripcion", Descripcion), New CLS_FieldValues("NextFolio", 1)}, Nothing, ConnectionString)
            End If
        End Sub

    End Class

End Namespace
