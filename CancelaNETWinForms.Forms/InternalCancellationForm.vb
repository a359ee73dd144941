' Dialog that collects the data needed to cancel the CFDI identified by UUIDToCancel: the SAT
' cancellation reason key, the substitution UUID that key "01" requires, an internal cancellation
' folio and a comment. The caller sets UUIDToCancel, esConsulta, IsSustitucion and eEsCancelable
' before showing it. Load either fills and locks the fields from the stored cancellation or
' preselects key "01". Save runs FormIsValid and, on success, copies the fields into the result
' properties and sets ResultValidation to OK before closing, so the caller reads those properties
' afterwards.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports System.ComponentModel
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.WinForms.eBook
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports DevExpress.XtraEditors
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Public Class InternalCancellationForm
    Inherits eBookGeneralRibbonForm

#Region " Atributos "
    Public Property UUIDToCancel As String
    Public Property DocumentosRelacionados As List(Of CLS_gMaestraInfo)
    Public Property esConsulta() As Boolean
    Public Property eEsCancelable() As CLS_ComprobanteInfo.eEsCancelable
    Public Property motivoCancelacionSAT() As String
    Public Property uuidSustitucionSAT() As String
    Public Property folioCancelacionERP() As String
    Public Property motivoCancelacionERP() As String
    Public Property IsSustitucion() As Boolean
    ''' <summary>
    ''' Keys accepted by FormIsValid. A match must be exact, so case and surrounding spaces count:
    ''' "1" or " 01" is rejected. The property is public, so a caller can replace the list before
    ''' showing the form.
    ''' </summary>
    Public Property ListaMotivosCancelacion() As String() = {"01", "02", "03", "04"}
    ''' <summary>
    ''' Only Save assigns this. It is OK after a successful validation and Cancel when Save throws.
    ''' Closing the form any other way leaves the enum default, DialogResult.None.
    ''' </summary>
    Public Property ResultValidation As DialogResult

#End Region

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

#Region " Métodos "
    ''' <summary>
    ''' Looks up the help definition by its description and opens only the first entry found. If the
    ''' lookup returns Nothing or an empty list, nothing is shown.
    ''' </summary>
    Private Sub PerformMotivoCancelacionCFDIv4Help(ByVal sender As Object)
        Dim oCLS_HELP As New CLS_HELP
        Dim oLista As List(Of CLS_TabEstInfo) = oCLS_HELP.FindBy(New CLS_TabEstInfo With {.Description = "AYUDA-MotivoCancelacionCFDIv4"})

        If oLista IsNot Nothing AndAlso oLista.Count > 0 Then
            Dim oCLS_PERFORMHELP As New CLS_PERFORMHELP(sender, oLista(0), False, "", 0)
            oCLS_PERFORMHELP.PerformHelp()
        End If
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order: reason present, reason in ListaMotivosCancelacion, the
    ''' substitution UUID rules for "01" only, then the internal folio. The first failure is shown
    ''' as an information message and the method returns False, so Save leaves the form open for
    ''' correction.
    ''' </summary>
    Private Function FormIsValid() As Boolean
        Try

            If String.IsNullOrWhiteSpace(motivoCancelacionButtonEdit.Text) Then
                Throw New Exception("El motivo cancelación no puede estar vacío.")
            Else
                Dim ListaCounts = ListaMotivosCancelacion.Where(Function(x) x = motivoCancelacionButtonEdit.Text).ToList
                If ListaCounts.Count = 0 Then
                    Throw New Exception("El motivo cancelación solo permite las claves de la ayuda, Presione <F4> para verla.")
                End If


                If motivoCancelacionButtonEdit.Text = "01" Then
                    If String.IsNullOrWhiteSpace(Me.FolioSustitucionTextEdit.Text) Then
                        Throw New Exception("El UUID sustitución no puede estar vacío para el motivo cancelación con clave 01.")
                    Else
                        ' Requiring exactly 36 characters here, together with a pattern that is
                        ' itself 36 characters long, means a match covers the whole text. A value
                        ' with extra spaces or characters around a UUID fails one of the two
                        ' checks.
                        If Me.FolioSustitucionTextEdit.Text.Length > 36 OrElse Me.FolioSustitucionTextEdit.Text.Length < 36 Then
                            Throw New Exception("La longitud del UUID de sustitución no es válido")
                        End If
                        Dim sPatron As String = "[a-f0-9A-F]{8}-[a-f0-9A-F]{4}-[a-f0-9A-F]{4}-[a-f0-9A-F]{4}-[a-f0-9A-F]{12}"
                        If Not System.Text.RegularExpressions.Regex.IsMatch(Me.FolioSustitucionTextEdit.Text.Trim, sPatron) Then
                            Throw New Exception("El UUID Sustitución no cumple con el patrón requerido.")
                        End If
                        ' Compared ignoring letter case, so the same UUID written in different case
                        ' is also caught here.
                        If String.Equals(Me.FolioSustitucionTextEdit.Text, Me.UUIDToCancel, StringComparison.OrdinalIgnoreCase) Then
                            Throw New Exception("El UUID Sustitución no puede ser el mismo que la factura a cancelar.")
                        End If
                    End If
                End If

                ' OBLIGATORIO
                If String.IsNullOrWhiteSpace(FolioSAPTextEdit.Text) Then
                    Throw New Exception("El Folio de cancelación Interna no puede estar vacío.")
                End If

            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try
    End Function

    Private Sub SaveBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles SaveBarButtonItem.ItemClick
        Try
            ' While bEnableEvents is False the handler does nothing, so a second click during
            ' processing is ignored. The Finally block restores the flag on every path.
            If bEnableEvents Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                ' A failed validation has already shown its message and keeps the form open with
                ' ResultValidation unchanged.
                If FormIsValid() Then
                    Me.motivoCancelacionSAT = motivoCancelacionButtonEdit.Text
                    ' The substitution UUID is stored only for key "01". For any other key it is
                    ' emptied even when the hidden field still holds text.
                    Me.uuidSustitucionSAT = If(motivoCancelacionButtonEdit.Text = "01", FolioSustitucionTextEdit.Text, String.Empty)
                    Me.folioCancelacionERP = FolioSAPTextEdit.Text
                    Me.motivoCancelacionERP = ComentarioTextEdit.Text

                    Me.ResultValidation = DialogResult.OK
                    Me.Close()
                End If
            End If
        Catch ex As Exception
            ' An unexpected error reports the exception, marks the result as Cancel and closes the
            ' form, so the caller does not treat the partial data as confirmed.
            MessageBox.Show(String.Format("SaveBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.ResultValidation = DialogResult.Cancel
            Me.Close()
        Finally
            ' This also runs after Me.Close(), so the flag and cursor are reset whichever path was
            ' taken.
            Me.bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region " Eventos "
    Private Sub InternalCancellationForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.FormNameBarStaticItem.Caption = Me.Name '** Sirve para establecer la localización del formulario **'
            ' In read-only mode the stored cancellation for UUIDToCancel is shown, and all inputs
            ' plus Save are disabled. ResultValidation therefore stays None.
            If Me.esConsulta Then

                Dim cls_FacturasCancelacion_BAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
                Dim oCLS_Facturas_Cancelacion_Info As New CLS_Facturas_Cancelacion_Info

                oCLS_Facturas_Cancelacion_Info = cls_FacturasCancelacion_BAL.GetCancelacionInfo(Me.UUIDToCancel)

                ' When no stored cancellation is found, the fields stay empty but are still
                ' locked.
                If oCLS_Facturas_Cancelacion_Info IsNot Nothing Then
                    Me.motivoCancelacionButtonEdit.Text = oCLS_Facturas_Cancelacion_Info.MotivoCancelacionSAT
                    Me.FolioSustitucionTextEdit.Text = oCLS_Facturas_Cancelacion_Info.UUIDSustitucionSAT
                    Me.FolioSAPTextEdit.Text = oCLS_Facturas_Cancelacion_Info.FolioCancelacionERP
                    Me.ComentarioTextEdit.Text = oCLS_Facturas_Cancelacion_Info.MotivoCancelacionERP
                End If

                Me.motivoCancelacionButtonEdit.Enabled = False
                Me.FolioSustitucionTextEdit.Enabled = False
                Me.FolioSAPTextEdit.Enabled = False
                Me.ComentarioTextEdit.Enabled = False
                Me.SaveBarButtonItem.Enabled = False
            End If
            ' This does not run in read-only mode, so the loaded key is kept.
            If Not Me.esConsulta AndAlso (Me.IsSustitucion OrElse Me.eEsCancelable = CLS_ComprobanteInfo.eEsCancelable.No_Cancelable) Then
                ' The CFDI is fetched only to show its Serie and Folio in the message. An error
                ' here is reported by the Catch below.
                Dim ComprobanteX As CLS_gMaestraInfo = New CLS_gMaestraSAT_BAL().GetCFDIByUUID(Me.UUIDToCancel)
                ' Setting the text raises TextChanged, which makes the substitution UUID field
                ' visible. The user still has to type that UUID before Save succeeds.
                motivoCancelacionButtonEdit.Text = "01"
                MessageBox.Show($"El Comprobante Serie: {ComprobanteX.Serie} Folio: {ComprobanteX.Folio} tiene un estatus 'No Cancelable', por eso se seleccionó automáticamente el motivo cancelación '01'.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("InternalCancellationForm_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub motivoCancelacionButtonEdit_KeyDown(sender As Object, e As KeyEventArgs) Handles motivoCancelacionButtonEdit.KeyDown
        If bEnableEvents Then
            bEnableEvents = False
            Try
                ' Only F4 opens the help. Every other key passes through, although the Finally
                ' block still clears the program message.
                If e.KeyCode = Keys.F4 Then
                    Me.PerformMotivoCancelacionCFDIv4Help(sender)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("Error en la función motivoCancelacionbuttonEdit_KeyDown({0}): {1}", ex.TargetSite.Name, ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                SetProgramMessage("")
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    Private Sub motivoCancelacionButtonEdit_Enter(sender As Object, e As EventArgs) Handles motivoCancelacionButtonEdit.Enter
        ' The hint stays visible while the editor has focus. Leave clears it again, as do the help
        ' handlers once they finish.
        Me.SetProgramMessage("<F4> Para ayuda de los motivos de cancelación.")
    End Sub


    Private Sub motivoCancelacionButtonEdit_DoubleClick(sender As Object, e As EventArgs) Handles motivoCancelacionButtonEdit.DoubleClick
        If bEnableEvents Then
            bEnableEvents = False
            Try
                Call PerformMotivoCancelacionCFDIv4Help(sender)
            Catch ex As Exception
                MessageBox.Show(String.Format("Error en la función motivoCancelacionButtonEdit_DoubleClick({0}): {1}", ex.TargetSite.Name, ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Me.SetProgramMessage("")
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    Private Sub motivoCancelacionButtonEdit_Leave(sender As Object, e As EventArgs) Handles motivoCancelacionButtonEdit.Leave
        Me.SetProgramMessage("")
    End Sub

    ''' <summary>
    ''' Only the exact text "01" shows the field. Hiding it does not clear its text, but Save
    ''' copies it into uuidSustitucionSAT only for key "01".
    ''' </summary>
    Private Sub motivoCancelacionButtonEdit_TextChanged(sender As Object, e As EventArgs) Handles motivoCancelacionButtonEdit.TextChanged
        If motivoCancelacionButtonEdit.Text = "01" Then
            Me.FolioSustitucionLayoutControlItem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
        Else
            Me.FolioSustitucionLayoutControlItem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never

        End If

    End Sub
    Private Sub motivoCancelacionButtonEdit_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles motivoCancelacionButtonEdit.ButtonClick
        If bEnableEvents Then
            bEnableEvents = False
            Try
                ' Same help lookup as F4 and double-click, under the same bEnableEvents guard.
                Call PerformMotivoCancelacionCFDIv4Help(sender)
            Catch ex As Exception
                MessageBox.Show(String.Format("Error en la función motivoCancelacionButtonEdit_DoubleClick({0}): {1}", ex.TargetSite.Name, ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Me.SetProgramMessage("")
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    Private Sub FolioSustitucionTextEdit_Validating(sender As Object, e As CancelEventArgs) Handles FolioSustitucionTextEdit.Validating
        Try
            ' Gives immediate feedback on length only. FormIsValid repeats the length check and
            ' adds the pattern and same-UUID checks.
            Dim tEdit = TryCast(sender, TextEdit)
            Dim UUID_ = TryCast(tEdit.EditValue, String)
            ' Any length other than 36 sets the editor's error text, and e.Cancel keeps focus in
            ' the field until the length is corrected. Exceptions raised here are swallowed.
            If UUID_.Length > 36 OrElse UUID_.Length < 36 Then
                tEdit.ErrorText = "La longitud del UUID de sustitución no es válido"
                e.Cancel = True
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
