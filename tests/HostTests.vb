Imports System.IO
Imports System.Windows.Forms
Imports NUnit.Framework

<TestFixture>
Public Class HostTests

    ''' <summary>
    ''' The path is resolved beside the running executable, so the Examples folder and its list must
    ''' sit next to it.
    ''' </summary>
    Private ReadOnly mstrExamples As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "Examples")

    ' Starts the host's list window as Main does and gives back the names it lists.
    Private Function ListExamples(ByRef Title As String) As String()
        ' The form is disposed on leaving, after its names are read. Show raises its Load event
        ' before the caption and list are read.
        Using objHost As New DX9Tools_Tester.MainForm
            objHost.Show()
            Title = objHost.Text
            ' The first ListView on the form is taken as the list of examples.
            Dim objList As ListView = objHost.Controls.OfType(Of ListView)().First()
            Return objList.Items.Cast(Of ListViewItem)().Select(Function(I) I.Text).ToArray()
        End Using
    End Function

    <Test>
    Public Sub HostListsEveryShippedExampleWhoseFileIsBuilt()
        ' Each nonblank line has the form "file*class", with the file relative to the Examples
        ' folder. RemoveEmptyEntries drops blank lines.
        Dim strLines() As String = File.ReadAllText(Path.Combine(mstrExamples, "Examples.txt")).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        ' Only the part before the asterisk is checked, so a line counts when its assembly file
        ' exists, whether or not its class loads.
        Dim intBuilt As Integer = strLines.Count(Function(L) File.Exists(Path.Combine(mstrExamples, L.Substring(0, L.IndexOf("*")))))
        Dim strTitle As String = Nothing
        Dim strNames() As String = ListExamples(strTitle)
        Assert.AreEqual("DX9Tools Tester (" & intBuilt & " examples)", strTitle)
        Assert.Contains("Strip Organizer", strNames)
        Assert.Contains("Track Animation", strNames)
    End Sub

    <Test>
    Public Sub HostSkipsMissingFilesAndClassesThatFailToLoad()
        Dim strFile As String = Path.Combine(mstrExamples, "Examples.txt")
        Dim strShipped As String = File.ReadAllText(strFile)
        Try
            ' The list has five lines: a good entry, a missing file, an existing file with a
            ' missing class, an empty line, and a good entry from another assembly. Only the first
            ' and last survive, in file order, which gives the two names and the count of 2 below.
            File.WriteAllText(strFile, "../DX9ToolsTester.exe*DX9Tools_Tester.LikeOperator" & vbCrLf & _
                "../NoSuchFile.dll*NoSuch.Example" & vbCrLf & _
                "../DX9ToolsTester.exe*DX9Tools_Tester.NoSuchExample" & vbCrLf & vbCrLf & _
                "../xSceneLookUpTester.dll*xSceneLookUp_Tester.StripTester" & vbCrLf)
            Dim strTitle As String = Nothing
            Assert.AreEqual(New String() {"Like Operator", "Strip Organizer"}, ListExamples(strTitle))
            Assert.AreEqual("DX9Tools Tester (2 examples)", strTitle)
        Finally
            ' The shipped list is written back even when an assertion fails, so the other test
            ' still sees the original entries.
            File.WriteAllText(strFile, strShipped)
        End Try
    End Sub

    <Test>
    Public Sub ExamplesCollectionSwapsAndRemovesInOrder()
        Dim objItems() As DXTTesterExt.IExample = {New DX9Tools_Tester.LikeOperator, New DX9Tools_Tester.CardInfo, New DX9Tools_Tester.ModeDetect, New DX9Tools_Tester.GimbleLock}
        Dim objList As New DX9Tools_Tester.ExamplesCollection
        For Each objItem As DXTTesterExt.IExample In objItems
            objList.Add(objItem)
        Next
        ' Swap exchanges the positions of the two given items, so the order 0,1,2,3 becomes
        ' 0,3,2,1.
        objList.Swap(objItems(1), objItems(3))
        Assert.AreEqual(New Object() {objItems(0), objItems(3), objItems(2), objItems(1)}, objList.Cast(Of Object)().ToArray())
        ' The indices refer to positions before any removal: removing 1 and 3 from 0,3,2,1 leaves
        ' 0,2. Applied one after another, index 3 would no longer exist after the first removal.
        objList.Remove(New Integer() {1, 3})
        Assert.AreEqual(New Object() {objItems(0), objItems(2)}, objList.Cast(Of Object)().ToArray())
    End Sub

    ''' <summary>
    ''' This subclass only exposes the protected DoInit to the test.
    ''' </summary>
    Private Class OpenStripTester
        Inherits xSceneLookUp_Tester.StripTester
        Public Sub Init()
            DoInit()
        End Sub
    End Class

    ' Raises a form's input event the way WinForms does, through its protected On... method.
    Private Function Send(ByVal Form As Form, ByVal Method As String, ByVal e As EventArgs) As Integer
        ' ExamplesTests.Send raises the event. The form's caption then ends in a number after its
        ' last colon, and that number is parsed and returned.
        ExamplesTests.Send(Form, Method, e)
        Return CInt(Form.Text.Substring(Form.Text.LastIndexOf(":") + 1))
    End Function

    <Test>
    Public Sub StripTesterSpaceCyclesQueryModes()
        Dim objTester As New OpenStripTester
        objTester.Init()
        ' The form that DoInit just opened is taken to be the last entry in Application.OpenForms.
        Dim objForm As Form = Application.OpenForms(Application.OpenForms.Count - 1)
        Try
            Send(objForm, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 100, 100, 0))
            ' A left-button move at 100,100 and a right-button move at 300,200 set up the query,
            ' and the first mode then reports 1000.
            Dim intAll As Integer = Send(objForm, "OnMouseMove", New MouseEventArgs(MouseButtons.Right, 0, 300, 200, 0))
            ' Each Space moves to the next mode. The assertions rank box above line and point,
            ' with all three positive and under 1000.
            Dim intBox As Integer = Send(objForm, "OnKeyDown", New KeyEventArgs(Keys.Space))
            Dim intLine As Integer = Send(objForm, "OnKeyDown", New KeyEventArgs(Keys.Space))
            Dim intPoint As Integer = Send(objForm, "OnKeyDown", New KeyEventArgs(Keys.Space))
            ' A left-button move to -150,-150 gives a count of 0, and one more Space then returns
            ' to the first mode's 1000.
            Dim intOutside As Integer = Send(objForm, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, -150, -150, 0))
            Assert.AreEqual(1000, intAll)
            Assert.That(intBox, [Is].GreaterThan(intLine).And.GreaterThan(intPoint).And.LessThan(1000))
            Assert.That(intLine, [Is].GreaterThan(0))
            Assert.That(intPoint, [Is].GreaterThan(0))
            Assert.AreEqual(0, intOutside)
            Assert.AreEqual(1000, Send(objForm, "OnKeyDown", New KeyEventArgs(Keys.Space)))
        Finally
            ' The form is closed even when an assertion fails, so it does not stay in OpenForms
            ' for later tests.
            objForm.Close()
        End Try
    End Sub

End Class
