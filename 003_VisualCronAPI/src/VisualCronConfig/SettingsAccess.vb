' Exposes a module-level Settings property typed as My.MySettings, whose getter returns Nothing,
' so any caller reading it receives no settings object.
Imports VisualCron
Namespace VisualCronConfig

<Global.Microsoft.VisualBasic.HideModuleName(), Global.System.Diagnostics.DebuggerNonUserCode()> _
Friend Module SettingsAccess

    <Global.System.ComponentModel.Design.HelpKeyword("My.Settings")> _
    Friend ReadOnly Property Settings() As My.MySettings
        Get
            Return Nothing
        End Get
    End Property
End Module
End Namespace
