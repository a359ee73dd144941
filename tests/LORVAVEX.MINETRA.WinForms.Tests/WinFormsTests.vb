Imports System.IO
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common
Imports Xunit

Public Class CLS_ExcelTests

    <Fact>
    Public Sub ExportedTableOpensInTheSpreadsheetProgramAndReadsBack()
        ' A stand-in spreadsheet program records the file it is asked to open.
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "h8excel_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        Dim Opened As String = Path.Combine(Dir, "opened.txt")
        ' Writes an executable shell script named xdg-open into the temporary folder; it prints
        ' its first argument with no trailing newline into opened.txt, so the exact path handed to
        ' the opener can be compared with equality.
        File.WriteAllText(Path.Combine(Dir, "xdg-open"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > '" & Opened & "'" & vbLf)
        ' The script is unusable until it has the execute bit, so the test waits for chmod to
        ' finish before changing PATH.
        Process.Start("chmod", "+x " & Path.Combine(Dir, "xdg-open")).WaitForExit()
        Dim OldPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Putting the folder first on PATH, with the Unix ':' separator, makes any lookup of
        ' xdg-open find this script before a system one.
        Environment.SetEnvironmentVariable("PATH", Dir & ":" & OldPath)
        Try
            Dim Table As New DataTable("Pendientes")
            Table.Columns.Add("UUID", GetType(String))
            Table.Columns.Add("Total", GetType(Decimal))
            Table.Rows.Add("6F1C2A7E-0001", 1160.5D)
            Table.Rows.Add("6F1C2A7E-0002", 99D)

            ' The returned name is the file that was written, and the same path is expected to
            ' reach the opener.
            Dim FileName As String = Common.Classes.CLS_Excel.ExportAndOpenExcelFile(Table)

            ' The opener runs as a separate process, so opened.txt can appear after the call
            ' returns; the test polls every 100 ms for up to 10 seconds.
            Dim Deadline = Now.AddSeconds(10)
            While Not File.Exists(Opened) AndAlso Now < Deadline
                Threading.Thread.Sleep(100)
            End While
            Assert.Equal(FileName, File.ReadAllText(Opened))
            ' Reading the file back with the business-layer reader checks that the export produces
            ' a workbook that reader can parse, not just that a file exists.
            Dim Back As DataTable = LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetExcelDataSet(FileName).Tables(0)
            Assert.Equal({"UUID", "Total"}, Back.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
            Assert.Equal(2, Back.Rows.Count)
            Assert.Equal("6F1C2A7E-0001", Back.Rows(0)("UUID"))
            ' Total comes back as text, so it is parsed with the invariant culture; "1160.5" then
            ' gives 1160.5 whatever the machine's locale.
            Assert.Equal(1160.5D, Decimal.Parse(CStr(Back.Rows(0)("Total")), Globalization.CultureInfo.InvariantCulture))
            Assert.Equal("6F1C2A7E-0002", Back.Rows(1)("UUID"))
            File.Delete(FileName)
        Finally
            ' PATH is process-wide and the tests share one process, so it is restored even when an
            ' assertion fails; the script folder is removed with everything in it.
            Environment.SetEnvironmentVariable("PATH", OldPath)
            Directory.Delete(Dir, True)
        End Try
    End Sub
End Class

Public Class eBookGeneralRibbonFormTests

    ''' <summary>Built the way the screens' designer files build themselves on the base.</summary>
    Private Class ScreenForm
        Inherits eBookGeneralRibbonForm
        Friend WithEvents RibbonPage1 As New DevExpress.XtraBars.Ribbon.RibbonPage With {.Text = "Operación"}
        Friend WithEvents Grid As New DataGridView With {.Dock = DockStyle.Fill}

        ''' <summary>
        ''' Follows the designer order: BeginInit on the ribbon and SuspendLayout on the client
        ''' panel, then pages, controls, name and size, then EndInit and ResumeLayout(False).
        ''' </summary>
        Public Sub New()
            CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.ClientPanel.SuspendLayout()
            Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
            Me.ClientPanel.Controls.Add(Me.Grid)
            ' The form name is what the status bar's form-name item shows, as the test checks
            ' later.
            Me.Name = "xCNP999999"
            Me.ClientSize = New Size(500, 300)
            CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ClientPanel.ResumeLayout(False)
        End Sub

        Private Sub ScreenForm_Load(sender As Object, e As EventArgs) Handles Me.Load
            ' The flag is cleared while the message is set and restored afterwards; the test
            ' expects it to be True once Load has run.
            If bEnableEvents Then
                bEnableEvents = False
                SetProgramMessage("Cargando formulario")
                bEnableEvents = True
            End If
        End Sub
    End Class

    <Fact>
    Public Sub ScreenOpensWithRibbonClientPanelAndProgramMessage()
        Using Screen As New ScreenForm
            Screen.Show()
            ' DoEvents lets the pending Load and layout messages run, so Load has fired and bounds
            ' are final before anything is asserted.
            Application.DoEvents()
            Assert.True(Screen.RibbonControl.Visible)
            Assert.True(Screen.ClientPanel.Visible)
            ' Requires the client panel to start at or below the ribbon's bottom edge, so the two
            ' never overlap.
            Assert.True(Screen.ClientPanel.Top >= Screen.RibbonControl.Bottom)
            Assert.Same(Screen.ClientPanel, Screen.Grid.Parent)
            Assert.Equal("xCNP999999", Screen.FormNameBarStaticItem.Caption)
            Assert.True(Screen.bEnableEvents)
            Screen.SetProgramMessage("Consultando...")
            ' Gathers the text of every item in every StatusStrip inside the ribbon status bar;
            ' both the program message and the form name are expected among them.
            Dim Shown = Screen.RibbonStatusBar.Controls.OfType(Of StatusStrip)().SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).Select(Function(i) i.Text).ToList()
            Assert.Contains("Consultando...", Shown)
            Assert.Contains("xCNP999999", Shown)
            Screen.Close()
        End Using
    End Sub
End Class

Public Class BaseMenuOptionsTests

    ''' <summary>
    ''' Records the key and parameters PerformOption sees, so the test can check what the base class
    ''' passed down.
    ''' </summary>
    Private Class MenuOption
        Inherits BaseMenuOptions
        Public Key As String
        Public Parameters As List(Of String)
        Public Sub New(ByVal Keys As String)
            MyBase.New(Keys)
        End Sub
        Public Overrides Sub PerformOption()
            ' The key is trimmed and upper-cased, so "verxmldash" is compared as "VERXMLDASH".
            Key = MyBase.OptionKeys.Trim.ToUpper
            ' Copies the parameter list, so the recorded values are those present when
            ' PerformOption ran.
            Parameters = New List(Of String)(MyBase.ParameterList)
        End Sub
    End Class

    <Fact>
    Public Sub KeyParametersReachPerformOption()
        ' The text before the first ';' is the key and each later piece is one parameter, giving
        ' key "verxmldash" and the parameters "6F1C2A7E-0001" and "GUARDATA".
        Dim MenuOpt As New MenuOption("verxmldash;6F1C2A7E-0001;GUARDATA")
        MenuOpt.PerformOption()
        Assert.Equal("VERXMLDASH", MenuOpt.Key)
        Assert.Equal({"6F1C2A7E-0001", "GUARDATA"}, MenuOpt.Parameters)

        ' A key with no ';' has no parameters until one is added by hand after construction.
        Dim Plain As New MenuOption("PCAN")
        Plain.ParameterList.Add("0")
        Plain.PerformOption()
        Assert.Equal("PCAN", Plain.Key)
        Assert.Equal({"0"}, Plain.Parameters)
    End Sub
End Class
