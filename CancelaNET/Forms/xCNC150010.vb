' Loads one web service configuration record by a fixed key, shows its URL and namespace for
' editing, and saves it back through the business layer. Separately, the user fills a Param/Value
' grid, and the invoke handler turns those rows into a dictionary, calls the named SOAP method at
' the typed URL and shows the XML reply in a modal viewer. Every handler shares the bEnableEvents
' flag: it is cleared on entry and restored in Finally, so a repeated click while a handler is
' running is ignored. Load must run first, because it creates the business object, the config
' entity and the parameter table that the other handlers use.
Imports System.IO
Imports System.Linq
Imports DevExpress.XtraSplashScreen
Imports System.Xml.Linq
Imports LORVAVEX.PROCNASA.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns

Namespace Forms
''' <summary>
''' Settings window for the web service config stored under the WellarioWebServiceConfig key. It
''' also lets staff call any method of that service and view the XML reply.
''' </summary>
Public Class xCNC150010
    ''' <summary>
    ''' The same key is used to fetch the record on load and is written into Clave on save, so both
    ''' operations address one record.
    ''' </summary>
    Public Const WellarioWebServiceConfig As String = "WellarioWebServiceConfig"

    Private WebServiceConfigBal As CLS_WebServiceConfig_BAL
    Private WebServiceConfigInfo As CLS_WebServiceConfig_Info
    ''' <summary>
    ''' Holds the grid's two string columns, Param and Value, which are built on load and read row
    ''' by row when the service is invoked.
    ''' </summary>
    Private dtParams As DataTable


    Private Sub xCNC150010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            FormNameBarStaticItem.Caption = Me.Name
            WebServiceConfigBal = New CLS_WebServiceConfig_BAL
            ' The result may be Nothing when no record exists; both FillControls and ReadControls
            ' allow for that.
            WebServiceConfigInfo = WebServiceConfigBal.GetEntityObject(WellarioWebServiceConfig)
            FillControls()
            dtParams = New DataTable
            dtParams.Columns.Add("Param")
            dtParams.Columns.Add("Value")
            ParamsGridControl.DataSource = dtParams
        Catch ex As Exception
            MessageBox.Show(String.Format("xCNC150010_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub SaveBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles SaveBarButtonItem.ItemClick
        ' Guard flag against reentry, paired with the Finally block that sets it back to True
        ' whatever happens.
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Try
                ' Validation only requires a URL; ReadControls supplies a default for a blank
                ' namespace.
                If FormIsValid() Then
                    ReadControls()
                    WebServiceConfigBal.Save(WebServiceConfigInfo)
                    MessageBox.Show("Configuración guardada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' The window closes only after a successful save; on an exception it stays
                    ' open with the user's edits intact.
                    Me.Close()
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format(": {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    Private Sub DeleteParamSimpleButton_Click(sender As Object, e As EventArgs) Handles DeleteParamSimpleButton.Click
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Try
                ' Rows are gathered first and removed afterwards, because removing rows changes
                ' the grid's row handles while the selection is still being walked. Group rows are
                ' skipped since they have no data row behind them.
                Dim rowsToDelete As New List(Of DataRow)
                For Each rowIndexInt As Integer In ParamsGridView.GetSelectedRows()
                    If Not ParamsGridView.IsGroupRow(rowIndexInt) Then
                        rowsToDelete.Add(ParamsGridView.GetRow(rowIndexInt).Row())
                    End If
                Next
                If rowsToDelete.Count > 0 Then
                    If MessageBox.Show("¿Borrar parámetros seleccionados?", "Borrar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        For Each row As DataRow In rowsToDelete
                            dtParams.Rows.Remove(row)
                        Next
                    End If
                Else
                    MessageBox.Show("No se ha seleccionado ningún parámetro.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format(": {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    Private Sub InvokeSimpleButton_Click(sender As Object, e As EventArgs) Handles InvokeSimpleButton.Click
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            ' The splash manager is created before the input checks so that the Finally block can
            ' always dispose of it, including after the early Returns, which also restore the flag
            ' and cursor.
            Dim splashFormManager1 As New SplashScreenManager(Me, GetType(WaitForm1), False, False)
            Try
                If String.IsNullOrWhiteSpace(UrlTextEdit.Text) Then
                    MessageBox.Show("Falta el URL.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                If String.IsNullOrWhiteSpace(MethodTextEdit.Text) Then
                    MessageBox.Show("Falta el nombre del método.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                splashFormManager1.ShowWaitForm()
                splashFormManager1.SetWaitFormCaption("Espere un momento")
                splashFormManager1.SetWaitFormDescription("Armando parámetros de entrada...")
                ' Duplicate parameter names keep the first row only. For example, rows id=1 and
                ' id=2 send just id=1, and the second row is dropped without a message.
                Dim paramsDic As New Dictionary(Of String, String)
                For Each paramRow As DataRow In dtParams.Rows
                    If Not paramsDic.ContainsKey(paramRow("Param").ToString) Then
                        paramsDic.Add(paramRow("Param").ToString, paramRow("Value").ToString)
                    End If
                Next

                splashFormManager1.SetWaitFormDescription("Esperando respuesta...")
                Dim wellarioBal As New CLS_WELLARIO_BAL
                wellarioBal.WebServiceUrl = UrlTextEdit.Text.Trim
                ' A blank namespace box leaves the business object's own xmlns in place.
                wellarioBal.xmlns = If(String.IsNullOrWhiteSpace(XmlnsTextEdit.Text.Trim), wellarioBal.xmlns, XmlnsTextEdit.Text.Trim)
                Dim response As LORVAVEX.PROCNASA.BusinessLayer.CLS_WebService.SOAP.WsResponseInfo = wellarioBal.Invoke(MethodTextEdit.Text, paramsDic, EncodeCheckEdit.Checked)

                If response Is Nothing Then Throw New Exception("El servidor no pudo devolver una respuesta.")
                ' An empty reply is turned into an error built from the exception info. Status
                ' "500" with Message "Fault" yields "500. Fault"; when only one of the two is
                ' present, that one is used alone, and when neither is present a generic message
                ' is used. The outer Catch closes the splash and shows the result.
                If String.IsNullOrWhiteSpace(response.ResponseString) Then
                    If response.ResponseExceptionInfo IsNot Nothing Then
                        If Not String.IsNullOrWhiteSpace(response.ResponseExceptionInfo.Status) AndAlso Not String.IsNullOrWhiteSpace(response.ResponseExceptionInfo.Message) Then
                            Throw New Exception(String.Format("{0}. {1}", response.ResponseExceptionInfo.Status, response.ResponseExceptionInfo.Message))
                        ElseIf Not String.IsNullOrWhiteSpace(response.ResponseExceptionInfo.Status) Then
                            Throw New Exception(response.ResponseExceptionInfo.Status)
                        ElseIf Not String.IsNullOrWhiteSpace(response.ResponseExceptionInfo.Message) Then
                            Throw New Exception(response.ResponseExceptionInfo.Message)
                        Else
                            Throw New Exception("El servidor no pudo devolver una respuesta.")
                        End If
                    Else
                        Throw New Exception("El servidor no pudo devolver una respuesta.")
                    End If
                End If

                Try
                    ' The request XML is written to the working directory for the duration of the
                    ' call. Write failures are ignored so they cannot block showing the reply. The
                    ' Finally block deletes the file, so it exists only until the modal dialog is
                    ' closed.
                    File.WriteAllText(Path.Combine(Environment.CurrentDirectory, "WellarioWebServiceRequest.xml"), response.RequestString)
                Catch ex As Exception
                End Try

                ' The wait form is closed before the modal dialog opens, because otherwise it
                ' would stay on screen above the result.
                If splashFormManager1.IsSplashFormVisible Then
                    splashFormManager1.CloseWaitForm()
                End If

                ' The raw reply is passed as the CFDXML of a comprobante entity so that the
                ' existing viewer form can display it.
                Dim resultForm As eFacturasWinForms.xFEC750010 = New eFacturasWinForms.xFEC750010(New CLS_ComprobanteInfo With {.CFDXML = response.ResponseString})
                resultForm.Text = "RESPUESTA DEL WEB SERVICE"
                resultForm.StartPosition = FormStartPosition.CenterParent
                resultForm.ShowDialog()
            Catch ex As Exception
                If splashFormManager1.IsSplashFormVisible Then
                    splashFormManager1.CloseWaitForm()
                End If
                MessageBox.Show(String.Format("InvokeSimpleButton_Click: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Try
                    File.Delete(Path.Combine(Environment.CurrentDirectory, "WellarioWebServiceRequest.xml"))
                Catch ex As Exception
                End Try
                ' Checked again because an exception may have been thrown after ShowWaitForm but
                ' before the close in the Try block.
                If splashFormManager1.IsSplashFormVisible Then
                    splashFormManager1.CloseWaitForm()
                End If
                splashFormManager1.Dispose()
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    Private Sub FillControls()
        ' With no loaded record, the boxes keep their designer values.
        If WebServiceConfigInfo IsNot Nothing Then
            With WebServiceConfigInfo
                UrlTextEdit.Text = .URL
                XmlnsTextEdit.Text = .XMLNS
            End With
        End If
    End Sub

    Private Sub ReadControls()
        If WebServiceConfigInfo Is Nothing Then
            ' Creates an entity when none was loaded, so saving still works when the key had no
            ' record at load time.
            WebServiceConfigInfo = New CLS_WebServiceConfig_Info
        End If
        With WebServiceConfigInfo
            ' The key is always reassigned, so an edited or empty Clave can never be saved.
            .Clave = WellarioWebServiceConfig
            .URL = UrlTextEdit.Text.Trim
            .XMLNS = XmlnsTextEdit.Text.Trim
        End With
        ' A blank namespace is replaced with a fixed default before saving, so the stored XMLNS is
        ' never blank.
        If String.IsNullOrWhiteSpace(WebServiceConfigInfo.XMLNS) Then
            WebServiceConfigInfo.XMLNS = "http://ws.cliente.example"
        End If
    End Sub

    ''' <summary>
    ''' Returns False and moves focus to the URL box when the URL is empty or whitespace; any other
    ''' input passes.
    ''' </summary>
    Private Function FormIsValid() As Boolean
        If String.IsNullOrWhiteSpace(UrlTextEdit.Text) Then
            UrlTextEdit.Focus()
            MessageBox.Show("Falta el url", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function

End Class
End Namespace
