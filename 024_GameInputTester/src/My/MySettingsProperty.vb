Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' My.Settings, which MySettings' auto-save reads.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        ''' <summary>
        ''' Returns the shared MySettings.Default instance, so every use of My.Settings reads and
        ''' writes one settings object.
        ''' </summary>
        Friend ReadOnly Property Settings() As Global.GameInputTester.My.MySettings
            Get
                Return Global.GameInputTester.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
