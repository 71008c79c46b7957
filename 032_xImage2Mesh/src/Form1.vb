' Turns a loaded bitmap into script text describing a flat triangle mesh with one multi-material.
' Generate first collects the image's distinct colours and writes a numbered sub-material for
' each, then writes a vertex grid and two triangles per pixel whose material IDs point back into
' that colour list. The colour list is shared state, so it must be rebuilt before the faces are
' built. Save and Save As write the script text box to disk and remember the chosen path.
Imports System.Text

Public Class Form1
    ''' <summary>
    ''' Distinct pixel colours in order of discovery; a colour's position plus one is both its
    ''' sub-material number and the material ID of every face it covers.
    ''' </summary>
    Private mobjUsedColors As New List(Of Color)
    ''' <summary>
    ''' Distance between neighbouring vertices, so vertex (3,2) lands at [30,20,0].
    ''' </summary>
    Private mintSpacing As Integer = 10
    Private mstrFilename As String = String.Empty

    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        OpenFileDialog1.FileName = ""

        If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' Held so the previous bitmap is disposed only after the new one has replaced it in
            ' the picture box.
            Dim objOldImage As Image = pbImage.Image
            Try
                pbImage.Image = New Bitmap(OpenFileDialog1.FileName)
            Catch
                MsgBox("Problem loading image!", MsgBoxStyle.Exclamation)
                ' A failed load leaves no image, so Generate does nothing until a valid file is
                ' opened.
                pbImage.Image = Nothing
            End Try
            If objOldImage IsNot Nothing Then objOldImage.Dispose()
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub btnGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerate.Click
        If pbImage.Image Is Nothing Then Exit Sub

        lbStatus.Items.Clear()
        txtScript.Clear()
        ' Must run first: it fills the colour list that face material IDs index, and writes the
        ' mat definition that the script's last line assigns.
        CalcNumColors()
        BuildMeshData()
    End Sub

    Private Sub BuildMeshData()
        Dim objImage As Bitmap = CType(pbImage.Image, Bitmap)

        lbStatus.Items.Add("Building Mesh Data ...")

        pbStatus.Value = 0
        pbStatus.Maximum = objImage.Width * objImage.Height * 2

        'build mesh 
        Dim _
            SB_Face As StringBuilder, _
            SB_MatIDs As New StringBuilder("materialIDS:#("), _
            SB_Vertts As New StringBuilder("vertices:#(")

        SB_Face = New StringBuilder("faces:#(")

        lbStatus.Items.Add("... Building vertex data ...")
        ' Inclusive bounds give one more vertex than pixels in each direction,
        ' (Width+1)*(Height+1) corners in all; vertex (x,y) has 1-based index y*(Width+1)+x+1.
        For y = 0 To objImage.Height
            For x = 0 To objImage.Width
                SB_Vertts.Append("[" & (x * mintSpacing).ToString & "," & (y * mintSpacing).ToString & ",0],")
                pbStatus.PerformStep()
            Next
        Next
        ' Drops the trailing comma before closing the array.
        SB_Vertts.Remove(SB_Vertts.Length - 1, 1)
        SB_Vertts.Append(")")

        lbStatus.Items.Add("... done ...")
        lbStatus.Items.Add("... Building face data ...")

        ' Starting indices for pixel (0,0): iBottom is corner (0,0), iRight corner (1,0), and
        ' iLeft corner (0,1), one vertex row further on.
        Dim _
            iLeft As Integer = objImage.Width + 2, _
            iBottom As Integer = 1, _
            iRight As Integer = 2, _
            strFace As String, _
            objPixCol As Color, _
            idx As Integer


        For y = 0 To objImage.Height - 1
            For x = 0 To objImage.Width - 1
                objPixCol = objImage.GetPixel(x, y)
                idx = mobjUsedColors.IndexOf(objPixCol) + 1

                strFace = String.Empty
                strFace &= iLeft.ToString & ","
                strFace &= iBottom.ToString & ","
                strFace &= iRight.ToString
                ' Each pixel becomes two triangles sharing the iLeft to iRight diagonal; in a 2x2
                ' image pixel (0,0) gives [4,1,2] and [4,2,5].
                SB_Face.Append("[" & strFace & "],")
                ' One material ID per face, so both triangles carry the pixel's colour.
                SB_MatIDs.Append(idx.ToString & ",")

                strFace = String.Empty
                strFace &= iLeft.ToString & ","
                strFace &= iRight.ToString & ","
                strFace &= (iLeft + 1).ToString
                SB_Face.Append("[" & strFace & "],")
                SB_MatIDs.Append(idx.ToString & ",")

                iLeft += 1
                iBottom += 1
                iRight += 1
                pbStatus.PerformStep()
            Next
            ' Skips the row's last vertex, which has no pixel to its right; in the 2x2 example
            ' pixel (0,1) then starts at [7,4,5].
            iLeft += 1
            iBottom += 1
            iRight += 1
        Next
        lbStatus.Items.Add("... done ...")
        SB_Face.Remove(SB_Face.Length - 1, 1)
        SB_Face.Append(")")
        SB_MatIDs.Remove(SB_MatIDs.Length - 1, 1)
        SB_MatIDs.Append(")")

        txtScript.AppendText("tmpmesh = mesh " & _
                             SB_Vertts.ToString & " " & _
                             SB_Face.ToString & " " & _
                             SB_MatIDs.ToString)
        txtScript.AppendText(vbCrLf & "tmpmesh.material = mat")

        lbStatus.Items.Add("... Done.")
    End Sub

    Private Sub CalcNumColors()
        lbStatus.Items.Add("Calculating number of colors used ...")
        Dim objImage As Bitmap = CType(pbImage.Image, Bitmap)

        ' Colours of an earlier image are not kept.
        mobjUsedColors.Clear()
        pbStatus.Value = 0
        pbStatus.Maximum = objImage.Width * objImage.Height

        ' Scanning column by column sets the order in which colours are numbered.
        For X As Integer = 0 To objImage.Width - 1
            For Y As Integer = 0 To objImage.Height - 1
                Dim objPixCol As Color = objImage.GetPixel(X, Y)
                ' Colour equality includes alpha, so colours differing only in transparency get
                ' separate sub-materials with identical diffuse values.
                If mobjUsedColors.IndexOf(objPixCol) = -1 Then
                    mobjUsedColors.Add(objPixCol)
                    pbStatus.Maximum += 1
                End If
                pbStatus.PerformStep()
            Next
        Next

        lbStatus.Items.Add("... Outputting Color Data ...")

        txtScript.AppendText(mobjUsedColors.Count.ToString & vbCrLf)

        Dim SB As New StringBuilder, _
            strColor As String, _
            ObjColor As Color

        SB.AppendLine("mat = multimaterial numsubs:" & mobjUsedColors.Count.ToString)
        For i As Integer = 0 To mobjUsedColors.Count - 1
            ObjColor = mobjUsedColors(i)
            strColor = ObjColor.R.ToString & "," & _
                         ObjColor.G.ToString & "," & _
                         ObjColor.B.ToString
            ' Sub-materials are numbered from 1, matching the IndexOf plus one used for face
            ' material IDs.
            SB.AppendLine("mat[" & (i + 1).ToString & "].diffuse = [" & strColor & "]")
        Next
        txtScript.AppendText(SB.ToString)

        lbStatus.Items.Add("... Done.")
    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveToolStripMenuItem.Click
        If mstrFilename = String.Empty Then
            ' Cancelling that dialog leaves mstrFilename empty, so nothing is written.
            SaveAsToolStripMenuItem_Click(sender, e)
            Exit Sub
        End If

        ' Writes the script as ASCII, replacing any existing file content.
        My.Computer.FileSystem.WriteAllBytes(mstrFilename, System.Text.Encoding.ASCII.GetBytes(txtScript.Text), False)
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveAsToolStripMenuItem.Click
        SaveFileDialog1.FileName = ""

        If SaveFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            mstrFilename = SaveFileDialog1.FileName
            Me.Text = "xImage2Mesh - " & mstrFilename
            ' mstrFilename is now set, so this call writes the file rather than reopening the
            ' dialog.
            SaveToolStripMenuItem_Click(sender, e)
        End If
    End Sub
End Class
