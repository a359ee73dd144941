' Reads the WinINet cookies for a URL, including HttpOnly ones, either as a raw string or as a
' CookieContainer. It also clears browsing data by running the Internet Options clearing routine
' through rundll32.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Net

Namespace Classes
Public Class CLS_WebUtils

    ''' <summary>
    ''' Passed as dwFlags so that HttpOnly cookies are included in the result.
    ''' </summary>
    Private Const INTERNET_COOKIE_HTTPONLY As Integer = &H2000

    <DllImport("wininet.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function InternetGetCookieEx(url As String, cookieName As String, cookieData As StringBuilder, ByRef size As Integer, dwFlags As Integer, lpReserved As IntPtr) As Boolean
    End Function

    <DllImport("wininet.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function InternetSetCookie(lpszUrlName As String, lpszCookieName As String, lpszCookieData As String) As Boolean
    End Function

    Public Shared Function GetCookie(URL As String) As String

        ' Buffer capacity of 131072 characters; size is passed ByRef so WinINet can report the
        ' length it needs.
        Dim datasize As Integer = 8192 * 16
        Dim cookieData As New StringBuilder(datasize)

        If (InternetGetCookieEx(URL, Nothing, cookieData, datasize, INTERNET_COOKIE_HTTPONLY, IntPtr.Zero) AndAlso cookieData.Length > 0) Then
            Return cookieData.ToString()
        End If
        Return Nothing
    End Function

    Public Shared Function GetCookieContainer(uri As Uri) As CookieContainer
        Dim cookies As CookieContainer = Nothing

        Dim datasize As Integer = 8192 * 16
        Dim cookieData As New StringBuilder(datasize)

        ' On failure, datasize holds the size WinINet reported, so the call is retried once with a
        ' buffer of that capacity.
        If (Not InternetGetCookieEx(uri.ToString(), Nothing, cookieData, datasize, INTERNET_COOKIE_HTTPONLY, IntPtr.Zero)) Then
            If (datasize < 0) Then
                Return Nothing
            End If
            cookieData = New StringBuilder(datasize)
            If (Not InternetGetCookieEx(uri.ToString(), Nothing, cookieData, datasize, INTERNET_COOKIE_HTTPONLY, IntPtr.Zero)) Then
                Return Nothing
            End If
        End If

        If (cookieData.Length > 0) Then
            cookies = New CookieContainer()
            ' WinINet separates cookies with semicolons while SetCookies expects commas, so "a=1;
            ' b=2" becomes "a=1, b=2"; with no cookies the function returns Nothing.
            cookies.SetCookies(uri, cookieData.ToString().Replace(";"c, ","c))
        End If

        Return cookies
    End Function

    Public Shared Sub DeleteCookies()
        Using process = New Process()
            ' Runs hidden and blocks until rundll32 exits.
            Dim startInfo = New ProcessStartInfo("rundll32.exe", "InetCpl.cpl,ClearMyTracksByProcess 255")
            startInfo.UseShellExecute = False
            startInfo.CreateNoWindow = True

            startInfo.WindowStyle = ProcessWindowStyle.Hidden
            process.StartInfo = startInfo
            process.Start()
            process.WaitForExit()
        End Using
    End Sub
End Class
End Namespace
