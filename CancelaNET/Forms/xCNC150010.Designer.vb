Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xCNC150010
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xCNC150010))
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.DeleteParamSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.InvokeSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.EncodeCheckEdit = New DevExpress.XtraEditors.CheckEdit()
        Me.MethodTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.XmlnsTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.ParamsGridControl = New DevExpress.XtraGrid.GridControl()
        Me.ParamsGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ParamGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ValueGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UrlTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.SaveBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LargeImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.EncodeCheckEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MethodTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XmlnsTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ParamsGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ParamsGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UrlTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.SaveBarButtonItem})
        Me.RibbonControl.LargeImages = Me.LargeImageCollection
        Me.RibbonControl.MaxItemId = 10
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.Size = New System.Drawing.Size(530, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(530, 318)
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
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.DeleteParamSimpleButton)
        Me.LayoutControl1.Controls.Add(Me.InvokeSimpleButton)
        Me.LayoutControl1.Controls.Add(Me.EncodeCheckEdit)
        Me.LayoutControl1.Controls.Add(Me.MethodTextEdit)
        Me.LayoutControl1.Controls.Add(Me.XmlnsTextEdit)
        Me.LayoutControl1.Controls.Add(Me.ParamsGridControl)
        Me.LayoutControl1.Controls.Add(Me.UrlTextEdit)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(530, 318)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'DeleteParamSimpleButton
        '
        Me.DeleteParamSimpleButton.Location = New System.Drawing.Point(400, 137)
        Me.DeleteParamSimpleButton.Name = "DeleteParamSimpleButton"
        Me.DeleteParamSimpleButton.Size = New System.Drawing.Size(106, 22)
        Me.DeleteParamSimpleButton.StyleController = Me.LayoutControl1
        Me.DeleteParamSimpleButton.TabIndex = 12
        Me.DeleteParamSimpleButton.Text = "Borrar parámetro"
        '
        'InvokeSimpleButton
        '
        Me.InvokeSimpleButton.ImageOptions.Image = Global.CancelaNET.My.Resources.Resources.Symbol_Check
        Me.InvokeSimpleButton.Location = New System.Drawing.Point(400, 272)
        Me.InvokeSimpleButton.Name = "InvokeSimpleButton"
        Me.InvokeSimpleButton.Size = New System.Drawing.Size(106, 22)
        Me.InvokeSimpleButton.StyleController = Me.LayoutControl1
        Me.InvokeSimpleButton.TabIndex = 11
        Me.InvokeSimpleButton.Text = "Invocar"
        '
        'EncodeCheckEdit
        '
        Me.EncodeCheckEdit.Location = New System.Drawing.Point(12, 60)
        Me.EncodeCheckEdit.MenuManager = Me.RibbonControl
        Me.EncodeCheckEdit.Name = "EncodeCheckEdit"
        Me.EncodeCheckEdit.Properties.Caption = "Codificar parámetros"
        Me.EncodeCheckEdit.Size = New System.Drawing.Size(506, 19)
        Me.EncodeCheckEdit.StyleController = Me.LayoutControl1
        Me.EncodeCheckEdit.TabIndex = 10
        '
        'MethodTextEdit
        '
        Me.MethodTextEdit.Location = New System.Drawing.Point(67, 113)
        Me.MethodTextEdit.MenuManager = Me.RibbonControl
        Me.MethodTextEdit.Name = "MethodTextEdit"
        Me.MethodTextEdit.Size = New System.Drawing.Size(439, 20)
        Me.MethodTextEdit.StyleController = Me.LayoutControl1
        Me.MethodTextEdit.TabIndex = 9
        '
        'XmlnsTextEdit
        '
        Me.XmlnsTextEdit.Location = New System.Drawing.Point(55, 36)
        Me.XmlnsTextEdit.MenuManager = Me.RibbonControl
        Me.XmlnsTextEdit.Name = "XmlnsTextEdit"
        Me.XmlnsTextEdit.Properties.NullValuePrompt = "http://tempuri.org/"
        Me.XmlnsTextEdit.Properties.NullValuePromptShowForEmptyValue = True
        Me.XmlnsTextEdit.Size = New System.Drawing.Size(463, 20)
        Me.XmlnsTextEdit.StyleController = Me.LayoutControl1
        Me.XmlnsTextEdit.TabIndex = 8
        '
        'ParamsGridControl
        '
        Me.ParamsGridControl.Location = New System.Drawing.Point(24, 137)
        Me.ParamsGridControl.MainView = Me.ParamsGridView
        Me.ParamsGridControl.MenuManager = Me.RibbonControl
        Me.ParamsGridControl.Name = "ParamsGridControl"
        Me.ParamsGridControl.Size = New System.Drawing.Size(372, 157)
        Me.ParamsGridControl.TabIndex = 6
        Me.ParamsGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ParamsGridView})
        '
        'ParamsGridView
        '
        Me.ParamsGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ParamGridColumn, Me.ValueGridColumn})
        Me.ParamsGridView.GridControl = Me.ParamsGridControl
        Me.ParamsGridView.Name = "ParamsGridView"
        Me.ParamsGridView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.ParamsGridView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.ParamsGridView.OptionsCustomization.AllowGroup = False
        Me.ParamsGridView.OptionsSelection.CheckBoxSelectorColumnWidth = 30
        Me.ParamsGridView.OptionsSelection.MultiSelect = True
        Me.ParamsGridView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.ParamsGridView.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.ParamsGridView.OptionsView.ShowGroupPanel = False
        '
        'ParamGridColumn
        '
        Me.ParamGridColumn.Caption = "Parámetro"
        Me.ParamGridColumn.FieldName = "Param"
        Me.ParamGridColumn.Name = "ParamGridColumn"
        Me.ParamGridColumn.Visible = True
        Me.ParamGridColumn.VisibleIndex = 1
        '
        'ValueGridColumn
        '
        Me.ValueGridColumn.Caption = "Valor"
        Me.ValueGridColumn.FieldName = "Value"
        Me.ValueGridColumn.Name = "ValueGridColumn"
        Me.ValueGridColumn.Visible = True
        Me.ValueGridColumn.VisibleIndex = 2
        '
        'UrlTextEdit
        '
        Me.UrlTextEdit.Location = New System.Drawing.Point(55, 12)
        Me.UrlTextEdit.MenuManager = Me.RibbonControl
        Me.UrlTextEdit.Name = "UrlTextEdit"
        Me.UrlTextEdit.Size = New System.Drawing.Size(463, 20)
        Me.UrlTextEdit.StyleController = Me.LayoutControl1
        Me.UrlTextEdit.TabIndex = 4
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem6, Me.LayoutControlGroup2})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(530, 318)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.UrlTextEdit
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(510, 24)
        Me.LayoutControlItem1.Text = "URL:"
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(40, 13)
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.XmlnsTextEdit
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(510, 24)
        Me.LayoutControlItem2.Text = "Xmlns:"
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(40, 13)
        Me.LayoutControlItem2.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.EncodeCheckEdit
        Me.LayoutControlItem6.Location = New System.Drawing.Point(0, 48)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(510, 23)
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem6.TextVisible = False
        Me.LayoutControlItem6.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem5, Me.LayoutControlItem3, Me.EmptySpaceItem1, Me.LayoutControlItem4, Me.LayoutControlItem7})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 71)
        Me.LayoutControlGroup2.Name = "LayoutControlGroup2"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(510, 227)
        Me.LayoutControlGroup2.Text = "Probar Web Service"
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.MethodTextEdit
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(486, 24)
        Me.LayoutControlItem5.Text = "Método:"
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(40, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.ParamsGridControl
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(376, 161)
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(376, 50)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(110, 109)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.DeleteParamSimpleButton
        Me.LayoutControlItem4.Location = New System.Drawing.Point(376, 24)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(110, 26)
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem4.TextVisible = False
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.InvokeSimpleButton
        Me.LayoutControlItem7.Location = New System.Drawing.Point(376, 159)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(110, 26)
        Me.LayoutControlItem7.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem7.TextVisible = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(2, 20)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(382, 78)
        Me.WebBrowser1.TabIndex = 5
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
        Me.RibbonPageGroup1.Text = "General"
        '
        'SaveBarButtonItem
        '
        Me.SaveBarButtonItem.Caption = "Guardar"
        Me.SaveBarButtonItem.Id = 9
        Me.SaveBarButtonItem.ImageOptions.LargeImageIndex = 0
        Me.SaveBarButtonItem.Name = "SaveBarButtonItem"
        ToolTipTitleItem1.Text = "Guardar"
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = "Guarda la configuración en un archivo Xml."
        ToolTipTitleItem2.LeftIndent = 6
        ToolTipTitleItem2.Text = "RalleNia"
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        SuperToolTip1.Items.Add(ToolTipTitleItem2)
        Me.SaveBarButtonItem.SuperTip = SuperToolTip1
        '
        'LargeImageCollection
        '
        Me.LargeImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.LargeImageCollection.ImageStream = CType(resources.GetObject("LargeImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.LargeImageCollection.Images.SetKeyName(0, "Ribbon_Save_32x32.png")
        '
        'xCNC150010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(530, 479)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "xCNC150010"
        Me.Text = "CONFIGURAR WEB SERVICE WELLARIO"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.EncodeCheckEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MethodTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XmlnsTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ParamsGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ParamsGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UrlTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SaveBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents MethodTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents XmlnsTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents ParamsGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents ParamsGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ParamGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ValueGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents UrlTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents InvokeSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EncodeCheckEdit As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents DeleteParamSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents LargeImageCollection As DevExpress.Utils.ImageCollection
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
End Class
End Namespace
