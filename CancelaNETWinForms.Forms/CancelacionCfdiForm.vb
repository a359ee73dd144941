' Holds the designer-managed part of a ribbon form. It releases the form's component container
' when the form is disposed, and it declares the DevExpress grid columns and bar buttons along
' with the form-level state fields.
Option Strict On
Option Explicit On

Imports LORVAVEX.MINETRA.Core
Imports LORVAVEX.MINETRA.Logic
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eFacturas.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.MINETRA.Core.Constantes
Imports LORVAVEX.PROCNASA.Core
Imports CertificatesSAT


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CancelacionCfdiForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on explicit disposal (disposing is True), not from a
            ' finalizer, and only if the designer created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally block makes sure the base form is still disposed even if releasing the
            ' components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers attach to these bar buttons and grid columns through Handles
    ''' clauses.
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
    Friend WithEvents RefreshBarButtonItem As DevExpress.XtraBars.BarButtonItem

    ''' <summary>
    ''' A field declared with Dim at class level is Private, the same as the fields marked Private
    ''' below.
    ''' </summary>
    Dim CancelacionConfigInfo As CLS_CancelacionConfig_Info
    Private Callback As CLS_BackgroundCallBack
    Private ImageSplash As CTRL_LoadingSplash
    Dim RefreshTimer As Timer
    ''' <summary>
    ''' This Integer starts at 0, and the Boolean below starts at False, until code assigns them.
    ''' </summary>
    Dim elapsed_hours_without_consult As Integer
    Dim _ProcessAuto As Boolean

End Class
