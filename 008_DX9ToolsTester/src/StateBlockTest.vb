Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Draws the same quad twice each frame: once under state block 1 (wireframe, no texture) and once
''' under state block 2 (solid, textured).
''' </summary>
Public Class StateBlockTest
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Captured after textures are cleared and fill mode is set to wireframe.
    ''' </summary>
    Private mobjState1 As Direct3D.StateBlock 'State #1
    ''' <summary>
    ''' Captured with "CBX" on stage 0 and solid fill mode.
    ''' </summary>
    Private mobjState2 As Direct3D.StateBlock 'State #2
    ''' <summary>
    ''' Used only in the description text.
    ''' </summary>
    Private Const Iterations As Integer = 10000 'Number of iterations

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        'Close the form
        mobjForm.Close()

    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        'Close the form
        mobjForm.Close()

    End Sub

    ''' <summary>
    ''' Order matters here. Capture records whatever the device holds at that moment, so each
    ''' block's settings must be made between its creation and its Capture call.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = Direct3D.DepthFormat.D16)

        'Let our base class handle some stuff
        MyBase.DoInit(Windowed, False, Direct3D.DepthFormat.D16)

        'Add event handler
        AddHandler mobjForm.Click, AddressOf Me.Form_Click
        ' Lighting and cull mode are changed only after both captures, so neither block contains
        ' these new values.
        AddHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        'Setup ortho mode
        DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle(), 0, 10000)

        'Get reference to device
        Dim objDevice As Direct3D.Device = DXTools.Graphics.GetCurrentD3DDevice()

        'Create state block #1 (all state variables but textures)
        mobjState1 = New Direct3D.StateBlock(objDevice, Direct3D.StateBlockType.All)

        'Clear all textures
        DXTools.Graphics.ClearTextures()

        'Set fill mode
        DXTools.Graphics.SetFillMode(Direct3D.FillMode.WireFrame)

        'Capture data for state block #1
        mobjState1.Capture()

        'Create state block #2 (all state variables but textures)
        mobjState2 = New Direct3D.StateBlock(objDevice, Direct3D.StateBlockType.All)

        'Add texture to the system
        DXTools.Textures.AddTexture("CBX", LoadResourceImage("CBX.png", "DX9Tools_Tester."))

        'Apply texture
        DXTools.Textures.ApplyTexture(0, "CBX")

        'Set fill mode
        DXTools.Graphics.SetFillMode(Direct3D.FillMode.Solid)

        'Capture data for state block #2
        mobjState2.Capture()

        'Turn off lighting
        DXTools.Lights.EnableLighting(False)

        'Don't cull faces
        DXTools.Graphics.SetCullMode(Direct3D.Cull.None)

        'White
        Dim lngWhite As Integer = Color.White.ToArgb()

        'Fill the vertex buffer
        Dim objVerts() As CustomVertex.PositionColored = New CustomVertex.PositionColored() {New CustomVertex.PositionColored(0.0F, 0.0F, 0.0F, lngWhite), New CustomVertex.PositionColored(1.0F, 0.0F, 0.0F, lngWhite), New CustomVertex.PositionColored(1.0F, 1.0F, 0.0F, lngWhite), New CustomVertex.PositionColored(0.0F, 1.0F, 0.0F, lngWhite)}
        ' A unit square drawn as a triangle fan of four vertices, which gives two triangles. Run
        ' scales it by 128 in X and Y, so at offset (50, 50) it covers 50 to 178 on both axes.
        DXTools.VertexBuffers.CreateVertexBuffer("VB", objVerts(0).GetType(), objVerts, 0, Direct3D.Pool.Managed, Direct3D.PrimitiveType.TriangleFan)

    End Sub

    ''' <summary>
    ''' Stage 0 multiplies the texture color by the diffuse color and takes its alpha from diffuse.
    ''' Stage 1 blends its texture over the result using the current alpha.
    ''' </summary>
    Private Sub DoManualSetState()

        'Get device reference
        Dim objDevice As Direct3D.Device = DXTools.Graphics.GetCurrentD3DDevice()

        'Setup color modulate for stage 0
        objDevice.TextureState(0).ColorOperation = Direct3D.TextureOperation.Modulate
        objDevice.TextureState(0).ColorArgument1 = Direct3D.TextureArgument.TextureColor
        objDevice.TextureState(0).ColorArgument2 = Direct3D.TextureArgument.Diffuse

        objDevice.TextureState(0).AlphaOperation = Direct3D.TextureOperation.SelectArg2
        objDevice.TextureState(0).AlphaArgument2 = Direct3D.TextureArgument.Diffuse

        'Setup color modulate an alpha blend for stage 1
        objDevice.TextureState(1).ColorOperation = Direct3D.TextureOperation.BlendCurrentAlpha
        objDevice.TextureState(1).ColorArgument1 = Direct3D.TextureArgument.TextureColor
        objDevice.TextureState(1).ColorArgument2 = Direct3D.TextureArgument.Current

        objDevice.TextureState(1).AlphaOperation = Direct3D.TextureOperation.SelectArg1
        objDevice.TextureState(1).AlphaArgument1 = Direct3D.TextureArgument.TextureColor

        'Disable stage 2
        objDevice.TextureState(2).ColorOperation = Direct3D.TextureOperation.Disable
        ' Disabling stage 2 ends the texture stage cascade, so stages after it are not evaluated.
        objDevice.TextureState(2).AlphaOperation = Direct3D.TextureOperation.Disable

    End Sub

    ''' <summary>
    ''' A single Apply writes every state captured in block 2.
    ''' </summary>
    Private Sub DoStateBlockSetState()
        'Apply state block
        mobjState2.Apply()
    End Sub

    Private Sub DoManualRestoreState()

        'Get device reference
        Dim objDevice As Direct3D.Device = DXTools.Graphics.GetCurrentD3DDevice()

        'Setup color modulate for stage 0
        objDevice.TextureState(0).ColorArgument2 = Direct3D.TextureArgument.Diffuse

        objDevice.TextureState(0).AlphaOperation = Direct3D.TextureOperation.SelectArg2
        objDevice.TextureState(0).AlphaArgument2 = Direct3D.TextureArgument.Diffuse

        'Setup color modulate an alpha blend for stage 1
        objDevice.TextureState(1).ColorOperation = Direct3D.TextureOperation.BlendCurrentAlpha
        objDevice.TextureState(1).ColorArgument1 = Direct3D.TextureArgument.TextureColor
        objDevice.TextureState(1).ColorArgument2 = Direct3D.TextureArgument.Current

        objDevice.TextureState(1).AlphaOperation = Direct3D.TextureOperation.SelectArg1
        objDevice.TextureState(1).AlphaArgument1 = Direct3D.TextureArgument.TextureColor

        'Disable stage 2
        objDevice.TextureState(2).ColorOperation = Direct3D.TextureOperation.Disable
        objDevice.TextureState(2).AlphaOperation = Direct3D.TextureOperation.Disable

    End Sub

    ''' <summary>
    ''' Returns the device to block 1's captured state with a single call.
    ''' </summary>
    Private Sub DoStateBlockRestoreState()
        'Apply state block
        mobjState1.Apply()
    End Sub

