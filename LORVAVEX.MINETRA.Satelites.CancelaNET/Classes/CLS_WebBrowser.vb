' Wraps a WinForms WebBrowser for unattended page automation. Both constructors set the browser
' emulation registry value and route DocumentCompleted to the subclass handler. Subclasses report
' through ProgressChanged, ProcessError and ProcessFinished, which raise the public events. The
' Wait helpers keep the UI thread responsive by pumping messages with Application.DoEvents until
' their condition holds or a deadline passes.
Imports System.ComponentModel

Namespace Classes
Public MustInherit Class CLS_WebBrowser
    Protected HideWebBrowser As WebBrowser
    ''' <summary>
    ''' Shared, so one flag serves all instances; it is set by ProcessFinished and never cleared in
    ''' this class.
    ''' </summary>
    Public Shared IsFinished As Boolean
    Public Event OnFinished As EventHandler
    Public Event OnError As EventHandler
    Public Event OnProgressChanged As ProgressEventHandler
    Protected MustOverride Sub SATWebBrowser_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
    Public Property WaitForFinish As Boolean = True
    Public Property ErrorMessage As String = String.Empty

    Public Sub New()
        ConfigureIEBrowserEmulator()
        HideWebBrowser = New WebBrowser With {.ScriptErrorsSuppressed = True}
        AddHandler HideWebBrowser.DocumentCompleted, AddressOf SATWebBrowser_DocumentCompleted
    End Sub

    ''' <summary>
    ''' The supplied browser is used as is, and ProcessFinished will dispose it.
    ''' </summary>
    Public Sub New(webBrowser As System.Windows.Forms.WebBrowser)
        ConfigureIEBrowserEmulator()
        HideWebBrowser = webBrowser
        HideWebBrowser.ScriptErrorsSuppressed = True
        AddHandler HideWebBrowser.DocumentCompleted, AddressOf SATWebBrowser_DocumentCompleted
    End Sub

    Public Class ProgressEventArgs
        Inherits EventArgs
        Public Property Caption As String
        Public Property Description As String
    End Class

    Public Delegate Sub ProgressEventHandler(sender As Object, e As ProgressEventArgs)

    Protected Overridable Sub ProcessFinished()
        IsFinished = True
        RaiseEvent OnFinished(Me, New EventArgs())
        HideWebBrowser.Dispose()
    End Sub

    ''' <summary>
    ''' OnError is raised with the error text as sender, so handlers read the message from sender;
    ''' OnFinished follows, then the browser is disposed.
    ''' </summary>
    Protected Overridable Sub ProcessError([Error] As String)
        ErrorMessage = [Error]
        RaiseEvent OnError([Error], New EventArgs())
        ProcessFinished()
    End Sub

    Protected Overridable Sub ProgressChanged(caption As String, description As String)
        RaiseEvent OnProgressChanged(Me, New ProgressEventArgs() With {
            .Caption = caption,
            .Description = description
        })
    End Sub

    ''' <summary>
    ''' Has no deadline: it loops until IsFinished becomes True.
    ''' </summary>
    Protected Sub WaitToComplete()
        While Not IsFinished
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Returns after the given minutes even if IsFinished is still False, so callers must check the
    ''' flag themselves.
    ''' </summary>
    Protected Sub WaitToComplete(minutes As Integer)
        Dim finishDate As DateTime = DateTime.Now.AddMinutes(minutes)
        While (Not IsFinished AndAlso DateTime.Now < finishDate)
            Application.DoEvents()
        End While
    End Sub

    Protected Sub Wait(Seconds As Integer)
        Dim finishDate As DateTime = DateTime.Now.AddSeconds(Seconds)
        While (DateTime.Now < finishDate)
            Application.DoEvents()
        End While
    End Sub

    Protected Sub WaitForLoad(element As HtmlElement, SecondsTimeOut As Integer)
        Dim finishDate As DateTime = DateTime.Now.AddSeconds(SecondsTimeOut)
        While (element.Children.Count = 0 AndAlso DateTime.Now < finishDate)
            Application.DoEvents()
        End While
    End Sub

    Protected Sub WaitForLoad(ElementId As String, SecondsTimeOut As Integer)
        Dim finishDate As DateTime = DateTime.Now.AddSeconds(SecondsTimeOut)
        ' A Nothing browser or document counts as the element not being found yet.
        While (HideWebBrowser?.Document?.GetElementById(ElementId) Is Nothing AndAlso DateTime.Now < finishDate)
            Application.DoEvents()
        End While
    End Sub

    Protected Sub WaitForLoadChildren(ElementId As String, SecondsTimeOut As Integer)
        Dim finishDate As DateTime = DateTime.Now.AddSeconds(SecondsTimeOut)
        ' A missing element or child list counts as zero children, so the loop keeps waiting until
        ' the timeout.
        While (If(HideWebBrowser?.Document?.GetElementById(ElementId)?.Children?.Count, 0) = 0 AndAlso DateTime.Now < finishDate)
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Writes a DWORD named after this executable under the current user's
    ''' FEATURE_BROWSER_EMULATION key, creating the key when absent; the WebBrowser control reads
    ''' this setting by executable name.
    ''' </summary>
    Private Sub ConfigureIEBrowserEmulator()
        Dim regeditEmulator As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION", True)
        If (regeditEmulator Is Nothing) Then
            regeditEmulator = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION")
        End If
        regeditEmulator.SetValue(String.Format("{0}.exe", System.Diagnostics.Process.GetCurrentProcess().ProcessName), "11001", Microsoft.Win32.RegistryValueKind.DWord)
        regeditEmulator.Close()
    End Sub

End Class


End Namespace
