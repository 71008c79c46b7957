' Hosts a launcher window that lists example objects loaded at startup and runs the one the user
' picks. The load handler reads Examples\Examples.txt beside the executable, creates each named
' class from its assembly file and stores it in mobjExamples. The key returned for each example is
' kept in its list item's Tag. The timer, selection and click handlers all look the example up
' again by that Tag, and closing the form disposes the collection.
Imports System.Collections.Specialized
Imports System.IO
Imports DXTTesterExt

Public Class MainForm

    <STAThread()> _
    Shared Sub Main()
        Application.Run(My.Forms.MainForm)
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private mobjExamples As New ExamplesCollection
    ''' <summary>
    ''' Tick count of the last run, used to ignore a run that comes less than half a second after
    ''' the previous one or after startup.
    ''' </summary>
    Private mlngLastRunTime As Long

    Private Sub Main_Load( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs _
    ) Handles MyBase.Load

        ' Seeding this with the load time means a click within 0.5 s of startup does not run an
        ' example.
        mlngLastRunTime = Now.Ticks

        Dim objDefaultPath As New StringCollection

        objDefaultPath.Add(Application.ExecutablePath)

        Dim strPath As String = Path.GetDirectoryName(Application.ExecutablePath)

        strPath = Path.Combine(strPath, "Examples")

        If Directory.Exists(strPath) Then


            Dim strBuffer As String = String.Empty


            strBuffer = My.Computer.FileSystem.ReadAllText(Path.Combine(strPath, "Examples.txt"))

            Dim objLines As New StringCollection

            ' Only CrLf separates lines, so a file with bare LF endings is read as one long entry.
            objLines.AddRange(Split(strBuffer, ControlChars.CrLf))

            While objLines.Count > 0

                objLines(0) = objLines(0).Trim

                If Not objLines(0).Trim = String.Empty Then

                    Dim strFileName As String = String.Empty


                    Dim strClass As String = String.Empty

                    ' Each entry has the form file*class: "Demo.dll*Demo.Example" gives the file
                    ' Demo.dll in the Examples folder and the class Demo.Example.
                    strFileName = objLines(0).Substring(0, objLines(0).IndexOf("*"))
                    strClass = objLines(0).Substring(objLines(0).IndexOf("*") + 1)

                    Dim objTo As System.Object = Nothing

                    Try

                        ' Any failure to load the assembly or create the class is swallowed, which
                        ' leaves objTo as Nothing so the entry is skipped.
                        objTo = AppDomain.CurrentDomain.CreateInstanceFromAndUnwrap(Path.Combine(strPath, strFileName), strClass)


                    Catch
                    End Try

                    If Not objTo Is Nothing Then

                        Dim objExample As IExample

                        objExample = CType(objTo, IExample)

                        Dim objListItem As New ListViewItem(objExample.GetName)

                        If Not objExample.GetImage Is Nothing Then

                            objListItem.ImageIndex = imlPics.Images.Add(objExample.GetImage, imlPics.TransparentColor)

                        End If

                        ' The value returned by Add is later passed back to Item through CInt, so
                        ' it serves as the example's key in the collection.
                        objListItem.Tag = mobjExamples.Add(objExample)

                        lvExamples.Items.Add(objListItem)

                    End If

                End If

                objLines.RemoveAt(0)

            End While

        End If

        Me.Show()

        lvExamples.Focus()

        Me.Text &= " (" + lvExamples.Items.Count.ToString + " examples)"

    End Sub

    Private Sub tmrDescription_Tick( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs _
    ) Handles tmrDescription.Tick

        If lvExamples.Items.Count = 0 Then Exit Sub

        Dim objPoint As Drawing.Point = lvExamples.PointToClient(MousePosition)

        Dim objMouseItem As ListViewItem = lvExamples.GetItemAt(objPoint.X, objPoint.Y)

        If Not objMouseItem Is Nothing Then

            lblDescription.Text = mobjExamples.Item(CInt(objMouseItem.Tag)).GetDescription

        ElseIf lvExamples.SelectedItems.Count = 0 Then

            ' When the mouse is over no item, the text is cleared only if nothing is selected;
            ' otherwise the selected example's description, set by the selection handler, stays.
            lblDescription.Text = ""

        End If

    End Sub

    Private Sub lvExamples_SelectedIndexChanged( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs _
    ) Handles lvExamples.SelectedIndexChanged

        If lvExamples.SelectedItems Is Nothing Then

            lblDescription.Text = ""

        ElseIf lvExamples.SelectedItems.Count = 0 Then

            lblDescription.Text = ""

        Else
            Dim objItem As ListViewItem = lvExamples.SelectedItems(0)

            lblDescription.Text = mobjExamples.Item(CInt(objItem.Tag)).GetDescription

        End If

    End Sub

    Private Sub Main_Closing( _
      ByVal sender As Object, _
      ByVal e As System.ComponentModel.CancelEventArgs _
    ) Handles MyBase.Closing

        mobjExamples.Dispose()
        mobjExamples = Nothing

    End Sub

    Private Sub lvExamples_Click( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs _
    ) Handles lvExamples.Click

        ' The list holds the mouse until its Click returns, so a click runs the example after that.
        If sender Is lvExamples Then
            ' The re-posted call passes Me as the sender, so on that second pass the code below
            ' runs.
            Me.BeginInvoke(New EventHandler(AddressOf lvExamples_Click), Me, e)
            Exit Sub
        End If

        If lvExamples.SelectedItems Is Nothing Then Exit Sub

        If lvExamples.SelectedItems.Count = 0 Then Exit Sub

        Dim objItem As ListViewItem = lvExamples.SelectedItems(0)

        Me.Hide()
        tmrDescription.Stop()

        Dim objExample As IExample = mobjExamples.Item(CInt(objItem.Tag))

        ' 5,000,000 ticks of 100 ns each is 0.5 seconds, and the time is recorded after Run
        ' returns, so the gap is measured from the end of the previous run.
        If Now.Ticks > mlngLastRunTime + 5000000 Then
            objExample.Run()
            mlngLastRunTime = Now.Ticks
        End If
        objExample = Nothing

        tmrDescription.Start()

        Me.Show()

    End Sub


    Private Sub btnExit_Click( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs _
    ) Handles btnExit.Click

        Me.Close()

    End Sub

    Private Sub lvExamples_KeyUp( _
      ByVal sender As Object, _
      ByVal e As System.Windows.Forms.KeyEventArgs _
    ) Handles lvExamples.KeyUp

        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter runs the selected example directly, because passing Me as the sender skips
                ' the re-posting step.
                lvExamples_Click(Me, Nothing)
        End Select

    End Sub

End Class
