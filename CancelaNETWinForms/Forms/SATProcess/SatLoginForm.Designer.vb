Namespace Forms.SATProcess
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SatLoginForm
    Inherits System.Windows.Forms.Form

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
        Me.SATwebBrowser = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'SATwebBrowser
        '
        Me.SATwebBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SATwebBrowser.Location = New System.Drawing.Point(0, 0)
        Me.SATwebBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.SATwebBrowser.Name = "SATwebBrowser"
        Me.SATwebBrowser.Size = New System.Drawing.Size(757, 504)
        Me.SATwebBrowser.TabIndex = 0
        '
        'SatLoginForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(757, 504)
        Me.Controls.Add(Me.SATwebBrowser)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "SatLoginForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Portal SAT"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SATwebBrowser As System.Windows.Forms.WebBrowser
End Class
End Namespace
