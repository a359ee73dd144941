' Shows a caller-supplied DataTable in a grid, formats its money columns, adds footer totals and
' restores the user's saved column layout on load, then saves that layout again on close. The
' caller must set the table property before the form loads, because the table is bound only at
' load time. The Excel button writes the same table to a timestamped .xls file in the startup
' folder and opens it. The other button starts an external executable with the current user's
' login and waits for it to end. Each handler catches its own exceptions and shows them in a
' message box, prefixed with a name.
Imports System.IO
Public Class frmDesgloseCuentasERPcarone
#Region " Propiedades "
    ''' <summary>
    ''' Backing store for the table. It is read at load time and again on each Excel export.
    ''' </summary>
    Private m_prop_dt_ConsultaPolizasCuentaERP_ELNORO As DataTable
    Public Property prop_dt_ConsultaPolizasCuentaERP_ELNORO As DataTable
        Get
            Return m_prop_dt_ConsultaPolizasCuentaERP_ELNORO
        End Get
        Set(value As DataTable)
            m_prop_dt_ConsultaPolizasCuentaERP_ELNORO = value
        End Set
    End Property

#End Region

#Region "Load & Closing"
    Private Sub frmDesgloseCuentasERPcarone_LOAD(sender As Object, e As EventArgs) Handles Me.Load
        Try

            'Se muestra la forma con el texto correspondiente.
            Me.FormNameBarStaticItem.Caption = "ConsultaPolizas"

            ' If the property was never set, the grid keeps whatever data source it already had.
            If prop_dt_ConsultaPolizasCuentaERP_ELNORO IsNot Nothing Then
                GridControl1.DataSource = prop_dt_ConsultaPolizasCuentaERP_ELNORO
            End If

            Me.DescripDeptoTextBox.Visible = False
            Me.SaldoTextBox.Visible = False
            Me.Label4.Visible = False

            'Se agrega aquí porque no se guarda en layout.
            GridView1.Columns("MesProceso").Width = 60
            GridView1.Columns("AnioProceso").Width = 60


            'Se le da formato de numeros.
            GridView1.Columns("SaldoIniERP").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            ' "c2" is currency with two decimals in the current culture, so 1500.5 shows as
            ' 1,500.50 with the culture's currency sign.
            GridView1.Columns("SaldoIniERP").DisplayFormat.FormatString = "c2"
            GridView1.Columns("SaldoFinERP").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            GridView1.Columns("SaldoFinERP").DisplayFormat.FormatString = "c2"
            GridView1.Columns("MovtosMesERP").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            GridView1.Columns("MovtosMesERP").DisplayFormat.FormatString = "c2"
            GridView1.Columns("Cargo").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            GridView1.Columns("Cargo").DisplayFormat.FormatString = "c2"
            GridView1.Columns("Credito").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            GridView1.Columns("Credito").DisplayFormat.FormatString = "c2"

            'Se agregan los subtotales.
            GridView1.Columns(0).SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Count
            GridView1.Columns(0).SummaryItem.DisplayFormat = "TotalRegistros = {0:n0}"
            GridView1.Columns("SaldoIniERP").SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
            GridView1.Columns("SaldoIniERP").SummaryItem.DisplayFormat = "Suma = {0:c2}"
            GridView1.Columns("SaldoFinERP").SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
            GridView1.Columns("SaldoFinERP").SummaryItem.DisplayFormat = "Suma = {0:c2}"
            GridView1.Columns("MovtosMesERP").SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
            GridView1.Columns("MovtosMesERP").SummaryItem.DisplayFormat = "Suma = {0:c2}"
            GridView1.Columns("Cargo").SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
            GridView1.Columns("Cargo").SummaryItem.DisplayFormat = "Suma = {0:c2}"
            GridView1.Columns("Credito").SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
            GridView1.Columns("Credito").SummaryItem.DisplayFormat = "Suma = {0:c2}"


            'Se carga la configuracion del grid.
            SetProgramMessage("Cargando el layout de configuracion de columnas...")
            Dim l_xtra_GridCtrl As New LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_xtraGridControl()
            ' Uses the form's Name as the key, which is the same key the closing handler saves
            ' under, so a saved layout comes back the next time the form opens.
            l_xtra_GridCtrl.RestoreDevexpressLayout(Me.Name, Me.GridView1)
            SetProgramMessage("")

        Catch ex As Exception
            ' The error is only shown, so the form still opens with whatever setup finished before
            ' the failure.
            MessageBox.Show("frmVistaERPcarone_LOAD: " + ex.Message)
        End Try
    End Sub


    Private Sub frmDesgloseCuentasERPcarone_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try

            'Se guarda la configuracion del grid.
            SetProgramMessage("Guardando los cambios en el layout...")

            Dim l_xtra_GridCtrl As New LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_xtraGridControl()
            ' Runs on every close. A failure here is shown but does not cancel the close, because
            ' e.Cancel is never set.
            l_xtra_GridCtrl.SaveDevexpressLayout(Me.Name, Me.GridView1)

            SetProgramMessage("")

        Catch ex As Exception
            MessageBox.Show("frmDesgloseCuentasERPcarone_FormClosing: " + ex.Message)
        End Try
    End Sub
#End Region

#Region " Clases & Botones "
    Private Sub btnExcel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnExcel.ItemClick
        Try
            Dim l_str_xlsName As String = "ConsultaPolizasDetalle_ERP"
            Dim l_str_workingFolder As String = Application.StartupPath
            ' The 14-digit timestamp gives each second a distinct file name. Two exports within
            ' the same second produce the same name.
            Dim l_str_newName As String = $"{l_str_xlsName}_{Format(Now, "yyyyMMddHHmmss")}.xls"
            Dim l_str_xlsFullName = Path.Combine(l_str_workingFolder, l_str_newName)


            ' Exports the DataTable itself rather than the grid view, so filters, sorting and
            ' hidden columns set in the grid do not affect the file.
            LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.Save2ExcelFile(prop_dt_ConsultaPolizasCuentaERP_ELNORO, l_str_xlsFullName)
            LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.OpenExcelFile(l_str_xlsFullName)

        Catch ex As Exception
            MessageBox.Show("btnExcel_ItemClick: " + ex.Message)
        End Try
    End Sub

    Private Sub btnVerFactura_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnVerFactura.ItemClick
        Try

            Dim l_str_RFC_Emisor As String = ""
            Dim l_str_RFC_Receptor As String = ""
            Dim l_str_ConsoftsExeName As String = "eFacturas.exe"
            ' Login and password are each wrapped in double quotes so that spaces stay inside one
            ' argument. They are followed by a fixed token and then the two RFC values, joined
            ' with no separator between them.
            Dim l_str_params As String = """" & LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login & """ """ & LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Password & """ " & "CCB4" & " " & l_str_RFC_Emisor & l_str_RFC_Receptor
            Dim l_info = New System.Diagnostics.ProcessStartInfo(l_str_ConsoftsExeName, l_str_params)
            Using l_proc As New System.Diagnostics.Process()
                l_proc.StartInfo = l_info
                l_proc.Start()
                ' Blocks the UI thread until the external program exits, so this form does not
                ' respond in the meantime. The Using block then disposes the Process object.
                l_proc.WaitForExit()
            End Using

        Catch ex As Exception
            MessageBox.Show("btnVerFactura_ItemClick: " + ex.Message)
        End Try
    End Sub
#End Region


End Class
