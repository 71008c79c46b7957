Imports IxdaTra

''' <summary>The game engine.</summary>
''' <remarks>And also the starting point of the game. <br/>
''' The Game Engine will automatically create and destroy needed informaiton.</remarks>
Public Class PrireVel
	Inherits [Engine]
	
	#Region " Properties / variables "
	
	''' <summary>
	''' Created at construction, so Players is never Nothing before Dispose.
	''' </summary>
	Private mobjPlayers As PlayersCollection = New PlayersCollection
	Private mobjCurrentPlayer As Player = Nothing
	''' <summary>Holds the form used for the game.</summary>
	Private mobjForm As System.Windows.Forms.Form
	''' <summary>Holds the internal <seealso cref="xGameConsole.Console">game console</seealso> that can be accessed by scripts.</summary>
	Protected Friend mobjConsole As xGameConsole.Console
	''' <summary>The command manager for the console aka the engine Console.</summary>
	Protected Friend mobjCommandManager As xGameConsole.CommandManager
	''' <summary>Holds the command extenders manager for the internal console.</summary>
	Protected Friend mobjConsoleExtentionsManager As xGameConsole.CommandExtenderManager
	''' <summary>Holds the time controller.</summary>
	Protected Friend mobjTimeController As lanlaFen.TimeController
	
	#End Region
	
	
	#Region " Dispose "
	
	''' <summary>
	''' Expects PlayTheGame to have run, since the form, console and managers are only created
	''' there; otherwise these calls hit Nothing.
	''' </summary>
	Public Overloads Overrides Sub Dispose()
		MyBase.Dispose()
		
		mobjForm.Close()
		mobjForm = Nothing
		
		mobjCurrentPlayer = Nothing
		For Each objPlayer As Player In mobjPlayers
			
		Next
		mobjPlayers.Clear()
		mobjPlayers = Nothing
		
		mobjConsole.Dispose()
		mobjConsole = Nothing
		
		' The extenders remove their commands from the command manager, so they go first.
		mobjConsoleExtentionsManager.Dispose()
		mobjConsoleExtentionsManager = Nothing
		
		mobjCommandManager.Dispose()
		mobjCommandManager = Nothing
		
		mobjTimeController = Nothing
	End Sub
	
	#End Region
	
	
	#Region " Public properties "
	
	''' <summary>Holds the internal <seealso cref="xGameConsole.Console">game console</seealso> that can be accessed by scripts.</summary>
	Public ReadOnly Property Console As xGameConsole.Console
		Get
			Return mobjConsole
		End Get
	End Property
	
	''' <summary>The command manager for the console aka the engine Console.</summary>
	Public ReadOnly Property CommandManager As xGameConsole.CommandManager
		Get
			Return mobjCommandManager
		End Get
	End Property
	
	''' <summary>Holds the command extenders manager for the internal console.</summary>
	Public ReadOnly Property ConsoleExtentionsManager As xGameConsole.CommandExtenderManager
		Get
			Return mobjConsoleExtentionsManager
		End Get
	End Property
	
	''' <summary>Holds the time controller.</summary>
	Public ReadOnly Property TimeController As lanlaFen.TimeController
		Get
			Return mobjTimeController
		End Get
	End Property
	
	Public ReadOnly Property Players As PlayersCollection
		Get
			Return mobjPlayers
		End Get
	End Property
	
	Property CurrentPlayer As Player
		Get
			Return mobjCurrentPlayer
		End Get
		Set(ByVal value As Player)
			mobjCurrentPlayer = value
		End Set
	End Property
	
	''' <summary>
	''' PlayTheGame replaces any form assigned here with a new one.
	''' </summary>
	Public Property GameForm As System.Windows.Forms.Form
		Get
			Return mobjForm
		End Get
		Set(ByVal value As System.Windows.Forms.Form)
			mobjForm = value
		End Set
	End Property
	
	#End Region
	
	Public sub PlayTheGame()
		
		'this code might be imporved, but let it be!
		
		'Make a form - the basic need for now
		mobjForm = New System.Windows.Forms.Form
		With mobjForm
			.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			.MaximizeBox = False
			.MinimizeBox = False
			.Size = new System.Drawing.Size(640, 480)
			' Grows the outer size by the border and caption so the client area, not the window,
			' is 640×480. If ClientSize came out 624×441, Size becomes 656×519.
			.Size = (.Size + (.Size - .ClientSize))
			.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
			
			.Text = My.Application.Info.Title
			
			.Show()
			.Focus()
		End With
		
		'Let's give the game time so it can run independantly
		mobjTimeController = new lanlaFen.TimeController
		
		'Create the command manager:
		mobjCommandManager = new xGameConsole.CommandManager
		
		'Create the internal game console:
		mobjConsole = new xGameConsole.Console(mobjCommandManager)
		mobjConsole.CommandManager = mobjCommandManager
		
		'create command extenders:
		mobjConsoleExtentionsManager = new xGameConsole.CommandExtenderManager(mobjCommandManager)
		
		'Create the timer so the engine has time. get it ;)
		Me.Timer = new lanlaFen.Timer
		
		'Give the engine some work to do. It expects something after all.
		AddTask(new StartUp(Me), EngineTaskPriority.MustExecute)
		
		'Create the renderer
		Dim objNewRenderer As New DXRenderer(Me)
		Me.Renderer = objNewRenderer		
		objNewRenderer.Initilize()
		
		'Startup sequence end, it's time to run
		If objNewRenderer.IsInitilized = True Then
			' Skipped when the renderer fails to initialise, and the method then returns with the
			' form still shown.
			Me.Run()
		End If
		
		'Now, this is the end...
		'	oboh (That was Rocky and Bullwinkle)
		mobjCurrentPlayer = Nothing
	End Sub
	
End Class
