' Form class that releases its designer components on disposal and declares the grid columns,
' export buttons, a date-type combo box and a layout item as WithEvents fields. It also holds
' private state (configuration info, a project code, a loading splash, a background callback, a
' filter column name and a voucher type) for other members of the same partial class to share. The
' constructor builds the controls before any of that state is used.
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.Logic
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessObjects


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class CancellationForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base class still disposes even if disposing the component
        ' container throws.
        Try
            ' Components are released only on an explicit Dispose call, not during finalization,
            ' and only when the container was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents HasRequestVoucherGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents HasCancellationVoucherGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DetallesGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DetIdGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DetFechaConsultaGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DetUsuarioGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DetFolioNumberGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DetFolioSerieGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DetUUIDGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DetPSECFDIGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ExportarAcuseSolicitudBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ExportarAcuseCancelacionBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSubItem1 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents TipoFechaComboBoxEdit As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem

    Private CancelacionConfigInfo As CLS_CancelacionConfig_Info
    Private ProjectCode As Int32
    Private splash As CTRL_LoadingSplash
    Private Callback As CLS_BackgroundCallBack
    ''' <summary>
    ''' The filter column name starts as FechaSolicitudCancelacion. No code here changes it.
    ''' </summary>
    Private filterDateColumn As String = "FechaSolicitudCancelacion"
    Private TipoComprobante As Int32

    ''' <summary>
    ''' InitializeComponent must run first so the WithEvents controls exist before anything touches
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
