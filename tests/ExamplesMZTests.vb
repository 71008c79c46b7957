Imports System.Reflection
Imports Microsoft.DirectX.AudioVideoPlayback
Imports System.Windows.Forms
Imports NUnit.Framework

' 008's examples M to Z (and those on 031's animation) through the host's list: each one's own DoInit
' and DoCleanUp, TrackAnimation's S writing an animation its reader reads back, ScreenShot's Space
' writing an image.
<TestFixture>
Public Class ExamplesMZTests

    ' DotNETGfx (GDI+ only, its own DoInit) and StateBlockTest (which keeps the base window title)
    ' are run whole below.
    Public Shared ReadOnly ExamplesMZ() As String = {"AnimatedStrip", "TimeControl", "TrackAnimation", "Viewports", _
        "MaterialSystemTester", "MatrixStack", "ModeDetect", "MotionBlurFade", "MotionBlurMultiRender", "Movement2D", _
        "MultiProjection", "OffScreenSurface", "OrthoProjection", "Parallax", "PointSprites", "ProgressivMesh", "Quaternions", _
        "QuaternionsDemo", "RTSViaStretchRect", "RenderToTexture", "RenderToTextureOldStyle", "RotateAroundAxis", "ScreenShot", _
        "SimpleAM", "SimpleAM2", "SimpleDIKBAM", "SimpleKBEventAM", "SimpleShadows", "SissorRectangle", "SkyPlane", _
        "StencilBuffer", "StretchRect", "SurfToBmp", "TextureMatrix", "VertexBlend", "VertexBuffers", _
        "VideoTexture", "VideoPlayer"}

    <Test>
    Public Sub ExamplesMToZInitAndCleanUpFromTheHostsList()
        ExamplesTests.InitAndCleanUp(ExamplesMZ)
    End Sub

    ' DotNETGfx is no BaseExample and holds a window field of its own.
    Private Shared Function Form(ByVal Example As Object) As Form
        Return CType(Example.GetType().GetField("mobjForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Example), Form)
    End Function

    ' Runs the example as the host does, pressing Key on its window once it is up; True when the
    ' window was still open afterwards (and then closed here).
    Private Shared Function RunAndPress(ByVal Name As String, ByVal Key As Keys) As Boolean
        Dim blnOpen As Boolean
        Dim objExample As DXTTesterExt.IExample = ExamplesTests.Loaded()(Name)
        ExamplesTests.RunWhile(objExample, Sub(T)
                                               Dim objForm As Form = Form(objExample)
                                               If objForm Is Nothing Then Return
                                               If T = 4 Then ExamplesTests.Send(objForm, "OnKeyDown", New KeyEventArgs(Key))
                                               If T = 6 Then
                                                   blnOpen = True
                                                   objForm.Close()
                                               End If
                                           End Sub)
        Return blnOpen
    End Function

    <Test>
    Public Sub DotNETGfxAndStateBlockTestRunAndCloseOnAKey()
        For Each strName As String In New String() {"DotNETGfx", "StateBlockTest"}
            Assert.IsFalse(RunAndPress(strName, Keys.Escape), strName)
        Next
    End Sub

    ' Times in seconds, as the example writes them.
    Private Shared Function ReadTracks(ByVal Stream As IO.Stream) As Dictionary(Of String, xILikeToMoveItMoveIt.ITrack(Of Long))
        Dim objRead As New Dictionary(Of String, xILikeToMoveItMoveIt.ITrack(Of Long))
        Dim objReader As New xILikeToMoveItMoveIt.AnimationReader(Of Long)
        objReader.AddTrackCallback = Sub(K, T) objRead.Add(K, T)
        Using Stream
            objReader.Read(Stream, Function(V, D) TimeSpan.FromSeconds(CDbl(V)).Ticks, Function(V) CSng(V))
        End Using
        Return objRead
    End Function

    <Test>
    Public Sub TrackAnimationSavesAnAnimationItsReaderReadsBack()
        Dim strFile As String = IO.Path.Combine(Environment.CurrentDirectory, "Ani.xml")
        If IO.File.Exists(strFile) Then IO.File.Delete(strFile)
        RunAndPress("TrackAnimation", Keys.S)
        Assert.IsTrue(IO.File.Exists(strFile))

        ' The file holds the tracks the example read from its TrackAnimation.xml, key for key.
        Dim objSaved As Dictionary(Of String, xILikeToMoveItMoveIt.ITrack(Of Long)) = ReadTracks(IO.File.OpenRead(strFile))
        Dim objLoaded As Dictionary(Of String, xILikeToMoveItMoveIt.ITrack(Of Long)) = ReadTracks(GetType(DX9Tools_Tester.TrackAnimation).Assembly.GetManifestResourceStream("DX9Tools_Tester.TrackAnimation.xml"))
        CollectionAssert.AreEquivalent(New String() {"Red", "Green", "Blue", "PositionX", "Rotation"}, objSaved.Keys)
        For Each strName As String In objLoaded.Keys
            Dim objA As xILikeToMoveItMoveIt.Track(Of Long) = CType(objLoaded(strName), xILikeToMoveItMoveIt.Track(Of Long))
            Dim objB As xILikeToMoveItMoveIt.Track(Of Long) = CType(objSaved(strName), xILikeToMoveItMoveIt.Track(Of Long))
            Assert.AreEqual(objA.PlayStyle, objB.PlayStyle, strName)
            Assert.AreEqual(objA.Count, objB.Count, strName)
            For intKey As Integer = 0 To objA.Count - 1
                Assert.AreEqual(objA(intKey).Time, objB(intKey).Time, strName)
                Assert.AreEqual(objA(intKey).Value, objB(intKey).Value, strName)
            Next
        Next
        IO.File.Delete(strFile)
    End Sub

    ' MatrixStack loads the gear, its LoadMesh handler adds the texture the gear names, and the
    ' gear is drawn with its material and texture.
    <Test>
    Public Sub MatrixStackLoadsTheGearsTextureAndDrawsIt()
        Dim objExample As DXTTesterExt.IExample = ExamplesTests.Loaded()("MatrixStack")
        Dim blnTexture As Boolean
        Dim strError As String = Nothing
        ExamplesTests.RunWhile(objExample, Sub(T)
                                               Dim objForm As Form = Form(objExample)
                                               If objForm Is Nothing OrElse T < 4 Then Return
                                               blnTexture = DXTools.Textures.TextureExists("CBX.png")
                                               strError = DXTools.General.GetLastError().Source
                                               objForm.Close()
                                           End Sub)
        Assert.IsTrue(blnTexture)
        Assert.AreNotEqual("DXTools.DrawingHelpers.DrawMesh", strError)
    End Sub

    ' Both video examples start playing: Space pauses and plays again, S stops, and Space leaves a
    ' stopped video stopped.
    <TestCase("VideoTexture"), TestCase("VideoPlayer")>
    Public Sub VideoExamplesSpacePausesAndPlaysButLeavesAStoppedVideo(ByVal Name As String)
        Dim objExample As DXTTesterExt.IExample = ExamplesTests.Loaded()(Name)
        Dim objStates As New List(Of StateFlags)
        ExamplesTests.RunWhile(objExample, Sub(T)
                                               Dim objForm As Form = Form(objExample)
                                               If objForm Is Nothing OrElse T < 4 Then Return
                                               If T = 8 Then objForm.Close() : Return
                                               ExamplesTests.Send(objForm, "OnKeyDown", New KeyEventArgs(If(T = 6, Keys.S, Keys.Space)))
                                               objStates.Add(CType(objExample.GetType().GetField("Vid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objExample), Video).State)
                                           End Sub)
        CollectionAssert.AreEqual(New StateFlags() {StateFlags.Paused, StateFlags.Running, StateFlags.Stopped, StateFlags.Stopped}, objStates)
    End Sub

    ' Space writes the window as Capture.<format> beside the host's exe; F steps through the seven
    ' formats, each written at the window's size.
    <Test>
    Public Sub ScreenShotSpaceWritesTheWindowToAnImageBesideTheProgram()
        Dim strFolder As String = IO.Path.GetDirectoryName(Application.ExecutablePath)
        Dim strFormats As String() = {"Bmp", "Jpg", "Tga", "Png", "Dds", "Ppm", "Dib"}
        For Each strFormat As String In strFormats
            IO.File.Delete(IO.Path.Combine(strFolder, "Capture." & strFormat))
        Next
        Dim objExample As DXTTesterExt.IExample = ExamplesTests.Loaded()("ScreenShot")
        Dim intDone, intBusy As Integer
        Dim objSize As Drawing.Size
        ' The message box that tells where each file went is closed as soon as it shows.
        Dim strMessages As List(Of String) = ExamplesTests.AnswerMessages(Sub() ExamplesTests.RunWhile(objExample, Sub(T)
                                                                                                                          Dim objForm As Form = Form(objExample)
                                                                                                                          If objForm Is Nothing OrElse T < 4 OrElse (T - 4) Mod 6 <> 0 OrElse intBusy > 0 Then Return
                                                                                                                          If intDone = strFormats.Length Then objForm.Close() : Return
                                                                                                                          objSize = objForm.ClientSize
                                                                                                                          intBusy += 1
                                                                                                                          ExamplesTests.Send(objForm, "OnKeyDown", New KeyEventArgs(Keys.Space))
                                                                                                                          ExamplesTests.Send(objForm, "OnKeyDown", New KeyEventArgs(Keys.F))
                                                                                                                          intDone += 1 : intBusy -= 1
                                                                                                                      End Sub), DialogResult.OK)
        Assert.AreEqual(strFormats.Length, strMessages.Count)
        For Each strMessage As String In strMessages
            StringAssert.StartsWith("Saved as file", strMessage)
        Next
        For Each strFormat As String In New String() {"Bmp", "Jpg", "Png", "Dib"}
            Using objImage As New Drawing.Bitmap(IO.Path.Combine(strFolder, "Capture." & strFormat))
                Assert.AreEqual(objSize, objImage.Size, strFormat)
            End Using
        Next
        ' Tga and Dds: a header of 18 and 128 bytes, then 4 bytes a pixel; Ppm: its text header, then 3.
        Dim lngPixels As Long = objSize.Width * objSize.Height
        Assert.AreEqual(18 + lngPixels * 4, New IO.FileInfo(IO.Path.Combine(strFolder, "Capture.Tga")).Length)
        Assert.AreEqual(128 + lngPixels * 4, New IO.FileInfo(IO.Path.Combine(strFolder, "Capture.Dds")).Length)
        Dim strPpmHeader As String = "P6" & vbLf & objSize.Width & " " & objSize.Height & vbLf & "255" & vbLf
        Assert.AreEqual(strPpmHeader.Length + lngPixels * 3, New IO.FileInfo(IO.Path.Combine(strFolder, "Capture.Ppm")).Length)
    End Sub

End Class
