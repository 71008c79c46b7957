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
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("EvleLia.Resources", GetType(Resources).Assembly)
                Return resourceMan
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
        Friend ReadOnly Property DefaultRenderFont() As String
            Get
                Return ResourceManager.GetString("DefaultRenderFont")
            End Get
        End Property
        Friend ReadOnly Property ConsoleBackgroundColor() As String
            Get
                Return ResourceManager.GetString("ConsoleBackgroundColor")
            End Get
        End Property
        Friend ReadOnly Property ConsoleBorderColor() As String
            Get
                Return ResourceManager.GetString("ConsoleBorderColor")
            End Get
        End Property
        Friend ReadOnly Property ConsoleFontColor() As String
            Get
                Return ResourceManager.GetString("ConsoleFontColor")
            End Get
        End Property

    End Module

End Namespace
