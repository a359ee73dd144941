' Holds the designer-managed part of the cancellation monitor form: grid columns and a ribbon
' button declared WithEvents, the fields the rest of the class keeps between operations, and the
' Dispose override, which releases the designer's component container before the base form
' disposes itself.
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CancelacionMonitorForm
    Inherits eBookGeneralRibbonForm

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets the rest of the class attach handlers to these controls through Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents FechaSolicitudCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents FechaAltaGridColumn As DevExpress.XtraGrid.Columns.GridColumn

#Region " Fields "

#Region "Envios Automaticos"
    ''' <summary>
    ''' Configuraciones para la cancelacion de documentos
    ''' </summary>
    Private CancelacionConfigInfo As CLS_CancelacionConfig_Info
    Private Callback As CLS_BackgroundCallBack
    Private LoadingSplash As CTRL_LoadingSplash
    Private SplashDownloadUUID As CTRL_LoadingSplash
    Public SATProgress As AuditaNET.Controls.ctrlProgress
    Private dtCancelacionesPendientes As Data.DataTable
#End Region

#Region "Cancelacion Pendiente"
    Private _TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion
    Private _EnviarUUID As String
#End Region

#End Region

    Private _ContAuto As Integer
    Private _ProjectandUUIDs As Dictionary(Of String, String)
    Private _Project As String
    Private _isWSC As Boolean
    Private _ProcessAuto As Boolean
    Private _ExecuteClic As Boolean

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components is checked because it may be Nothing; when disposing is False the call
            ' comes from finalization, so managed objects are left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is still disposed if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
