<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDesgloseCuentasERPcarone
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDesgloseCuentasERPcarone))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.btnExcel = New DevExpress.XtraBars.BarButtonItem()
        Me.LargeImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.NombreEmpresaTextBox1 = New System.Windows.Forms.TextBox()
        Me.DescripDeptoTextBox = New System.Windows.Forms.TextBox()
        Me.DescipCuentaTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SaldoTextBox = New System.Windows.Forms.TextBox()
        Me.BookPolizasTextBox = New System.Windows.Forms.TextBox()
        Me.ClaveSINFTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DepartamentoTextBox = New System.Windows.Forms.TextBox()
        Me.CveCtaContableTextBox = New System.Windows.Forms.TextBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.btnVerFactura = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.FormNameBarStaticItem, Me.btnExcel, Me.btnVerFactura})
        Me.RibbonControl.LargeImages = Me.LargeImageCollection
        Me.RibbonControl.MaxItemId = 15
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.Size = New System.Drawing.Size(716, 131)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
        Me.ClientPanel.Controls.Add(Me.GridControl1)
        Me.ClientPanel.Controls.Add(Me.Panel1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 131)
        Me.ClientPanel.Size = New System.Drawing.Size(716, 372)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "exit_24_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "user_32.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(2, "win_32_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(3, "Help.png")
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Opciones"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.btnExcel)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.btnVerFactura)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        '
        'btnExcel
        '
        Me.btnExcel.Caption = "Revisar en Excel"
        Me.btnExcel.Id = 10
        Me.btnExcel.LargeImageIndex = 9
        Me.btnExcel.Name = "btnExcel"
        '
        'LargeImageCollection
        '
        Me.LargeImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.LargeImageCollection.ImageStream = CType(resources.GetObject("LargeImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.LargeImageCollection.Images.SetKeyName(0, "Document 2 Information 2.png")
        Me.LargeImageCollection.Images.SetKeyName(1, "Document 2 Search.png")
        Me.LargeImageCollection.Images.SetKeyName(2, "Documents Configuration.png")
        Me.LargeImageCollection.Images.SetKeyName(3, "Document 2 Information.png")
        Me.LargeImageCollection.Images.SetKeyName(4, "check_24.png")
        Me.LargeImageCollection.Images.SetKeyName(5, "close_24_hot.png")
        Me.LargeImageCollection.Images.SetKeyName(6, "Save 2.png")
        Me.LargeImageCollection.Images.SetKeyName(7, "Check Warning .png")
        Me.LargeImageCollection.Images.SetKeyName(8, "Check.png")
        Me.LargeImageCollection.Images.SetKeyName(9, "SpreadSheet.png")
        Me.LargeImageCollection.Images.SetKeyName(10, "Document 2 Warning.png")
        Me.LargeImageCollection.Images.SetKeyName(11, "Document Warning.png")
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.NombreEmpresaTextBox1)
        Me.Panel1.Controls.Add(Me.DescripDeptoTextBox)
        Me.Panel1.Controls.Add(Me.DescipCuentaTextBox)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.SaldoTextBox)
        Me.Panel1.Controls.Add(Me.BookPolizasTextBox)
        Me.Panel1.Controls.Add(Me.ClaveSINFTextBox)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.DepartamentoTextBox)
        Me.Panel1.Controls.Add(Me.CveCtaContableTextBox)
        Me.Panel1.Controls.Add(Me.Label55)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(2, 2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(712, 109)
        Me.Panel1.TabIndex = 5
        '
        'NombreEmpresaTextBox1
        '
        Me.NombreEmpresaTextBox1.Location = New System.Drawing.Point(294, 7)
        Me.NombreEmpresaTextBox1.Name = "NombreEmpresaTextBox1"
        Me.NombreEmpresaTextBox1.ReadOnly = True
        Me.NombreEmpresaTextBox1.Size = New System.Drawing.Size(385, 21)
        Me.NombreEmpresaTextBox1.TabIndex = 19
        '
        'DescripDeptoTextBox
        '
        Me.DescripDeptoTextBox.Location = New System.Drawing.Point(294, 76)
        Me.DescripDeptoTextBox.Name = "DescripDeptoTextBox"
        Me.DescripDeptoTextBox.ReadOnly = True
        Me.DescripDeptoTextBox.Size = New System.Drawing.Size(385, 21)
        Me.DescripDeptoTextBox.TabIndex = 18
        '
        'DescipCuentaTextBox
        '
        Me.DescipCuentaTextBox.Location = New System.Drawing.Point(294, 52)
        Me.DescipCuentaTextBox.Name = "DescipCuentaTextBox"
        Me.DescipCuentaTextBox.ReadOnly = True
        Me.DescipCuentaTextBox.Size = New System.Drawing.Size(385, 21)
        Me.DescipCuentaTextBox.TabIndex = 17
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(542, 36)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(50, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "SALDO :"
        '
        'SaldoTextBox
        '
        Me.SaldoTextBox.Location = New System.Drawing.Point(515, 30)
        Me.SaldoTextBox.Name = "SaldoTextBox"
        Me.SaldoTextBox.ReadOnly = True
        Me.SaldoTextBox.Size = New System.Drawing.Size(164, 21)
        Me.SaldoTextBox.TabIndex = 15
        '
        'BookPolizasTextBox
        '
        Me.BookPolizasTextBox.Location = New System.Drawing.Point(122, 30)
        Me.BookPolizasTextBox.Name = "BookPolizasTextBox"
        Me.BookPolizasTextBox.ReadOnly = True
        Me.BookPolizasTextBox.Size = New System.Drawing.Size(164, 21)
        Me.BookPolizasTextBox.TabIndex = 14
        '
        'ClaveSINFTextBox
        '
        Me.ClaveSINFTextBox.Location = New System.Drawing.Point(122, 7)
        Me.ClaveSINFTextBox.Name = "ClaveSINFTextBox"
        Me.ClaveSINFTextBox.ReadOnly = True
        Me.ClaveSINFTextBox.Size = New System.Drawing.Size(164, 21)
        Me.ClaveSINFTextBox.TabIndex = 13
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(9, 79)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Departamento :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(9, 33)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(83, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Book Pólizas :"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(9, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Clave SINF :"
        '
        'DepartamentoTextBox
        '
        Me.DepartamentoTextBox.Location = New System.Drawing.Point(122, 76)
        Me.DepartamentoTextBox.Name = "DepartamentoTextBox"
        Me.DepartamentoTextBox.ReadOnly = True
        Me.DepartamentoTextBox.Size = New System.Drawing.Size(166, 21)
        Me.DepartamentoTextBox.TabIndex = 9
        '
        'CveCtaContableTextBox
        '
        Me.CveCtaContableTextBox.Location = New System.Drawing.Point(122, 52)
        Me.CveCtaContableTextBox.Name = "CveCtaContableTextBox"
        Me.CveCtaContableTextBox.ReadOnly = True
        Me.CveCtaContableTextBox.Size = New System.Drawing.Size(166, 21)
        Me.CveCtaContableTextBox.TabIndex = 1
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label55.Location = New System.Drawing.Point(9, 56)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(103, 13)
        Me.Label55.TabIndex = 0
        Me.Label55.Text = "CveCtaContable :"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 111)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.MenuManager = Me.RibbonControl
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(712, 259)
        Me.GridControl1.TabIndex = 6
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsView.ShowFooter = True
        '
        'btnVerFactura
        '
        Me.btnVerFactura.Caption = "Ver Factura"
        Me.btnVerFactura.Id = 14
        Me.btnVerFactura.LargeImageIndex = 1
        Me.btnVerFactura.Name = "btnVerFactura"
        Me.btnVerFactura.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'frmDesgloseCuentasERPcarone
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(716, 534)
        Me.MinimizeBox = False
        Me.Name = "frmDesgloseCuentasERPcarone"
        Me.Text = "frmVistaERPcarone"
        Me.UrlDocumentation = "http://www.vendor.example/Extranet/FindDocumentation.aspx?MN=Consoft&FN=eBookGener" & _
    "alRibbonForm"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnExcel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LargeImageCollection As DevExpress.Utils.ImageCollection
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CveCtaContableTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DepartamentoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents SaldoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BookPolizasTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ClaveSINFTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DescipCuentaTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DescripDeptoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NombreEmpresaTextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents btnVerFactura As DevExpress.XtraBars.BarButtonItem
End Class
