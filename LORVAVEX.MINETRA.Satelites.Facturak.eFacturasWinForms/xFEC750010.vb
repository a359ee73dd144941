' Shows a voucher's XML in an embedded browser and lets the user save it to disk. On load, the XML
' comes from the Guardata store by UUID, or from the voucher's CFDXML text, or from the business
' layer when that text is empty. It is then given a declaration if it lacks one, parsed, saved to
' a randomly named file in the temp folder and opened in the browser. ViewXML replaces the shown
' document the same way, the file in _fileName is deleted on close, and the save button writes the
' voucher text to a path the user picks.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.Entity
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business.Guardata
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports DevExpress.XtraBars
Public Class xFEC750010

#Region " Variables de clase "

    Private m_ComprobanteInfo As CLS_ComprobanteInfo
    Private _fileName As String
    Private _xml As System.Xml.XmlDocument
    Private m_comprobanteBAL As CLS_ComprobanteBAL
    Private m_gcomprobanteBAL As CLS_gMaestraBAL
    Private m_gcomprobanteInfo As CLS_gMaestraInfo
#End Region

#Region " Constructores/Destructores "

    Public Sub New(ByVal ComprobanteInfo As CLS_ComprobanteInfo)

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Añadir cualquier inicialización después de la llamada a InitializeComponent()
        m_ComprobanteInfo = ComprobanteInfo
    End Sub

