' Rebuilds the master account catalog used by the financial statements, once, when the form is
' first activated and the user confirms. GenerarCatalogoMaestro reads the accounts and segments
' tables named by the "CONTPAQ_Cuentas" and "CONTPAQ_Segmentos" books. It empties the
' "CatalogoMaestro" book's table, and insertaCuenta writes one row per account and department.
' ProgressBar1 and lblInfo1 show progress, and the form disposes itself when done or cancelled.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Public Class frmCatalogoMaestroContpaq
    ''' <summary>
    ''' Set in Load and consumed in Activated, because Activated fires every time the form regains
    ''' focus while the generation must run only once.
    ''' </summary>
    Dim primera As Boolean = False

    Private Sub frmCatalogoMaestro_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            primera = True
        Catch ex As Exception
            MessageBox.Show("frmCatalogoMaestro_Load: " & ex.Message)
        End Try
    End Sub

    Private Sub frmCatalogoMaestro_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Try
            If primera Then
                ' Cleared before any message box, since closing a message box reactivates the form
                ' and would otherwise start the process again.
                primera = False

                If MessageBox.Show("Se generará el Catálogo Maestro de Cuentas, para los Estados Financieros; este proceso puede tardar un par de minutos. ¿Deseea continuar?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    MessageBox.Show("Proceso cancelado.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Dispose()
                    Return
                End If

                ' Only success is announced here; GenerarCatalogoMaestro has already shown its own
                ' message for every failure.
                If GenerarCatalogoMaestro() Then
                    MessageBox.Show("Proceso terminado con éxito.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                Me.Dispose()
            End If
        Catch ex As Exception
            MessageBox.Show("frmCatalogoMaestro_Activated: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only after every account has been written. It returns False on an empty
    ''' accounts table, a missing accounts book (Exit Function leaves the default False), or any
    ''' exception.
    ''' </summary>
    Public Function GenerarCatalogoMaestro() As Boolean

        Dim _BookDataManager As New CLS_Book
        Dim _BookInfoCuenta As CLS_BookInfo
        Dim _tableNameCuenta As String = ""

        Dim _BookInfoSegmento As CLS_BookInfo
        Dim _tableNameSegmento As String = ""

        Dim _BookInfoCatMaestro As CLS_BookInfo
        Dim _tableNameCatMaestro As String = ""

        Dim _dtCuentas As DataTable = Nothing
        Dim _dtSegmentos As DataTable = Nothing
        Dim _query As String = ""

        Try
            Dim _bookDescriptor As String = "CONTPAQ_Cuentas"
            _BookInfoCuenta = _BookDataManager.GetBook(_bookDescriptor)

            If _BookInfoCuenta Is Nothing Then
                MessageBox.Show("No existe book: [" & _bookDescriptor & "]", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If

            _tableNameCuenta = _BookInfoCuenta.HeaderTableName

            _dtCuentas = Nothing
            _dtCuentas = SqlHelper.ExecuteDatatable("SELECT * FROM " & _tableNameCuenta & " WHERE num_doc > 0", CONFIG.SystemConnectionString)

            _bookDescriptor = "CONTPAQ_Segmentos"
            _BookInfoSegmento = _BookDataManager.GetBook(_bookDescriptor)
            ' A missing segments or catalog book makes HeaderTableName throw, and the Catch turns
            ' that into False.
            _tableNameSegmento = _BookInfoSegmento.HeaderTableName

            _dtSegmentos = Nothing
            _dtSegmentos = SqlHelper.ExecuteDatatable("SELECT * FROM " & _tableNameSegmento & " WHERE Codigo < 9999 AND num_doc > 0", CONFIG.SystemConnectionString)

            _bookDescriptor = "CatalogoMaestro"
            _BookInfoCatMaestro = _BookDataManager.GetBook(_bookDescriptor)
            _tableNameCatMaestro = _BookInfoCatMaestro.HeaderTableName

            ' The emptiness check comes before the TRUNCATE, so an empty accounts table leaves the
            ' existing catalog untouched.
            If _dtCuentas IsNot Nothing AndAlso _dtCuentas.Rows.Count > 0 Then
                Panel1.Visible = True
                Me.ProgressBar1.Value = 0
                Me.ProgressBar1.Maximum = _dtCuentas.Rows.Count
                Application.DoEvents()

                ' The old catalog is deleted before inserting. If an insert fails partway, the
                ' table keeps only the rows written so far.
                SqlHelper.ExecuteNonQuery("TRUNCATE TABLE " & _tableNameCatMaestro & ";", CONFIG.SystemConnectionString)

                For Each rowCuenta As DataRow In _dtCuentas.Rows

                    ' Accounts whose first character is 1, 2 or 3 get a single row for department
                    ' "50". Every other account gets one row per segment, so with 3 segments the
                    ' account "5101" produces 3 rows.
                    Select Case Mid(rowCuenta("Cuenta").ToString.Trim, 1, 1)

                        Case 1, 2, 3 'Departamento Consolidado

                            insertaCuenta(_tableNameCatMaestro, rowCuenta, "50")

                        Case Else 'Departamentos Transaccionales

                            For Each rowSegmento As DataRow In _dtSegmentos.Rows

                                insertaCuenta(_tableNameCatMaestro, rowCuenta, rowSegmento("Codigo").ToString.Trim)

                            Next

                    End Select

                    ' The bar counts accounts, not inserted rows; its Maximum was set to the
                    ' account count.
                    Me.ProgressBar1.Value += 1
                    Me.lblInfo1.Text = "Obtener información de Cuenta... #" & ProgressBar1.Value & " de " & _dtCuentas.Rows.Count
                    Application.DoEvents()
                Next

            Else
                MessageBox.Show("El Catálogo de Cuentas está vacío.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show("GenerarCatalogoMaestro: " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' A failed insert is reported and the exception is raised again, so the loop stops and the
    ''' caller returns False.
    ''' </summary>
    Private Sub insertaCuenta(tableNameCatMaestro As String, rowCuenta As DataRow, CveDepto As String)
        Try
            Dim _CuentaDepto As String = ""

            ' Single-character department codes are padded to two digits, so "7" becomes "07" and
            ' account "5101" yields cuentadepto "510107". Longer codes, or an empty one, pass
            ' through unchanged.
            If Len(CveDepto) = 1 Then
                CveDepto = "0" & CveDepto.ToString.Trim
            End If

            _CuentaDepto = rowCuenta("Cuenta").ToString.Trim & CveDepto.ToString.Trim

            Dim _query As String = ""

            _query = _query & "INSERT INTO " & tableNameCatMaestro

            _query = _query & " (num_doc, Cuenta, cuentadepto, TipoGeneral, descripcion, cta1, cta2, cta3, cta4, cta5, cta6, cta7, cta8, tipo, Depto, nivel)"

            _query = _query & " VALUES "

            ' Text columns go inside quotes through SqlTexto, and num_doc is always written as 1.
            _query = _query & "(1,'" & SqlTexto(rowCuenta("Cuenta")) & "','" & SqlTexto(_CuentaDepto) & "','" & SqlTexto(rowCuenta("TipoGeneral")) & "','" & SqlTexto(rowCuenta("descripcion")) & "','"
            _query = _query & SqlTexto(rowCuenta("cta1")) & "','" & SqlTexto(rowCuenta("cta2")) & "','" & SqlTexto(rowCuenta("cta3")) & "','" & SqlTexto(rowCuenta("cta4")) & "','"
            _query = _query & SqlTexto(rowCuenta("cta5")) & "','" & SqlTexto(rowCuenta("cta6")) & "','" & SqlTexto(rowCuenta("cta7")) & "','" & SqlTexto(rowCuenta("cta8")) & "','"
            ' CveDepto and nivel are concatenated without quotes, so they reach SQL as numeric
            ' literals.
            _query = _query & SqlTexto(rowCuenta("tipo")) & "'," & CveDepto & "," & rowCuenta("nivel").ToString & ");"

            SqlHelper.ExecuteNonQuery(_query, CONFIG.SystemConnectionString)
        Catch ex As Exception
            MessageBox.Show("Inserta cuenta en Catálogo Maestro: " & ex.Message)
            Throw
        End Try

    End Sub

    'Duplica las comillas simples para usar el valor dentro de una cadena SQL
    Private Function SqlTexto(valor As Object) As String
        ' A DBNull field becomes an empty string, because DBNull.Value.ToString returns "".
        Return valor.ToString.Replace("'", "''")
    End Function

End Class
