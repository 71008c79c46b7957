Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Blockanoidz_DXRenderer.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property ConsoleBackgroundColor() As String
            Get
                Return ResourceManager.GetString("ConsoleBackgroundColor", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConsoleBorderColor() As String
            Get
                Return ResourceManager.GetString("ConsoleBorderColor", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConsoleFontColor() As String
            Get
                Return ResourceManager.GetString("ConsoleFontColor", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CouldNotCreateVertexBuffer() As String
            Get
                Return ResourceManager.GetString("CouldNotCreateVertexBuffer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CouldNotInitFullScreenMode() As String
            Get
                Return ResourceManager.GetString("CouldNotInitFullScreenMode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CouldNotInitWinMode() As String
            Get
                Return ResourceManager.GetString("CouldNotInitWinMode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CouldNotRetrieveMesh() As String
            Get
                Return ResourceManager.GetString("CouldNotRetrieveMesh", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property FilenameWas() As String
            Get
                Return ResourceManager.GetString("FilenameWas", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property FileNotFoundDescription() As String
            Get
                Return ResourceManager.GetString("FileNotFoundDescription", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property FX_AmbientColor() As String
            Get
                Return ResourceManager.GetString("FX_AmbientColor", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property FX_BaseTexture() As String
            Get
                Return ResourceManager.GetString("FX_BaseTexture", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property FX_DiffuseColor() As String
            Get
                Return ResourceManager.GetString("FX_DiffuseColor", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property FX_StandardTextured() As String
            Get
                Return ResourceManager.GetString("FX_StandardTextured", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property FX_WVP() As String
            Get
                Return ResourceManager.GetString("FX_WVP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MeshDidNotLoad() As String
            Get
                Return ResourceManager.GetString("MeshDidNotLoad", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property OnlySupportsBlockanoidzGamePack() As String
            Get
                Return ResourceManager.GetString("OnlySupportsBlockanoidzGamePack", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Plane1x1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Plane1x1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property RendererDescription() As String
            Get
                Return ResourceManager.GetString("RendererDescription", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RendererID() As String
            Get
                Return ResourceManager.GetString("RendererID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RendererName() As String
            Get
                Return ResourceManager.GetString("RendererName", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MaterialTexturedShaderFile() As String
            Get
                Return ResourceManager.GetString("RES_MaterialTexturedShaderFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_Plane1x1() As String
            Get
                Return ResourceManager.GetString("RES_Plane1x1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property StandardTextured() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("StandardTextured", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property StringReplacer() As String
            Get
                Return ResourceManager.GetString("StringReplacer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property TextureDidNotLoad() As String
            Get
                Return ResourceManager.GetString("TextureDidNotLoad", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
