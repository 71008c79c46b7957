Option Strict On
Option Explicit On

''' <summary>
''' The part's user settings (My.Settings), with their defaults.
''' </summary>
Friend NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As Settings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New Settings), Settings)

    Public Shared ReadOnly Property [Default]() As Settings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("mainmenu.xml")> _
    Public Property MainMenuFile() As String
        Get
            Return CType(Me("MainMenuFile"), String)
        End Get
        Set(ByVal value As String)
            Me("MainMenuFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("optionsmenu.xml")> _
    Public Property OptionsMenuFile() As String
        Get
            Return CType(Me("OptionsMenuFile"), String)
        End Get
        Set(ByVal value As String)
            Me("OptionsMenuFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("quitmenu.xml")> _
    Public Property QuitMenuFile() As String
        Get
            Return CType(Me("QuitMenuFile"), String)
        End Get
        Set(ByVal value As String)
            Me("QuitMenuFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("*.dll")> _
    Public Property RendererSearchString() As String
        Get
            Return CType(Me("RendererSearchString"), String)
        End Get
        Set(ByVal value As String)
            Me("RendererSearchString") = value
        End Set
    End Property
End Class

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.Blockanoidz.Settings
            Get
                Return Global.Blockanoidz.Settings.Default
            End Get
        End Property
    End Module

End Namespace
