' Declares the designer half of a partial ribbon form: its ribbon buttons and grid columns,
' private fields for a configuration object, a background callback, two loading splash controls
' and a DataTable, and a public progress control. Dispose releases the designer's component
' container before base cleanup.
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports DevExpress.XtraSplashScreen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class CancelacionPendientesForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses elsewhere in the partial class attach to events of these
    ''' items.
    ''' </summary>
    Friend WithEvents StatusBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents FechaAltaGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DocumentationSupportBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MotivoCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents UsuarioRespondioGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EstatusSAT As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FolioSustitucionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RespuestaGridColumn As DevExpress.XtraGrid.Columns.GridColumn

    Private CancelacionConfigInfo As CLS_CancelacionConfig_Info
    Private Callback As CLS_BackgroundCallBack
    Private LoadingSplash As CTRL_LoadingSplash
    Private SplashDownloadUUID As CTRL_LoadingSplash
    ''' <summary>
    ''' Public, unlike the other fields, so code outside the form can reach it.
    ''' </summary>
    Public SATProgress As AuditaNET.Controls.ctrlProgress
    Private dtCancelacionesPendientes As DataTable

    'Descartar invalidaciones de formulario generadas por el Diseñador de Windows Forms
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even if disposing the container throws.
        Try
            ' Managed components are released only on explicit disposal and only when the
            ' container exists.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
