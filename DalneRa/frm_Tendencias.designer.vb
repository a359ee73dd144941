<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Tendencias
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
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents btnAccept As System.Windows.Forms.Button
    Friend WithEvents lstYears As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents txtUenName As System.Windows.Forms.TextBox
    Friend WithEvents lblUenName As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.btnAccept = New System.Windows.Forms.Button
        Me.lstYears = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtUenName = New System.Windows.Forms.TextBox
        Me.lblUenName = New System.Windows.Forms.Label
        Me.lblInfo = New System.Windows.Forms.Label
        Me.grpAreaTrabajo.SuspendLayout()
        Me.grpBotones.SuspendLayout()
        CType(Me.StbpnlEstatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StbpnlMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPantalla.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancelar
        '
        Me.btnCancelar.TabIndex = 1
        '
        'lblTitulo
        '
        Me.lblTitulo.Text = "Captura de datos para preparar Tendencias"
        '
        'grpAreaTrabajo
        '
        Me.grpAreaTrabajo.Controls.Add(Me.lstYears)
        Me.grpAreaTrabajo.Controls.Add(Me.Label2)
        Me.grpAreaTrabajo.Controls.Add(Me.txtUenName)
        Me.grpAreaTrabajo.Controls.Add(Me.lblUenName)
        Me.grpAreaTrabajo.Controls.Add(Me.ListBox1)
        Me.grpAreaTrabajo.Controls.Add(Me.Label1)
        '
        'grpBotones
        '
        Me.grpBotones.Controls.Add(Me.lblInfo)
        Me.grpBotones.Controls.Add(Me.btnAccept)
        Me.grpBotones.Controls.SetChildIndex(Me.btnAccept, 0)
        Me.grpBotones.Controls.SetChildIndex(Me.btnCancelar, 0)
        Me.grpBotones.Controls.SetChildIndex(Me.lblInfo, 0)
        '
        'StbpnlMensaje
        '
        Me.StbpnlMensaje.Width = 607
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(193, 270)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(132, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Mes a Procesar:"
        '
        'ListBox1
        '
        Me.ListBox1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.ItemHeight = 18
        Me.ListBox1.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.ListBox1.Location = New System.Drawing.Point(330, 171)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(270, 220)
        Me.ListBox1.TabIndex = 2
        '
        'btnAccept
        '
        Me.btnAccept.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAccept.Location = New System.Drawing.Point(536, 16)
        Me.btnAccept.Name = "btnAccept"
        Me.btnAccept.Size = New System.Drawing.Size(104, 32)
        Me.btnAccept.TabIndex = 0
        Me.btnAccept.Text = "&Aceptar"
        '
        'lstYears
        '
        Me.lstYears.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstYears.ItemHeight = 18
        Me.lstYears.Items.AddRange(New Object() {"2007", "2008", "2009", "2010", "2011", "2012"})
        Me.lstYears.Location = New System.Drawing.Point(330, 65)
        Me.lstYears.Name = "lstYears"
        Me.lstYears.Size = New System.Drawing.Size(270, 94)
        Me.lstYears.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(188, 101)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(132, 19)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Año a Procesar:"
        '
        'txtUenName
        '
        Me.txtUenName.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUenName.Location = New System.Drawing.Point(330, 24)
        Me.txtUenName.Name = "txtUenName"
        Me.txtUenName.ReadOnly = True
        Me.txtUenName.Size = New System.Drawing.Size(270, 29)
        Me.txtUenName.TabIndex = 0
        '
        'lblUenName
        '
        Me.lblUenName.AutoSize = True
        Me.lblUenName.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUenName.Location = New System.Drawing.Point(173, 28)
        Me.lblUenName.Name = "lblUenName"
        Me.lblUenName.Size = New System.Drawing.Size(151, 19)
        Me.lblUenName.TabIndex = 7
        Me.lblUenName.Text = "Empresa a utilizar:"
        '
        'lblInfo
        '
        Me.lblInfo.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(8, 12)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(488, 32)
        Me.lblInfo.TabIndex = 3
        Me.lblInfo.Text = "Label2"
        '
        'frm_Tendencias
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(774, 544)
        Me.ControlBox = False
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_Tendencias"
        Me.Text = "Captura de datos para preparar Tendencias"
        Me.grpAreaTrabajo.ResumeLayout(False)
        Me.grpAreaTrabajo.PerformLayout()
        Me.grpBotones.ResumeLayout(False)
        CType(Me.StbpnlEstatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StbpnlMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPantalla.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
