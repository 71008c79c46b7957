Imports NUnit.Framework
Imports System.Reflection

''' <summary>
''' The MelleNor engine program with its game packs (Blockanoidz, EvleLia), renderers (DX, Warp3D)
''' and the GUI editor plug-in, started from the game files beside the exe as MelleNor.exe does.
''' </summary>
<TestFixture>
Public Class MelleNorTests

    Private mobjMessages As New List(Of String)

    ' Starts a game file as General.Main does and runs the engine; every 50 ms Tick gets the tick
    ' number (the engine is stopped after 60 ticks). Message boxes are noted and answered No.
    Private Function RunGame(ByVal GameFile As String, ByVal Tick As Action(Of MelleNor.ZiderGameEngine, Integer)) As MelleNor.ZiderGameEngine
        Dim objEngine As New MelleNor.ZiderGameEngine
        Dim objTask As New MelleNor.StartupTask(objEngine, IO.Path.GetFullPath(GameFile))
        objTask.OnConnect(objEngine)
        objEngine.Components.Add(objTask, False)
        Dim intTick As Integer
        Using objTimer As New Timer With {.Interval = 50}
            AddHandler objTimer.Tick, Sub()
                                          intTick += 1
                                          For Each objForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                              If objForm.Modal AndAlso objForm.GetType().Name.Contains("MessageBox") Then
                                                  Dim objText As FieldInfo = objForm.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).First(Function(F) F.FieldType Is GetType(String) AndAlso F.Name.Contains("text"))
                                                  mobjMessages.Add(CStr(objText.GetValue(objForm)))
                                                  objForm.DialogResult = DialogResult.No
                                              End If
                                          Next
                                          If objEngine.Running Then Tick(objEngine, intTick)
                                          If intTick = 60 Then objEngine.StopRunning()
                                      End Sub
            objTimer.Start()
            objEngine.Run()
        End Using
        Return objEngine
    End Function

    ' Ends a game as Main does, and closes the windows its renderer and plug-ins left. Under Mono
    ' each assembly's My.Application.Log keeps the one log file open for itself, so their file logs
    ' are closed too, letting the next game's assemblies log their errors.
    Private Shared Sub EndGame(ByVal Engine As MelleNor.ZiderGameEngine)
        Engine.Dispose()
        For Each objForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            objForm.Close()
        Next
        For Each objType As Type In New Type() {GetType(MelleNor.ZiderGameEngine), GetType(Blockanoidz.Blockanoidz), GetType(Blockanoidz_DXRenderer.DXRenderer)}
            Dim objProject As Type = objType.Assembly.GetTypes().First(Function(T) T.FullName.EndsWith(".My.MyProject"))
            Dim objApplication As Object = objProject.GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
            objApplication.Log.DefaultFileLogWriter.Close()
        Next
    End Sub

    ' Clicks the top menu through the input handler the engine's MenuHandler feeds.
    Private Shared Sub ClickMenu(ByVal Engine As MelleNor.ZiderGameEngine, ByVal X As Integer, ByVal Y As Integer)
        Dim objHandler As MelleNor.MenuHandler = Engine.Plugins.OfType(Of MelleNor.MenuHandler)().First()
        Dim objArgs As New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)
        objHandler.InputHandler.DoMouseDown(Engine.Control, objArgs)
        objHandler.InputHandler.DoMouseUp(Engine.Control, objArgs)
    End Sub

    <SetUp>
    Public Sub ClearMessages()
        mobjMessages.Clear()
    End Sub

    ' blockanoidz.xml: the settings from the file, the pack and the DX renderer chosen by their ids,
    ' the input plug-ins, the main menu, and the .zgscript's caption and console line.
    <Test>
    Public Sub BlockanoidzGameFileStartsPackRendererMenuAndScript()
        Dim strCaption As String = Nothing
        Dim objEngine As MelleNor.ZiderGameEngine = RunGame("blockanoidz.xml", Sub(E, T)
                                                                                      If T = 10 Then strCaption = E.Control.Text : E.StopRunning()
                                                                                  End Sub)
        Try
            Assert.IsInstanceOf(Of Blockanoidz.Blockanoidz)(objEngine.Game)
            Assert.IsTrue(objEngine.Game.IsInitilized)
            Assert.IsInstanceOf(Of Blockanoidz_DXRenderer.DXRenderer)(objEngine.Renderer)
            Assert.AreEqual(IO.Path.GetFullPath("blockanoidz"), objEngine.GameSettings.GamePath)
            Assert.AreEqual(640, objEngine.GameSettings.ScreenWidth)
            Assert.AreEqual(1, objEngine.MenuStack.Count)
            StringAssert.EndsWith("mainmenu.xml", objEngine.MenuStack.Peek().SourceFile)
            Assert.AreEqual(1, objEngine.Plugins.OfType(Of MelleNor.ConsoleInputHandler)().Count())
            Assert.AreEqual("Blockanoidz - press ~ for the console", strCaption)
            CollectionAssert.Contains(objEngine.Console.Entries, "Blockanoidz is ready. Type commands for the list of commands.")
            CollectionAssert.IsEmpty(mobjMessages)
        Finally
            EndGame(objEngine)
        End Try
        ' A renderer the engine never started disposes cleanly.
        Call New Blockanoidz_DXRenderer.DXRenderer().Dispose()
    End Sub

    ' With its game data under a folder whose name has capital letters and a space, the menu's
    ' materials and textures load from their paths as they are.
    <Test>
    Public Sub BlockanoidzRunsFromAFolderWithCapitalLetters()
        Dim strFolder As String = IO.Path.Combine("Cap Test", "blockanoidz")
        My.Computer.FileSystem.CopyDirectory("blockanoidz", strFolder, True)
        IO.File.WriteAllText("mellenortest-capitals.xml", IO.File.ReadAllText("blockanoidz.xml").Replace("<gamepath>blockanoidz<", "<gamepath>" & strFolder & "<"))
        Dim objEngine As MelleNor.ZiderGameEngine = RunGame("mellenortest-capitals.xml", Sub(E, T) If T = 10 Then E.StopRunning())
        Try
            CollectionAssert.IsEmpty(mobjMessages)
            StringAssert.StartsWith(IO.Path.GetFullPath(strFolder), objEngine.MenuStack.Peek().SourceFile)
        Finally
            EndGame(objEngine)
        End Try
    End Sub

    ' Quit pushes the quit menu, No pops it, Yes stops the engine.
    <Test>
    Public Sub BlockanoidzQuitMenuNoPopsAndYesStops()
        Dim intCounts As New List(Of Integer)
        Dim objEngine As MelleNor.ZiderGameEngine = RunGame("blockanoidz.xml", Sub(E, T)
                                                                                      Select Case T
                                                                                          Case 5 : ClickMenu(E, 320, 340)
                                                                                          Case 6 : intCounts.Add(E.MenuStack.Count) : ClickMenu(E, 395, 310)
                                                                                          Case 7 : intCounts.Add(E.MenuStack.Count) : ClickMenu(E, 320, 340)
                                                                                          Case 8 : StringAssert.EndsWith("quitmenu.xml", E.MenuStack.Peek().SourceFile) : ClickMenu(E, 245, 310)
                                                                                      End Select
                                                                                  End Sub)
        Try
            CollectionAssert.AreEqual(New Integer() {2, 1}, intCounts)
            Assert.IsFalse(objEngine.Running)
            Assert.AreEqual(2, objEngine.MenuStack.Count)
        Finally
            EndGame(objEngine)
        End Try
    End Sub

    ' The Warp3D renderer is chosen by its id, in a window of the set screen size that keeps the
    ' focus for the engine's keys.
    <Test>
    Public Sub W3DRendererIsChosenByItsId()
        Dim objEngine As MelleNor.ZiderGameEngine = RunGame("blockanoidz-w3d.xml", Sub(E, T) If T = 5 Then E.StopRunning())
        Try
            Assert.IsInstanceOf(Of Blockanoidz_W3DRenderer.Renderer)(objEngine.Renderer)
            Assert.AreEqual(New Size(640, 480), objEngine.Control.ClientSize)
            Assert.IsNull(DirectCast(objEngine.Control, Form).ActiveControl)
        Finally
            EndGame(objEngine)
        End Try
    End Sub

    ' A renderer id no renderer has, or no renderer tag, is refused, and the game does not start.
    <Test>
    Public Sub UnknownRendererIdIsRefused()
        Dim objEngine As MelleNor.ZiderGameEngine = RunGame("mellenortest-wrongrenderer.xml", Sub(E, T) If T = 5 Then E.StopRunning())
        Try
            Assert.IsNull(objEngine.Renderer)
            Assert.IsFalse(objEngine.Game.IsInitilized)
            CollectionAssert.AreEqual(New String() {"Could not find the renderer named in the game file."}, mobjMessages)
        Finally
            EndGame(objEngine)
        End Try
        IO.File.WriteAllText("mellenortest-norenderer.xml", IO.File.ReadAllText("blockanoidz.xml").Replace("<renderer>BlockanoidzDX</renderer>", ""))
        objEngine = RunGame("mellenortest-norenderer.xml", Sub(E, T) If T = 5 Then E.StopRunning())
        Try
            Assert.IsNull(objEngine.Renderer)
            Assert.IsFalse(objEngine.Game.IsInitilized)
        Finally
            EndGame(objEngine)
        End Try
    End Sub

    ' evlelia.xml: the pack is initialised and its VB startup script is compiled and run.
    <Test>
    Public Sub EvleLiaGameFileRunsItsCompiledStartupScript()
        Dim objEngine As MelleNor.ZiderGameEngine = RunGame("evlelia.xml", Sub(E, T) If T = 10 Then E.StopRunning())
        Try
            Assert.IsInstanceOf(Of EvleLia.EvleLia)(objEngine.Game)
            Assert.IsTrue(objEngine.Renderer.IsInitilized)
            CollectionAssert.IsEmpty(mobjMessages)
            CollectionAssert.Contains(objEngine.Console.Entries, "EvleLia's startup script has run.")
            StringAssert.EndsWith("mainmenu.xml", objEngine.MenuStack.Peek().SourceFile)
        Finally
            EndGame(objEngine)
        End Try
    End Sub

    ' guieditor.xml names the GUI editor in a plugin tag: the editor is loaded, its view is the
    ' engine's control, the renderer's own window is closed, and closing the editor stops the engine.
    <Test>
    Public Sub GuiEditorPluginIsLoadedFromThePluginTag()
        Dim strForms As String() = Nothing
        Dim intLastTick As Integer
        Dim objEngine As MelleNor.ZiderGameEngine = RunGame("guieditor.xml", Sub(E, T)
                                                                                     intLastTick = T
                                                                                     If T = 5 Then strForms = Application.OpenForms.Cast(Of Form)().Select(Function(F) F.GetType().Name).ToArray() : E.Control.FindForm().Close()
                                                                                 End Sub)
        Try
            Dim objPlugin As ZiderGUIEditor.GUIEditorPlugin = objEngine.Plugins.OfType(Of ZiderGUIEditor.GUIEditorPlugin)().Single()
            Assert.IsTrue(objPlugin.IsConnected)
            CollectionAssert.AreEqual(New String() {"GUIEditorForm"}, strForms)
            Assert.AreEqual(5, intLastTick)
        Finally
            EndGame(objEngine)
        End Try
    End Sub

    ' A missing game file is reported and nothing is loaded; a file whose root is no game is skipped.
    <Test>
    Public Sub MissingOrForeignGameFileLoadsNothing()
        Dim objEngine As MelleNor.ZiderGameEngine = RunGame("mellenortest-nosuchfile.xml", Sub(E, T) E.StopRunning())
        Try
            Assert.IsNull(objEngine.Game)
            Assert.AreEqual(1, mobjMessages.Count)
            StringAssert.Contains("The game file could not be found.", mobjMessages(0))
        Finally
            EndGame(objEngine)
        End Try
        mobjMessages.Clear()
        objEngine = RunGame("mellenortest-wrongroot.xml", Sub(E, T) E.StopRunning())
        Try
            Assert.IsNull(objEngine.Game)
            CollectionAssert.IsEmpty(mobjMessages)
        Finally
            EndGame(objEngine)
        End Try
    End Sub

    ' MenuStack loads a menu file, pushes and pops it, and routes a click to the control under it.
    <Test>
    Public Sub MenuStackLoadsPushesPopsAndRoutesClicks()
        Using objEngine As New MelleNor.ZiderGameEngine, objForm As New Form
            objEngine.Control = objForm
            Dim strClicked As String = Nothing
            AddHandler objEngine.MenuStack.Click, Sub(M, C) strClicked = C.Name
            Dim objMenu As MelleNor.Menu = objEngine.MenuStack.LoadMenu(IO.Path.GetFullPath("blockanoidz/menus/quitmenu.xml"))
            objEngine.MenuStack.Push(objMenu, 100, 100, 320, 240)
            objEngine.Plugins.Add(New MelleNor.MenuHandler)
            Assert.AreSame(objMenu, objEngine.MenuStack.Peek())
            ClickMenu(objEngine, 100 + 30 + 5, 100 + 170 + 5)
            Assert.AreEqual("btnYes", strClicked)
            Assert.AreSame(objMenu, objEngine.MenuStack.Pop())
            Assert.AreEqual(0, objEngine.MenuStack.Count)
            Assert.IsNull(objEngine.MenuStack.LoadMenu("nosuchmenu.xml"))
        End Using
    End Sub

    ' MaterialReader keys materials by name, makes those with a texture textured, and with
    ' ContinueOnError skips a faulty one, keeps the rest and reports the fault.
    <Test>
    Public Sub MaterialReaderReadsMaterialsAndSkipsFaultyOnes()
        Using objReader As New Blockanoidz.MaterialReader
            Dim strMessage As String = String.Empty
            Assert.IsTrue(objReader.Read(IO.Path.GetFullPath("blockanoidz/materials/button.xml"), True, strMessage))
            Dim objButton As Blockanoidz.MaterialTexturedParameters = DirectCast(objReader.Materials("button"), Blockanoidz.MaterialTexturedParameters)
            Assert.AreEqual("button.png", objButton.Texture)
            Assert.AreEqual(Color.White, objButton.Diffuse)
            Assert.IsFalse(objReader.Read(IO.Path.GetFullPath("mellenortest-badmaterial.xml"), True, strMessage))
            Assert.AreNotEqual(String.Empty, strMessage)
            Assert.IsFalse(objReader.Materials.ContainsKey("broken"))
            Assert.AreEqual(Color.FromArgb(255, 10, 20, 30).ToArgb, objReader.Materials("plain").Diffuse.ToArgb)
            Assert.IsNotInstanceOf(Of Blockanoidz.MaterialTexturedParameters)(objReader.Materials("plain"))
            Assert.IsFalse(objReader.Materials.Remove("broken"))
        End Using
    End Sub

End Class
