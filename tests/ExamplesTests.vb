Imports System.Reflection
Imports System.Windows.Forms
Imports NUnit.Framework
Imports Microsoft.DirectX
Imports D3D = Microsoft.DirectX.Direct3D

' 008's examples as the host loads them from Examples/Examples.txt: each one's own DoInit and
' DoCleanUp, and the results that need no person (speed tests, card information, Like validation,
' the ellipse's points, the gimbal box's faces).
<TestFixture>
Public Class ExamplesTests

    ' The host's examples from A to L. Those that need two adapters only show a message on one.
    Public Shared ReadOnly ExamplesAL() As String = {"Billboard", "BuildRectangleStrips", "BumpLens", "CameraRotate", _
        "CardInfo", "Carousel", "CreateIBSpeedTest", "CreateShape", "CreateVBSpeedTest", "CubeMapping", "CubeMappingOldStyle", _
        "D3DFullscreen", "D3DWindowed", "MultiD3DFullscreen", "MultiEffect", "FullScreenSimulate", "Dot3Bump", _
        "Dot3BumpSimplified", "DotNETSurfaceDrawing", "DynamicVB", "Effect", "FPSMovement", "FartSniffer", _
        "GenerateEllipse", "GimbleLock", "HeightMap", "Intersect", "Lighting", "LikeOperator", "LockSurfaceFX"}

    Private Const BaseTitle As String = "DX9Tools Example App"
    Private Shared mobjLoaded As Dictionary(Of String, DXTTesterExt.IExample)

    ' The examples the host's list window loads, by class name.
    Public Shared Function Loaded() As Dictionary(Of String, DXTTesterExt.IExample)
        If mobjLoaded Is Nothing Then
            mobjLoaded = New Dictionary(Of String, DXTTesterExt.IExample)
            Using objHost As New DX9Tools_Tester.MainForm
                objHost.Show()
                Dim objList As IEnumerable = CType(GetType(DX9Tools_Tester.MainForm).GetField("mobjExamples", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objHost), IEnumerable)
                For Each objExample As DXTTesterExt.IExample In objList
                    mobjLoaded(objExample.GetType().Name) = objExample
                Next
            End Using
        End If
        Return mobjLoaded
    End Function

    Private Shared Sub Invoke(ByVal Target As Object, ByVal Method As String, ByVal ParamArray Args() As Object)
        Dim objMethod As MethodInfo = Target.GetType().GetMethods(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).First(Function(M) M.Name = Method AndAlso M.GetParameters().Length = Args.Length)
        Try
            objMethod.Invoke(Target, Args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub

    Private Shared Function ExampleForm(ByVal Example As Object) As Form
        Return CType(GetType(DXTTesterExt.BaseExample).GetField("mobjForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Example), Form)
    End Function

    Private Shared Sub DoInit(ByVal Example As Object)
        Invoke(Example, "DoInit", True, False, D3D.DepthFormat.D16)
    End Sub

    ' Raises a form's input event the way WinForms does, through its protected On... method.
    Friend Shared Sub Send(ByVal Target As Control, ByVal Method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, New Object() {e})
    End Sub

    Private Shared Function VertexData(ByVal Name As String, ByVal VertexType As Type) As Array
        Dim objBuffer As D3D.VertexBuffer = DXTools.VertexBuffers.ReturnVertexBuffer(Name).Buffer
        Dim objData As Array = objBuffer.Lock(0, VertexType, D3D.LockFlags.ReadOnly, objBuffer.Count)
        objBuffer.Unlock()
        Return objData
    End Function

    ' Each example's own DoInit runs (its window gets its own title, or it makes its own windows)
    ' and its DoCleanUp closes what it opened.
    Public Shared Sub InitAndCleanUp(ByVal Names() As String)
        Dim objFailed As New List(Of String)
        For Each strName As String In Names
            Dim objExample As DXTTesterExt.IExample = Nothing
            If Not Loaded().TryGetValue(strName, objExample) Then
                objFailed.Add(strName & ": not listed by the host")
                Continue For
            End If
            ' FullScreenSimulate's Run stops before DoInit with one adapter; the full screen
            ' examples stop in DoInit, with a message, without a 640 x 480 mode.
            If strName = "FullScreenSimulate" AndAlso D3D.Manager.Adapters.Count < 2 Then Continue For
            If (strName = "D3DFullscreen" OrElse strName = "MultiD3DFullscreen") AndAlso Not DXTools.GeneralHelpers.ModeAvailible(0, 640, 480, D3D.Format.X8R8G8B8) Then Continue For
            Dim intForms As Integer = Application.OpenForms.Count
            Try
                Dim objMessages As List(Of String) = AnswerMessages(Sub() DoInit(objExample), DialogResult.No)
                If objMessages.Count > 0 Then objFailed.Add(strName & ": " & objMessages(0))
                Dim objForm As Form = ExampleForm(objExample)
                If objForm IsNot Nothing AndAlso objForm.Text = BaseTitle Then objFailed.Add(strName & ": the base DoInit ran")
                If objForm Is Nothing AndAlso Application.OpenForms.Count = intForms Then objFailed.Add(strName & ": no window")
                Application.DoEvents()
                Invoke(objExample, "DoCleanUp")
                If Application.OpenForms.Count <> intForms Then objFailed.Add(strName & ": windows left open")
            Catch ex As Exception
                objFailed.Add(strName & ": " & ex.GetType().Name & " " & ex.Message)
            End Try
        Next
        Assert.IsEmpty(objFailed)
    End Sub

    <Test>
    Public Sub ExamplesAToLInitAndCleanUpFromTheHostsList()
        InitAndCleanUp(ExamplesAL)
    End Sub

    ' Runs Action while a timer answers each message box that opens, the n-th with Answers(n) (the
    ' last one for the rest), and gives back what the boxes said.
    Friend Shared Function AnswerMessages(ByVal Action As Action, ByVal ParamArray Answers() As DialogResult) As List(Of String)
        Dim strMessages As New List(Of String)
        Using objTimer As New Timer
            objTimer.Interval = 50
            AddHandler objTimer.Tick, Sub()
                                          For Each objForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                              If objForm.Modal AndAlso objForm.GetType().Name.Contains("MessageBox") AndAlso objForm.DialogResult = DialogResult.None Then
                                                  ' Mono's message box keeps the text MsgBox was given in a string field.
                                                  Dim objText As FieldInfo = objForm.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).First(Function(F) F.FieldType Is GetType(String) AndAlso F.Name.Contains("text"))
                                                  strMessages.Add(CStr(objText.GetValue(objForm)))
                                                  objForm.DialogResult = Answers(Math.Min(strMessages.Count, Answers.Length) - 1)
                                              End If
                                          Next
                                      End Sub
            objTimer.Start()
            Action()
        End Using
        Return strMessages
    End Function

    ' Runs the example as the host does; Tick gets the open forms every 50 ms until Run returns.
    Friend Shared Sub RunWhile(ByVal Example As DXTTesterExt.IExample, ByVal Tick As Action(Of Integer))
        Dim intTick As Integer
        Using objTimer As New Timer
            objTimer.Interval = 50
            AddHandler objTimer.Tick, Sub()
                                          intTick += 1
                                          Tick(intTick)
                                      End Sub
            objTimer.Start()
            Example.Run()
        End Using
    End Sub

    <Test>
    Public Sub SpeedTestsReportBuffersMadeInOneSecond()
        For Each strName As String In New String() {"CreateIBSpeedTest", "CreateVBSpeedTest"}
            ' Yes to "run the test again?" the first time, No the second.
            Dim strMessages As List(Of String) = AnswerMessages(AddressOf Loaded()(strName).Run, DialogResult.Yes, DialogResult.No)
            Assert.AreEqual(2, strMessages.Count, strName)
            Dim strKind As String = If(strName = "CreateIBSpeedTest", "Index", "Vertex")
            For Each strMessage As String In strMessages
                StringAssert.IsMatch("Total Iterations: [1-9][0-9]*", strMessage)
                StringAssert.Contains("capable of creating and destroying ", strMessage)
                StringAssert.Contains(" " & strKind & " Buffers every 1 second.", strMessage)
                Dim intCount As Integer = CInt(Text.RegularExpressions.Regex.Match(strMessage, "Total Iterations: (\d+)").Groups(1).Value)
                StringAssert.Contains("destroying " & intCount & " " & strKind, strMessage)
            Next
        Next
    End Sub

    <Test>
    Public Sub CardInfoDrawsTheAdapterAndClosesOnAClick()
        Dim objExample As DXTTesterExt.IExample = Loaded()("CardInfo")
        Dim intInk As Integer = -1
        RunWhile(objExample, Sub(T)
                                 Dim objForm As Form = ExampleForm(objExample)
                                 If T = 4 AndAlso objForm IsNot Nothing Then
                                     ' The last frame's back buffer: the lines from (50, 50) down are drawn in white.
                                     Dim objSurface As D3D.Surface = DXTools.Graphics.GetCurrentD3DDevice().GetBackBuffer(0, 0, D3D.BackBufferType.Mono)
                                     Dim bytPixels() As Byte = CType(objSurface.LockRectangle(GetType(Byte), D3D.LockFlags.ReadOnly), Byte())
                                     objSurface.UnlockRectangle()
                                     Dim intWidth As Integer = objSurface.Description.Width
                                     intInk = 0
                                     For Y As Integer = 50 To 250
                                         For X As Integer = 50 To 300
                                             If bytPixels((Y * intWidth + X) * 4 + 1) > 128 Then intInk += 1
                                         Next
                                     Next
                                     Send(objForm, "OnClick", EventArgs.Empty)
                                 End If
                             End Sub)
        Assert.That(intInk, Iz.GreaterThan(100), "text pixels")
        Assert.IsNull(ExampleForm(objExample))
    End Sub

    <Test>
    Public Sub LikeOperatorValidatesVariableNames()
        Dim objExample As Object = Loaded()("LikeOperator")
        Dim objValidate As MethodInfo = objExample.GetType().GetMethod("ValidateVaribleName", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim objCases As New Dictionary(Of String, Boolean) From {{"Foo", True}, {"_Foo", True}, {"F_oo", True}, {"Foo1", True}, _
            {"", False}, {"Foo ", False}, {"F oo", False}, {"1Foo", False}, {"F:oo", False}, {"*Foo", False}, {"F}oo", False}, _
            {"Foo-", False}, {"|Foo", False}, {"F" & Chr(7) & "oo", False}, {"Foo" & ChrW(255), False}}
        For Each objCase As KeyValuePair(Of String, Boolean) In objCases
            Assert.AreEqual(objCase.Value, objValidate.Invoke(objExample, New Object() {objCase.Key}), "'" & objCase.Key & "'")
        Next
        Assert.AreEqual(False, objValidate.Invoke(objExample, New Object() {Nothing}))
    End Sub

    <Test>
    Public Sub GenerateEllipseBuildsItsPointsOnTheDraggedRectangle()
        Dim objExample As Object = Loaded()("GenerateEllipse")
        DoInit(objExample)
        Try
            Dim objForm As Form = ExampleForm(objExample)
            Send(objForm, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 100, 50, 0))
            Send(objForm, "OnMouseMove", New MouseEventArgs(MouseButtons.Right, 0, 300, 250, 0))
            ' P turns the line strip into a point list: one vertex a point, every one on the ellipse
            ' with centre (200, 150) and radii 100 and 100.
            Send(objForm, "OnKeyDown", New KeyEventArgs(Keys.P))
            Dim objBuffer As DXTools.VertexBuffer = DXTools.VertexBuffers.ReturnVertexBuffer("VB")
            Assert.AreEqual(D3D.PrimitiveType.PointList, objBuffer.PrimitiveType)
            Dim objVerts() As D3D.CustomVertex.PositionColored = CType(VertexData("VB", GetType(D3D.CustomVertex.PositionColored)), D3D.CustomVertex.PositionColored())
            Assert.AreEqual(objVerts.Length, objBuffer.PrimitiveCount)
            Assert.That(objVerts.Length, Iz.GreaterThan(2))
            For Each objVert As D3D.CustomVertex.PositionColored In objVerts
                Assert.That((objVert.X - 200) ^ 2 + (objVert.Y - 150) ^ 2, Iz.EqualTo(100 ^ 2).Within(1.0))
            Next
            Assert.That(objVerts.Max(Function(V) V.X), Iz.EqualTo(300).Within(0.01))
            Assert.That(objVerts.Min(Function(V) V.Y), Iz.EqualTo(50).Within(1))
        Finally
            Invoke(objExample, "DoCleanUp")
        End Try
    End Sub

    <Test>
    Public Sub GimbleLockBoxHasSixDifferentFaces()
        Dim objExample As Object = Loaded()("GimbleLock")
        DoInit(objExample)
        Try
            Dim objVerts() As D3D.CustomVertex.PositionTextured = CType(VertexData("VB", GetType(D3D.CustomVertex.PositionTextured)), D3D.CustomVertex.PositionTextured())
            ' DrawBox draws six faces of six vertices; each face lies on one side of the unit box.
            Assert.AreEqual(36, objVerts.Length)
            Dim objCentres As New List(Of String)
            For intFace As Integer = 0 To 5
                Dim objFace() As Vector3 = objVerts.Skip(intFace * 6).Take(6).Select(Function(V) V.Position).ToArray()
                Dim objCentre As New Vector3(objFace.Average(Function(V) V.X), objFace.Average(Function(V) V.Y), objFace.Average(Function(V) V.Z))
                ' The middle of a side of the unit box lies half a unit out along one axis.
                Assert.That(objCentre.Length(), Iz.EqualTo(0.5F).Within(0.001F), "face " & intFace)
                objCentres.Add(String.Format("{0:0.00} {1:0.00} {2:0.00}", objCentre.X, objCentre.Y, objCentre.Z))
            Next
            Assert.AreEqual(6, objCentres.Distinct().Count(), String.Join(", ", objCentres))
        Finally
            Invoke(objExample, "DoCleanUp")
        End Try
    End Sub

End Class
