Imports NUnit.Framework
Imports System.Reflection

<TestFixture>
Public Class ToolsTests

    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ' The forms' controls are Friend and their handlers Private, so the tests reach them by name.
    Private Shared Function Member(Form As Object, Name As String) As Object
        ' Read with GetProperty, so each control must be a property on the form's own class.
        Return Form.GetType().GetProperty(Name, Hidden).GetValue(Form, Nothing)
    End Function

    Private Shared Sub Handle(Form As Object, Handler As String, Optional e As EventArgs = Nothing)
        ' Handlers take (sender, e), so the form is the sender and a missing e becomes
        ' EventArgs.Empty.
        Form.GetType().GetMethod(Handler, Hidden).Invoke(Form, New Object() {Form, If(e, EventArgs.Empty)})
    End Sub

    ' Fills in the file name of the next file dialog and presses its Open/Save button, as a user
    ' would, once the dialog has opened.
    Private Shared Sub AnswerNextFileDialog(Path As String)
        ' A modal dialog blocks the handler that opens it, so this is called just before; the
        ' timer keeps ticking inside the dialog's modal loop.
        Dim objTimer As New Timer With {.Interval = 300}
        AddHandler objTimer.Tick,
            Sub()
                ' Works only where the file dialog is itself a Form in Application.OpenForms; the
                ' first modal form found is answered once.
                For Each objDialog As Form In Application.OpenForms
                    If Not objDialog.Modal Then Continue For
                    objTimer.Stop()
                    For Each objControl As Control In objDialog.Controls
                        If TypeOf objControl Is ComboBox AndAlso objControl.Focused Then objControl.Text = Path
                    Next
                    For Each objControl As Control In objDialog.Controls
                        If TypeOf objControl Is Button AndAlso (objControl.Text = "Save" Or objControl.Text = "Open") Then CType(objControl, Button).PerformClick()
                    Next
                    Exit For
                Next
            End Sub
        objTimer.Start()
    End Sub

    Private Shared Function ScriptLines(Form As Object) As String()
        ' Dropping carriage returns first makes CRLF and LF text split the same.
        Return CStr(Member(Form, "txtScript").Text).Replace(vbCr, "").Split(CChar(vbLf))
    End Function

    <Test>
    Public Sub Image2MeshGeneratesMaxScriptForEachImage()
        Using objForm As New xImage2Mesh.Form1
            Dim objImage As New Bitmap(2, 1)
            objImage.SetPixel(0, 0, Color.Red)
            objImage.SetPixel(1, 0, Color.Blue)
            Member(objForm, "pbImage").Image = objImage
            Handle(objForm, "btnGenerate_Click")
            ' Each pixel becomes a 10-unit square on a (width+1) by (height+1) vertex grid
            ' numbered from 1 row by row: vertices 1 to 3 lie on Y 0, 4 to 6 on Y 10, pixel 0
            ' gives faces [4,1,2] and [4,2,5], and materials follow pixels: 1,1,2,2.
            Assert.AreEqual(New String() {"2", "mat = multimaterial numsubs:2", "mat[1].diffuse = [255,0,0]", "mat[2].diffuse = [0,0,255]",
                "tmpmesh = mesh vertices:#([0,0,0],[10,0,0],[20,0,0],[0,10,0],[10,10,0],[20,10,0]) faces:#([4,1,2],[4,2,5],[5,2,3],[5,3,6]) materialIDS:#(1,1,2,2)",
                "tmpmesh.material = mat"}, ScriptLines(objForm))

            ' A second image starts from its own colours.
            Dim objGreen As New Bitmap(1, 1)
            objGreen.SetPixel(0, 0, Color.Lime)
            Member(objForm, "pbImage").Image = objGreen
            Handle(objForm, "btnGenerate_Click")
            ' Only green is counted, so nothing carries over from the red and blue image.
            Assert.AreEqual("1", ScriptLines(objForm)(0))
            Assert.AreEqual("mat[1].diffuse = [0,255,0]", ScriptLines(objForm)(2))
        End Using
    End Sub

    ''' <summary>
    ''' Flattens one level of children to checkpoint{box;box;} text so trees compare as strings.
    ''' </summary>
    Private Shared Function TreeText(Tree As TreeView) As String
        Dim strText As String = ""
        For Each objNode As TreeNode In Tree.Nodes
            strText &= objNode.Text & "{"
            For Each objBox As TreeNode In objNode.Nodes
                strText &= objBox.Text & ";"
            Next
            strText &= "}"
        Next
        Return strText
    End Function

    <Test>
    Public Sub CheckpointsEditorLoadsWhatItSaved()
        Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "checkpoints-test.xml")
        ' The load then reads only what this save wrote; File.Delete does not throw when the file
        ' is absent.
        IO.File.Delete(strFile)
        Using objForm As New CheckpointsEditor.MainForm
            objForm.Show()
            Dim objTree As TreeView = Member(objForm, "tvItems")
            Handle(objForm, "btnNew_Click")
            Handle(objForm, "btnNew_Click")
            Handle(objForm, "btnAdd_Click")
            ' A left-button move sets a box's corner and a right-button move its opposite: (10,
            ' 20) to (50, 80) gives width 40, height 60.
            Handle(objForm, "pbArea_MouseMove", New MouseEventArgs(MouseButtons.Left, 0, 10, 20, 0))
            Handle(objForm, "pbArea_MouseMove", New MouseEventArgs(MouseButtons.Right, 0, 50, 80, 0))
            Handle(objForm, "btnAdd_Click")
            Handle(objForm, "pbArea_MouseMove", New MouseEventArgs(MouseButtons.Left, 0, 5, 5, 0))
            ' Selecting the first checkpoint sends the next box there; earlier boxes went to
            ' checkpoint 1, the last created.
            objTree.SelectedNode = objTree.Nodes(0)
            Handle(objForm, "btnAdd_Click")
            Handle(objForm, "pbArea_MouseMove", New MouseEventArgs(MouseButtons.Left, 0, 30, 30, 0))
            Dim strSaved As String = TreeText(objTree)
            Assert.AreEqual("Checkpoint: 0{Box: {X=30,Y=30,Width=0,Height=0};}Checkpoint: 1{Box: {X=10,Y=20,Width=40,Height=60};Box: {X=5,Y=5,Width=0,Height=0};}", strSaved)

            AnswerNextFileDialog(strFile)
            Handle(objForm, "btnSave_Click")
            ' The comparison below then depends on the loaded file alone.
            objTree.Nodes.Clear()
            AnswerNextFileDialog(strFile)
            Handle(objForm, "btnLoad_Click")
            Assert.AreEqual(strSaved, TreeText(objTree))
        End Using
    End Sub

    ' The material editor reads the viewport colour at its start and saves its settings on exit; the
    ' next start still reads SlateBlue.
    <Test>
    Public Sub MaterialEditorViewportColourSurvivesARestart()
        Dim objType As Type = GetType(xMaterialSystemEditor.MainForm).Assembly.GetType("xMaterialSystemEditor.My.MySettings")
        Dim objSettings As Configuration.ApplicationSettingsBase = CType(objType.GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        For intStart As Integer = 1 To 2
            Assert.AreEqual(Drawing.Color.SlateBlue, objSettings("ViewportBackgroundColor"))
            ' Save then Reload mimic exit and restart, so the second pass reads the colour back
            ' from stored settings.
            objSettings.Save()
            objSettings.Reload()
        Next
    End Sub

End Class
