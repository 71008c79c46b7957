Imports System.Reflection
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

    <Test>
    Public Sub ScreenShotSpaceWritesTheWindowToAnImageBesideTheProgram()
        ' The first format is Bmp; the host's exe is the program whose folder is written to.
        Dim strFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), "Capture.Bmp")
        If IO.File.Exists(strFile) Then IO.File.Delete(strFile)
        ' The message box that tells where the file went is closed as soon as it shows.
        ExamplesTests.AnswerMessages(Sub() RunAndPress("ScreenShot", Keys.Space), DialogResult.OK)
        Assert.IsTrue(IO.File.Exists(strFile))
        Using objImage As New Drawing.Bitmap(strFile)
            Assert.That(objImage.Width, Iz.GreaterThan(0))
        End Using
        IO.File.Delete(strFile)
    End Sub

End Class
