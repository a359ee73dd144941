Namespace Controls

    ''' <summary>
    ''' A "please wait" panel laid over a window while it works: a caption, a description and a
    ''' bar (a running bar, or a percentage for the progress kinds). Its calls may come from any
    ''' thread; they are carried out on the window's thread.
    ''' </summary>
    Public Class CTRL_LoadingSplash
        Inherits UserControl

        ''' <summary>The look of the splash, as each window asks for it.</summary>
        Public Enum eLoadingType
            [Default]
            DefaultTheme
            Normal
            Cogs
            Wait_Cursor
            Marquee
            Labeled
            Panel
            GRID
            Superpuesto
            UserDefined
            FromThread
            BarButtonLoader
            Gauge
            Progress
            ProgressBar
            eProgressBar
            WithProgess
        End Enum

        Private ReadOnly _owner As Control
        Private ReadOnly _loadingType As eLoadingType
        Private ReadOnly _captionLabel As New Label()
        Private ReadOnly _descriptionLabel As New Label()
        Private ReadOnly _progressBar As New ProgressBar()

        Public Sub New(owner As Control)
            Me.New(owner, eLoadingType.Default, Nothing)
        End Sub

        ''' <param name="alignment">Any enum whose name is Near, Center, Far or Default (the
        ''' callers pass DevExpress.Utils.HorzAlignment); it aligns the texts.</param>
        Public Sub New(owner As Control, loadingType As eLoadingType, alignment As [Enum])
            _owner = owner
            _loadingType = loadingType

            Dim textAlign As ContentAlignment = ContentAlignment.MiddleCenter
            Select Case If(alignment Is Nothing, String.Empty, alignment.ToString())
                Case "Near" : textAlign = ContentAlignment.MiddleLeft
                Case "Far" : textAlign = ContentAlignment.MiddleRight
            End Select

            Me.Visible = False
            Me.Size = New Size(320, 96)
            Me.BorderStyle = BorderStyle.FixedSingle
            Me.BackColor = SystemColors.Window

            _captionLabel.Dock = DockStyle.Top
            _captionLabel.Height = 28
            _captionLabel.TextAlign = textAlign
            _captionLabel.Font = New Font(Me.Font, FontStyle.Bold)
            _descriptionLabel.Dock = DockStyle.Top
            _descriptionLabel.Height = 28
            _descriptionLabel.TextAlign = textAlign
            _progressBar.Dock = DockStyle.Bottom
            _progressBar.Height = 22
            _progressBar.Minimum = 0
            _progressBar.Maximum = 100
            _progressBar.Style = If(ShowsPercentage, ProgressBarStyle.Continuous, ProgressBarStyle.Marquee)

            Me.Controls.Add(_progressBar)
            Me.Controls.Add(_descriptionLabel)
            Me.Controls.Add(_captionLabel)

            If _owner IsNot Nothing Then
                _owner.Controls.Add(Me)
                AddHandler _owner.Resize, Sub() CenterOnOwner()
                If _owner.IsHandleCreated Then
                    CreateOwnHandle()
                Else
                    AddHandler _owner.HandleCreated, Sub() CreateOwnHandle()
                End If
                CenterOnOwner()
            End If
        End Sub

        ''' <summary>The progress kinds show a percentage; the others a running bar.</summary>
        Private ReadOnly Property ShowsPercentage As Boolean
            Get
                Select Case _loadingType
                    Case eLoadingType.Gauge, eLoadingType.Progress, eLoadingType.ProgressBar,
                         eLoadingType.eProgressBar, eLoadingType.WithProgess
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>Shows the splash over the window with these texts.</summary>
        Public Overloads Sub Show(caption As String, description As String)
            RunOnOwnThread(Sub()
                               _captionLabel.Text = caption
                               _descriptionLabel.Text = description
                               ShowOverOwner()
                           End Sub)
        End Sub

        Public Overloads Sub Show()
            RunOnOwnThread(AddressOf ShowOverOwner)
        End Sub

        Public Shadows Sub Hide()
            RunOnOwnThread(Sub()
                               MyBase.Hide()
                               If _loadingType = eLoadingType.Wait_Cursor AndAlso _owner IsNot Nothing Then
                                   _owner.Cursor = Cursors.Default
                               End If
                           End Sub)
        End Sub

        Public Sub SetCaption(caption As String)
            RunOnOwnThread(Sub() _captionLabel.Text = caption)
        End Sub

        Public Sub SetDescription(description As String)
            RunOnOwnThread(Sub() _descriptionLabel.Text = description)
        End Sub

        ''' <summary>Sets the bar to a percentage, kept within 0-100.</summary>
        Public Sub SetProgressValue(value As Integer)
            RunOnOwnThread(Sub() _progressBar.Value = Math.Max(0, Math.Min(100, value)))
        End Sub

        Private Sub ShowOverOwner()
            CenterOnOwner()
            MyBase.Show()
            Me.BringToFront()
            If _loadingType = eLoadingType.Wait_Cursor AndAlso _owner IsNot Nothing Then
                _owner.Cursor = Cursors.WaitCursor
            End If
            Me.Refresh()
        End Sub

        Private Sub CenterOnOwner()
            If _owner Is Nothing Then Exit Sub
            Me.Location = New Point(Math.Max(0, (_owner.ClientSize.Width - Me.Width) \ 2),
                                    Math.Max(0, (_owner.ClientSize.Height - Me.Height) \ 2))
        End Sub

        ''' <summary>Gives the splash its window handle even while hidden, so Invoke works.</summary>
        Private Sub CreateOwnHandle()
            If Not Me.IsHandleCreated Then
                Dim unused = Me.Handle
            End If
        End Sub

        Private Sub RunOnOwnThread(action As Action)
            If Me.IsHandleCreated AndAlso Me.InvokeRequired Then
                Me.Invoke(action)
            Else
                action()
            End If
        End Sub

    End Class

End Namespace
