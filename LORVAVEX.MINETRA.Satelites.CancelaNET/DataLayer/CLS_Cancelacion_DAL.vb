' Prepares database access for the eFactCancelacion book. The constructor reads the system
' connection string and, only when it is set, resolves the book's header and detail table names
' through CLS_MAESTRA. One method installs or updates the pending-cancellations stored procedure
' from an embedded script. Another reports the folios still available from the folio control
' record. Both wrap any failure in a new exception whose message is prefixed with the method name.
Imports NS_CLS_BL = LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports NS_CLS_F3L = LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports NS_CLS_F3I = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports NS_CLS_BI = LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports NS_DBI5L = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace DataLayer
Public Class CLS_Cancelacion_DAL

    ''' <summary>
    ''' Book key passed to CLS_MAESTRA to look up both the header and the detail table names.
    ''' </summary>
    Public Const BookName As String = "eFactCancelacion"
    Public HeaderTableName As String
    Public DetailTableName As String
    Public MaestraDAL As NS_DBI5L.CLS_MAESTRA
    Public Property ConnectionString As String

#Region " Constructor "

    ''' <summary>
    ''' When the system connection string is empty, ConnectionString, MaestraDAL and both table
    ''' names stay Nothing.
    ''' </summary>
    Public Sub New()
        If Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
            Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Me.MaestraDAL = New NS_DBI5L.CLS_MAESTRA With {.ConnectionString = ConnectionString}
            Me.HeaderTableName = MaestraDAL.GetHeaderTableName(BookName)
            Me.DetailTableName = MaestraDAL.GetDetailTableName(BookName)
        End If
    End Sub

#End Region

    Public Function CreateStoredProcedureCancelacionesPendientes() As Integer
        Try
            Dim sql As String = My.Resources.Resources.SP_CancelaNet_CancelacionesPendientes.ToString
            ' The embedded script starts as a CREATE. When the procedure already exists, the text
            ' is switched to ALTER, so running the installer again updates the procedure instead
            ' of failing. Replace is case-sensitive and changes every occurrence.
            If PROCNASA.DataAccess.SqlHelper.StoreProcedureExists("SP_CancelaNet_CancelacionesPendientes") Then
                sql = sql.Replace("CREATE PROCEDURE", "ALTER PROCEDURE")
            End If
            Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sql, ConnectionString)
        Catch ex As Exception
            ' Only the message is carried over; the original exception is not attached as the
            ' inner exception.
            Dim msg As String = String.Format("CreateStoredProcedureCancelacionesPendientes: {0}", ex.Message)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function ReturnConsumedFoliosTotal_DAL() As Double
        Try
            Dim oBALGenCfg As New NS_CLS_F3L.CLS_GeneralConfigBAL
            Dim oGeneralConfig As NS_CLS_BI.Facturak.CLS_GeneralConfigInfo = oBALGenCfg.LoadGeneralConfiguracion

            Dim oBALFoliosConsuBusCont As New NS_CLS_F3L.CLS_FoliosConsumidos_BAL
            oBALFoliosConsuBusCont.ConnectionString = ConnectionString

            Dim oBALFoliosControlBusCont As New NS_CLS_F3L.CLS_FoliosControlBAL
            oBALFoliosControlBusCont.ConnectionString = ConnectionString

            Dim oFoliosControl As New LORVAVEX.MINETRA.Satelites.Facturak.CLS_FoliosControlInfo

            ' Only the CFDI 3.3 and 4.0 configurations are handled. Any other version throws, and
            ' the catch below rewraps that error.
            If oGeneralConfig.CFDVersion = NS_CLS_BI.Facturak.CLS_GeneralConfigInfo.eCFDVersion.Cfdi_3_3 OrElse oGeneralConfig.CFDVersion = NS_CLS_BI.Facturak.CLS_GeneralConfigInfo.eCFDVersion.Version_4_0_CFDI_PAC_2022 Then
                oFoliosControl = oBALFoliosControlBusCont.GetFoliosControl
                If oFoliosControl IsNot Nothing Then
                    ' The result is purchased folios minus consumed folios; for example, 1000
                    ' bought and 250 used gives 750.
                    Return oFoliosControl.FoliosComprados - oFoliosControl.FolioConsumidos
                Else
                    Throw New Exception("No se obtuvo informacion de los Folios")
                End If
            Else
                Throw New Exception("Version CFDI no reconocida")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("ReturnConsumedFoliosTotal: {0}", ex.Message)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
