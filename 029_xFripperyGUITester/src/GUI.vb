' Runs an xFrippery GUI demo inside a DirectX window. DoInit creates the device and the material
' system, loads the control tree from the embedded SampleGUI.xml, registers one DXTools font per
' distinct control Font, and builds a unit quad. Run then draws every frame: each visible
' control's material is rendered through mobjMS, and its handlers place the quad over the
' control's screen rectangle and draw it, after which the control's text is drawn with its
' registered font. Mouse events on the form are passed to mobjGUI, whose own events update the
' title bar and toggle a test button's anchors. DoCleanUp unhooks the handlers, disposes the
' objects and restores the text format.
Option Explicit On
Option Strict On


Imports System.Drawing

Imports Microsoft.DirectX

Public Class GUI
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Holds the root control collection; its MouseDown, MouseMove and MouseUp events are handled
    ''' at the end of this class through WithEvents.
    ''' </summary>
    Private WithEvents mobjGUI As xFrippery.InputHandler
    ''' <summary>
    ''' Loads effects and materials, and raises the events below for loading files, setting effect
    ''' parameters and drawing each pass.
    ''' </summary>
    Private WithEvents mobjMS As xMaterialSystem.MaterialSystem

    ''' <summary>
    ''' Declares a position plus one texture coordinate, matching the quad vertex layout; it is set
    ''' on the device in DoInit and disposed in DoCleanUp.
    ''' </summary>
    Private mobjDecl As Direct3D.VertexDeclaration

    ''' <summary>
    ''' Prefix passed to LoadResource along with every file name.
    ''' </summary>
    Private ResName As String = "xFrippery_GUITester."

    ''' <summary>
    ''' Maps each Font used by a control to the GUID string under which DXTools created that font,
    ''' with one entry per distinct key.
    ''' </summary>
    Private mobjFonts As Dictionary(Of Font, String)

    ''' <summary>
    ''' DrawControl sets the DXTools text format for each control; the format found at start is put
    ''' back on clean-up, so examples run after this one draw their text as before.
    ''' </summary>
    Private mobjTextFormat As Direct3D.DrawTextFormat

    ''' <summary>
    ''' Each frame sets a projection from the client rectangle, with a near plane of 0 and a far
    ''' plane of 10000, draws the control trees in collection order and presents; the loop ends once
    ''' the form is destroyed.
    ''' </summary>
    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit(True, False, Direct3D.DepthFormat.D16)

        While mobjForm.Created

            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
            DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0.0F, 10000.0F)
            ' All quads lie at z = 0, so with depth testing off, draw order alone decides overlap:
            ' later controls and children paint over earlier ones.
            DXTools.Graphics.EnableZBuffer(False)

            Dim C As xFrippery.Control

            For i As Integer = 0 To mobjGUI.Controls.Count - 1
                C = mobjGUI.Controls(i)
                DrawControl(C)
            Next

            DXTools.Graphics.EnableZBuffer(True)
            DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)

            ' Pumping messages here is what delivers mouse, resize and close events; without it
            ' Created would never turn false.
            Application.DoEvents()
        End While

        DoCleanUp()
    End Sub

    ''' <summary>
    ''' Draws depth-first: the control's material, then its text, then its children, so children
    ''' appear on top of their parent.
    ''' </summary>
    Private Sub DrawControl(ByVal Ctrl As xFrippery.Control)
        ' Starts at zero on every call, so each case yields exactly one vertical and one
        ' horizontal flag; all nine ContentAlignment values are covered.
        Dim Format As Direct3D.DrawTextFormat

        Dim FontID As String

        If (Ctrl.Visible) Then
            ' Ctrl is passed as the sender, which lets mobjMS_SetupEffect read its size and
            ' position before mobjMS_BeginRenderingPass draws the quad.
            mobjMS.RenderEffect(Ctrl, Ctrl.Material, Direct3D.FX.None)

            Select Case Ctrl.TextAlignment
                Case ContentAlignment.BottomCenter
                    Format = Format Or Direct3D.DrawTextFormat.Bottom Or Direct3D.DrawTextFormat.Center
                Case ContentAlignment.BottomLeft
                    Format = Format Or Direct3D.DrawTextFormat.Bottom Or Direct3D.DrawTextFormat.Left
                Case ContentAlignment.BottomRight
                    Format = Format Or Direct3D.DrawTextFormat.Bottom Or Direct3D.DrawTextFormat.Right
                Case ContentAlignment.MiddleCenter
                    Format = Format Or Direct3D.DrawTextFormat.VerticalCenter Or Direct3D.DrawTextFormat.Center
                Case ContentAlignment.MiddleLeft
                    Format = Format Or Direct3D.DrawTextFormat.VerticalCenter Or Direct3D.DrawTextFormat.Left
                Case ContentAlignment.MiddleRight
                    Format = Format Or Direct3D.DrawTextFormat.VerticalCenter Or Direct3D.DrawTextFormat.Right
                Case ContentAlignment.TopCenter
                    Format = Format Or Direct3D.DrawTextFormat.Top Or Direct3D.DrawTextFormat.Center
                Case ContentAlignment.TopLeft
                    Format = Format Or Direct3D.DrawTextFormat.Top Or Direct3D.DrawTextFormat.Left
                Case ContentAlignment.TopRight
                    Format = Format Or Direct3D.DrawTextFormat.Top Or Direct3D.DrawTextFormat.Right
            End Select

            ' The formatting is global in DXTools, so it must be set before each control's
            ' DrawText.
            DXTools.Fonts.SetFontFormatting(Format)

            Dim R As RectangleF = Ctrl.Bounds

            If (Ctrl.Font IsNot Nothing) Then
                ' The Font must already have been registered by BuildFonts; otherwise the
                ' dictionary indexer throws.
                FontID = mobjFonts(Ctrl.Font)

                Dim pt1, pt2 As PointF

                ' Converts the local corners (0,0) and (Width,Height) to screen coordinates; CInt
                ' then rounds half to even, so 10.5 becomes 10 and 11.5 becomes 12.
                pt1 = Ctrl.PointToScreen(New PointF)
                pt2 = Ctrl.PointToScreen(New PointF(Ctrl.Width, Ctrl.Height))

                Dim r2 As Rectangle = Rectangle.FromLTRB(CInt(pt1.X), CInt(pt1.Y), CInt(pt2.X), CInt(pt2.Y))

                DXTools.DrawingHelpers.DrawText(FontID, Ctrl.Text, r2, Ctrl.TextColor)
            End If
        End If

        ' This loop is outside the Visible check, so the children of a hidden control are still
        ' drawn.
        For i As Integer = 0 To Ctrl.Children.Count - 1
            DrawControl(Ctrl.Children(i))
        Next
    End Sub

    ''' <summary>
    ''' The handlers are removed first so that no form event reaches mobjGUI after it is disposed;
    ''' base clean-up runs last.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()
        If (mobjForm IsNot Nothing) Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
            RemoveHandler mobjForm.MouseDown, AddressOf Form_MouseDown
            RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
            RemoveHandler mobjForm.MouseUp, AddressOf Form_MouseUp
            RemoveHandler mobjForm.Resize, AddressOf Form_Resize
        End If

        mobjFonts.Clear()
        mobjFonts = Nothing

        mobjDecl.Dispose()
        mobjDecl = Nothing

        mobjMS.Dispose()
        mobjMS = Nothing

        mobjGUI.Dispose()
        mobjGUI = Nothing

        ' Puts back the format captured in DoInit.
        DXTools.Fonts.SetFontFormatting(mobjTextFormat)

        MyBase.DoCleanUp()
    End Sub

    ''' <summary>
    ''' Registers fonts for Ctrl and all its descendants, reusing an id while DXTools still returns
    ''' a font for it.
    ''' </summary>
    Private Sub BuildFonts(Optional ByVal Ctrl As xFrippery.Control = Nothing)
        If (Ctrl Is Nothing) Then
            Exit Sub
        End If

        If (Ctrl.Font IsNot Nothing) Then
            Dim FontID As String
            Dim Font As DXTools.Font = Nothing

            ' A Font not yet in the dictionary throws here; the empty Catch leaves Font as Nothing
            ' so that the creation branch runs.
            Try
                FontID = mobjFonts(Ctrl.Font)

                Font = DXTools.Fonts.ReturnFont(FontID)
            Catch
            End Try
            If (Font Is Nothing) Then
                ' A fresh GUID string gives each new font an id that cannot collide with existing
                ' ones.
                Dim gID As Guid = Guid.NewGuid()
                FontID = gID.ToString

                DXTools.Fonts.CreateFont(FontID, Ctrl.Font, False, Font)
                mobjFonts.Add(Ctrl.Font, FontID)
            End If
        End If

        For Each C As xFrippery.Control In Ctrl.Children
            BuildFonts(C)
        Next
    End Sub

    ''' <summary>
    ''' The device type is chosen by the hardware shader check, falling back to software when it
    ''' fails, and depth is always D16, whatever Software and Depth are passed.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = Direct3D.DepthFormat.D16)
        MyBase.DoInit(Windowed, Not DXTools.General.CheckForShaderSupport(Direct3D.DeviceType.Hardware, 0), Direct3D.DepthFormat.D16)

        mobjForm.Text = GetName() & " Example"
        mobjForm.FormBorderStyle = FormBorderStyle.Sizable
        ' Captured before any control changes the formatting, so that DoCleanUp can restore it.
        mobjTextFormat = DXTools.Fonts.GetFontFormatting()

        Dim DevObject As Direct3D.Device = DXTools.Graphics.GetCurrentD3DDevice()

        'Setup material system (simplified code)
        mobjMS = New xMaterialSystem.MaterialSystem(DevObject)
        mobjMS.LoadEffect(LoadResource("Effects.xml", ResName), Direct3D.ShaderFlags.None)
        mobjMS.LoadMaterial(LoadResource("Materials.xml", ResName))

        mobjGUI = New xFrippery.InputHandler
        mobjGUI.Controls = New xFrippery.ControlCollection
        ' Only a non-null, non-empty result is added, so an empty XML leaves Controls empty.
        Dim col As xFrippery.ControlCollection = xFrippery.GUIReader.FromStream(LoadResource("SampleGUI.xml", ResName))

        If (col IsNot Nothing AndAlso col.Count <> 0) Then
            mobjGUI.Controls.Add(col)
        End If

        mobjFonts = New Dictionary(Of Font, String)

        ' Fonts are built after the controls are loaded, because DrawControl's lookup depends on
        ' them.
        For Each C As xFrippery.Control In mobjGUI.Controls
            BuildFonts(C)
        Next


        ' Treats the first top-level control as the background, sized to the client area; this
        ' needs at least one control loaded, and Form_Resize repeats it.
        Dim cBackground As xFrippery.Control = mobjGUI.Controls(0)

        cBackground.Width = mobjForm.ClientSize.Width
        cBackground.Height = mobjForm.ClientSize.Height

        cBackground = Nothing

        ' A unit square from 0 to 1 in fan order, with matching UVs. SetupEffect scales it by
        ' (Width, Height) and moves it to the control's screen point, so a 73×21 control at
        ' (75,50) maps corner (1,1) to (148,71).
        Dim Verts(3) As Direct3D.CustomVertex.PositionTextured

        Verts(0) = New Direct3D.CustomVertex.PositionTextured(0.0F, 0.0F, 0.0F, 0.0F, 0.0F)
        Verts(1) = New Direct3D.CustomVertex.PositionTextured(1.0F, 0.0F, 0.0F, 1.0F, 0.0F)
        Verts(2) = New Direct3D.CustomVertex.PositionTextured(1.0F, 1.0F, 0.0F, 1.0F, 1.0F)
        Verts(3) = New Direct3D.CustomVertex.PositionTextured(0.0F, 1.0F, 0.0F, 0.0F, 1.0F)

        ' The name "VB" is what mobjMS_BeginRenderingPass draws.
        DXTools.VertexBuffers.CreateVertexBuffer("VB", Verts(0).GetType, Verts, Direct3D.Usage.None, Direct3D.Pool.Managed, Direct3D.PrimitiveType.TriangleFan)

        mobjDecl = New Direct3D.VertexDeclaration(DevObject, Direct3D.VertexInformation.DeclaratorFromFormat(Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Texture1))
        DevObject.VertexDeclaration = mobjDecl


        ' With lighting off and no culling, the quad shows the material unshaded whichever way it
        ' winds.
        DXTools.Lights.EnableLighting(False)
        DXTools.Lights.SetAmbientLighting(Color.White)
        DXTools.Graphics.SetCullMode(Direct3D.Cull.None)
        DXTools.Graphics.SetFillMode(Direct3D.FillMode.Solid)

        DXTools.Viewports.SetViewportBackgroundColor(Color.BurlyWood)

        ' These six handlers must match the RemoveHandler calls in DoCleanUp.
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.MouseDown, AddressOf Form_MouseDown
        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        AddHandler mobjForm.MouseUp, AddressOf Form_MouseUp
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        AddHandler mobjForm.Resize, AddressOf Form_Resize
    End Sub

    ''' <summary>
    ''' Replaces the whole collection with a background filling the client rectangle and one child
    ''' button with its own Font.
    ''' </summary>
    Private Sub SetupControls()
        mobjGUI.Controls.Clear()

        Dim temp As New xFrippery.Control

        With temp
            .Bounds = mobjForm.ClientRectangle
            .Material = "BlueSpotlight"
            .Name = "Background"
        End With

        Dim btn As New xFrippery.Control

        With btn
            .Bounds = New System.Drawing.RectangleF(75, 50, 73, 21)
            .Material = "XPButton"
            .Name = "Button1"
            .Text = .Name
            .Font = New System.Drawing.Font("Arial", 12, FontStyle.Regular)
        End With

        temp.Children.Add(btn)

        mobjGUI.Controls.Add(temp)
    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

    End Sub

    ''' <summary>
    ''' Keeps the first top-level control filling the client area, under the same requirement that
    ''' Controls(0) exists.
    ''' </summary>
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As EventArgs)
        Dim cBackground As xFrippery.Control = mobjGUI.Controls(0)

        cBackground.Width = mobjForm.ClientSize.Width
        cBackground.Height = mobjForm.ClientSize.Height

        cBackground = Nothing
    End Sub

    ''' <summary>
    ''' Passes the form's mouse input to mobjGUI, which raises its own events carrying the control
    ''' under the cursor.
    ''' </summary>
    Private Sub Form_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        mobjGUI.DoMouseDown(sender, e)
    End Sub

    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        mobjGUI.DoMouseMove(sender, e)
    End Sub

    Private Sub Form_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        mobjGUI.DoMouseUp(sender, e)
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates how to use the GUI objects provided by xFrippery to create and use GUI's."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "xFrippery GUI"
    End Function

    ''' <summary>
    ''' Draws the quad once per pass, using the matrix set in mobjMS_SetupEffect.
    ''' </summary>
    Private Sub mobjMS_BeginRenderingPass(ByVal sender As Object, ByVal e As xMaterialSystem.RenderPassEventArgs) Handles mobjMS.BeginRenderingPass
        'Draw mesh
        DXTools.DrawingHelpers.DrawVertexBuffer("VB")
    End Sub

    ''' <summary>
    ''' Effect files come from embedded resources under ResName.
    ''' </summary>
    Private Sub mobjMS_LoadEffectFile(ByVal filename As String, ByRef Value As System.IO.Stream) Handles mobjMS.LoadEffectFile
        Dim SR As System.IO.Stream = LoadResource(filename, ResName)

        Value = SR
    End Sub

    ''' <summary>
    ''' Include files are opened from disk by the given path, not from resources; the open stream is
    ''' handed back to the material system.
    ''' </summary>
    Private Sub mobjMS_LoadIncludeFile(ByVal includeType As Direct3D.IncludeType, ByVal filename As String, ByRef Value As System.IO.Stream) Handles mobjMS.LoadIncludeFile
        Dim SR As New System.IO.StreamReader(filename)

        Value = SR.BaseStream
    End Sub

    ''' <summary>
    ''' Only the file name is kept, so textures load from resources whatever directory the material
    ''' names; any failure sets Cancel instead of throwing.
    ''' </summary>
    Private Sub mobjMS_LoadTexture(ByVal File As String, ByRef T As Direct3D.BaseTexture, ByRef Cancel As Boolean) Handles mobjMS.LoadTexture
        Dim TT As Direct3D.BaseTexture = Nothing
        Try
            TT = Direct3D.TextureLoader.FromStream(DXTools.Graphics.GetCurrentD3DDevice(), LoadResource(System.IO.Path.GetFileName(File), ResName))

            T = TT
        Catch
            Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Ignores senders that are not controls. Because DirectX matrices use row vectors, scaling
    ''' applies first, then translation to the screen point, then view and projection.
    ''' </summary>
    Private Sub mobjMS_SetupEffect(ByVal sender As Object, ByVal e As xMaterialSystem.Effect) Handles mobjMS.SetupEffect
        Dim C As xFrippery.Control = Nothing

        If (TypeOf (sender) Is xFrippery.Control) Then
            C = CType(sender, xFrippery.Control)
        Else
            Exit Sub
        End If

        Dim DevObject As Direct3D.Device = DXTools.Graphics.GetCurrentD3DDevice()
        Dim World As Matrix = Matrix.Identity, ScaleM As Matrix = Matrix.Identity
        ScaleM.Multiply(Matrix.Scaling(C.Width, C.Height, 1.0!))

        Dim Pos As PointF = C.PointToScreen(New PointF())

        ScaleM.Multiply(Matrix.Translation(Pos.X, Pos.Y, 0.0!))
        World = ScaleM * DevObject.Transform.View * DevObject.Transform.Projection
        e.Effect.SetValue("WorldViewProjectionMatrix", World)
    End Sub

    Private Sub mobjGUI_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mobjGUI.Click
    End Sub

    Private Sub mobjGUI_KeyDown(ByVal sender As Object, ByVal e As xFrippery.KeyEventArgs) Handles mobjGUI.KeyDown
    End Sub

    Private Sub mobjGUI_KeyPressed(ByVal sender As Object, ByVal e As xFrippery.KeyPressEventArgs) Handles mobjGUI.KeyPressed
    End Sub

    Private Sub mobjGUI_KeyUp(ByVal sender As Object, ByVal e As xFrippery.KeyEventArgs) Handles mobjGUI.KeyUp
    End Sub

    ''' <summary>
    ''' Shows the event in the title, then toggles one anchor flag of btnTest by Xor, depending on
    ''' which named button was pressed (ignoring case and surrounding spaces).
    ''' </summary>
    Private Sub mobjGUI_MouseDown(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs) Handles mobjGUI.MouseDown
        mobjForm.Text = "MouseDown -> " & e.Control.Name & " - X: " & e.X.ToString & " Y: " & e.Y.ToString

        Dim C As xFrippery.Control = mobjGUI.Controls.FindControl("btnTest", True, True)
        If (C IsNot Nothing) Then
            Select Case e.Control.Name.ToLower().Trim()
                Case "btnleft"
                    C.Anchor = C.Anchor Xor AnchorStyles.Left
                Case "btntop"
                    C.Anchor = C.Anchor Xor AnchorStyles.Top
                Case "btnbottom"
                    C.Anchor = C.Anchor Xor AnchorStyles.Bottom
                Case "btnright"
                    C.Anchor = C.Anchor Xor AnchorStyles.Right
            End Select

            ' Assumes lblAnchor exists whenever btnTest does.
            Dim AnchorInfo As xFrippery.Control = mobjGUI.Controls.FindControl("lblAnchor", True, True)
            ' Join adds a space between the parts and the parts carry their own leading space, so
            ' Left plus Top gives "Left  Top  ".
            Dim AnchorText As String() = {"", "", "", ""}

            If ((C.Anchor And AnchorStyles.Left) <> 0) Then
                AnchorText(0) = "Left"
            End If

            If ((C.Anchor And AnchorStyles.Top) <> 0) Then
                AnchorText(1) = " Top"
            End If

            If ((C.Anchor And AnchorStyles.Right) <> 0) Then
                AnchorText(2) = " Right"
            End If

            If ((C.Anchor And AnchorStyles.Bottom) <> 0) Then
                AnchorText(3) = " Bottom"
            End If

            AnchorInfo.Text = String.Join(" ", AnchorText)
        End If
    End Sub

    ''' <summary>
    ''' Only updates the title bar with the control and coordinates.
    ''' </summary>
    Private Sub mobjGUI_MouseMove(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs) Handles mobjGUI.MouseMove
        mobjForm.Text = "MouseMove -> " & e.Control.Name & " - X: " & e.X.ToString & " Y: " & e.Y.ToString
    End Sub

    ''' <summary>
    ''' Same as MouseMove, for the release.
    ''' </summary>
    Private Sub mobjGUI_MouseUp(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs) Handles mobjGUI.MouseUp
        mobjForm.Text = "MouseUp -> " & e.Control.Name & " - X: " & e.X.ToString & " Y: " & e.Y.ToString
    End Sub
End Class
