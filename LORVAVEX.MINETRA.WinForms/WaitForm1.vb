''' <summary>
''' The wait form that SplashScreenManager shows while a screen loads: a caption, a description
''' and a marquee progress bar.
''' </summary>
Public Class WaitForm1
    Inherits DevExpress.XtraWaitForm.WaitForm

    ''' <summary>
    ''' The caption label starts with a default text until SetCaption replaces it.
    ''' </summary>
    Private ReadOnly lblCaption As New Label With {.Dock = DockStyle.Top, .Height = 22, .Text = "Espere un momento...", .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
    Private ReadOnly lblDescription As New Label With {.Dock = DockStyle.Top, .Height = 22, .Text = "Cargando..."}
    ''' <summary>
    ''' Marquee style keeps the bar moving without any progress value.
    ''' </summary>
    Private ReadOnly pgbProgress As New ProgressBar With {.Dock = DockStyle.Bottom, .Height = 14, .Style = ProgressBarStyle.Marquee}

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(260, 66)
        Me.Padding = New Padding(8)
        ' Docked controls added later are laid out first. Adding the caption after the description
        ' therefore puts the caption at the very top with the description under it, and the bar
        ' goes at the bottom.
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.pgbProgress)
    End Sub

    Public Overrides Sub SetCaption(ByVal caption As String)
        ' The base class is called first so that WaitForm keeps its own copy, and then the label
        ' shows the same text.
        MyBase.SetCaption(caption)
        Me.lblCaption.Text = caption
    End Sub

    Public Overrides Sub SetDescription(ByVal description As String)
        ' The description label is updated the same way.
        MyBase.SetDescription(description)
        Me.lblDescription.Text = description
    End Sub
End Class
