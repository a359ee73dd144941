' Registers built-in dashboards and launcher buttons in the shared catalogs.
' GetOrCreateDefaultDashboard finds a dashboard by name, makes its payload readable through
' GetDecryptData, puts the version from GetDashVersion in the description and saves it.
' GetOrCreateProcessIntoDashboard merges a button with any stored match, gets a reused or newly
' written icon from GetResourceIconPath, then saves the button and uploads the icon.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Text.RegularExpressions

Namespace DataLayer
Public Class CLS_DashboardDefault_DAL

    ''' <summary>
    ''' Returns the existing Id, or the save's result for a new record, or 0; the declared type is
    ''' Object but the value is an Integer.
    ''' </summary>
    Public Function GetOrCreateDefaultDashboard(dashboardName As String,
                                         dashboardData As String,
                                         dashboardQuestions As List(Of CLS_DashboardQuestionInfo),
                                         Optional dashboardDescription As String = "",
                                         Optional replaceContent As Dictionary(Of String, String) = Nothing) As Object
        Try

            Dim rslt As Integer = 0
            Dim DashboardBAL As New CLS_DashboardBAL

            Dim DashInfo = DashboardBAL.GetEntityObject(DashboardBAL.GetId(dashboardName))

            ' An unknown name leaves a fresh CLS_DashboardInfo, so the same call either updates or
            ' creates.
            If DashInfo Is Nothing OrElse DashInfo.Id <= 0 Then DashInfo = New CLS_DashboardInfo

            ' Base64 input is decrypted here and plain text passes through, so versioning and
            ' replacements work on readable text.
            Dim _dashData As String = GetDecryptData(dashboardData)
            DashInfo.Name = dashboardName
            DashInfo.Description = $"({GetDashVersion(_dashData)}) {dashboardDescription}".Trim
            DashInfo.XMLName = $"{dashboardName}.xml"
            ' Replacements run in dictionary order, so text produced by an earlier pair can be
            ' replaced again by a later key.
            If replaceContent IsNot Nothing AndAlso replaceContent.Count >= 1 Then
                For Each item In replaceContent
                    _dashData = _dashData.Replace(item.Key, item.Value)
                Next
            End If
            DashInfo.XMLContent = _dashData
            DashInfo.DashboardType = CLS_DashboardInfo.eDashboardType.eTablero

            ' Nothing is saved unless UpdateByChk is set; an existing record is then left as
            ' stored, but its Id is still returned.
            If DashInfo.UpdateByChk Then
                rslt = DashboardBAL.Save(DashInfo, dashboardQuestions)
            End If
            If DashInfo.Id > 0 Then rslt = DashInfo.Id

            Return rslt

        Catch ex As Exception
            Throw New Exception($"Error en {ex.TargetSite.Module}/{ex.TargetSite.Name}: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' The caller's dataInfo is completed and saved, since btnInfo refers to the same object; the
    ''' Id returned by Save is the result.
    ''' </summary>
    Public Function GetOrCreateProcessIntoDashboard(iconName As String, dataInfo As CLS_ButtonInfo) As Integer
        Try
            Dim rslt As Integer = 0

            Dim btnBL As New CLS_Button
            dataInfo.ProgramName = "Minetra"
            dataInfo.ProgramSectionName = "Dashboard"

            Dim dataInfoCol = New CLS_Button().FindBy(New CLS_ButtonInfo With {
                                                      .IdConfiguracion = dataInfo.IdConfiguracion,
                                                      .Prompt = dataInfo.Prompt,
                                                      .ProgramName = dataInfo.ProgramName,
                                                      .ProgramSectionName = dataInfo.ProgramSectionName
                                                      })
            Dim btnInfo = dataInfo
            ' A stored button matching on configuration Id, prompt, program and section supplies
            ' its Id and icon path, so the save updates that button.
            If dataInfoCol IsNot Nothing Then
                btnInfo.Id = dataInfoCol.First.Id
                btnInfo.IconPath = dataInfoCol.First.IconPath
            End If
            btnInfo.ExeParameters = $"&USR &PASS {dataInfo.ExeParameters}"
            btnInfo.MinetraOptionType = CLS_OptionTypeInfo.eMinetraElement.eMinetraProcess
            btnInfo.Enabled = True

            ' A path other than the stored one is a newly written icon file, which is uploaded.
            Dim storedIconPath As String = btnInfo.IconPath
            Dim iconFoundPath = GetResourceIconPath(iconName, storedIconPath)
            btnInfo.IconPath = iconFoundPath

            rslt = btnBL.Save(btnInfo)
            If iconFoundPath <> storedIconPath Then btnBL.UploadIconImageFile(rslt, iconFoundPath, gUsuario.Iniciales)

            Return rslt

        Catch ex As Exception
            Throw New Exception($"Error en {ex.TargetSite.Module}/{ex.TargetSite.Name}: {ex.Message}")
        End Try

    End Function

    ''' <summary>
    ''' For Expression="'v2.1.0'" the text after the last = is "'v2.1.0'", and dropping two
    ''' characters from each end gives v2.1.0; with no match the value is empty and v1.0.0 is
    ''' returned.
    ''' </summary>
    Public Function GetDashVersion(Resource As String)
        Dim version = Regex.Match(GetDecryptData(Resource),
        "Name=""VERSION_DASH""\sExpression=""'[vV]\d{1,}.\d{1,}.\d{1,}'""",
                   RegexOptions.Singleline).Value.Split("="c).Last
        Return If(version.Contains("'"), version.Substring(2, version.Length - 4), "v1.0.0")
    End Function

    ''' <summary>
    ''' Text that parses as Base64 is taken as AES-256 ciphertext and decrypted; anything else is
    ''' returned unchanged.
    ''' </summary>
    Public Function GetDecryptData(Resource As String)
        Return If(Funciones.IsBase64String(Resource),
                  CLS_Encryption.AES256_Decrypt(Resource),
                  Resource)
    End Function

    Public Function GetResourceIconPath(btnName As String, prevPath As String) As String
        Try
            ' An icon file that still exists is returned as is, so no new file is written.
            If Not String.IsNullOrEmpty(prevPath) AndAlso IO.File.Exists(prevPath) Then Return prevPath

            Dim directory = System.IO.Path.Combine(Environment.CurrentDirectory, "CN_Icons")
            If Not IO.Directory.Exists(directory) Then
                IO.Directory.CreateDirectory(directory)
            End If

            ' Files land in CN_Icons under the current directory, named with a timestamp to the
            ' second; only VERPDF and VERXML write an image, yet any name gets a path back.
            Dim pathToSave = System.IO.Path.Combine(directory, $"{btnName}_{Date.Now.ToString("yyyyMMddHHmmss")}.png")
            Select Case btnName
                Case "VERPDF"
                    My.Resources.simple_pdf.Save(pathToSave)
                Case "VERXML"
                    My.Resources.simple_xml.Save(pathToSave)
            End Select

            Return pathToSave

        Catch ex As Exception
            Throw New Exception($"Error en {ex.TargetSite.Module}/{ex.TargetSite.Name}: {ex.Message}")
        End Try
    End Function

End Class
End Namespace
