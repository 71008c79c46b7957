''' <summary>
''' Base engine
''' </summary>
''' <remarks></remarks>
<CLSCompliant(True)> Public Class ZiderGameEngine
    Inherits xCoreEngine.xCoreEngine

    ''' <summary>
    ''' Each Before* event passes Cancel ByRef, so a handler that sets it to True stops the change;
    ''' the matching *Changed event is raised only after the field holds the new value and reports
    ''' the old and new values.
    ''' </summary>
    Public Event BeforeCurrentCameraChange(ByRef Cancel As Boolean, ByVal OldValue As Camera, ByVal NewValue As Camera)
    Public Event CurrentCameraChanged(ByVal OldValue As Camera, ByVal NewValue As Camera)

    Public Event BeforeControlChange(ByRef Cancel As Boolean, ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control)
    Public Event ControlChanged(ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control)

    Public Event BeforeRendererChange(ByRef Cancel As Boolean, ByVal OldValue As IRender, ByVal NewValue As IRender)
    Public Event RendererChanged(ByVal OldValue As IRender, ByVal NewValue As IRender)

    Public Event BeforeCallDisposeOnRendererChange(ByRef Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
    Public Event CallDisposeOnRendererChanged(ByVal OldValue As Boolean, ByVal NewValue As Boolean)

    Public Event BeforeGameChange(ByRef Cancel As Boolean, ByVal OldValue As IGame, ByVal NewValue As IGame)
    Public Event GameChanged(ByVal OldValue As IGame, ByVal NewValue As IGame)

    Public Event BeforeCallDisposeOnGamePackChange(ByRef Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
    Public Event CallDisposeOnGamePackChanged(ByVal OldValue As Boolean, ByVal NewValue As Boolean)

    Public Event BeforeTerminatePreviousRendererChange(ByRef Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
    Public Event TerminatePreviousRendererChanged(ByVal OldValue As Boolean, ByVal NewValue As Boolean)

    ''' <summary>
    ''' Raised only through the Overridable RaiseUserAction* wrappers below, which pass Action and
    ''' Value through unchanged.
    ''' </summary>
    Public Event UserActionStart(ByVal Action As String, ByVal Value As Int32)
    Public Event UserActionChanged(ByVal Action As String, ByVal Value As Int32)
    Public Event UserActionStop(ByVal Action As String)

#Region "Members"
    Protected Friend mobjTimeController As lanlaFen.TimeController

    Protected Friend WithEvents mobjCameras As CommonBaseTypes.GenericCollection(Of Camera)
    ''' <summary>
    ''' Holds all the plugins, their names and their Priority
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend WithEvents mobjPlugins As PluginCollection
    ''' <summary>
    ''' Assigned only through CurrentCamera, whose setter raises its events even when the same
    ''' camera is assigned again.
    ''' </summary>
    Protected Friend mobjCurrentCamera As Camera
    ''' <summary>
    ''' Playing only while Run is inside MyBase.Run; Unknown from construction and after Run
    ''' returns.
    ''' </summary>
    Protected Friend mintGameState As GameState
    Protected Friend WithEvents mobjMenuStack As MenuStack

    Private WithEvents mobjControl As System.Windows.Forms.Control

    Protected Friend mobjRenderer As IRender
    ''' <summary>
    ''' A Collection with other information relvant to any componnet or plugin
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend WithEvents mobjGameSettings As GameSettings

    ''' <summary>
    ''' The three flags are True after construction. The two dispose flags are read only by Dispose.
    ''' mblnTerminatePrevRenderer is read only by the Renderer setter.
    ''' </summary>
    Protected Friend mblnCallDisposeOnRenderer As Boolean
    Protected Friend mblnCallDisposeOnGame As Boolean
    Protected Friend mobjControllerManager As ControllerManager
    Protected Friend mobjUserActions As UserActionCollection
    Protected Friend mobjGame As IGame
    Protected Friend mblnTerminatePrevRenderer As Boolean
#End Region
#Region "Properties"
    ''' <summary>
    ''' No same-value check here, so assigning the current value still raises both events. The value
    ''' takes effect on the next renderer swap and has no effect on the current renderer.
    ''' </summary>
    Public Property TerminatePreviousRenderer() As Boolean
        Get
            Return Me.mblnTerminatePrevRenderer
        End Get
        Set(ByVal value As Boolean)
            Dim blnCancel As Boolean = False
            Try
                ' An exception from a handler is discarded, and any handlers after it are skipped.
                ' The decision then rests only on what blnCancel holds at that point.
                RaiseEvent BeforeTerminatePreviousRendererChange(blnCancel, Me.mblnTerminatePrevRenderer, value)
            Catch
            End Try
            ' When the change is cancelled, the field and the Changed event are left untouched.
            If blnCancel Then
            Else
                Dim oldValue As Boolean = Me.mblnTerminatePrevRenderer
                Me.mblnTerminatePrevRenderer = value
                Try
                    RaiseEvent TerminatePreviousRendererChanged(oldValue, Me.mblnTerminatePrevRenderer)
                Catch
                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets the absolute file path of a given file based on the file path set in the config
    ''' </summary>
    ''' <param name="Store">The directory i.e. map for map files, mesh for mesh files ect...</param>
    ''' <param name="Filename">The file you wantto get the path of</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFilePath(ByVal Store As DataPaths, ByVal Filename As String) As String
        ' Comparing with = treats Nothing as an empty string, so both Nothing and "" return
        ' String.Empty.
        If Filename = String.Empty Then
            Return String.Empty
        End If
        'Filename is absolut, so we don't need to do anything
        If System.IO.Path.IsPathRooted(Filename) Then
            ' A rooted name is returned as given, whatever Store is.
            Return Filename
        Else
            ' Example: with GamePath "C:\Game", MapPath "maps", Store Maps and Filename "a.map",
            ' the result is "C:\Game\maps\a.map". If a sub-path setting is itself rooted,
            ' Path.Combine drops GamePath. A Store value not listed in the cases combines Filename
            ' directly with GamePath.
            Dim strReturn As String = My.Settings.GamePath

            Select Case Store
                Case DataPaths.Maps
                    strReturn = System.IO.Path.Combine(strReturn, My.Settings.MapPath)
                Case DataPaths.Materials
                    strReturn = System.IO.Path.Combine(strReturn, My.Settings.MaterialPath)
                Case DataPaths.Meshes
                    strReturn = System.IO.Path.Combine(strReturn, My.Settings.MeshPath)
                Case DataPaths.Menus
                    strReturn = System.IO.Path.Combine(strReturn, My.Settings.MenuPath)
                Case DataPaths.Scripts
                    strReturn = System.IO.Path.Combine(strReturn, My.Settings.ScriptPath)
                Case DataPaths.Textures
                    strReturn = System.IO.Path.Combine(strReturn, My.Settings.TexturePath)
            End Select

            ' Path.Combine joins the parts without normalizing them, so segments such as ".." stay
            ' in the returned string.
            strReturn = System.IO.Path.Combine(strReturn, Filename)
            Return strReturn
        End If
    End Function

    ''' <summary>
    ''' Gets the active game, from which method controls can be gathered
    ''' </summary>
    Public ReadOnly Property Game() As IGame
        Get
            Return Me.mobjGame
        End Get
    End Property

    ''' <summary>
    ''' Assigning the same instance returns before any event fires. Order: BeforeGameChange (may
    ''' cancel), swap, GameChanged, and only then Terminate the old game and Initilize the new one.
    ''' GameChanged handlers may therefore see a new game that is not yet initialized. This method
    ''' never disposes a game; disposal happens in Dispose.
    ''' </summary>
    Protected Friend Sub DoChangeGamePack(ByVal Value As IGame, ByVal CallInit As Boolean)
        If mobjGame Is Value Then Exit Sub
        Dim blnCancel As Boolean = False
        Try
            RaiseEvent BeforeGameChange(blnCancel, Me.mobjGame, Value)
        Catch
        End Try
        If blnCancel Then Exit Sub
        Dim objOld As IGame = mobjGame
        Me.mobjGame = Value
        Try
            RaiseEvent GameChanged(objOld, Me.mobjGame)
        Catch
        End Try
        If CallInit Then
            If objOld IsNot Nothing AndAlso objOld.IsInitilized Then
                objOld.Terminate()
            End If
            If mobjGame IsNot Nothing AndAlso Not mobjGame.IsInitilized Then
                mobjGame.Initilize(Me)
            End If
        End If

        objOld = Nothing
    End Sub

    ''' <summary>
    ''' Throws FileNotFoundException only for a missing file. If LoadFile fails, the failure is
    ''' discarded and the current game is kept. No exception is raised when no type matches either.
    ''' </summary>
    Private Sub DoLoadGamePack(ByVal File As String, ByVal UniqueID As String, ByVal ignoreCase As Boolean)
        If Not IO.File.Exists(File) Then
            Throw New System.IO.FileNotFoundException(My.Resources.FileNotFoundDescription, File)
        End If


        'Load the assembly
        Dim oAssembly As System.Reflection.Assembly = Nothing
        Try
            oAssembly = System.Reflection.Assembly.LoadFile(File)
        Catch
        End Try
        If Not oAssembly Is Nothing Then
            'normal assembly

            'Get a list of all the non abstract, clases that implement the IGame Interface
            Dim lst As ObjectModel.ReadOnlyCollection(Of Type) = Nothing
            ' Every type returned for IGame is instantiated in turn until one matches. Instances
            ' that do not match are dropped without being initialized or terminated.
            lst = General.FilterTypes(oAssembly.GetExportedTypes(), GetType(IGame))
            For Each classObject As Type In lst
                Dim newGame As Object = Nothing
                Try
                    ' CreateInstance uses the type's public parameterless constructor. A type
                    ' without one, or whose constructor throws, leaves newGame as Nothing and is
                    ' skipped.
                    newGame = oAssembly.CreateInstance(classObject.FullName)
                Catch
                End Try
                If Not newGame Is Nothing Then

                    Dim game As IGame = Nothing
                    game = CType(newGame, IGame)
                    ' String.Compare returns 0 on a match. For example, "Pack1" against "pack1"
                    ' matches only when ignoreCase is True. The first match wins, and the loop
                    ' stops.
                    If String.Compare(game.UniqueID, UniqueID, ignoreCase) = 0 Then
                        ' CallInit True means the previous game is terminated and the matched game
                        ' is initialized with this engine.
                        Me.DoChangeGamePack(game, True)
                        Exit For
                    End If
                End If
            Next
        Else
        End If
    End Sub

    Public Sub LoadGamePack(ByVal File As String, ByVal UniqueID As String, ByVal ignoreCase As Boolean)
        DoLoadGamePack(File, UniqueID, ignoreCase)
    End Sub
    ''' <summary>
    ''' Matches UniqueID case-sensitively. A GI of Nothing throws NullReferenceException when
    ''' Filename is read.
    ''' </summary>
    Public Sub LoadGamePack(ByVal GI As GamePackInfo)
        DoLoadGamePack(GI.Filename, GI.UniqueID, False)
    End Sub

    ''' <summary>
    ''' Lists the packs without activating any of them. Each matching file in the folder is loaded,
    ''' and each IGame type in it is instantiated just to read Name, Description and UniqueID. Those
    ''' instances are then dropped. LoadGamePack(GamePackInfo) later loads the file again and
    ''' creates a fresh instance.
    ''' </summary>
    Public Function GetAvailibleGamePacks() As GamePackInfoCollection
        ' DirectoryName of the GameFile setting is the folder that is scanned. A relative setting
        ' is resolved against the current directory by FileInfo.
        Dim strPath As String = My.Computer.FileSystem.GetFileInfo(My.Settings.GameFile).DirectoryName
        ' Only the top level of that folder is searched, with the ZiderGameFileSearchString
        ' setting as the file pattern.
        Dim lst As ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(strPath, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, My.Settings.ZiderGameFileSearchString)
        Dim col As New List(Of GamePackInfo)
        For Each strFile As String In lst
            'Load the assembly
            Dim oAssembly As System.Reflection.Assembly = Nothing
            Try
                ' Files that fail to load are skipped silently, so the result lists only the packs
                ' that could be loaded.
                oAssembly = System.Reflection.Assembly.LoadFile(strFile)
            Catch
            End Try
            If Not oAssembly Is Nothing Then
                'normal assembly

                'Get a list of all the non abstract, clases that implement the IGame Interface
                Dim types As ObjectModel.ReadOnlyCollection(Of Type) = Nothing
                types = General.FilterTypes(oAssembly.GetExportedTypes(), GetType(IGame))
                For Each classObject As Type In types
                    Dim newGame As Object = Nothing
                    Try
                        newGame = oAssembly.CreateInstance(classObject.FullName)
                    Catch
                    End Try
                    If Not newGame Is Nothing Then

                        Dim objGame As IGame = Nothing
                        objGame = CType(newGame, IGame)
                        ' A file holding several IGame types gives one entry per type, all with
                        ' the same Filename.
                        col.Add(New GamePackInfo(objGame.Name, objGame.Description, objGame.UniqueID, strFile))
                    End If
                Next
            Else
            End If
        Next
        Return New GamePackInfoCollection(col)
    End Function

    ''' <summary>
    ''' Handler exceptions are discarded here and in the two wrappers below, so a failing subscriber
    ''' does not reach the caller.
    ''' </summary>
    Protected Friend Overridable Sub RaiseUserActionStart(ByVal Action As String, ByVal Value As Int32)
        Try
            RaiseEvent UserActionStart(Action, Value)
        Catch
        End Try
    End Sub
    Protected Friend Overridable Sub RaiseUserActionChanged(ByVal Action As String, ByVal Value As Int32)
        Try
            RaiseEvent UserActionChanged(Action, Value)
        Catch
        End Try
    End Sub
    Protected Friend Overridable Sub RaiseUserActionStop(ByVal Action As String)
        Try
            RaiseEvent UserActionStop(Action)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' A collection of ll available or registered user actions
    ''' </summary>
    Public ReadOnly Property UserActions() As UserActionCollection
        Get
            Return Me.mobjUserActions
        End Get
    End Property
    ''' <summary>
    ''' Contains all the controller manager names and their priority
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ControllerManager() As ControllerManager
        Get
            Return mobjControllerManager
        End Get
    End Property


    ''' <summary>
    ''' The flag is consulted only in Dispose. A renderer replaced through the Renderer setter is
    ''' never disposed by the engine, whatever this holds. No same-value check, so both events fire
    ''' even when nothing changes.
    ''' </summary>
    Public Property CallDisposeOnRenderer() As Boolean
        Get
            Return Me.mblnCallDisposeOnRenderer
        End Get
        Set(ByVal Value As Boolean)
            Dim blnCancel As Boolean = False
            Try
                RaiseEvent BeforeCallDisposeOnRendererChange(blnCancel, Me.mblnCallDisposeOnRenderer, Value)
            Catch
            End Try
            If blnCancel Then Exit Property
            Dim oldValue As Boolean = Me.mblnCallDisposeOnRenderer
            Me.mblnCallDisposeOnRenderer = Value
            Try
                RaiseEvent CallDisposeOnRendererChanged(oldValue, Me.mblnCallDisposeOnRenderer)
            Catch
            End Try
        End Set
    End Property
    Public ReadOnly Property GameSettings() As GameSettings
        Get
            Return Me.mobjGameSettings
        End Get
    End Property
    ''' <summary>
    ''' Read only by Dispose, where an IDisposable game is disposed after being terminated. Swapping
    ''' games through DoChangeGamePack never disposes them.
    ''' </summary>
    Public Property CallDisposeOnGamePack() As Boolean
        Get
            Return Me.mblnCallDisposeOnGame
        End Get
        Set(ByVal Value As Boolean)
            Dim blnCancel As Boolean = False
            Try
                RaiseEvent BeforeCallDisposeOnGamePackChange(blnCancel, Me.mblnCallDisposeOnGame, Value)
            Catch
            End Try
            If blnCancel Then Exit Property
            Dim objOld As Boolean = Me.mblnCallDisposeOnGame
            Me.mblnCallDisposeOnGame = Value
            Try
                RaiseEvent CallDisposeOnGamePackChanged(objOld, Me.mblnCallDisposeOnGame)
            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' The overloads without Title use the AnErrorOccoured resource as caption. The overloads
    ''' without Buttons show only OK, and the last overload shows no icon. The box is modal, and the
    ''' button the user pressed is returned.
    ''' </summary>
    Public Function ShowError(ByVal Text As String) As System.Windows.Forms.DialogResult
        Return MessageBox.Show(Text, My.Resources.AnErrorOccoured, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Function
    Public Function ShowError(ByVal Text As String, ByVal Icon As System.Windows.Forms.MessageBoxIcon) As System.Windows.Forms.DialogResult
        Return MessageBox.Show(Text, My.Resources.AnErrorOccoured, MessageBoxButtons.OK, Icon)
    End Function
    Public Function ShowError(ByVal Text As String, ByVal Buttons As System.Windows.Forms.MessageBoxButtons, ByVal Icon As System.Windows.Forms.MessageBoxIcon) As System.Windows.Forms.DialogResult
        Return MessageBox.Show(Text, My.Resources.AnErrorOccoured, Buttons, Icon)
    End Function
    Public Function ShowError(ByVal Text As String, ByVal Title As String, ByVal Buttons As System.Windows.Forms.MessageBoxButtons, ByVal Icon As System.Windows.Forms.MessageBoxIcon) As System.Windows.Forms.DialogResult
        Return MessageBox.Show(Text, Title, Buttons, Icon)
    End Function
    Public Function ShowError(ByVal Text As String, ByVal Title As String, ByVal Buttons As System.Windows.Forms.MessageBoxButtons) As System.Windows.Forms.DialogResult
        Return MessageBox.Show(Text, Title, Buttons, MessageBoxIcon.None)
    End Function
    ''' <summary>
    ''' Sets/Gets the current rendering engine
    ''' </summary>
    Public Property Renderer() As IRender
        Get
            Return Me.mobjRenderer
        End Get
        Set(ByVal Value As IRender)
            ' Assigning the same instance does nothing and raises no event.
            If Me.mobjRenderer Is Value Then Exit Property
            Dim blnCancel As Boolean = False
            Try
                RaiseEvent BeforeRendererChange(blnCancel, Me.mobjRenderer, Value)
            Catch
            End Try
            If blnCancel Then Exit Property
            Dim oldValue As IRender = Me.mobjRenderer
            ' When TerminatePreviousRenderer is True, the old renderer is terminated before the
            ' swap and before RendererChanged. It is never disposed here.
            If mblnTerminatePrevRenderer AndAlso oldValue IsNot Nothing AndAlso oldValue.IsInitilized Then oldValue.Terminate()
            Me.mobjRenderer = Value
            Try
                RaiseEvent RendererChanged(oldValue, Me.mobjRenderer)
            Catch
            End Try
            ' Initialization runs after RendererChanged, so handlers may see an uninitialized
            ' renderer. If Initilize throws, the new renderer is already stored.
            If Me.mobjRenderer IsNot Nothing AndAlso Not Me.mobjRenderer.IsInitilized Then Me.mobjRenderer.Initilize(Me)
        End Set
    End Property
    ''' <summary>
    ''' Sets/Gets the current Control
    ''' </summary>
    Public Property Control() As System.Windows.Forms.Control
        Get
            Return Me.mobjControl
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            ' Like Renderer, assigning the same control raises no events.
            If Me.mobjControl Is Value Then Exit Property

            Dim blnCancel As Boolean = False
            Try
                RaiseEvent BeforeControlChange(blnCancel, Me.mobjControl, Value)
            Catch
            End Try
            If blnCancel Then Exit Property

            Dim oldValue As System.Windows.Forms.Control = Me.mobjControl
            Me.mobjControl = Value
            Try
                RaiseEvent ControlChanged(oldValue, Me.mobjControl)
            Catch
            End Try
        End Set
    End Property
    Public ReadOnly Property MenuStack() As MenuStack
        Get
            Return Me.mobjMenuStack
        End Get
    End Property
    Public Overrides Sub Run()
        Me.mintGameState = GameState.Playing
        ' GameState reads Playing for as long as MyBase.Run runs, and Unknown once it has
        ' returned.
        MyBase.Run()
        Me.mintGameState = GameState.Unknown
    End Sub

    Public ReadOnly Property Cameras() As CommonBaseTypes.GenericCollection(Of Camera)
        Get
            Return Me.mobjCameras
        End Get
    End Property

    Public ReadOnly Property Plugins() As PluginCollection
        Get
            Return Me.mobjPlugins
        End Get
    End Property
    ''' <summary>
    ''' If a camera is set, it will be renderen too
    ''' </summary>
    Public Property CurrentCamera() As Camera
        Get
            Return Me.mobjCurrentCamera
        End Get
        Set(ByVal Value As Camera)
            ' There is no same-reference check, and the camera is not required to be in Cameras.
            Dim blnCancel As Boolean = False
            Try
                RaiseEvent BeforeCurrentCameraChange(blnCancel, Me.mobjCurrentCamera, Value)
            Catch
            End Try
            If blnCancel Then Exit Property

            Dim oldValue As Camera = Me.mobjCurrentCamera
            Me.mobjCurrentCamera = Value
            Try
                RaiseEvent CurrentCameraChanged(oldValue, Me.mobjCurrentCamera)
            Catch
            End Try
        End Set
    End Property


#End Region

    Public Overrides Sub Dispose()
        ' A second call returns at once, relying on the Disposed flag of the base class.
        If Disposed Then Exit Sub
        ' Plugins are disconnected first, while the game and renderer are still initialized.
        ' OnDisconnect is called only for connected plugins.
        For Each objPlugIn As IPlugin In Me.mobjPlugins
            If objPlugIn.IsConnected Then
                objPlugIn.OnDisconnect()
            End If
        Next
        Me.mobjPlugins.Dispose()
        Me.mobjPlugins = Nothing

        ' A game is always terminated before it is disposed. It is disposed only when
        ' CallDisposeOnGamePack is True and it implements IDisposable.
        If mobjGame IsNot Nothing AndAlso mobjGame.IsInitilized Then
            mobjGame.Terminate()
        End If
        If Me.mblnCallDisposeOnGame AndAlso TypeOf mobjGame Is IDisposable Then
            CType(mobjGame, IDisposable).Dispose()
        End If
        Me.mobjGame = Nothing

        ' Same order for the renderer: Terminate if initialized, then Dispose only when
        ' CallDisposeOnRenderer is True.
        If mobjRenderer IsNot Nothing Then
            If Me.mobjRenderer.IsInitilized Then Me.mobjRenderer.Terminate()
            If Me.mblnCallDisposeOnRenderer AndAlso TypeOf Me.mobjRenderer Is IDisposable Then
                CType(Me.mobjRenderer, IDisposable).Dispose()
            End If
        End If

        ' The remaining collections are disposed and released after the game and renderer, and the
        ' base engine is disposed last.
        mobjControllerManager.Dispose()
        mobjControllerManager = Nothing
        mobjTimeController = Nothing
        mobjMenuStack.Dispose()
        mobjMenuStack = Nothing
        mobjCameras.Dispose()
        mobjCameras = Nothing
        mobjGameSettings.Dispose()
        mobjGameSettings = Nothing
        mobjUserActions.Dispose()
        mobjUserActions = Nothing
        mobjRenderer = Nothing
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Renderer, game, control and current camera start as Nothing. MenuStack and PluginCollection
    ''' receive this engine, and the three behaviour flags default to True.
    ''' </summary>
    Public Sub New()
        Me.mintGameState = GameState.Unknown
        Me.mblnCallDisposeOnRenderer = True
        Me.mblnCallDisposeOnGame = True
        Me.mblnTerminatePrevRenderer = True
        mobjGameSettings = New GameSettings
        mobjCameras = New CommonBaseTypes.GenericCollection(Of Camera)
        mobjMenuStack = New MenuStack(Me)
        mobjPlugins = New PluginCollection(Me)
        mobjControllerManager = New ControllerManager
        mobjUserActions = New UserActionCollection
    End Sub
    ''' <summary>
    ''' Draws one frame each time the last component in mobjComponents finishes executing, and only
    ''' while the engine is running. With 3 components, the frame is drawn when the component at
    ''' index 2 finishes.
    ''' </summary>
    Private Sub ZiderGameEngine_ComponentFinishedExecuting(ByVal GameComponent As xCoreEngine.IGameComponent) Handles MyBase.ComponentFinishedExecuting
        If Not Me.mblnRunning Then Exit Sub
        If Me.mobjComponents.Count - 1 = Me.mobjComponents.IndexOf(GameComponent) Then
            ' An unset or uninitialized renderer skips the frame entirely.
            If Me.mobjRenderer IsNot Nothing AndAlso Me.mobjRenderer.IsInitilized Then
                ' The order is scene, then menus, then console, so each later pass is drawn after
                ' the earlier ones. EndRender closes the frame in every case.
                Me.mobjRenderer.BeginRender()
                Me.mobjRenderer.RenderScene()
                Me.mobjRenderer.BeginRenderingMenu()
                ' Menus are drawn from index 0 upward, so later entries in the stack are drawn
                ' after earlier ones.
                For i As Int32 = 0 To Me.mobjMenuStack.Count - 1
                    Me.mobjRenderer.RenderMenu(Me.mobjMenuStack(i))
                Next
                Me.mobjRenderer.EndRenderingMenu()
                ' The console pass runs only while the console is visible.
                If Me.mobjConsole.IsVisible Then
                    Me.mobjRenderer.BeginRenderingConsole()
                    Me.mobjRenderer.RenderConsole()
                    Me.mobjRenderer.EndRenderingConsole()
                End If
                Me.mobjRenderer.EndRender()
            End If
        End If
    End Sub
End Class
