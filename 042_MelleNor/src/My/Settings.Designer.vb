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

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><string>System.dll</string><string>System.Drawing.dll</string><string>System.Windows.Forms.dll</string><string>System.Xml.dll</string><string>Microsoft.VisualBasic.dll</string><string>MelleNor.exe</string><string>xCoreEngine.dll</string><string>xGameConsole.dll</string><string>xFrippery.dll</string><string>CommonBaseTypes.dll</string><string>CommonEventArgs.dll</string></ArrayOfString>")> _
    Public Property AutoReferences() As Global.System.Collections.Specialized.StringCollection
        Get
            Return CType(Me("AutoReferences"), Global.System.Collections.Specialized.StringCollection)
        End Get
        Set(ByVal value As Global.System.Collections.Specialized.StringCollection)
            Me("AutoReferences") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("32")> _
    Public Property ColorDepth() As Integer
        Get
            Return CType(Me("ColorDepth"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ColorDepth") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("640")> _
    Public Property ScreenWidth() As Integer
        Get
            Return CType(Me("ScreenWidth"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ScreenWidth") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("480")> _
    Public Property ScreenHeight() As Integer
        Get
            Return CType(Me("ScreenHeight"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ScreenHeight") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property StartWindowed() As Boolean
        Get
            Return CType(Me("StartWindowed"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("StartWindowed") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property GameDescription() As String
        Get
            Return CType(Me("GameDescription"), String)
        End Get
        Set(ByVal value As String)
            Me("GameDescription") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property GameFile() As String
        Get
            Return CType(Me("GameFile"), String)
        End Get
        Set(ByVal value As String)
            Me("GameFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property GamePath() As String
        Get
            Return CType(Me("GamePath"), String)
        End Get
        Set(ByVal value As String)
            Me("GamePath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("MelleNor")> _
    Public Property GameTitle() As String
        Get
            Return CType(Me("GameTitle"), String)
        End Get
        Set(ByVal value As String)
            Me("GameTitle") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("maps")> _
    Public Property MapPath() As String
        Get
            Return CType(Me("MapPath"), String)
        End Get
        Set(ByVal value As String)
            Me("MapPath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("materials")> _
    Public Property MaterialPath() As String
        Get
            Return CType(Me("MaterialPath"), String)
        End Get
        Set(ByVal value As String)
            Me("MaterialPath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("menus")> _
    Public Property MenuPath() As String
        Get
            Return CType(Me("MenuPath"), String)
        End Get
        Set(ByVal value As String)
            Me("MenuPath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("meshes")> _
    Public Property MeshPath() As String
        Get
            Return CType(Me("MeshPath"), String)
        End Get
        Set(ByVal value As String)
            Me("MeshPath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("scripts")> _
    Public Property ScriptPath() As String
        Get
            Return CType(Me("ScriptPath"), String)
        End Get
        Set(ByVal value As String)
            Me("ScriptPath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("textures")> _
    Public Property TexturePath() As String
        Get
            Return CType(Me("TexturePath"), String)
        End Get
        Set(ByVal value As String)
            Me("TexturePath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property StartMap() As String
        Get
            Return CType(Me("StartMap"), String)
        End Get
        Set(ByVal value As String)
            Me("StartMap") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property StartupScript() As String
        Get
            Return CType(Me("StartupScript"), String)
        End Get
        Set(ByVal value As String)
            Me("StartupScript") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property SupportWebsite() As String
        Get
            Return CType(Me("SupportWebsite"), String)
        End Get
        Set(ByVal value As String)
            Me("SupportWebsite") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("*.dll")> _
    Public Property ZiderGameFileSearchString() As String
        Get
            Return CType(Me("ZiderGameFileSearchString"), String)
        End Get
        Set(ByVal value As String)
            Me("ZiderGameFileSearchString") = value
        End Set
    End Property
End Class

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.MelleNor.Settings
            Get
                Return Global.MelleNor.Settings.Default
            End Get
        End Property
    End Module

End Namespace