#Region "IExample Members"

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        'Return a description of this example
        Return "Calculates how long it takes manually set device states verses how long it takes using state blocks. Will run the loop " & Iterations.ToString() & " times."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        'Get image from resource
        Return New System.Drawing.Bitmap(Me.GetType(), "StateBlock.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        'Return the name of the example
        Return "StateBlock Speed Test"
    End Function

    ''' <summary>
    ''' Applying block 1 at the start of each frame makes every frame begin from the same device
    ''' state, whatever block 2 left behind.
    ''' </summary>
    Public Sub Run() Implements DXTTesterExt.IExample.Run

        'Init our vars
        DoInit()

        'Loop
        While (mobjForm.Created = True)

            'Start scene
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            'Matrix
            Dim objMatrix As Matrix = Matrix.Identity

            'Scale up
            objMatrix.Multiply(Matrix.Scaling(128, 128, 1))

            '**************************************** Begin state block #1

            'Apply state block
            mobjState1.Apply()

            '*** Start render code

            'Draw vertex buffer
            DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Multiply(objMatrix, Matrix.Translation(50, 50, 0)))

            'Draw vertex buffer
            DXTools.DrawingHelpers.DrawVertexBuffer("VB")

            '**************************************** Begin stand alone block

            '*** Start render code

            'Apply state block
            mobjState2.Apply()

            'Draw vertex buffer
            DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Multiply(objMatrix, Matrix.Translation(250, 50, 0)))

            'Draw vertex buffer
            DXTools.DrawingHelpers.DrawVertexBuffer("VB", "CBX", 0)

            'End scene
            DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)

            '*** End render code

            'Let windows do other work
            Application.DoEvents()

        End While

        'Clean up
        DoCleanUp()

    End Sub

#End Region

    ''' <summary>
    ''' The state blocks are disposed without a check, so DoInit must have created them before this
    ''' runs.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()

        'Remove our event handler
        If (mobjForm IsNot Nothing) Then

            'Remove our event handler
            RemoveHandler mobjForm.Click, AddressOf Me.Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        End If

        'Remove references to state blocks
        mobjState1.Dispose()
        ' Cleared so later code cannot use a disposed block.
        mobjState1 = Nothing

        mobjState2.Dispose()
        mobjState2 = Nothing

        'Let our base class do some work
        MyBase.DoCleanUp()

    End Sub

End Class
