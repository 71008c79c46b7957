Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Shows 100 white point sprites that drift slowly downward and reappear at the top. A click or any
''' key closes the window.
''' </summary>
Public Class PointSprites
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Each point starts inside the cube from -50 to 50 on every axis. The whole array is copied
    ''' into the vertex buffer on each update.
    ''' </summary>
    Private mobjPoints() As CustomVertex.PositionColored 'All the points
    Private mobjVB As DXTools.VertexBuffer

    ''' <summary>
    ''' The field reference is dropped before the named buffer "VB" is removed, so nothing here can
    ''' touch it afterwards. Form handlers are removed only when the form exists.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()

        'Remove reference to vertex buffer
        mobjVB = Nothing

        'Remove the vertex buffer
        DXTools.VertexBuffers.RemoveVertexBuffer("VB", True)

        If (mobjForm IsNot Nothing) Then

            'Remove our event handler
            RemoveHandler mobjForm.Click, AddressOf Me.Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        End If

        'Let our base class do some work
        MyBase.DoCleanUp()

    End Sub

    ''' <summary>
    ''' The arguments are ignored. This scene always runs windowed, on hardware, with a D16 depth
    ''' buffer.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = Direct3D.DepthFormat.D16)

        'Let our base class handle some stuff
        MyBase.DoInit(True, False, Direct3D.DepthFormat.D16)

        'Setup window
        mobjForm.Text = GetName() & " Example"

        'Add event handler
        AddHandler mobjForm.Click, AddressOf Me.Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        'Size it
        ReDim mobjPoints(99)

        'Init each point
        For intA As Integer = 0 To 99

            'Get points
            With mobjPoints(intA)

                'Randomize
                Randomize(Now.Ticks)

                'Init
                .X = -50 + ((Rnd() * 100))
                ' Rnd returns a value from 0 up to but not including 1, so each coordinate falls
                ' in [-50, 50). For example, 0.25 gives -25.
                .Y = -50 + ((Rnd() * 100))
                .Z = -50 + ((Rnd() * 100))
                .Color = System.Drawing.Color.White.ToArgb()

            End With

        Next

        'Create vertex buffer
        DXTools.VertexBuffers.CreateVertexBuffer("VB", mobjPoints(0).GetType(), mobjPoints, Direct3D.Usage.Dynamic Or Direct3D.Usage.Points Or Direct3D.Usage.WriteOnly, Direct3D.Pool.Default, Direct3D.PrimitiveType.PointList)

        'Get reference to vertex buffer
        mobjVB = DXTools.VertexBuffers.ReturnVertexBuffer("VB")

        'Setup camera
        DXTools.Cameras.AddCamera("Cam", 0, 0, -75, 0, 0, 0, 0, 1, 0, 1.5707964F, 1, 1000, True)

        'Load texture
        DXTools.Textures.AddTexture("CBX", LoadResourceImage("CBX.png", "DX9Tools_Tester."))

    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'Close the form
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        'Close the form
        mobjForm.Close()
    End Sub

#Region "IExample Members"

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        'Return a description of this example
        Return "Demonstrates how to draw point sprites."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        'Return nothing
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        'Return the name of the example
        Return "Point Sprites"
    End Function

    Public Sub Run() Implements DXTTesterExt.IExample.Run

        'Init our vars
        DoInit()

        'Get device reference
        Dim objDevice As Direct3D.Device = DXTools.Graphics.GetCurrentD3DDevice()

        'Loop
        While (mobjForm.Created = True)

            'Update all points when it is time
            UpdatePoints()

            'Start scene
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            'Reset world matrix
            DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Identity)

            'Setup device
            With objDevice

                With .RenderState

                    'No need for the z-buffer to be cleared
                    .ZBufferWriteEnable = False

                    'Turn on transparency
                    .AlphaBlendEnable = True

                    'Enable point sprites
                    .SourceBlend = Direct3D.Blend.SourceAlpha
                    ' With point scaling on, Direct3D sizes each sprite as viewport height *
                    ' PointSize * sqrt(1 / (A + B*d + C*d^2)). At the camera distance of 75 the
                    ' factor is sqrt(1 / 5700), about 0.0132. The result is clamped between
                    ' PointSizeMin and PointSizeMax.
                    .DestinationBlend = Direct3D.Blend.DestinationAlpha
                    .Lighting = False
                    .PointSpriteEnable = True
                    .PointScaleEnable = True
                    .PointSize = 100
                    ' The upper clamp comes from the device caps, so the largest sprite size
                    ' depends on the hardware.
                    .PointSizeMax = objDevice.DeviceCaps.MaxPointSize()
                    .PointSizeMin = 1
                    .PointScaleA = 0
                    .PointScaleB = 1
                    .PointScaleC = 1

                End With

            End With

            'Draw vertex buffer
            DXTools.DrawingHelpers.DrawVertexBuffer("VB", "CBX", 0)

            'Re-enable lighting
            With objDevice.RenderState

                ' These states stay on the device after the draw. Resetting them keeps the text
                ' and the next frame's clear from drawing as sprites or with blending.
                .PointSpriteEnable = False
                .PointScaleEnable = False
                .Lighting = True

                'No need for the z-buffer to be cleared
                .ZBufferWriteEnable = True

                'Turn off transparency
                .AlphaBlendEnable = False

            End With

            'Draw a user message
            DXTools.DrawingHelpers.DrawText("Click or press any key to exit...", 50, 50)

            'End scene
            DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)

            'Let windows do other work
            Application.DoEvents()

        End While

        'Clean up
        DoCleanUp()

    End Sub

#End Region

    ''' <summary>
    ''' Runs at most once every 333,333 ticks. A tick is 100 ns, so that is 33.3 ms, about 30
    ''' updates per second. The Static value starts at 0, so the first call always updates.
    ''' </summary>
    Public Sub UpdatePoints()

        'Last time the points were updated
        Static mlngLastUpdate As Long

        'Has it been 1/30 of a second since our last update?
        If (Now.Ticks > (mlngLastUpdate + 333333)) Then

            'Update all points
            For intA As Integer = 0 To mobjPoints.Length - 1

                ' PositionColored is a structure, so this is a copy. The changes take effect only
                ' after the store back into the array below.
                Dim objPoint As CustomVertex.PositionColored = mobjPoints(intA)

                'Randomize
                Randomize(Now.Ticks)

                'Move the point down
                objPoint.Y -= 0.05F

                'Is it below the threshold?
                If (objPoint.Y < -50) Then

                    'Move back to the top
                    objPoint.X = -50 + ((Rnd() * 100))
                    ' A point falls 0.05 per update, so crossing the 100 units from top to bottom
                    ' takes 2000 updates, about 67 seconds.
                    objPoint.Y = 50
                    objPoint.Z = -50 + ((Rnd() * 100))

                End If

                ' Writes the changed copy back; without this, no point would ever move.
                mobjPoints(intA) = objPoint

            Next

            'Update the vertex buffer
            mobjVB.Buffer.SetData(mobjPoints, 0, Direct3D.LockFlags.Discard)

            'Update when we last updated
            mlngLastUpdate = Now.Ticks()

        End If

    End Sub

End Class
