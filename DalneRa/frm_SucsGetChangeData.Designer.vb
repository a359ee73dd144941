<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_SucsGetChangeData
    Inherits LORVAVEX.PROCNASA.Forms.Generic.FRM_EBook_Grl1

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ListBoxMeses As System.Windows.Forms.ListBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents ListBoxAnios As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents txtUenName As System.Windows.Forms.TextBox
    Friend WithEvents lblUenName As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ListBoxMeses = New System.Windows.Forms.ListBox()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.ListBoxAnios = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtUenName = New System.Windows.Forms.TextBox()
        Me.lblUenName = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.grpAreaTrabajo.SuspendLayout
        Me.grpBotones.SuspendLayout
        CType(Me.StbpnlEstatus,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.StbpnlMensaje,System.ComponentModel.ISupportInitialize).BeginInit
        Me.pnlPantalla.SuspendLayout
        Me.SuspendLayout
        '
        'btnCancelar
        '
        Me.btnCancelar.TabIndex = 1
        '
        'lblTitulo
        '
        Me.lblTitulo.Text = "Datos para Cambio de Sucursal y Período"
        '
        'grpAreaTrabajo
        '
        Me.grpAreaTrabajo.Controls.Add(Me.ListBoxAnios)
        Me.grpAreaTrabajo.Controls.Add(Me.Label2)
        Me.grpAreaTrabajo.Controls.Add(Me.txtUenName)
        Me.grpAreaTrabajo.Controls.Add(Me.lblUenName)
        Me.grpAreaTrabajo.Controls.Add(Me.ListBoxMeses)
        Me.grpAreaTrabajo.Controls.Add(Me.Label1)
        '
        'grpBotones
        '
        Me.grpBotones.Controls.Add(Me.lblInfo)
        Me.grpBotones.Controls.Add(Me.btnAceptar)
        Me.grpBotones.Controls.SetChildIndex(Me.btnAceptar,0)
        Me.grpBotones.Controls.SetChildIndex(Me.btnCancelar,0)
        Me.grpBotones.Controls.SetChildIndex(Me.lblInfo,0)
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,CType(0,Byte))
        Me.Label1.Location = New System.Drawing.Point(193, 270)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(132, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Mes a Procesar:"
        '
        'ListBoxMeses
        '
        Me.ListBoxMeses.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,CType(0,Byte))
        Me.ListBoxMeses.ItemHeight = 18
        Me.ListBoxMeses.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.ListBoxMeses.Location = New System.Drawing.Point(330, 171)
        Me.ListBoxMeses.Name = "ListBoxMeses"
        Me.ListBoxMeses.Size = New System.Drawing.Size(270, 220)
        Me.ListBoxMeses.TabIndex = 2
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,CType(0,Byte))
        Me.btnAceptar.Location = New System.Drawing.Point(536, 16)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(104, 32)
        Me.btnAceptar.TabIndex = 0
        Me.btnAceptar.Text = "&Aceptar"
        '
        'ListBoxAnios
        '
        Me.ListBoxAnios.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,CType(0,Byte))
        Me.ListBoxAnios.ItemHeight = 18
        Me.ListBoxAnios.Items.AddRange(New Object() {"2007", "2008", "2009", "2010", "2011", "2012", "2013", "2014", "2015", "2016", "2017", "2018", "2019", "2020", "2021", "2022", "2023", "2024", "2025", "2026"})
        Me.ListBoxAnios.Location = New System.Drawing.Point(330, 65)
        Me.ListBoxAnios.Name = "ListBoxAnios"
        Me.ListBoxAnios.Size = New System.Drawing.Size(270, 94)
        Me.ListBoxAnios.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,CType(0,Byte))
        Me.Label2.Location = New System.Drawing.Point(188, 101)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(132, 19)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Año a Procesar:"
        '
        'txtUenName
        '
        Me.txtUenName.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,CType(0,Byte))
        Me.txtUenName.Location = New System.Drawing.Point(330, 24)
        Me.txtUenName.Name = "txtUenName"
        Me.txtUenName.ReadOnly = true
        Me.txtUenName.Size = New System.Drawing.Size(270, 29)
        Me.txtUenName.TabIndex = 0
        '
        'lblUenName
        '
        Me.lblUenName.AutoSize = true
        Me.lblUenName.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,CType(0,Byte))
        Me.lblUenName.Location = New System.Drawing.Point(173, 28)
        Me.lblUenName.Name = "lblUenName"
        Me.lblUenName.Size = New System.Drawing.Size(151, 19)
        Me.lblUenName.TabIndex = 7
        Me.lblUenName.Text = "Empresa a utilizar:"
        '
        'lblInfo
        '
        Me.lblInfo.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,CType(0,Byte))
        Me.lblInfo.Location = New System.Drawing.Point(8, 12)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(488, 32)
        Me.lblInfo.TabIndex = 3
        Me.lblInfo.Text = "Label2"
        '
        'frm_SucsGetChangeData
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(774, 544)
        Me.ControlBox = false
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frm_SucsGetChangeData"
        Me.Text = "Captura de Datos para cambio de Sucursal y Periodo"
        Me.grpAreaTrabajo.ResumeLayout(false)
        Me.grpAreaTrabajo.PerformLayout
        Me.grpBotones.ResumeLayout(false)
        CType(Me.StbpnlEstatus,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.StbpnlMensaje,System.ComponentModel.ISupportInitialize).EndInit
        Me.pnlPantalla.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub
End Class
