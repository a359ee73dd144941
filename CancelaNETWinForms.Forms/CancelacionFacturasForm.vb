' Declares the designer-generated half of a ribbon form for invoice cancellation: grid columns and
' ribbon buttons exposed WithEvents, plus private state for cancellation and general
' configuration, certificate data, business-layer objects, a background callback, loading
' splashes, a data table and a list of strings. Its only logic is Dispose, which releases the
' designer container before the base form.
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CancelacionFacturasForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in the class attach to these controls' events; each field is
    ''' Nothing until assigned.
    ''' </summary>
    Friend WithEvents FechaSolicitudCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents FechaAltaGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DocumentationSupportBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents AcuseCancelacionPDFBarButtonItem As DevExpress.XtraBars.BarButtonItem

#Region "Declarations"

    Private CancelacionConfigInfo As LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CLS_CancelacionConfig_Info
    Private Callback As CLS_BackgroundCallBack
    Private LoadingSplash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Private SplashDownloadUUID As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Public SATProgress As AuditaNET.Controls.ctrlProgress
    Private dtCancelacionesPendientes As DataTable

    Private m_CertificadoInfo As CLS_CertificadoInfo
    Private m_CertificateBAL As CLS_CertificadoBAL
    Private gGeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo
    Private m_GeneralConfigBAL As CLS_GeneralConfigBAL
    Private m_CancelacionBAL As CLS_FacturasCancelacion_BAL
    Private m_ComprobanteBAL As CLS_ComprobanteBAL

    Private _isWSC As Boolean
    Private m_LastConsultedUUIDs As List(Of String)

#End Region

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base form's Dispose run even if releasing the container throws.
        Try
            ' Components are released only on an explicit dispose, not from a finalizer, and only
            ' when the container was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
