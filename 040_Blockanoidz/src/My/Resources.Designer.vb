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
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("Blockanoidz.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property StringReplacer() As String
            Get
                Return ResourceManager.GetString("StringReplacer")
            End Get
        End Property
        Friend ReadOnly Property GameTitle() As String
            Get
                Return ResourceManager.GetString("GameTitle")
            End Get
        End Property
        Friend ReadOnly Property GameDescription() As String
            Get
                Return ResourceManager.GetString("GameDescription")
            End Get
        End Property
        Friend ReadOnly Property BlockanoidzUnuiqeID() As String
            Get
                Return ResourceManager.GetString("BlockanoidzUnuiqeID")
            End Get
        End Property
        Friend ReadOnly Property SupportWebsite() As String
            Get
                Return ResourceManager.GetString("SupportWebsite")
            End Get
        End Property
        Friend ReadOnly Property Setting_MainMenuFile() As String
            Get
                Return ResourceManager.GetString("Setting_MainMenuFile")
            End Get
        End Property
        Friend ReadOnly Property Setting_OptionsMenuFile() As String
            Get
                Return ResourceManager.GetString("Setting_OptionsMenuFile")
            End Get
        End Property
        Friend ReadOnly Property Setting_QuitMenuFile() As String
            Get
                Return ResourceManager.GetString("Setting_QuitMenuFile")
            End Get
        End Property
        Friend ReadOnly Property Tag_Renderer() As String
            Get
                Return ResourceManager.GetString("Tag_Renderer")
            End Get
        End Property
        Friend ReadOnly Property FilenameWas() As String
            Get
                Return ResourceManager.GetString("FilenameWas")
            End Get
        End Property
        Friend ReadOnly Property TagNameWas() As String
            Get
                Return ResourceManager.GetString("TagNameWas")
            End Get
        End Property
        Friend ReadOnly Property FileNotFoundDescription() As String
            Get
                Return ResourceManager.GetString("FileNotFoundDescription")
            End Get
        End Property
        Friend ReadOnly Property DoYouWantToQuit() As String
            Get
                Return ResourceManager.GetString("DoYouWantToQuit")
            End Get
        End Property
        Friend ReadOnly Property MenuWasNotLoaded() As String
            Get
                Return ResourceManager.GetString("MenuWasNotLoaded")
            End Get
        End Property
        Friend ReadOnly Property CouldNotLoadRendererAssembly() As String
            Get
                Return ResourceManager.GetString("CouldNotLoadRendererAssembly")
            End Get
        End Property
        Friend ReadOnly Property CouldNotFindSpecifiedRenderer() As String
            Get
                Return ResourceManager.GetString("CouldNotFindSpecifiedRenderer")
            End Get
        End Property
        Friend ReadOnly Property RendererNotSpecifiedInGameFile() As String
            Get
                Return ResourceManager.GetString("RendererNotSpecifiedInGameFile")
            End Get
        End Property
        Friend ReadOnly Property RendererNotSupported() As String
            Get
                Return ResourceManager.GetString("RendererNotSupported")
            End Get
        End Property
        Friend ReadOnly Property FoundDuplicateTags() As String
            Get
                Return ResourceManager.GetString("FoundDuplicateTags")
            End Get
        End Property

    End Module

End Namespace
