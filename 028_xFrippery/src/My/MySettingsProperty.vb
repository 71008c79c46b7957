' Exposes the shared settings instance as My.Settings. HideModuleName lets callers write
' My.Settings without naming this module.
Option Strict On
Option Explicit On


Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.xFrippery.Settings
            Get
                Return Global.xFrippery.Settings.Default
            End Get
        End Property
    End Module
End Namespace
