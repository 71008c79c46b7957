' Dialog listing the engine's available game packs, one row each with name, unique ID and
' filename, and shows a pack's description when its row is selected. Callers run SetInfo before
' showing it, then after OK read the choice through GetSelectedGamePack, which gives the first
' selected row's pack.
Imports System.Windows.Forms
Imports MelleNor

Public Class SelectGamePack
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub SetInfo( ByVal Engine As ZiderGameEngine )
        Dim gpinfos As GamePackInfoCollection
        gpinfos = Engine.GetAvailibleGamePacks

        ' Clearing first keeps repeated SetInfo calls from duplicating rows.
        Me.lvItems.Items.Clear

        For Each sInfo As GamePackInfo In gpinfos
            Dim lvi As ListViewItem

            lvi = New ListViewItem(sInfo.Name)
            lvi.SubItems.Add(sInfo.UniqueID)
            lvi.SubItems.Add(sInfo.Filename)
            ' The pack object rides in Tag so both handlers can cast it back.
            lvi.Tag = sInfo

            Me.lvItems.Items.Add(lvi)
        Next

        ' With an empty list nothing is selected, so GetSelectedGamePack returns Nothing.
        If Me.lvItems.Items.Count > 0 Then
            Me.lvItems.Items(0).Selected = True
        End If
    End Sub

    Private Sub lvItems_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvItems.ItemSelectionChanged
        Dim sel As GamePackInfo

        ' Deselection events are skipped, so the description stays until another row is selected.
        If e.IsSelected And Not e.Item Is Nothing Then
            sel = CType(e.Item.Tag, GamePackInfo)

            Me.rtfDesc.Text = sel.Description
        End If
    End Sub

    Public Function GetSelectedGamePack() As GamePackInfo
        If Me.lvItems.SelectedItems.Count > 0 Then
            Return CType(Me.lvItems.SelectedItems(0).Tag, GamePackInfo)
        End If

        Return Nothing
    End Function
End Class
