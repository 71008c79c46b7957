' Measures how many 10000-vertex buffers the current Direct3D device can create, fill and dispose
' within one second, and shows the count in a message box. DoInit opens a form with a waiting
' label. Run takes the device from DXTools and repeats timed runs until the user declines another
' one, then calls DoCleanUp.
Imports Microsoft.DirectX.Direct3D

Public Class CreateVBSpeedTest
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        MyBase.DoInit(Windowed, , DepthFormat.D16)
        With mobjForm
            .Text = "Create VertexBuffer Speed Test Example"
            ' With no control box the form has no close button, so it cannot be closed from its
            ' title bar while the test runs.
            .ControlBox = False
            .MinimizeBox = False
            .MaximizeBox = False
            Dim l As New Label
            l.Name = "lblDesc"
            l.Text = "Please wait while test is running..."
            l.AutoSize = True
            .Controls.Add(l)
        End With
        ' Pumps messages so the form and its label are painted before Run starts its busy loop,
        ' which processes no messages.
        Application.DoEvents()
    End Sub

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim intCount As Integer = 0
        Dim d3dDevice As Microsoft.DirectX.Direct3D.Device
        Dim strResults As String
        ' One second is 10,000,000 ticks, the length of each timed run.
        Dim lngSpan As Long = System.TimeSpan.FromSeconds(1).Ticks
        Dim lngStart As Long
        Dim lngEnd As Long
        Dim vb As VertexBuffer
        ' An upper bound of 9999 gives 10000 default-valued vertices; only the buffer size and
        ' copy cost matter, not the contents.
        Dim lngVBData(9999) As CustomVertex.PositionNormalTextured
        DoInit()
        d3dDevice = DXTools.Graphics.GetCurrentD3DDevice
        lngStart = Now.Ticks
' Jump target for repeat runs; the count and start time are reset so each run is timed on its own.
Start:
        intCount = 0
        lngStart = Now.Ticks
        Do While Now.Ticks < (lngStart + lngSpan)
            ' The buffer size in bytes is 10000 times the PositionNormalTextured stride.
            vb = New Microsoft.DirectX.Direct3D.VertexBuffer(d3dDevice, lngVBData.Length * Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured.StrideSize, 0, CustomVertex.PositionNormalTextured.Format, 1)
            vb.SetData(lngVBData, 0, 0)
            ' Each buffer is disposed at once, so only one exists at a time and the count reflects
            ' whole create, fill and release cycles.
            vb.Dispose()
            vb = Nothing
            intCount += 1
        Loop
        ' The elapsed ticks come out slightly above lngSpan, because the last iteration finishes
        ' after the deadline.
        lngEnd = Now.Ticks - lngStart
        strResults = String.Empty
        ' TotalMilliseconds covers the whole elapsed time, so an elapsed 1.0004 s shows 1000.4 here
        ' while Ticks shows 10,004,000.
        strResults += "Total time (Milli): " + TimeSpan.FromTicks(lngEnd).TotalMilliseconds.ToString + " - (Ticks: " + lngEnd.ToString + ")" + vbNewLine
        strResults += "Total Iterations: " + intCount.ToString + vbNewLine
        strResults += "--------------------------" + vbNewLine
        strResults += "Your system is capable of creating and destroying " + intCount.ToString + " Vertex Buffers every 1 second." + vbNewLine
        strResults += "Would you like to run the test again?"
        ' Yes jumps back to Start for another timed run; No falls through to cleanup.
        If MsgBox(strResults, MsgBoxStyle.Information Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then GoTo Start
        DoCleanUp()
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Calculates how long it takes to create and destroy a series of vertex buffers (10000 verts in size) and populate them in 1 second."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType(), "IBSpeedTest.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Create Vertex Buffer Speed Test"
    End Function
End Class
