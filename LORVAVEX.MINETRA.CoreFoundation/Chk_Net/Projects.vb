Imports System.Net
Imports System.Xml.Serialization

Namespace CHK_NET.EntityObjects

    ''' <summary>A licensed project: its licence data and the server, login and catalog of each of its three databases.</summary>
    <XmlType("Project")>
    Public Class CLS_ProjectInfo
        Public Property Id As Integer
        Public Property IdSerial As Integer
        Public Property ConfigurationName As String = String.Empty
        Public Property LicenseSerial As String = String.Empty
        Public Property LicenseObjectId As String = String.Empty
        Public Property EbookServer As String = String.Empty
        Public Property EbookUser As String = String.Empty
        Public Property EbookPassword As String = String.Empty
        Public Property EbookDatabase As String = String.Empty
        Public Property EstuderServer As String = String.Empty
        Public Property EstuderUser As String = String.Empty
        Public Property EstuderPassword As String = String.Empty
        Public Property EstuderDatabase As String = String.Empty
        Public Property PasswordServer As String = String.Empty
        Public Property PasswordUser As String = String.Empty
        Public Property PasswordPassword As String = String.Empty
        Public Property PasswordDatabase As String = String.Empty
    End Class

End Namespace

Namespace Chk_Net.BusinessLayer

    ''' <summary>
    ''' The projects known on this machine: Projects.sys in the application folder, a plain XML
    ''' list (&lt;Projects&gt;&lt;Project&gt;&lt;Id&gt;..&lt;/Id&gt;&lt;ConfigurationName&gt;..&lt;/ConfigurationName&gt;...&lt;/Project&gt;&lt;/Projects&gt;)
    ''' whose elements are the properties of CLS_ProjectInfo.
    ''' </summary>
    Public Class CLS_Project

        Public Property FilePath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Projects.sys")

        ''' <summary>Every project in Projects.sys; an empty list when the file does not exist.</summary>
        Public Function DeserializeProjects() As List(Of CHK_NET.EntityObjects.CLS_ProjectInfo)
            If Not IO.File.Exists(FilePath) Then Return New List(Of CHK_NET.EntityObjects.CLS_ProjectInfo)()
            Dim serializer As New XmlSerializer(GetType(List(Of CHK_NET.EntityObjects.CLS_ProjectInfo)), New XmlRootAttribute("Projects"))
            Using reader = IO.File.OpenRead(FilePath)
                Return CType(serializer.Deserialize(reader), List(Of CHK_NET.EntityObjects.CLS_ProjectInfo))
            End Using
        End Function

        ''' <summary>The project with this Id from Projects.sys, or Nothing.</summary>
        Public Function GetProjectFromSys(ProjectId As Integer) As CHK_NET.EntityObjects.CLS_ProjectInfo
            Return DeserializeProjects().Find(Function(p) p.Id = ProjectId)
        End Function

    End Class

    ''' <summary>
    ''' Client of the licence service, whose address is the LicenseServiceUrl application setting.
    ''' Any answer other than 200 OK, or no answer, counts as a refusal: the service is reported
    ''' inactive and no project comes back from it.
    ''' </summary>
    Public Class CLS_LicenseServiceProxy

        Public Property ServiceUrl As String = Global.System.Configuration.ConfigurationManager.AppSettings("LicenseServiceUrl")

        ''' <summary>True when the service answers its ping with 200 OK.</summary>
        Public Function LicenseServiceActive() As Boolean
            Return [Get]("ping") IsNot Nothing
        End Function

        ''' <summary>The project the service holds under this Id, or Nothing when it refuses.</summary>
        Public Function GetProject(ProjectId As Integer) As CHK_NET.EntityObjects.CLS_ProjectInfo
            Dim body = [Get]("projects/" & ProjectId)
            If String.IsNullOrEmpty(body) Then Return Nothing
            Dim serializer As New XmlSerializer(GetType(CHK_NET.EntityObjects.CLS_ProjectInfo))
            Using reader As New IO.StringReader(body)
                Return CType(serializer.Deserialize(reader), CHK_NET.EntityObjects.CLS_ProjectInfo)
            End Using
        End Function

        Private Function [Get](path As String) As String
            If String.IsNullOrWhiteSpace(ServiceUrl) Then Return Nothing
            Try
                Dim request = CType(WebRequest.Create(ServiceUrl.TrimEnd("/"c) & "/" & path), HttpWebRequest)
                request.Timeout = 10000
                Using response = CType(request.GetResponse(), HttpWebResponse)
                    If response.StatusCode <> HttpStatusCode.OK Then Return Nothing
                    Using reader As New IO.StreamReader(response.GetResponseStream())
                        Return reader.ReadToEnd()
                    End Using
                End Using
            Catch ex As WebException
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
