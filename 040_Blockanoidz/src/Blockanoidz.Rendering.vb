' Picks the renderer named in the game file, loads it, and collects material definitions from the
' menu controls into the shared material dictionary. SetupRenderer reads the renderer ID from the
' game file with GetRendererToUse. It maps that ID to a plugin file through the scan in
' GetAvailibleRenderers, then hands it to LoadRenderer. Materials are collected by
' ReloadMaterials, which walks the controls of every menu already in mobjMenus, so menus must be
' loaded first. A ByRef ShouldReturn flag carries the user's request to quit back up through the
' recursion to the caller.
Partial Public Class Blockanoidz
    Protected Friend WithEvents mobjRenderer As IRenderer

    Public ReadOnly Property Renderer() As IRenderer
        Get
            Return mobjRenderer
        End Get
    End Property

#Region "Materials"
    Protected Friend WithEvents mobjMaterials As MaterialParametersDictionary

    Public ReadOnly Property Materials() As MaterialParametersDictionary
        Get
            Return mobjMaterials
        End Get
    End Property

    ''' <summary>
    ''' Goes through each loaded menu's container control in turn. It stops at the first load where
    ''' the user chose to quit, leaving ShouldReturn True for the caller.
    ''' </summary>
    Private Sub ReloadMaterials(ByRef ShouldReturn As Boolean)
        For Each GM As GameMenu In mobjMenus.Keys
            LoadMaterialsFromControl(mobjMenus(GM).ContainerControl, ShouldReturn)
            If ShouldReturn = True Then Exit Sub
        Next GM
    End Sub

    ''' <summary>
    ''' Works depth-first: the control's own material file is loaded, then each child's.
    ''' ShouldReturn is set True only when the user answers Yes to quitting, and is reset to False
    ''' once the whole subtree has been processed.
    ''' </summary>
    Private Sub LoadMaterialsFromControl(ByVal Ctrl As xFrippery.Control, ByRef ShouldReturn As Boolean)
        Dim file As String = String.Empty
        ' The path is resolved before the empty check, so it is built even for controls without a
        ' material.
        file = mobjEngine.GetFilePath(MelleNor.DataPaths.Materials, Ctrl.Material).Trim()

        If Not Ctrl.Material.Trim() = String.Empty Then
            'Add in a file extention if it's missing
            If IO.Path.HasExtension(file) = False Then file = IO.Path.ChangeExtension(file, ".xml")
            If IO.File.Exists(file) = True Then
                Dim rdr As New MaterialReader
                Dim msg As String = String.Empty
                ' On a read failure the message joins the reader's own message, the filename and a
                ' quit question. Answering No falls through, and whatever rdr.Materials holds is
                ' still merged.
                If rdr.Read(file, True, msg) = False Then
                    Dim s As String = msg & Space(1)
                    s &= My.Resources.FilenameWas.Replace(My.Resources.StringReplacer, file) & Space(1)
                    s &= My.Resources.DoYouWantToQuit
                    If mobjEngine.ShowError(s, MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.Yes Then rdr.Dispose() : mobjEngine.StopRunning() : ShouldReturn = True : Exit Sub
                End If

                'Bug 3112
                'Find materials with the same name
                Dim toremove As New Specialized.StringCollection
                ' A name already in the shared dictionary is skipped, so the first definition
                ' loaded wins. If two menus both define "Button", the first one's parameters stay.
                For Each material As String In rdr.Materials.Keys
                    If mobjMaterials.ContainsKey(material) = True Then
                        toremove.Add(material) 'Its already loaded and we dont need to load it twice.
                    ElseIf TypeOf rdr.Materials(material) Is MaterialTexturedParameters Then
                        'Fix Texture Path
                        Dim mp As MaterialTexturedParameters = DirectCast(rdr.Materials(material), MaterialTexturedParameters)
                        ' Only materials that are new get their texture rewritten to the full path
                        ' under the Textures folder.
                        mp.Texture = mobjEngine.GetFilePath(MelleNor.DataPaths.Textures, mp.Texture)
                    End If
                Next material

                ' Removal is done in a separate pass rather than inside the enumeration of
                ' rdr.Materials.Keys above, since changing a .NET collection while enumerating it
                ' throws.
                For Each mtrl As String In toremove
                    rdr.mobjMaterials.Remove(mtrl)
                Next mtrl
                'Dispose
                toremove.Clear()
                toremove = Nothing
                'Add the new materials
                mobjMaterials.Add(rdr.Materials)
                rdr.Dispose() : rdr = Nothing
            Else
                ' For a missing file the user is offered the chance to quit. Answering No skips
                ' this control's material and carries on with its children.
                Dim s As String = My.Resources.FileNotFoundDescription.Replace(My.Resources.StringReplacer, file) & Space(1)
                s &= My.Resources.DoYouWantToQuit
                If mobjEngine.ShowError(s, MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.Yes Then mobjEngine.StopRunning() : ShouldReturn = True : Exit Sub
            End If
        End If

        For Each cc As xFrippery.Control In Ctrl.Children()
            LoadMaterialsFromControl(cc, ShouldReturn)
            If ShouldReturn = True Then Exit Sub
        Next cc

        ShouldReturn = False
    End Sub
#End Region 'Materials

#Region "Choosing Renderer"
    ''' <summary>
    ''' Returns the trimmed text of the single renderer tag under the root element. Zero or several
    ''' tags show an error and give an empty string. Exceptions from loading the XML reach the
    ''' caller.
    ''' </summary>
    Private Function GetRendererToUse(ByVal File As String) As String
        Dim X As New System.Xml.XmlDocument()
        X.Load(File)

        Dim rs As System.Xml.XmlNodeList = X.DocumentElement.SelectNodes(My.Resources.Tag_Renderer)
        Select Case rs.Count
            Case 0 'No Renderer Tags
                Dim Msg As String = String.Empty
                Msg = My.Resources.RendererNotSpecifiedInGameFile & vbNewLine
                Msg &= My.Resources.FilenameWas.Replace(My.Resources.StringReplacer, mobjEngine.GameSettings.GameFile)
                mobjEngine.ShowError(Msg)
            Case Is > 1 'Duplicated Tags
                Dim Msg As String = String.Empty
                Msg = My.Resources.FoundDuplicateTags & vbNewLine
                Msg &= My.Resources.TagNameWas.Replace(My.Resources.StringReplacer, My.Resources.Tag_Renderer) & vbNewLine
                Msg &= My.Resources.FilenameWas.Replace(My.Resources.StringReplacer, mobjEngine.GameSettings.GameFile)
                mobjEngine.ShowError(Msg)
            Case Else
                Return rs(0).InnerText.Trim()
        End Select
        X = Nothing
        Return String.Empty
    End Function

    ''' <summary>
    ''' Compares IDs exactly and case-sensitively, returning the first match's filename, or an empty
    ''' string if none matches. Each call rescans and loads the plugin assemblies.
    ''' </summary>
    Private Function GetRendererFileFromID(ByVal ID As String) As String
        Dim i As RendererInfoCollection = GetAvailibleRenderers()

        For Each R As RendererInfo In i
            If R.UniqueID = ID Then Return R.Filename
        Next R

        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns True only when an ID was read, a plugin file was found for it, and LoadRenderer
    ''' reported success.
    ''' </summary>
    Private Function SetupRenderer() As Boolean
        Dim sID As String = String.Empty

        sID = GetRendererToUse(mobjEngine.GameSettings.GameFile)
        ' An empty ID (no tag or duplicate tags) returns False, as no renderer can be loaded.
        If sID <> String.Empty Then
            Dim blnLoaded As Boolean = False
            Dim rendererfound As Boolean = False
            'Check to be sure it was specified
            Dim sFile As String = GetRendererFileFromID(sID)
            rendererfound = Not sFile = String.Empty

            ' Exceptions are swallowed here, so blnLoaded stays False and the branch below decides
            ' what is reported.
            Try : If rendererfound = True Then blnLoaded = LoadRenderer(sFile, sID, True)
            Catch : End Try

            If blnLoaded = False Then
                ' When the file was found but loading failed, LoadRenderer has already logged and
                ' shown the error, so nothing more is shown.
                If rendererfound = True Then
                    Return False
                Else
                    Dim msg As String = String.Empty
                    msg = My.Resources.CouldNotFindSpecifiedRenderer
                    My.Application.Log.WriteEntry(msg, TraceEventType.Error)
                    mobjEngine.ShowError(msg)
                    Return False
                End If
            End If
        Else
            Return False
        End If

        Return True
    End Function
#End Region 'Choosing Renderer
End Class
