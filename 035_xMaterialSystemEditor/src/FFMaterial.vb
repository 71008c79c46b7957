' Edits the fixed-function render passes of one material: a spinner picks the pass index, a
' property grid shows that pass and a picture box previews its texture. Assigning Material resets
' the spinner and calls SetupPasses, which sets the spinner's range and refreshes the view through
' nudPass_ValueChanged. The texture and pass buttons change the material and then refresh the view
' through that same handler. Each preview image is disposed once the picture box no longer holds
' it, and mstrGraphics is passed on to ReloadTexture when a texture file is chosen.
Imports xMaterialSystem
Imports System.Drawing

Public Class FFMaterial
    Private mobjMaterial As xMaterialSystem.FFMaterial
    Friend mstrGraphics As String = String.Empty

    Public Property Material() As xMaterialSystem.FFMaterial
        Get
            Return mobjMaterial
        End Get
        Set(ByVal value As xMaterialSystem.FFMaterial)
            mobjMaterial = value
            ' Resetting to 0 first keeps the value valid when the new material has fewer passes
            ' than the old one.
            nudPass.Value = 0
            If (Not (mobjMaterial Is Nothing)) Then SetupPasses()
        End Set
    End Property

    Private Sub SetupPasses()
        If (mobjMaterial.Passes.Count = 0) Then
            nudPass.Enabled = False
            nudPass.Maximum = 0
            ' The old image is taken before the box is cleared and disposed only after the box
            ' stops referencing it.
            Dim oldImage As Image = pbTexture.Image
            pbTexture.Image = Nothing
            If (Not (oldImage Is Nothing)) Then oldImage.Dispose()
            pgProps.SelectedObject = Nothing
        Else
            nudPass.Enabled = True
            nudPass.Maximum = mobjMaterial.Passes.Count - 1
            ' Shows the selected pass also where the number stays the same (a first pass, another
            ' material), which raises no ValueChanged.
            nudPass_ValueChanged(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Default indexer over the material's passes; without a material it reads as Nothing and
    ''' ignores writes.
    ''' </summary>
    Default Public Property Pass(ByVal Index As Integer) As FFRenderPass
        Get
            If (Not (mobjMaterial Is Nothing)) Then
                Return mobjMaterial.Passes(Index)
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal value As FFRenderPass)
            If (Not (mobjMaterial Is Nothing)) Then
                mobjMaterial.Passes(Index) = value
            End If
        End Set
    End Property

    Private Sub nudPass_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudPass.ValueChanged
        If (mobjMaterial Is Nothing) Then Exit Sub
        If (mobjMaterial.Passes.Count = 0) Then Exit Sub

        Dim ff As xMaterialSystem.FFRenderPass = Pass(nudPass.Value)

        If (Not (ff.Texture Is Nothing)) Then
            Dim oldImage As Image = pbTexture.Image
            ' The texture is saved as PNG into a stream and then copied into a second Bitmap, so
            ' the shown image does not depend on the stream that the Using block closes.
            Using gs As Microsoft.DirectX.GraphicsStream = Microsoft.DirectX.Direct3D.TextureLoader.SaveToStream(Microsoft.DirectX.Direct3D.ImageFileFormat.Png, ff.Texture)
                Using tmp As New Bitmap(gs)
                    pbTexture.Image = New Bitmap(tmp)
                End Using
            End Using
            If (Not (oldImage Is Nothing)) Then oldImage.Dispose()
        Else
            Dim oldImage As Image = pbTexture.Image
            pbTexture.Image = Nothing
            If (Not (oldImage Is Nothing)) Then oldImage.Dispose()
        End If

        pgProps.SelectedObject = ff
    End Sub

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        If (mobjMaterial Is Nothing) Then Exit Sub
        If (mobjMaterial.Passes.Count = 0) Then Exit Sub

        Using sel As New OpenFileDialog
            If (sel.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
                ' Assigning to CustomFFRenderPass requires the selected pass to be of that type.
                Dim ff As CustomFFRenderPass = Pass(nudPass.Value)
                ff.TextureFile = sel.FileName
                ff.ReloadTexture(mstrGraphics)
                nudPass_ValueChanged(Me, Nothing)
            End If
        End Using
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        If (mobjMaterial Is Nothing) Then Exit Sub
        If (mobjMaterial.Passes.Count = 0) Then Exit Sub

        Dim ff As CustomFFRenderPass = Pass(nudPass.Value)
        ' The texture is disposed before its reference is dropped, so its resources are released
        ' rather than left to the collector.
        If (Not (ff.Texture Is Nothing)) Then ff.Texture.Dispose()
        ff.Texture = Nothing
        ff.TextureFile = String.Empty
        nudPass_ValueChanged(Me, Nothing)
    End Sub

    Private Sub btnAddPass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPass.Click
        If (mobjMaterial Is Nothing) Then Exit Sub

        'Create a new pass
        Dim rp As New CustomFFRenderPass
        mobjMaterial.Passes.Add(rp)

        SetupPasses()

        ' Maximum is Count - 1; with three passes the value becomes 2, which selects the new pass.
        nudPass.Value = nudPass.Maximum
        ' With a single pass the value stays at 0, so ValueChanged will not fire.
        If (mobjMaterial.Passes.Count = 1) Then nudPass_ValueChanged(Me, Nothing)
    End Sub

    Private Sub btnRemovePass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemovePass.Click
        If (mobjMaterial Is Nothing) Then Exit Sub
        If (mobjMaterial.Passes.Count = 0) Then Exit Sub

        Dim p As FFRenderPass = Pass(nudPass.Value)
        p.Dispose()
        ' Removing the last of three passes at index 2 lowers Maximum to 1 in SetupPasses, and the
        ' spinner then moves to pass 1.
        mobjMaterial.Passes.RemoveAt(nudPass.Value)

        SetupPasses()

        nudPass_ValueChanged(Me, Nothing)
    End Sub
End Class
