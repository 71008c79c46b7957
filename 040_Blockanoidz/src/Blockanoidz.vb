' Plugs the game into the engine, building its state in a fixed order and tearing it down again.
' Initilize takes the engine's settings and menu stack, then creates the material, mesh and menu
' dictionaries. After that it sets up the renderer, loads the main and quit menus, and gathers
' their materials. Last, it shows the main menu and registers console commands and an idle task.
' Terminate releases these and clears the engine's renderer, and any failure during setup calls
' Terminate. Menu clicks are routed by the menu's source filename and the clicked control's name.
' Renderers are found by scanning plugin assemblies for IRenderer types and matching their
' UniqueID. The chosen renderer is installed through DoChangeRenderer, which raises cancellable
' before/after events.
Partial Public Class Blockanoidz
    Inherits MelleNor.BaseGame

#Region "Game Data"
#Region "Map"
    Protected Friend WithEvents mobjMap As Map
#End Region 'Map
#Region "GameSettings"
    Protected Friend WithEvents mobjGameSettings As MelleNor.GameSettings
#End Region 'GameSettings
#Region "Meshes"
    Private mobjMeshes As MeshDictionary
    Public ReadOnly Property Meshes As MeshDictionary
        Get
            Return mobjMeshes
        End Get
    End Property
#End Region 'Meshes
#Region "Menus"
    Public Enum GameMenu As Integer
        MainMenu = 0
        OptionsMenu = 1
        QuitMenu = 2
    End Enum

    ''' <summary>
    ''' Keyed by GameMenu and filled by DoLoadMenu. Initilize adds only the MainMenu and QuitMenu
    ''' entries.
    ''' </summary>
    Private mobjMenus As CommonBaseTypes.GenericDictionary(Of GameMenu, MelleNor.Menu)
    Public Function GetMenu(ByVal Menu As GameMenu) As MelleNor.Menu
        Return mobjMenus(Menu)
    End Function
#End Region 'Menus
#End Region 'Game Data

