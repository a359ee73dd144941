''' <summary>Shows one dashboard, chosen by DashBoardId, in a window of its own.</summary>
Public Class EC340020
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property DashBoardId As Integer
    ''' <summary>
    ''' The control fills the form and shows its back-home, navigate-back and refresh buttons.
    ''' </summary>
    Private ReadOnly CtrlDashBoard As New CTRL_DashBoard With {.Dock = DockStyle.Fill, .ShowBackHomeButton = True, .ShowNavigateBackButton = True, .ShowRefreshButton = True}

    Public Sub New()
        MyBase.New()
        Me.Name = "EC340020"
        Me.ClientSize = New Size(900, 600)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(Me.CtrlDashBoard)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Try
            ' The id reaches the control only here, at load, so DashBoardId must be set before the
            ' form is shown. A DashBoard still Nothing after this means no dashboard has that id.
            Me.CtrlDashBoard.DashBoardId = Me.DashBoardId
            If Me.CtrlDashBoard.DashBoard Is Nothing Then Throw New Exception(String.Format("No existe el tablero {0}.", Me.DashBoardId))
            Me.Text = Me.CtrlDashBoard.DashBoard.Name
            Me.CtrlDashBoard.PopulatePrincipalDashBoard()
            Me.CtrlDashBoard.ApplyShowZerosConfiguration()
        Catch ex As Exception
            ' Any failure while loading becomes a warning box, and the form stays open.
            MessageBox.Show(String.Format("EC340020_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
End Class
