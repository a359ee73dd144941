' Designer half of a partial ribbon form that declares grid columns, ribbon bar buttons and a memo
' repository editor, along with private state for background callbacks, loading splashes, a
' refresh timer and a data table. Disposal releases the designer's component container before the
' base form disposes itself.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CancelacionForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is released only when disposing is True and the designer actually
            ' created one; otherwise it stays Nothing and there is nothing to release.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This runs in Finally so the base form still disposes even if releasing the container
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in the other half of the partial class bind to these
    ''' controls' events.
    ''' </summary>
    Friend WithEvents StatusBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents FechaAltaGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DocumentationSupportBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MotivoCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents UsuarioRespondioGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EstatusSAT As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FolioSustitucionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RespuestaGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnTiempoRestante As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemMemoEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit

    Private CancelacionConfigInfo As LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CLS_CancelacionConfig_Info
    Private Callback As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Private LoadingSplash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Private CallbackLoadedUUID As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Private LoadingSplashLoadedUUID As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Private SplashDownloadUUID As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    ''' <summary>
    ''' This is Public, unlike the other state fields, so code outside the form can reach the
    ''' progress control.
    ''' </summary>
    Public SATProgress As AuditaNET.Controls.ctrlProgress
    Private dtCancelacionesPendientes As System.Data.DataTable
    Private ExistNewDataCanc As Boolean
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handlers can update controls
    ''' without marshalling.
    ''' </summary>
    Private RefreshTimer As System.Windows.Forms.Timer
    Private _TipoPendiente As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion
    Private _EnviarUUID As String
    Private _ContAuto As Integer
    Private _Project As String
    Private _isWSC As Boolean
    Private _ProcessAuto As Boolean
    Private _ExecuteClic As Boolean

End Class
