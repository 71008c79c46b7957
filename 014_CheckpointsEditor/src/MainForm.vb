' Edits checkpoints as rectangles laid over a background image. The tree holds one top-level node
' per checkpoint, and each checkpoint has box child nodes that carry a rectangle. With a box
' selected, the left mouse button over the picture moves the box's corner and the right button
' sizes it from that corner. Each change refreshes the picture, whose Paint handler redraws the
' image and every box. Save writes each checkpoint's position in the tree as its Index, and Load
' rebuilds the tree in Index order.
Imports System.Windows.Forms
Imports System.Xml

Public Class MainForm
    ''' <summary>
    ''' A tree node that carries one box. Box is a field rather than a property, so the mouse
    ''' handler can change its Location and Size in place through the node.
    ''' </summary>
    Private Class BoxNode
        Inherits TreeNode
        Public Box As Rectangle
    End Class
    ''' <summary>
    ''' Path of the background image, recorded each time an image loads.
    ''' </summary>
    Private mstrFilename As String
    ''' <summary>
    ''' Background image, drawn at the picture's top left. btnSetImage_Click replaces it and
    ''' disposes the old one.
    ''' </summary>
    Private BMP As Bitmap

    Public Sub New()
        InitializeComponent()
        ' btnLoad_Click has no Handles clause, so it is hooked to the button here.
        AddHandler btnLoad.Click, AddressOf btnLoad_Click
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub tvItems_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvItems.AfterSelect
        ' Repainting draws the newly selected box in red.
        pbArea.Refresh()
    End Sub

    Private Sub tvItems_BeforeLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvItems.BeforeLabelEdit
        ' Only a top-level checkpoint may be renamed. The edit is cancelled when nothing is
        ' selected or when the selection is a box.
        If tvItems.SelectedNode Is Nothing Then
            e.CancelEdit = True
            Exit Sub
        End If
        If tvItems.SelectedNode.Parent Is Nothing Then

        Else
            e.CancelEdit = True
        End If

    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ' The label uses the count taken before the add, so the first checkpoint is "Checkpoint:
        ' 0", which matches the Index it will be saved with.
        tvItems.SelectedNode = tvItems.Nodes.Add("Checkpoint: " & tvItems.Nodes.Count)
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If tvItems.SelectedNode Is Nothing Then
            Exit Sub
        End If
        Dim bn As New BoxNode
        ' Nothing gives the empty rectangle, so the new box starts at 0,0 with zero size until the
        ' mouse places it.
        bn.Box = Nothing
        bn.Text = "Box: " & bn.Box.ToString
        ' When a box is selected, the new box joins that box's checkpoint instead of nesting under
        ' it, which keeps the tree two levels deep.
        If tvItems.SelectedNode.Parent Is Nothing Then
            tvItems.SelectedNode.Nodes.Add(bn)
        Else
            tvItems.SelectedNode.Parent.Nodes.Add(bn)
        End If
        tvItems.SelectedNode = bn
        pbArea.Refresh()
    End Sub

    Private Sub pbArea_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbArea.MouseDown
        ' Running the move logic makes a single click place the corner or set the size at once,
        ' without dragging.
        pbArea_MouseMove(sender, e)
    End Sub

    Private Sub pbArea_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbArea.MouseMove
        If tvItems.SelectedNode Is Nothing Then
            Exit Sub
        End If
        Dim C As BoxNode
        If TypeOf tvItems.SelectedNode Is BoxNode Then
            C = tvItems.SelectedNode
        Else
            Exit Sub
        End If
        ' Left sets the top-left corner and keeps the size. Right sets the size as the pointer
        ' minus that corner, e.g. corner (10,20) and pointer (50,60) give 40 by 40. A pointer
        ' above or left of the corner gives a negative size.
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left

                C.Box.Location = New Point(e.X, e.Y)
            Case Windows.Forms.MouseButtons.Right
                C.Box.Size = New Size(e.X, e.Y) - New Size(C.Box.Location.X, C.Box.Location.Y)
        End Select
        C.Text = "Box: " & C.Box.ToString
        pbArea.Refresh()
    End Sub

    Private Sub pbArea_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbArea.Paint
        ' Clearing wipes the previous frame, since every box is redrawn on each paint.
        e.Graphics.Clear(pbArea.BackColor)
        If BMP IsNot Nothing Then
            e.Graphics.DrawImage(BMP, 0, 0, BMP.Width, BMP.Height)
        End If
        ' With nothing selected, only the image is drawn.
        If tvItems.SelectedNode Is Nothing Then
            Exit Sub
        End If
        Dim SEL As TreeNode
        SEL = tvItems.SelectedNode
        If TypeOf SEL Is BoxNode Then
            SEL = SEL.Parent
        End If
        ' Every box of every checkpoint is drawn, with the selected one in red and the rest in
        ' white. The inner loop casts each child to BoxNode, which holds because only boxes are
        ' added below checkpoints.
        For Each TN As TreeNode In tvItems.Nodes
            For Each BN As BoxNode In TN.Nodes
                If BN Is tvItems.SelectedNode Then
                    e.Graphics.DrawRectangle(Pens.Red, BN.Box)
                Else
                    e.Graphics.DrawRectangle(Pens.White, BN.Box)
                End If
            Next
        Next
    End Sub

    Private Sub btnSetImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetImage.Click
        With dlgOpen
            .Filter = "Windows Bitmap *.BMP|*.BMP"
            .Filter &= "|Compuserve Graphics Interchange format *.GIF|*.GIF"
            .Filter &= "|JPEG *.JPG|*.JPG"
            .Filter &= "|Progressive Network Graphics *.PNG|*.PNG"
            .Filter &= "|ALL Formats |*.PNG;*.BMP;*.GIF;*.JPG"
            .Filter &= "|ALL Files *.*|*.*"
            ' Index 5 picks the combined image filter, because filter indexes count from 1.
            .FilterIndex = 5
            .FileName = ""
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim B As Bitmap
                ' If the file cannot be read, the current image stays in place.
                Try
                    B = New Bitmap(.FileName)
                Catch ex As System.Exception
                    MsgBox("Could not read imag file!", vbExclamation)
                    Exit Sub
                End Try
                ' The old bitmap is disposed only after the new one has loaded. The picture box is
                ' then sized to the image.
                If BMP IsNot Nothing Then
                    BMP.Dispose()
                End If
                BMP = Nothing
                BMP = B
                pbArea.Size = BMP.Size
                mstrFilename = .FileName

                pbArea.Refresh()
            End If
        End With

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        With dlgSave
            .Filter = "xKartz Checkpoint *.XML|*.XML"
            .FilterIndex = 1
            .FileName = ""
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim XDoc As New XmlDocument
                Dim XEle As XmlElement
                Dim XNode As XmlNode
                Dim XDecl As XmlNode
                Dim XAttr As XmlAttribute
                XEle = XDoc.CreateElement("CheckPoints")
                XDecl = XDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")
                For I As Integer = 0 To tvItems.Nodes.Count - 1
                    Dim TN As TreeNode = tvItems.Nodes(I)
                    XNode = XDoc.CreateElement("Checkpoint")
                    XAttr = XDoc.CreateAttribute("Index")
                    ' Index is the node's position in the tree, not its label, so the order shown
                    ' is the order saved.
                    XAttr.Value = TN.Index.ToString
                    XNode.Attributes.Append(XAttr)
                    For Each BN As BoxNode In TN.Nodes
                        Dim XBox As XmlNode
                        XBox = XDoc.CreateElement("Box")
                        XAttr = XDoc.CreateAttribute("Left")
                        XAttr.Value = BN.Box.Left.ToString
                        XBox.Attributes.Append(XAttr)
                        XAttr = XDoc.CreateAttribute("Top")
                        XAttr.Value = BN.Box.Top.ToString
                        XBox.Attributes.Append(XAttr)
                        XAttr = XDoc.CreateAttribute("Width")
                        XAttr.Value = BN.Box.Width.ToString
                        XBox.Attributes.Append(XAttr)
                        XAttr = XDoc.CreateAttribute("Height")
                        XAttr.Value = BN.Box.Height.ToString
                        XBox.Attributes.Append(XAttr)
                        ' InsertAfter with a Nothing reference puts the node first among the
                        ' children.
                        XNode.InsertAfter(XBox, Nothing)
                    Next
                    XEle.InsertAfter(XNode, Nothing)
                Next
                ' Any existing file at the chosen path is deleted before writing.
                If IO.File.Exists(.FileName) Then
                    IO.File.Delete(.FileName)
                End If
                ' The document is still empty here, so DocumentElement is Nothing and the
                ' declaration becomes its only child. The root element then goes after the
                ' declaration.
                XDoc.InsertBefore(XDecl, XDoc.DocumentElement)
                XDoc.InsertAfter(XEle, XDecl)
                XDoc.Save(.FileName)
            End If
        End With

    End Sub

    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With dlgOpen
            .Filter = "xKartz Checkpoint *.XML|*.XML"
            .FilterIndex = 1
            .FileName = ""
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim XDoc As New XmlDocument
                Try
                    XDoc.Load(.FileName)
                Catch ex As System.Exception
                    MsgBox("Could not read checkpoint file!", vbExclamation)
                    Exit Sub
                End Try
                ' Save writes the checkpoints last-first, so they are put back in Index order.
                Dim Checkpoints As New SortedList(Of Integer, XmlNode)
                For Each XNode As XmlNode In XDoc.DocumentElement.SelectNodes("Checkpoint")
                    ' A repeated Index value makes Add throw, and so does a missing Index
                    ' attribute. Neither error is caught here.
                    Checkpoints.Add(CInt(XNode.Attributes("Index").Value), XNode)
                Next
                ' The tree is cleared only after the file has parsed and its checkpoints are
                ' collected.
                tvItems.Nodes.Clear()
                For Each XNode As XmlNode In Checkpoints.Values
                    ' Labels come from the position, not the stored Index, so Index values 0, 2
                    ' and 5 load as Checkpoint 0, 1 and 2.
                    Dim TN As TreeNode = tvItems.Nodes.Add("Checkpoint: " & tvItems.Nodes.Count)
                    For Each XBox As XmlNode In XNode.SelectNodes("Box")
                        Dim BN As New BoxNode
                        BN.Box = New Rectangle(CInt(XBox.Attributes("Left").Value), CInt(XBox.Attributes("Top").Value), _
                                               CInt(XBox.Attributes("Width").Value), CInt(XBox.Attributes("Height").Value))
                        BN.Text = "Box: " & BN.Box.ToString
                        ' The boxes were written in reverse too, so each goes in before the last.
                        TN.Nodes.Insert(0, BN)
                    Next
                Next
                tvItems.ExpandAll()
                pbArea.Refresh()
            End If
        End With
    End Sub

    Private Sub pnlPreview_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlPreview.Resize
        pbArea.Refresh()
    End Sub

    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        Dim SN As TreeNode = tvItems.SelectedNode
        If SN Is Nothing Then
            Exit Sub
        End If
        If TypeOf SN Is BoxNode Then
            ' A box moves to the end of the previous checkpoint's boxes, and a box in the first
            ' checkpoint stays put. ND keeps its Index after the removal, since only the box left
            ' the tree.
            If SN.Parent.Index = 0 Then
                Exit Sub
            Else
                Dim ND As TreeNode = SN.Parent
                SN.Remove()
                tvItems.Nodes(ND.Index - 1).Nodes.Add(SN)
                tvItems.SelectedNode = SN
            End If
        Else
            Dim I As Integer
            I = SN.Index
            If SN.Index = 0 Then
                Exit Sub
            Else
                ' The checkpoint swaps places with the one above it, and both labels are rewritten
                ' to match their new positions, which replaces any custom names. For example,
                ' moving index 2 up puts it at 1 and the former 1 at 2.
                SN.Remove()
                tvItems.Nodes.Insert(I - 1, SN)
                SN.Text = "Checkpoint: " & SN.Index.ToString
                tvItems.Nodes(I).Text = "Checkpoint: " & I.ToString
                tvItems.SelectedNode = SN
            End If
        End If
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        Dim SN As TreeNode = tvItems.SelectedNode
        If SN Is Nothing Then
            Exit Sub
        End If
        If TypeOf SN Is BoxNode Then
            ' Mirrors btnUp_Click: a box goes to the end of the next checkpoint's boxes, and
            ' nothing moves past the last checkpoint.
            If SN.Parent.Index = tvItems.Nodes.Count - 1 Then
                Exit Sub
            Else
                Dim ND As TreeNode = SN.Parent
                SN.Remove()
                tvItems.Nodes(ND.Index + 1).Nodes.Add(SN)
                tvItems.SelectedNode = SN
            End If
        Else
            Dim I As Integer
            I = SN.Index
            If SN.Index = tvItems.Nodes.Count - 1 Then
                Exit Sub
            Else
                ' After the removal, the former lower neighbour has shifted up to I. Inserting at
                ' I + 1 places the checkpoint after that neighbour, which is relabelled at I.
                SN.Remove()
                tvItems.Nodes.Insert(I + 1, SN)
                SN.Text = "Checkpoint: " & SN.Index.ToString
                tvItems.Nodes(I).Text = "Checkpoint: " & I.ToString
                tvItems.SelectedNode = SN
            End If
        End If
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If tvItems.SelectedNode Is Nothing Then

        Else
            ' Removing a checkpoint also drops its boxes. Labels of later checkpoints are not
            ' renumbered, though Save writes their new positions as Index.
            tvItems.SelectedNode.Remove()
        End If
    End Sub
End Class
