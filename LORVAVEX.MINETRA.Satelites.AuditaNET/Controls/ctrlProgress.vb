Namespace Global.AuditaNET.Controls

    ''' <summary>Progress shown while the SAT portal is being read (a running bar).</summary>
    Public Class ctrlProgress
        Inherits UserControl

        Public Sub New()
            Controls.Add(New ProgressBar With {.Dock = DockStyle.Fill, .Style = ProgressBarStyle.Marquee})
            Height = 24
        End Sub

    End Class

End Namespace
