<Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Module MySettingsAccessor

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.LORVAVEX.MINETRA.Satelites.CancelaNET.My.MySettings
        Get
            Return Global.LORVAVEX.MINETRA.Satelites.CancelaNET.My.MySettings.Default
        End Get
    End Property

End Module
