Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

''' <summary>Helpers shared by the modules that look for a CFDI in the other satellites.</summary>
Public Module MOD_Funciones

    ''' <summary>
    ''' CreateParameters writes these numeric values into its string, so renumbering them changes
    ''' strings produced before the change. Search order comes from the Add calls in each lookup,
    ''' not from these values.
    ''' </summary>
    Public Enum eCFDModules
        Guardata = 0
        AuditaNet = 1
        ValidaNet = 2
        Facturak = 3
        ' The other satellites the Facturak screens name.
        CancelaNET = 4
        eFacturas = 5
        eCFD = 6
        RecepsoftV2 = 7
        Reporting = 8
        eFacturasCancelacion = 9
        eFacturasSolicitudCancelacion = 10
        Audita = AuditaNet
    End Enum

    ''' <summary>The book that shows a satellite is installed in a project's database.</summary>
    Private Function SatelliteBook(Satellite As String) As String
        Select Case If(Satellite, String.Empty).Trim().ToUpperInvariant()
            Case "GUARDATA" : Return "gMaestra"
            Case "AUDITANET", "AUDITA" : Return "gMaestraSAT"
            Case "VALIDANET" : Return DataLayer.CLS_ComprobanteDAL.ReceivedBookName
            Case "FACTURAK" : Return DataLayer.CLS_ComprobanteDAL.IssuedBookName
            Case "CANCELANET" : Return DataLayer.CLS_FacturasCancelacion_DAL.DefaultBookName
            Case Else : Return Satellite
        End Select
    End Function

    ''' <summary>
    ''' Nothing when the satellite is installed in the database of the connection string; else the
    ''' alert to show.
    ''' </summary>
    Public Function GetSatelliteAlert(ConnectionString As String, Satellite As String) As String
        Try
            If New CLS_Book With {.ConnectionString = ConnectionString}.ChkifBookExists(SatelliteBook(Satellite)) Then Return Nothing
            Return String.Format("El módulo {0} no está instalado en el proyecto.", Satellite)
        Catch ex As Exception
            Return String.Format("No fue posible verificar el módulo {0}: {1}", Satellite, ex.Message)
        End Try
    End Function

    ''' <summary>The connection string of a project's book database (as Projects.sys gives it).</summary>
    Public Function GetProjectConnectionString(ProjectId As Integer) As String
        Dim project = New CLS_Project().GetProjectFromSys(ProjectId)
        If project Is Nothing Then Throw New Exception(String.Format("No se encontró el proyecto {0}.", ProjectId))
        Return SqlHelper.BuildSQLConnectionString(project.EbookServer, project.EbookUser, project.EbookPassword, project.EbookDatabase)
    End Function

End Module