#End Region
    Private Sub xFEC750010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            gSystemConfig.ModuleName = "eFact"
            gSystemConfig.ApplicationDirectory = String.Format("{0}\", Application.StartupPath)
            ' The temp folder sits under the current working directory, not under the startup path
            ' used just above.
            gSystemConfig.TempDirectory = System.Environment.CurrentDirectory & "\eFactTMP\"

            m_comprobanteBAL = New CLS_ComprobanteBAL()
            Dim _xmlString As String = String.Empty
            If m_ComprobanteInfo.IsInGuardata Then
                _xmlString = m_comprobanteBAL.GetGenericXMLInGuardata(m_ComprobanteInfo.UUID)
            Else
                _xmlString = If(String.IsNullOrEmpty(m_ComprobanteInfo.CFDXML), m_comprobanteBAL.GetGenericXML(m_ComprobanteInfo), m_ComprobanteInfo.CFDXML)
            End If
            ' Only this exact prefix counts as a declaration, so the check is case-sensitive and
            ' leading whitespace is not skipped.
            If Not _xmlString.StartsWith("<?xml version=") Then
                _xmlString = "<?xml version=""1.0"" encoding=""UTF-8""?>" & _xmlString
            End If

            _xml = New System.Xml.XmlDocument
            _xml.LoadXml(_xmlString)

            If Not IO.Directory.Exists(gSystemConfig.TempDirectory) Then
                IO.Directory.CreateDirectory(gSystemConfig.TempDirectory)
            End If

            ' GetRandomFileName only makes up a name and creates no file, and the extension is
            ' swapped to .xml, so each load writes its own file, for example a name like
            ' "x1y2z3ab.q9r" becomes "x1y2z3ab.xml".
            _fileName = Path.ChangeExtension(Path.GetRandomFileName, ".xml")
            _fileName = Path.Combine(gSystemConfig.TempDirectory, _fileName)
            _xml.Save(_fileName)
            webXmlBrowse.Navigate(_fileName)

        Catch ex As Exception
            ' If loading fails, the form still opens with _fileName unset, and the delete on close
            ' then throws inside its empty catch.
            MessageBox.Show(String.Concat(ex.Message, ""))
        End Try
    End Sub

    Private Sub xFEC750010_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' A failed delete is ignored so the form still closes.
        Try
            File.Delete(_fileName)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts the license service and looks up the Guardata project only when its id is positive,
    ''' and any lookup error counts as no project.
    ''' </summary>
    Private Function GetComprobanteToGuardataInfo()
        Dim returnValue

        Dim _license As New CLS_LicenseServiceProxy
        _license.LicenseServiceActive()

        Dim _projectIdGuardata As CLS_ProjectInfo = Nothing
        Dim _connectionString As String = ""
        Try
            If gGeneralConfig.IdGuardataProject > 0 Then
                _projectIdGuardata = _license.GetProject(gGeneralConfig.IdGuardataProject)
            End If
        Catch ex As Exception
            _projectIdGuardata = Nothing
        End Try

        ' Members of the With target are read only inside the null check, so a missing project
        ' leaves the connection string empty.
        With _projectIdGuardata
            If Not _projectIdGuardata Is Nothing Then
                _connectionString = SqlHelper.BuildSQLConnectionString(.EbookServer, .EbookUser, .EbookPassword, .EbookDatabase)
            End If
        End With

        ' With no project, the importation layer is built with the empty connection string.
        Dim importationProveedoresBAL As New CLS_ImportationBAL(_connectionString)


        Return returnValue

    End Function

    ' Implementación especial por modificación en v4.0.0.2
    Public Sub ViewXML(ByVal xmlString As String)
        ' Parse, save and navigate errors are all shown as a message box and the current view
        ' stays as it was.
        Try
            _xml = New System.Xml.XmlDocument
            _xml.LoadXml(xmlString.Trim())
            _fileName = Path.GetRandomFileName
            _fileName = Path.Combine(gSystemConfig.TempDirectory, _fileName)
            _xml.Save(_fileName)
            webXmlBrowse.Navigate(_fileName)
        Catch ex As Exception
            MessageBox.Show(String.Concat(ex.Message, ""))
        End Try
    End Sub
    Private Sub bbtnGuardar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbtnGuardar.ItemClick
        Try
            Dim _sfd As New SaveFileDialog
            With _sfd
                .AddExtension = True
                .DefaultExt = "xml"
                .Filter = "(*.xml)|*.xml"
                .Title = "Seleccione la ruta donde guardará el archivo XML"
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' The trimmed CFDXML text wins over the displayed document, and _xml.OuterXml
                    ' is used only when CFDXML is null or empty.
                    Dim _text As String = If(String.IsNullOrEmpty(m_ComprobanteInfo.CFDXML), _xml.OuterXml, m_ComprobanteInfo.CFDXML.Trim())
                    _xml = New System.Xml.XmlDocument
                    ' Parsing before writing makes malformed text throw here, so it is reported
                    ' below and no file is written.
                    _xml.LoadXml(_text)

                    ' The trimmed CFDXML text, or the displayed XML when it is empty, is written as
                    ' UTF-8; GetBytes adds no byte order mark.
                    Call CLS_FileAccess.WriteFile(.FileName, New System.Text.UTF8Encoding().GetBytes(_text))
                    Call MessageBox.Show("Archivo XML guardado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End With
        Catch ex As Exception
            Call Windows.Forms.MessageBox.Show(String.Format("bbtnGuardar_ItemClick: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Parses the text into a separate local document and writes it back out with Formatting.None,
    ''' so the result carries no added indentation or line breaks.
    ''' </summary>
    Private Function formatXML(_text As String) As String
        Dim _xml As New XmlDocument
        _xml.LoadXml(_text)

        Dim returnValue As String
        Dim sb As StringBuilder = New StringBuilder()
        Dim sw As StringWriter = New StringWriter(sb)
        Dim xtw As XmlTextWriter = Nothing
        Try
            xtw = New XmlTextWriter(sw)
            xtw.Formatting = Formatting.None
            _xml.WriteTo(xtw)
        Finally
            ' The writer is closed in Finally, so it is released even when WriteTo throws, and the
            ' error then passes up to the caller.
            If xtw IsNot Nothing Then
                xtw.Close()
            End If
        End Try

        returnValue = sb.ToString()

        Return returnValue
    End Function
End Class