#Region "Public Functions"
    Public Overrides ReadOnly Property Description As String
        Get
            Return My.Resources.GameDescription
            'Donnt overwrite this property
        End Get
    End Property
    Public Overrides ReadOnly Property UniqueID As String
        Get
            Return My.Resources.BlockanoidzUnuiqeID
            'Donnt overwrite this property
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return My.Resources.GameTitle
        End Get
    End Property

    ''' <summary>
    ''' Calling this again after a successful run does nothing, because mblnIsInitilized is set only
    ''' at the very end. A failed run therefore leaves the flag False. The dictionaries are created
    ''' before SetupRenderer because Terminate disposes them on any failure path.
    ''' </summary>
    Public Overrides Sub Initilize(ByVal Engine As MelleNor.ZiderGameEngine)
        If mblnIsInitilized = True Then Exit Sub
        If Engine Is Nothing Then Dim e As New ArgumentNullException("Engine") : My.Application.Log.WriteException(e) : Throw e
        mobjEngine = Engine
        My.Settings.Reload()
        mobjGameSettings = mobjEngine.GameSettings
        '-------------------------------------
        mblnSettingSupportWebsite = True
        mobjGameSettings.SupportWebsite = My.Resources.SupportWebsite
        mblnSettingSupportWebsite = False
        ' These keys are removed again in Terminate.
        mobjGameSettings.AdditionalSettings.Add(My.Resources.Setting_MainMenuFile, My.Settings.MainMenuFile)
        mobjGameSettings.AdditionalSettings.Add(My.Resources.Setting_OptionsMenuFile, My.Settings.OptionsMenuFile)
        mobjGameSettings.AdditionalSettings.Add(My.Resources.Setting_QuitMenuFile, My.Settings.QuitMenuFile)
        ' Assigning the WithEvents field hooks MenuEvents_Click to the engine's menu stack.
        MenuEvents = mobjEngine.MenuStack
        '-------------------------------------
        mobjMaterials = New MaterialParametersDictionary
        mobjMeshes = New MeshDictionary
        '-------------------------------------
        mobjMenus = New CommonBaseTypes.GenericDictionary(Of GameMenu, MelleNor.Menu)
        '-------------------------------------
        If SetupRenderer() = False Then
            Terminate()
            Exit Sub
        End If
        'Load Menus
        'Main Menu
        Dim mainmenuPath As String = mobjEngine.GetFilePath(MelleNor.DataPaths.Menus, My.Settings.MainMenuFile)
        ' DoLoadMenu has already stopped the engine and called Terminate on failure, so this only
        ' leaves.
        If DoLoadMenu(GameMenu.MainMenu, mainmenuPath) = False Then Exit Sub 'there was a problem

        Dim quitmenuPath As String = mobjEngine.GetFilePath(MelleNor.DataPaths.Menus, My.Settings.QuitMenuFile)
        If DoLoadMenu(GameMenu.QuitMenu, quitmenuPath) = False Then Exit Sub 'there was a problem
        '------------------------------------- 
        Dim blnShouldReturn As Boolean = False
        ' True here means the user chose to quit after a material error; StopRunning has already
        ' been called.
        ReloadMaterials(blnShouldReturn)
        If blnShouldReturn = True Then
            Terminate()
            Exit Sub
        End If
        '------------------------------------- 
        mobjEngine.MenuStack.Push(mobjMenus(GameMenu.MainMenu))
        '-------------------------------------
        mobjEngine.ConsoleExtentionsManager.Add(New StandardConsoleCommands(Me), True)
        '-------------------------------------
        mobjEngine.Components.Add(New MelleNor.IdleTask(mobjEngine, MelleNor.IdleTask.IdleFunction.LetSystemSleep), True)
        '------------------------------------- 
        mblnIsInitilized = True
    End Sub

    ''' <summary>
    ''' Records the menu under GM and returns True when the stack loads it. A Nothing result is
    ''' logged and shown, the engine is stopped, the game is terminated, and False is returned.
    ''' </summary>
    Private Function DoLoadMenu(ByVal GM As GameMenu, ByVal File As String) As Boolean
        Dim m As MelleNor.Menu = mobjEngine.MenuStack.LoadMenu(File)

        If m Is Nothing Then
            Dim msg As String = My.Resources.MenuWasNotLoaded & Space(1)
            msg &= My.Resources.FilenameWas.Replace(My.Resources.StringReplacer, File)
            My.Application.Log.WriteEntry(msg, TraceEventType.Error)
            mobjEngine.ShowError(msg, MessageBoxIcon.Error)
            mobjEngine.StopRunning()
            Terminate()
        Else
            mobjMenus.Add(GM, m)
        End If

        Return Not m Is Nothing
    End Function

    ''' <summary>
    ''' The renderer's own Terminate runs before the engine's reference to it is cleared.
    ''' </summary>
    Public Overrides Sub Terminate()
        '-------------------------------------
        mobjMeshes.Dispose()
        mobjMeshes = Nothing
        '-------------------------------------
        mobjMenus.Dispose()
        mobjMenus = Nothing
        '-------------------------------------
        mobjMaterials.Dispose()
        mobjMaterials = Nothing
        '-------------------------------------
        MenuEvents = Nothing
        mobjGameSettings.AdditionalSettings.Remove(My.Resources.Setting_MainMenuFile)
        mobjGameSettings.AdditionalSettings.Remove(My.Resources.Setting_OptionsMenuFile)
        mobjGameSettings.AdditionalSettings.Remove(My.Resources.Setting_QuitMenuFile)
        mobjGameSettings = Nothing
        '-------------------------------------
        If mobjRenderer IsNot Nothing Then mobjRenderer.Terminate()
        mobjEngine.Renderer = Nothing
        mobjRenderer = Nothing
        '-------------------------------------
        mobjMap.Dispose()
        mobjMap = Nothing
        '-------------------------------------
        MyBase.Terminate()
    End Sub
