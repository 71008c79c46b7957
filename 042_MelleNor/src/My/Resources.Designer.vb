Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the strings in Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("MelleNor.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property StringReplacer() As String
            Get
                Return ResourceManager.GetString("StringReplacer")
            End Get
        End Property
        Friend ReadOnly Property AnErrorOccoured() As String
            Get
                Return ResourceManager.GetString("AnErrorOccoured")
            End Get
        End Property
        Friend ReadOnly Property CheckGamePackUniqueID() As String
            Get
                Return ResourceManager.GetString("CheckGamePackUniqueID")
            End Get
        End Property
        Friend ReadOnly Property Con_GetWindowCaption() As String
            Get
                Return ResourceManager.GetString("Con_GetWindowCaption")
            End Get
        End Property
        Friend ReadOnly Property Con_LoadExtender() As String
            Get
                Return ResourceManager.GetString("Con_LoadExtender")
            End Get
        End Property
        Friend ReadOnly Property Con_PopMenu() As String
            Get
                Return ResourceManager.GetString("Con_PopMenu")
            End Get
        End Property
        Friend ReadOnly Property Con_PushMenu() As String
            Get
                Return ResourceManager.GetString("Con_PushMenu")
            End Get
        End Property
        Friend ReadOnly Property Con_Quit() As String
            Get
                Return ResourceManager.GetString("Con_Quit")
            End Get
        End Property
        Friend ReadOnly Property Con_SetWindowCaption() As String
            Get
                Return ResourceManager.GetString("Con_SetWindowCaption")
            End Get
        End Property
        Friend ReadOnly Property CouldNotCreateInstanceOfPluginObject() As String
            Get
                Return ResourceManager.GetString("CouldNotCreateInstanceOfPluginObject")
            End Get
        End Property
        Friend ReadOnly Property CouldNotFindGamePack() As String
            Get
                Return ResourceManager.GetString("CouldNotFindGamePack")
            End Get
        End Property
        Friend ReadOnly Property CouldNotLoadGamePack() As String
            Get
                Return ResourceManager.GetString("CouldNotLoadGamePack")
            End Get
        End Property
        Friend ReadOnly Property CouldNotLoadTheFile() As String
            Get
                Return ResourceManager.GetString("CouldNotLoadTheFile")
            End Get
        End Property
        Friend ReadOnly Property DuplicateTagsFound() As String
            Get
                Return ResourceManager.GetString("DuplicateTagsFound")
            End Get
        End Property
        Friend ReadOnly Property DuplicateTagsFoundDescription() As String
            Get
                Return ResourceManager.GetString("DuplicateTagsFoundDescription")
            End Get
        End Property
        Friend ReadOnly Property ErrorCompilingScript() As String
            Get
                Return ResourceManager.GetString("ErrorCompilingScript")
            End Get
        End Property
        Friend ReadOnly Property ErrorRetrievingScriptCode() As String
            Get
                Return ResourceManager.GetString("ErrorRetrievingScriptCode")
            End Get
        End Property
        Friend ReadOnly Property ErrorRetrievingScriptCodeDescription() As String
            Get
                Return ResourceManager.GetString("ErrorRetrievingScriptCodeDescription")
            End Get
        End Property
        Friend ReadOnly Property ErrorRunningScript() As String
            Get
                Return ResourceManager.GetString("ErrorRunningScript")
            End Get
        End Property
        Friend ReadOnly Property ErrorRunningScriptDescription() As String
            Get
                Return ResourceManager.GetString("ErrorRunningScriptDescription")
            End Get
        End Property
        Friend ReadOnly Property FileNotFound() As String
            Get
                Return ResourceManager.GetString("FileNotFound")
            End Get
        End Property
        Friend ReadOnly Property FileNotFoundDescription() As String
            Get
                Return ResourceManager.GetString("FileNotFoundDescription")
            End Get
        End Property
        Friend ReadOnly Property FilenameWas() As String
            Get
                Return ResourceManager.GetString("FilenameWas")
            End Get
        End Property
        Friend ReadOnly Property GameFileNotFoundCaption() As String
            Get
                Return ResourceManager.GetString("GameFileNotFoundCaption")
            End Get
        End Property
        Friend ReadOnly Property GameFileNotFoundDescription() As String
            Get
                Return ResourceManager.GetString("GameFileNotFoundDescription")
            End Get
        End Property
        Friend ReadOnly Property GamePackFailedToInit() As String
            Get
                Return ResourceManager.GetString("GamePackFailedToInit")
            End Get
        End Property
        Friend ReadOnly Property InvalidTagValue() As String
            Get
                Return ResourceManager.GetString("InvalidTagValue")
            End Get
        End Property
        Friend ReadOnly Property MoreThenOneGamePackWasSpecified() As String
            Get
                Return ResourceManager.GetString("MoreThenOneGamePackWasSpecified")
            End Get
        End Property
        Friend ReadOnly Property NoGamePackSpecified() As String
            Get
                Return ResourceManager.GetString("NoGamePackSpecified")
            End Get
        End Property
        Friend ReadOnly Property NoGamePacksAvailible() As String
            Get
                Return ResourceManager.GetString("NoGamePacksAvailible")
            End Get
        End Property
        Friend ReadOnly Property ParameterWasNull() As String
            Get
                Return ResourceManager.GetString("ParameterWasNull")
            End Get
        End Property
        Friend ReadOnly Property PluginNameIsMissing() As String
            Get
                Return ResourceManager.GetString("PluginNameIsMissing")
            End Get
        End Property
        Friend ReadOnly Property PluginNameOrFileIsMissing() As String
            Get
                Return ResourceManager.GetString("PluginNameOrFileIsMissing")
            End Get
        End Property
        Friend ReadOnly Property ProblemLoadingGameFileCaption() As String
            Get
                Return ResourceManager.GetString("ProblemLoadingGameFileCaption")
            End Get
        End Property
        Friend ReadOnly Property ScriptDidNotCompile() As String
            Get
                Return ResourceManager.GetString("ScriptDidNotCompile")
            End Get
        End Property
        Friend ReadOnly Property ScriptNameWas() As String
            Get
                Return ResourceManager.GetString("ScriptNameWas")
            End Get
        End Property
        Friend ReadOnly Property ScriptThrewAnException() As String
            Get
                Return ResourceManager.GetString("ScriptThrewAnException")
            End Get
        End Property
        Friend ReadOnly Property SpecifiedObjectIsNotAPlugin() As String
            Get
                Return ResourceManager.GetString("SpecifiedObjectIsNotAPlugin")
            End Get
        End Property
        Friend ReadOnly Property TagNameIs() As String
            Get
                Return ResourceManager.GetString("TagNameIs")
            End Get
        End Property
        Friend ReadOnly Property TagNameWas() As String
            Get
                Return ResourceManager.GetString("TagNameWas")
            End Get
        End Property
        Friend ReadOnly Property TagNotFoundDescription() As String
            Get
                Return ResourceManager.GetString("TagNotFoundDescription")
            End Get
        End Property
        Friend ReadOnly Property TheExceptionWas() As String
            Get
                Return ResourceManager.GetString("TheExceptionWas")
            End Get
        End Property
        Friend ReadOnly Property TheParameterNameWas() As String
            Get
                Return ResourceManager.GetString("TheParameterNameWas")
            End Get
        End Property
        Friend ReadOnly Property ThePathCannotBeRooted() As String
            Get
                Return ResourceManager.GetString("ThePathCannotBeRooted")
            End Get
        End Property
        Friend ReadOnly Property ThePathMustBeRooted() As String
            Get
                Return ResourceManager.GetString("ThePathMustBeRooted")
            End Get
        End Property
        Friend ReadOnly Property TheTagValueWas() As String
            Get
                Return ResourceManager.GetString("TheTagValueWas")
            End Get
        End Property
        Friend ReadOnly Property UnknownLanguageDescription() As String
            Get
                Return ResourceManager.GetString("UnknownLanguageDescription")
            End Get
        End Property
        Friend ReadOnly Property Tag_Code() As String
            Get
                Return ResourceManager.GetString("Tag_Code")
            End Get
        End Property
        Friend ReadOnly Property Tag_CodeFile() As String
            Get
                Return ResourceManager.GetString("Tag_CodeFile")
            End Get
        End Property
        Friend ReadOnly Property Tag_Description() As String
            Get
                Return ResourceManager.GetString("Tag_Description")
            End Get
        End Property
        Friend ReadOnly Property Tag_GamePack() As String
            Get
                Return ResourceManager.GetString("Tag_GamePack")
            End Get
        End Property
        Friend ReadOnly Property Tag_GamePath() As String
            Get
                Return ResourceManager.GetString("Tag_GamePath")
            End Get
        End Property
        Friend ReadOnly Property Tag_Language() As String
            Get
                Return ResourceManager.GetString("Tag_Language")
            End Get
        End Property
        Friend ReadOnly Property Tag_MapPath() As String
            Get
                Return ResourceManager.GetString("Tag_MapPath")
            End Get
        End Property
        Friend ReadOnly Property Tag_MaterialPath() As String
            Get
                Return ResourceManager.GetString("Tag_MaterialPath")
            End Get
        End Property
        Friend ReadOnly Property Tag_MenuPath() As String
            Get
                Return ResourceManager.GetString("Tag_MenuPath")
            End Get
        End Property
        Friend ReadOnly Property Tag_MeshPath() As String
            Get
                Return ResourceManager.GetString("Tag_MeshPath")
            End Get
        End Property
        Friend ReadOnly Property Tag_Name() As String
            Get
                Return ResourceManager.GetString("Tag_Name")
            End Get
        End Property
        Friend ReadOnly Property Tag_Plugin() As String
            Get
                Return ResourceManager.GetString("Tag_Plugin")
            End Get
        End Property
        Friend ReadOnly Property Tag_Plugins() As String
            Get
                Return ResourceManager.GetString("Tag_Plugins")
            End Get
        End Property
        Friend ReadOnly Property Tag_Reference() As String
            Get
                Return ResourceManager.GetString("Tag_Reference")
            End Get
        End Property
        Friend ReadOnly Property Tag_ResourceFile() As String
            Get
                Return ResourceManager.GetString("Tag_ResourceFile")
            End Get
        End Property
        Friend ReadOnly Property Tag_ScreenHeight() As String
            Get
                Return ResourceManager.GetString("Tag_ScreenHeight")
            End Get
        End Property
        Friend ReadOnly Property Tag_ScreenWidth() As String
            Get
                Return ResourceManager.GetString("Tag_ScreenWidth")
            End Get
        End Property
        Friend ReadOnly Property Tag_ScriptPath() As String
            Get
                Return ResourceManager.GetString("Tag_ScriptPath")
            End Get
        End Property
        Friend ReadOnly Property Tag_StartMap() As String
            Get
                Return ResourceManager.GetString("Tag_StartMap")
            End Get
        End Property
        Friend ReadOnly Property Tag_StartupScript() As String
            Get
                Return ResourceManager.GetString("Tag_StartupScript")
            End Get
        End Property
        Friend ReadOnly Property Tag_SupportWebsite() As String
            Get
                Return ResourceManager.GetString("Tag_SupportWebsite")
            End Get
        End Property
        Friend ReadOnly Property Tag_TexturePath() As String
            Get
                Return ResourceManager.GetString("Tag_TexturePath")
            End Get
        End Property
        Friend ReadOnly Property Tag_Windowed() As String
            Get
                Return ResourceManager.GetString("Tag_Windowed")
            End Get
        End Property
        Friend ReadOnly Property Tag_ZiderGame() As String
            Get
                Return ResourceManager.GetString("Tag_ZiderGame")
            End Get
        End Property
        Friend ReadOnly Property Tag_ZiderScript() As String
            Get
                Return ResourceManager.GetString("Tag_ZiderScript")
            End Get
        End Property

    End Module

End Namespace
