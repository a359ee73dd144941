Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class xCNM100010
    Inherits LORVAVEX.MINETRA.WinForms.MinetraMainMenuRibbonMDIForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xCNM100010))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.MonitorCancelacionesBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.PendientesClientesBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.PendientesProveedorBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.CfgBasicBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPage2 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.CHKBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPage3 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup4 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ConfiguracionPacBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportesRibbonPage = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup3 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ReporteCanceladosBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.OperacionBarSubItem = New DevExpress.XtraBars.BarSubItem()
        Me.ConfiguracionBarSubItem = New DevExpress.XtraBars.BarSubItem()
        Me.ProcesosBarSubItem = New DevExpress.XtraBars.BarSubItem()
        Me.ReportesBarSubItem = New DevExpress.XtraBars.BarSubItem()
        Me.ConfigFIELBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LargeImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SmallImageStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MainApplicationMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonDropDownControl = Me.PopupMenu
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.MonitorCancelacionesBarButtonItem, Me.PendientesClientesBarButtonItem, Me.CfgBasicBarButtonItem, Me.PendientesProveedorBarButtonItem, Me.CHKBarButtonItem, Me.ReporteCanceladosBarButtonItem, Me.ProcesosBarSubItem, Me.OperacionBarSubItem, Me.ReportesBarSubItem, Me.ConfiguracionBarSubItem, Me.ConfiguracionPacBarButtonItem, Me.ConfigFIELBarButtonItem})
        Me.RibbonControl.MaxItemId = 2
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1, Me.RibbonPage3, Me.RibbonPage2, Me.ReportesRibbonPage})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonControl.Size = New System.Drawing.Size(819, 175)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'MainDefaultLookAndFeel
        '
        Me.MainDefaultLookAndFeel.LookAndFeel.SkinName = "DevExpress Style"
        '
        'LargeImage
        '
        Me.LargeImage.ImageStream = CType(resources.GetObject("LargeImage.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.LargeImage.Images.SetKeyName(0, "Documents New_32x32.png")
        Me.LargeImage.Images.SetKeyName(1, "Documents Timestamp_32x32.png")
        Me.LargeImage.Images.SetKeyName(2, "Documents Check Out_32x32.png")
        Me.LargeImage.Images.SetKeyName(3, "Documents Check_32x32.png")
        Me.LargeImage.Images.SetKeyName(4, "Documents Delete_32x32.png")
        Me.LargeImage.Images.SetKeyName(5, "Perspective Save Configuration_32x32.png")
        Me.LargeImage.Images.SetKeyName(6, "Group_32x32.png")
        Me.LargeImage.Images.SetKeyName(7, "Shipping 2.png")
        Me.LargeImage.Images.SetKeyName(8, "Software.png")
        Me.LargeImage.Images.SetKeyName(9, "Bank 2 Add_32x32.png")
        Me.LargeImage.Images.SetKeyName(10, "Building_32x32.png")
        Me.LargeImage.Images.SetKeyName(11, "Graphic-Design_32x32.png")
        Me.LargeImage.Images.SetKeyName(12, "Industrial_32x32.png")
        Me.LargeImage.Images.SetKeyName(13, "Industrial-2_32x32.png")
        Me.LargeImage.Images.SetKeyName(14, "Mathematics_32x32.png")
        Me.LargeImage.Images.SetKeyName(15, "Printing-and-Publishing_32x32.png")
        Me.LargeImage.Images.SetKeyName(16, "Security_32x32.png")
        Me.LargeImage.Images.SetKeyName(17, "Mail List.png")
        Me.LargeImage.Images.SetKeyName(18, "Logout.png")
        Me.LargeImage.Images.SetKeyName(19, "Check Book.png")
        Me.LargeImage.Images.SetKeyName(20, "confg_32.png")
        '
        'SmallImageStatus
        '
        Me.SmallImageStatus.ImageStream = CType(resources.GetObject("SmallImageStatus.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.SmallImageStatus.Images.SetKeyName(0, "User 3_12x12.png")
        Me.SmallImageStatus.Images.SetKeyName(1, "Software.png")
        Me.SmallImageStatus.Images.SetKeyName(2, "Window.png")
        Me.SmallImageStatus.Images.SetKeyName(3, "Symbol New.png")
        Me.SmallImageStatus.Images.SetKeyName(4, "Symbol Information 2.png")
        Me.SmallImageStatus.Images.SetKeyName(5, "Email Edit 2.png")
        Me.SmallImageStatus.Images.SetKeyName(6, "Flag.png")
        '
        'XtraMinetraToolBar1
        '
        Me.XtraMinetraToolBar1.Location = New System.Drawing.Point(772, 175)
        Me.XtraMinetraToolBar1.Size = New System.Drawing.Size(47, 248)
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Operación"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.MonitorCancelacionesBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.PendientesClientesBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.PendientesProveedorBarButtonItem)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Diaria"
        '
        'MonitorCancelacionesBarButtonItem
        '
        Me.MonitorCancelacionesBarButtonItem.Caption = "Monitor de Cancelaciones"
        Me.MonitorCancelacionesBarButtonItem.Id = 49
        Me.MonitorCancelacionesBarButtonItem.ImageOptions.Image = CType(resources.GetObject("MonitorCancelacionesBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.MonitorCancelacionesBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("MonitorCancelacionesBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.MonitorCancelacionesBarButtonItem.Name = "MonitorCancelacionesBarButtonItem"
        '
        'PendientesClientesBarButtonItem
        '
        Me.PendientesClientesBarButtonItem.Caption = "Canc. Pend. Clientes"
        Me.PendientesClientesBarButtonItem.Id = 50
        Me.PendientesClientesBarButtonItem.ImageOptions.Image = CType(resources.GetObject("PendientesClientesBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.PendientesClientesBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("PendientesClientesBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.PendientesClientesBarButtonItem.Name = "PendientesClientesBarButtonItem"
        '
        'PendientesProveedorBarButtonItem
        '
        Me.PendientesProveedorBarButtonItem.Caption = "Canc. Pend. Proveedor"
        Me.PendientesProveedorBarButtonItem.Id = 52
        Me.PendientesProveedorBarButtonItem.ImageOptions.Image = CType(resources.GetObject("PendientesProveedorBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.PendientesProveedorBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("PendientesProveedorBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.PendientesProveedorBarButtonItem.Name = "PendientesProveedorBarButtonItem"
        '
        'CfgBasicBarButtonItem
        '
        Me.CfgBasicBarButtonItem.Caption = "Configuración General"
        Me.CfgBasicBarButtonItem.Id = 51
        Me.CfgBasicBarButtonItem.ImageOptions.Image = CType(resources.GetObject("CfgBasicBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.CfgBasicBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("CfgBasicBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.CfgBasicBarButtonItem.Name = "CfgBasicBarButtonItem"
        '
        'RibbonPage2
        '
        Me.RibbonPage2.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup2})
        Me.RibbonPage2.Name = "RibbonPage2"
        Me.RibbonPage2.Text = "Procesos"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.CHKBarButtonItem)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Procesos"
        '
        'CHKBarButtonItem
        '
        Me.CHKBarButtonItem.Caption = "Verificación de Tablas"
        Me.CHKBarButtonItem.Id = 53
        Me.CHKBarButtonItem.ImageOptions.Image = CType(resources.GetObject("CHKBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.CHKBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("CHKBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.CHKBarButtonItem.Name = "CHKBarButtonItem"
        '
        'RibbonPage3
        '
        Me.RibbonPage3.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup4})
        Me.RibbonPage3.Name = "RibbonPage3"
        Me.RibbonPage3.Text = "Configuración"
        '
        'RibbonPageGroup4
        '
        Me.RibbonPageGroup4.ItemLinks.Add(Me.CfgBasicBarButtonItem)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.ConfiguracionPacBarButtonItem)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.ConfigFIELBarButtonItem)
        Me.RibbonPageGroup4.Name = "RibbonPageGroup4"
        Me.RibbonPageGroup4.Text = "Básica"
        '
        'ConfiguracionPacBarButtonItem
        '
        Me.ConfiguracionPacBarButtonItem.Caption = "Configuración PAC"
        Me.ConfiguracionPacBarButtonItem.Id = 1
        Me.ConfiguracionPacBarButtonItem.ImageOptions.Image = CType(resources.GetObject("ConfiguracionPacBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.ConfiguracionPacBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("ConfiguracionPacBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.ConfiguracionPacBarButtonItem.Name = "ConfiguracionPacBarButtonItem"
        '
        'ReportesRibbonPage
        '
        Me.ReportesRibbonPage.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup3})
        Me.ReportesRibbonPage.Name = "ReportesRibbonPage"
        Me.ReportesRibbonPage.Text = "Reportes"
        '
        'RibbonPageGroup3
        '
        Me.RibbonPageGroup3.ItemLinks.Add(Me.ReporteCanceladosBarButtonItem)
        Me.RibbonPageGroup3.Name = "RibbonPageGroup3"
        Me.RibbonPageGroup3.Text = "Basicos"
        '
        'ReporteCanceladosBarButtonItem
        '
        Me.ReporteCanceladosBarButtonItem.Caption = "Reporte de Cancelados"
        Me.ReporteCanceladosBarButtonItem.Description = "Permite ver un reporte de los comprobantes cancelados en base al mes seleccionado" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "[Fecha Emision]"
        Me.ReporteCanceladosBarButtonItem.Id = 55
        Me.ReporteCanceladosBarButtonItem.ImageOptions.Image = CType(resources.GetObject("ReporteCanceladosBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.ReporteCanceladosBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("ReporteCanceladosBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.ReporteCanceladosBarButtonItem.Name = "ReporteCanceladosBarButtonItem"
        '
        'PopupMenu
        '
        Me.PopupMenu.ItemLinks.Add(Me.OperacionBarSubItem, True)
        Me.PopupMenu.ItemLinks.Add(Me.ConfiguracionBarSubItem)
        Me.PopupMenu.ItemLinks.Add(Me.ProcesosBarSubItem)
        Me.PopupMenu.ItemLinks.Add(Me.ReportesBarSubItem)
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Ribbon = Me.RibbonControl
        '
        'OperacionBarSubItem
        '
        Me.OperacionBarSubItem.Caption = "Operación"
        Me.OperacionBarSubItem.Id = 3
        Me.OperacionBarSubItem.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.Caption, Me.MonitorCancelacionesBarButtonItem, "Monitor de Cancelaciones [MCAN]"), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.Caption, Me.PendientesClientesBarButtonItem, "Canc. Pend. Clientes [PCAN 0]"), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.Caption, Me.PendientesProveedorBarButtonItem, "Canc. Pend. Proveedor [PCAN 1]")})
        Me.OperacionBarSubItem.Name = "OperacionBarSubItem"
        '
        'ConfiguracionBarSubItem
        '
        Me.ConfiguracionBarSubItem.Caption = "Configuración"
        Me.ConfiguracionBarSubItem.Id = 5
        Me.ConfiguracionBarSubItem.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.Caption, Me.CfgBasicBarButtonItem, "Configuración General [CFGA]"), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.Caption, Me.ConfiguracionPacBarButtonItem, "Configuración PAC [A]"), New DevExpress.XtraBars.LinkPersistInfo(Me.ConfigFIELBarButtonItem)})
        Me.ConfiguracionBarSubItem.Name = "ConfiguracionBarSubItem"
        '
        'ProcesosBarSubItem
        '
        Me.ProcesosBarSubItem.Caption = "Procesos"
        Me.ProcesosBarSubItem.Id = 2
        Me.ProcesosBarSubItem.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.Caption, Me.CHKBarButtonItem, "Verificación de Tablas [CHK]")})
        Me.ProcesosBarSubItem.Name = "ProcesosBarSubItem"
        '
        'ReportesBarSubItem
        '
        Me.ReportesBarSubItem.Caption = "Reportes"
        Me.ReportesBarSubItem.Id = 4
        Me.ReportesBarSubItem.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.Caption, Me.ReporteCanceladosBarButtonItem, "Reporte de Cancelados [REP]")})
        Me.ReportesBarSubItem.Name = "ReportesBarSubItem"
        '
        'ConfigFIELBarButtonItem
        '
        Me.ConfigFIELBarButtonItem.Caption = "Configuración FIEL"
        Me.ConfigFIELBarButtonItem.Id = 1
        Me.ConfigFIELBarButtonItem.ImageOptions.Image = CType(resources.GetObject("ConfigFIELBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.ConfigFIELBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("ConfigFIELBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.ConfigFIELBarButtonItem.Name = "ConfigFIELBarButtonItem"
        '
        'xCNM100010
        '
        Me.Appearance.Image = CType(resources.GetObject("$this.Appearance.Image"), System.Drawing.Image)
        Me.Appearance.Options.UseImage = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(819, 462)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.IconOptions.Icon = CType(resources.GetObject("$this.IconOptions.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "xCNM100010"
        Me.Text = "CANCELANET"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LargeImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SmallImageStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MainApplicationMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MonitorCancelacionesBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents PendientesClientesBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CfgBasicBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPage2 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPage3 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup4 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents PendientesProveedorBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CHKBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReporteCanceladosBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportesRibbonPage As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup3 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents PopupMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents OperacionBarSubItem As DevExpress.XtraBars.BarSubItem
    Friend WithEvents ProcesosBarSubItem As DevExpress.XtraBars.BarSubItem
    Friend WithEvents ReportesBarSubItem As DevExpress.XtraBars.BarSubItem
    Friend WithEvents ConfiguracionBarSubItem As DevExpress.XtraBars.BarSubItem
    Friend WithEvents ConfiguracionPacBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ConfigFIELBarButtonItem As DevExpress.XtraBars.BarButtonItem
End Class
End Namespace