#End Region 'Public Functions

    Public ReadOnly Property Map() As Map
        Get
            Return mobjMap
        End Get
    End Property

    ''' <summary>
    ''' The map is created in the constructor, so it is disposed here too. The Nothing check covers
    ''' the case where Terminate has already disposed and cleared it.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        If Not mobjMap Is Nothing Then mobjMap.Dispose()
        mobjMap = Nothing
    End Sub

#Region "Constructor"
    Public Sub New()
        mblnSettingSupportWebsite = False
        ' Creating the map at construction means the Map property is non-null before Initilize
        ' runs.
        mobjMap = New Map()
    End Sub

#End Region 'Constructor

#Region "Settings"
    Private mblnSettingSupportWebsite As Boolean
    Private Sub mobjGameSettings_BeforeSupportWebsiteChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String) Handles mobjGameSettings.BeforeSupportWebsiteChange
        ' Every change is cancelled except while mblnSettingSupportWebsite is True.
        Cancel = Not mblnSettingSupportWebsite
    End Sub
#End Region

#Region "MenuEvents"
    Private WithEvents MenuEvents As MelleNor.MenuStack
    Private Sub MenuEvents_Click(ByVal Menu As MelleNor.Menu, ByVal Control As xFrippery.Control) Handles MenuEvents.Click
        ' Only the trimmed, lowercased file name is compared, without its directory, so menus are
        ' told apart by file name alone. Control names are matched case-insensitively as well.
        Dim f As String = IO.Path.GetFileName(Menu.SourceFile).Trim().ToLower()
        Select Case f
            Case IO.Path.GetFileName(My.Settings.MainMenuFile).Trim().ToLower()
                Select Case Control.Name.Trim().ToLower()
                    Case "btnplay"
                        Throw New NotImplementedException("need to add code to handle play button")
                    Case "btnoptions"
                        Throw New NotImplementedException("need to add code to handle options button")
                    Case "btncredits"
                        Throw New NotImplementedException("need to add code to handle credits button")
                    Case "btnquit"
                        Dim quitPath As String = mobjEngine.GetFilePath(MelleNor.DataPaths.Menus, My.Settings.QuitMenuFile)
                        Dim ScreenSize As SizeF = mobjGameSettings.ScreenSize
                        ' The quit menu takes half the screen and is centred. For 800x600, pnt is
                        ' (400,300), the size is 400x300 and the origin is (400,300) minus
                        ' (200,150), giving (200,150).
                        Dim pnt As New PointF(ScreenSize.Width / 2, ScreenSize.Height / 2)
                        Dim sze As New SizeF(pnt.X, pnt.Y)
                        Dim rect As New RectangleF((pnt - New SizeF(sze.Width / 2, sze.Height / 2)), sze)
                        mobjEngine.MenuStack.Push(quitPath, rect)
                End Select
            Case IO.Path.GetFileName(My.Settings.OptionsMenuFile).Trim().ToLower()
                Throw New NotImplementedException("need to add code to handle options menu")
            Case IO.Path.GetFileName(My.Settings.QuitMenuFile).Trim().ToLower()
                Select Case Control.Name.Trim().ToLower()
                    Case "btnyes" : mobjEngine.StopRunning()
                    ' No pops the quit menu off the stack, which returns to the menu beneath it.
                    Case "btnno" : MenuEvents.Pop()
                End Select
        End Select
    End Sub
#End Region 'MenuEvents

#Region "Rendering"
#Region "Events"
    Public Event BeforeRendererChange(ByRef Cancel As Boolean, ByVal OldValue As IRenderer, ByVal NewValue As IRenderer)
    Public Event RendererChanged(ByVal OldValue As IRenderer, ByVal NewValue As IRenderer)
#End Region 'Events
    'Grabbed these 3 lines from Helmand fighter since they seem usefull
    Private Sub BeforeEngineRenderChanged(ByRef Cancel As Boolean, ByVal OldValue As MelleNor.IRender, ByVal NewValue As MelleNor.IRender) Handles mobjEngine.BeforeRendererChange
        ' A Nothing renderer is allowed through; any non-Nothing value that is not an IRenderer is
        ' refused with a message.
        If NewValue Is Nothing Then Exit Sub
        If TypeOf NewValue Is IRenderer Then Exit Sub
        mobjEngine.ShowError(My.Resources.RendererNotSupported, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Cancel = True
    End Sub

#Region "Changing Renderer"
    Protected Friend Sub DoChangeRenderer(ByVal Value As IRenderer, ByVal CallInit As Boolean)
        Dim cancel As Boolean = False
        ' Exceptions thrown by handlers are swallowed so a failing subscriber cannot block the
        ' swap. A Cancel set through the ByRef argument still takes effect.
        Try : RaiseEvent BeforeRendererChange(cancel, mobjRenderer, Value) : Catch : End Try
        If cancel = True Then Exit Sub
        Dim objOldRenderer As IRenderer = mobjRenderer
        mobjRenderer = Value
        Try : RaiseEvent RendererChanged(objOldRenderer, mobjRenderer) : Catch : End Try
        ' The engine is told about the new renderer only after the RendererChanged subscribers
        ' have run.
        mobjEngine.Renderer = mobjRenderer
        objOldRenderer = Nothing
    End Sub
#End Region 'Changing Renderer

#Region "Loading Renderer"
    ''' <summary>
    ''' Throws FileNotFoundException for a missing file and FileLoadException when the assembly
    ''' cannot be loaded. Types that fail to construct are skipped. The first type whose UniqueID
    ''' matches becomes the renderer, and if none matches the method returns without changing
    ''' anything.
    ''' </summary>
    Private Sub DoLoadRenderer(ByVal File As String, ByVal UniqueID As String, ByVal ignoreCase As Boolean)
        If IO.File.Exists(File) = False Then Dim re As New IO.FileNotFoundException(My.Resources.FileNotFoundDescription, File) : My.Application.Log.WriteException(re) : Throw re

        Dim a As Reflection.Assembly = Nothing
        Try : a = Reflection.Assembly.LoadFile(File) : Catch : End Try

        If Not a Is Nothing Then
            'Bug 3019 find all types we can instanciate
            Dim types As ObjectModel.ReadOnlyCollection(Of System.Type) = Nothing
            types = MelleNor.General.FilterTypes(a.GetExportedTypes(), GetType(IRenderer))

            For Each t As Type In types
                Dim o As Object = Nothing
                Try : o = a.CreateInstance(t.FullName) : Catch : End Try

                If Not o Is Nothing Then
                    Dim r As IRenderer = Nothing
                    r = DirectCast(o, IRenderer)

                    ' ignoreCase is True when called from SetupRenderer and False from the
                    ' RendererInfo overload.
                    If String.Compare(r.UniqueID, UniqueID, ignoreCase) = 0 Then DoChangeRenderer(r, True) : Exit For
                End If
            Next t
        Else
            Dim str As String = String.Empty
            str = My.Resources.CouldNotLoadRendererAssembly & vbNewLine
            str &= My.Resources.FilenameWas.Replace(My.Resources.StringReplacer, File)
            Dim re As New IO.FileLoadException(str, File) : My.Application.Log.WriteException(re) : Throw re
        End If
    End Sub

    Friend Function LoadRenderer(ByVal File As String, ByVal UniqueID As String, ByVal ignoreCase As Boolean) As Boolean
        ' Any exception from the load becomes a logged, displayed error and a False result.
        Try : DoLoadRenderer(File, UniqueID, ignoreCase) : Catch ex As Exception : My.Application.Log.WriteException(ex) : mobjEngine.ShowError(ex.Message) : Return False : End Try
        Return True
    End Function
    Friend Function LoadRenderer(ByVal R As RendererInfo) As Boolean
        Return (LoadRenderer(R.Filename, R.UniqueID, ignoreCase:=False))
    End Function
#End Region 'Loading Renderer

#Region "Availible Renderers"
    ''' <summary>
    ''' Scans only the application's own directory, without subfolders, for files matching
    ''' RendererSearchString. Every exported IRenderer type in each file is instantiated to read its
    ''' name, description and ID. Files that cannot be loaded and types that fail are skipped, so
    ''' the result can be an empty collection.
    ''' </summary>
    Public Function GetAvailibleRenderers() As RendererInfoCollection
        Dim files As ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(My.Application.Info.DirectoryPath, FileIO.SearchOption.SearchTopLevelOnly, My.Settings.RendererSearchString)
        Dim L As New List(Of RendererInfo)

        For Each File As String In files
            Dim a As Reflection.Assembly = Nothing
            Try : a = Reflection.Assembly.LoadFile(File) : Catch : End Try
            Try
                If a IsNot Nothing Then
                    Dim types As ObjectModel.ReadOnlyCollection(Of System.Type) = Nothing
                    types = MelleNor.General.FilterTypes(a.GetExportedTypes(), GetType(IRenderer))

                    For Each t As Type In types
                        Dim o As Object = Nothing
                        Try : o = a.CreateInstance(t.FullName) : Catch : End Try

                        If Not o Is Nothing Then
                            Dim r As IRenderer = Nothing
                            r = DirectCast(o, IRenderer)
                            L.Add(New RendererInfo(r.Name, r.Description, r.UniqueID, File))
                        End If
                    Next t
                End If
            Catch ex As Exception
            End Try
        Next File

        GetAvailibleRenderers = New RendererInfoCollection(L)
    End Function
#End Region 'Availible Renderers

#End Region 'rendering

End Class 'Blockanoidz
