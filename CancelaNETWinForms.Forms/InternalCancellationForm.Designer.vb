<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InternalCancellationForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InternalCancellationForm))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.SaveBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LargeImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.ComentarioTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.FolioSAPTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.FolioSustitucionTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.motivoCancelacionButtonEdit = New DevExpress.XtraEditors.ButtonEdit()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.motivoCancelacionLayoutControlItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.FolioSustitucionLayoutControlItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.FolioSapLayoutControlItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.motivoLayoutControlItem = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.ComentarioTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FolioSAPTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FolioSustitucionTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.motivoCancelacionButtonEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.motivoCancelacionLayoutControlItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FolioSustitucionLayoutControlItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FolioSapLayoutControlItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.motivoLayoutControlItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.SaveBarButtonItem})
        Me.RibbonControl.LargeImages = Me.LargeImageCollection
        Me.RibbonControl.MaxItemId = 11
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonControl.Size = New System.Drawing.Size(509, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(509, 128)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "exit_24_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "user_32.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(2, "win_32_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(3, "Help.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(4, "1412975925_Revert.png")
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Opciones"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.SaveBarButtonItem)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Operación"
        '
        'SaveBarButtonItem
        '
        Me.SaveBarButtonItem.Caption = "Guardar"
        Me.SaveBarButtonItem.Id = 10
        Me.SaveBarButtonItem.ImageOptions.LargeImageIndex = 0
        Me.SaveBarButtonItem.Name = "SaveBarButtonItem"
        '
        'LargeImageCollection
        '
        Me.LargeImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.LargeImageCollection.ImageStream = CType(resources.GetObject("LargeImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.LargeImageCollection.Images.SetKeyName(0, "Ribbon_Save_32x32.png")
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.ComentarioTextEdit)
        Me.LayoutControl1.Controls.Add(Me.FolioSAPTextEdit)
        Me.LayoutControl1.Controls.Add(Me.FolioSustitucionTextEdit)
        Me.LayoutControl1.Controls.Add(Me.motivoCancelacionButtonEdit)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(509, 128)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'ComentarioTextEdit
        '
        Me.ComentarioTextEdit.Location = New System.Drawing.Point(232, 84)
        Me.ComentarioTextEdit.MenuManager = Me.RibbonControl
        Me.ComentarioTextEdit.Name = "ComentarioTextEdit"
        Me.ComentarioTextEdit.Size = New System.Drawing.Size(265, 20)
        Me.ComentarioTextEdit.StyleController = Me.LayoutControl1
        Me.ComentarioTextEdit.TabIndex = 7
        '
        'FolioSAPTextEdit
        '
        Me.FolioSAPTextEdit.Location = New System.Drawing.Point(232, 60)
        Me.FolioSAPTextEdit.MenuManager = Me.RibbonControl
        Me.FolioSAPTextEdit.Name = "FolioSAPTextEdit"
        Me.FolioSAPTextEdit.Size = New System.Drawing.Size(265, 20)
        Me.FolioSAPTextEdit.StyleController = Me.LayoutControl1
        Me.FolioSAPTextEdit.TabIndex = 6
        '
        'FolioSustitucionTextEdit
        '
        Me.FolioSustitucionTextEdit.Location = New System.Drawing.Point(232, 36)
        Me.FolioSustitucionTextEdit.MenuManager = Me.RibbonControl
        Me.FolioSustitucionTextEdit.Name = "FolioSustitucionTextEdit"
        Me.FolioSustitucionTextEdit.Size = New System.Drawing.Size(265, 20)
        Me.FolioSustitucionTextEdit.StyleController = Me.LayoutControl1
        Me.FolioSustitucionTextEdit.TabIndex = 5
        '
        'motivoCancelacionButtonEdit
        '
        Me.motivoCancelacionButtonEdit.Location = New System.Drawing.Point(232, 12)
        Me.motivoCancelacionButtonEdit.MenuManager = Me.RibbonControl
        Me.motivoCancelacionButtonEdit.Name = "motivoCancelacionButtonEdit"
        Me.motivoCancelacionButtonEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.motivoCancelacionButtonEdit.Size = New System.Drawing.Size(265, 20)
        Me.motivoCancelacionButtonEdit.StyleController = Me.LayoutControl1
        Me.motivoCancelacionButtonEdit.TabIndex = 4
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[False]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.motivoCancelacionLayoutControlItem, Me.EmptySpaceItem1, Me.FolioSustitucionLayoutControlItem, Me.FolioSapLayoutControlItem, Me.motivoLayoutControlItem})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(509, 128)
        Me.Root.TextVisible = False
        '
        'motivoCancelacionLayoutControlItem
        '
        Me.motivoCancelacionLayoutControlItem.AppearanceItemCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.motivoCancelacionLayoutControlItem.AppearanceItemCaption.ForeColor = System.Drawing.Color.Red
        Me.motivoCancelacionLayoutControlItem.AppearanceItemCaption.Options.UseFont = True
        Me.motivoCancelacionLayoutControlItem.AppearanceItemCaption.Options.UseForeColor = True
        Me.motivoCancelacionLayoutControlItem.Control = Me.motivoCancelacionButtonEdit
        Me.motivoCancelacionLayoutControlItem.Location = New System.Drawing.Point(0, 0)
        Me.motivoCancelacionLayoutControlItem.Name = "motivoCancelacionLayoutControlItem"
        Me.motivoCancelacionLayoutControlItem.Size = New System.Drawing.Size(489, 24)
        Me.motivoCancelacionLayoutControlItem.Text = "Motivo Cancelación SAT:"
        Me.motivoCancelacionLayoutControlItem.TextSize = New System.Drawing.Size(217, 13)
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 96)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(489, 12)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'FolioSustitucionLayoutControlItem
        '
        Me.FolioSustitucionLayoutControlItem.AppearanceItemCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.FolioSustitucionLayoutControlItem.AppearanceItemCaption.ForeColor = System.Drawing.Color.Red
        Me.FolioSustitucionLayoutControlItem.AppearanceItemCaption.Options.UseFont = True
        Me.FolioSustitucionLayoutControlItem.AppearanceItemCaption.Options.UseForeColor = True
        Me.FolioSustitucionLayoutControlItem.Control = Me.FolioSustitucionTextEdit
        Me.FolioSustitucionLayoutControlItem.Location = New System.Drawing.Point(0, 24)
        Me.FolioSustitucionLayoutControlItem.Name = "FolioSustitucionLayoutControlItem"
        Me.FolioSustitucionLayoutControlItem.Size = New System.Drawing.Size(489, 24)
        Me.FolioSustitucionLayoutControlItem.Text = "UUID Sustitución SAT:"
        Me.FolioSustitucionLayoutControlItem.TextSize = New System.Drawing.Size(217, 13)
        '
        'FolioSapLayoutControlItem
        '
        Me.FolioSapLayoutControlItem.AppearanceItemCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.FolioSapLayoutControlItem.AppearanceItemCaption.ForeColor = System.Drawing.Color.Red
        Me.FolioSapLayoutControlItem.AppearanceItemCaption.Options.UseFont = True
        Me.FolioSapLayoutControlItem.AppearanceItemCaption.Options.UseForeColor = True
        Me.FolioSapLayoutControlItem.Control = Me.FolioSAPTextEdit
        Me.FolioSapLayoutControlItem.Location = New System.Drawing.Point(0, 48)
        Me.FolioSapLayoutControlItem.Name = "FolioSapLayoutControlItem"
        Me.FolioSapLayoutControlItem.Size = New System.Drawing.Size(489, 24)
        Me.FolioSapLayoutControlItem.Text = "Folio de Cancelación Interna:"
        Me.FolioSapLayoutControlItem.TextSize = New System.Drawing.Size(217, 13)
        '
        'motivoLayoutControlItem
        '
        Me.motivoLayoutControlItem.Control = Me.ComentarioTextEdit
        Me.motivoLayoutControlItem.Location = New System.Drawing.Point(0, 72)
        Me.motivoLayoutControlItem.Name = "motivoLayoutControlItem"
        Me.motivoLayoutControlItem.Size = New System.Drawing.Size(489, 24)
        Me.motivoLayoutControlItem.Text = "Motivo o Comentario de Cancelación Interna:"
        Me.motivoLayoutControlItem.TextSize = New System.Drawing.Size(217, 13)
        '
        'InternalCancellationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(509, 289)
        Me.DescripcionFormulario = "Permite capturar los datos internos de la cancelación."
        Me.FechaCreacionFormulario = New Date(2022, 3, 9, 0, 0, 0, 0)
        Me.FechaModificacionFormulario = New Date(2022, 3, 9, 0, 0, 0, 0)
        Me.IconOptions.Icon = CType(resources.GetObject("xCNC170010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xCNC170010"
        Me.ProgramadorAutor = "Ing. Luis Ortega"
        Me.ProgramadorUltimaModificación = "Ing. Luis Ortega"
        Me.Text = "Datos Internos de Cancelación"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.ComentarioTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FolioSAPTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FolioSustitucionTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.motivoCancelacionButtonEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.motivoCancelacionLayoutControlItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FolioSustitucionLayoutControlItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FolioSapLayoutControlItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.motivoLayoutControlItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SaveBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LargeImageCollection As DevExpress.Utils.ImageCollection
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents FolioSAPTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FolioSustitucionTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents motivoCancelacionButtonEdit As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents motivoCancelacionLayoutControlItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents FolioSustitucionLayoutControlItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents FolioSapLayoutControlItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ComentarioTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents motivoLayoutControlItem As DevExpress.XtraLayout.LayoutControlItem
End Class
