' Builds a ControlCollection from an XML description whose root element must be named xfrippery.
' FromFile opens a file and hands its stream to FromStream. FromStream parses the document and
' passes the root to LoadControls, which turns each control element into a Control through
' LoadControl. LoadControl recurses into nested control elements, hands text settings to LoadText
' and colours to ParseColorAttributes, and uses ReadAttribute for case-insensitive attribute
' lookups throughout. An instance keeps its current collection in mobjControls. The Load overloads
' replace it whenever no exception is thrown, and Dispose clears it.
Imports System.Xml

Public Class GUIReader
    Implements IDisposable

    ' Fields
    ' -------------------------------------------
    Protected Friend mobjControls As ControlCollection = New ControlCollection
    Private disposed As Boolean = False

    ' Properties
    ' --------------------------------------------
    Public Property Controls() As ControlCollection
        Get
            Return mobjControls
        End Get
        Set(ByVal value As ControlCollection)
            mobjControls = value
        End Set
    End Property

    ' Public Functions
    ' ---------------------------------------------------
    Public Sub Load(ByVal stream As System.IO.Stream)
        Dim objNew As ControlCollection

        ' Any exception from parsing, such as malformed XML or an unreadable stream, is swallowed
        ' and the method returns early, so the previously loaded controls stay in place and the
        ' caller gets no signal.
        Try
            objNew = GUIReader.FromStream(stream)
        Catch ex As Exception

            Return
        End Try
        mobjControls = objNew
        ' Finished

    End Sub
    Public Sub Load(ByVal filename As String)
        Dim objNew As ControlCollection

        ' An empty filename or a missing file throws nothing here: FromFile returns Nothing, and
        ' that Nothing is then stored in mobjControls below.
        Try
            objNew = GUIReader.FromFile(filename)
        Catch ex As Exception

            Return
        End Try
        mobjControls = objNew
        ' Finished

    End Sub

    ' Shared Functions
    ' ------------------------------------------
    Public Shared Function FromStream(ByVal stream As System.IO.Stream) As ControlCollection
        Dim xmlDoc As XmlDocument = New XmlDocument
        ' Clearing the resolver stops the parser from fetching external DTDs or entities that the
        ' document references.
        xmlDoc.XmlResolver = Nothing
        ' Malformed input makes Load throw an XmlException, which propagates out of FromStream to
        ' its caller.
        xmlDoc.Load(stream)
        Dim cInList As New ControlCollection
        ' The root name is compared case-insensitively, so XFrippery also matches; any other root
        ' returns the empty collection created above rather than raising an error.
        If xmlDoc.DocumentElement.Name.ToLower = "xfrippery" Then
            cInList = LoadControls(xmlDoc.DocumentElement)
        End If
        xmlDoc = Nothing

        Return cInList
    End Function
    Public Shared Function FromFile(ByVal filename As String) As ControlCollection
        ' Returns Nothing rather than an empty collection for an empty name or a nonexistent file,
        ' so callers must test for Nothing.
        If filename = String.Empty Then Return Nothing
        If Not My.Computer.FileSystem.FileExists(filename) Then
            Return Nothing

        End If

        ' The reader's BaseStream is parsed rather than its decoded text, so XmlDocument does its
        ' own encoding detection; the Finally closes the reader and its file even when parsing
        ' throws.
        Dim strRead As IO.StreamReader = New IO.StreamReader(filename)
        Dim cList As ControlCollection
        Try
            cList = FromStream(strRead.BaseStream)
        Finally
            strRead.Close()
        End Try
        strRead = Nothing

        Return cList
    End Function

    ' Internal Functions
    ' --------------------------------------------------
    Friend Shared Function LoadControls(ByVal node As XmlNode) As ControlCollection
        Dim cRet As ControlCollection = New ControlCollection

        ' Only direct children named control (trimmed, any case) become controls; other elements,
        ' text and comment nodes are skipped, and nested controls are left to LoadControl.
        For Each xItem As XmlNode In node.ChildNodes
            Dim conItem As Control = Nothing
            Select Case xItem.Name.ToLower.Trim
                Case "control"
                    conItem = LoadControl(xItem)
                    If Not conItem Is Nothing Then
                        cRet.Add(conItem)
                    End If
            End Select
        Next

        Return cRet
    End Function
    Friend Shared Function LoadControl(ByVal Node As XmlNode) As Control
        ' Always returns a new Control, even for an empty element; unrecognised child elements are
        ' ignored, and when a setting element repeats, the last one wins.
        Dim cRet As Control = New Control
        Dim ct As Control

        ' Read attributes...
        cRet.mstrName = ReadAttribute(Node, "name")
        Dim strUnit As String = ReadAttribute(Node, "units", "")      ' do nothing with it.

        ' cycle through all elements...
        For Each ctrlItem As XmlNode In Node.ChildNodes
            Select Case (ctrlItem.Name.ToLower.Trim)
                ' Each side is read independently, and only the text true (trimmed, any case)
                ' turns it on. Missing top and left default to on, missing right and bottom to
                ' off, so <anchor right="true"/> gives Top Or Left Or Right, while top="yes"
                ' clears Top.
                Case "anchor"
                    ' left as the default, but honour it if specified
                    Dim topAnchor As AnchorStyles = AnchorStyles.Top
                    Dim leftAnchor As AnchorStyles = AnchorStyles.Left  ' left as default.
                    Dim rightAnchor As AnchorStyles = AnchorStyles.None
                    Dim bottomAnchor As AnchorStyles = AnchorStyles.None
                    Dim strBool As String = ReadAttribute(ctrlItem, "top", "true").Trim.ToLower
                    If strBool = "true" Then
                        topAnchor = AnchorStyles.Top
                    Else
                        topAnchor = AnchorStyles.None
                    End If
                    strBool = ReadAttribute(ctrlItem, "left", "true").Trim.ToLower
                    If strBool = "true" Then
                        leftAnchor = AnchorStyles.Left
                    Else
                        leftAnchor = AnchorStyles.None
                    End If
                    strBool = ReadAttribute(ctrlItem, "right", "false").Trim.ToLower
                    If strBool = "true" Then
                        rightAnchor = AnchorStyles.Right
                    Else
                        rightAnchor = AnchorStyles.None
                    End If
                    strBool = ReadAttribute(ctrlItem, "bottom", "false").Trim.ToLower
                    If strBool = "true" Then
                        bottomAnchor = AnchorStyles.Bottom
                    Else
                        bottomAnchor = AnchorStyles.None
                    End If
                    cRet.Anchor = topAnchor Or leftAnchor Or rightAnchor Or bottomAnchor

                ' A missing attribute reads as "0" and sets that value to 0, whereas a non-numeric
                ' value such as "auto" fails IsNumeric and leaves the existing value untouched;
                ' IsNumeric and CSng follow the current culture.
                Case "bounds"
                    Dim strNumber As String = ReadAttribute(ctrlItem, "left", "0").Trim.ToLower
                    If IsNumeric(strNumber) Then
                        cRet.Left = CSng(strNumber)
                    End If
                    strNumber = ReadAttribute(ctrlItem, "top", "0").Trim.ToLower
                    If IsNumeric(strNumber) Then
                        cRet.Top = CSng(strNumber)
                    End If
                    strNumber = ReadAttribute(ctrlItem, "width", "0").Trim.ToLower
                    If IsNumeric(strNumber) Then
                        cRet.Width = CSng(strNumber)
                    End If
                    strNumber = ReadAttribute(ctrlItem, "height", "0").Trim.ToLower
                    If IsNumeric(strNumber) Then
                        cRet.Height = CSng(strNumber)
                    End If

                Case "material"
                    cRet.Material = ctrlItem.InnerText
                ' Recursion builds the tree to any depth, and each nested control goes into this
                ' control's Children, not into the top-level collection.
                Case "control"
                    ct = LoadControl(ctrlItem)
                    cRet.Children.Add(ct)
                Case "text"
                    LoadText(cRet, ctrlItem)
            End Select
        Next

        ' Finished
        Return cRet
    End Function
    Friend Shared Sub LoadText(ByVal Item As Control, ByVal Node As XmlNode)
        For Each txtItem As XmlNode In Node.ChildNodes
            Select Case txtItem.Name.ToLower.Trim
                Case "alignment"
                    Dim astr As String = txtItem.InnerText
                    Dim strAlign As String = astr.Trim.ToLower
                    ' Each test compares with the lower-cased enum name, so "MiddleCenter" and "
                    ' middlecenter " both select MiddleCenter; text matching none of the nine
                    ' names leaves TextAlignment unchanged.
                    If strAlign = ContentAlignment.BottomCenter.ToString.Trim.ToLower Then
                        Item.TextAlignment = ContentAlignment.BottomCenter
                    ElseIf strAlign = ContentAlignment.BottomLeft.ToString.Trim.ToLower Then
                        Item.TextAlignment = ContentAlignment.BottomLeft
                    ElseIf strAlign = ContentAlignment.BottomRight.ToString.Trim.ToLower Then
                        Item.TextAlignment = ContentAlignment.BottomRight
                    ElseIf strAlign = ContentAlignment.MiddleCenter.ToString.Trim.ToLower Then
                        Item.TextAlignment = ContentAlignment.MiddleCenter
                    ElseIf strAlign = ContentAlignment.MiddleLeft.ToString.Trim.ToLower Then
                        Item.TextAlignment = ContentAlignment.MiddleLeft
                    ElseIf strAlign = ContentAlignment.MiddleRight.ToString.Trim.ToLower Then
                        Item.TextAlignment = ContentAlignment.MiddleRight
                    ElseIf strAlign = ContentAlignment.TopCenter.ToString.Trim.ToLower Then
                        Item.TextAlignment = ContentAlignment.TopCenter
                    ElseIf strAlign = ContentAlignment.TopLeft.ToString.Trim.ToLower Then
                        Item.TextAlignment = ContentAlignment.TopLeft
                    ElseIf strAlign = ContentAlignment.TopRight.ToString.Trim.ToLower Then
                        Item.TextAlignment = ContentAlignment.TopRight


                    End If

                Case "value"
                    Item.Text = txtItem.InnerText
                Case "font"
                    ' The element's inner text is the font family name, and GraphicsUnit.Pixel
                    ' makes the size a pixel height. For example, <font size="12" bold="true"
                    ' italic="TRUE">Arial</font> gives 12-pixel Arial that is Bold Or Italic.
                    Dim strFont As String = txtItem.InnerText
                    Dim fntFont As Drawing.Font = Nothing
                    Dim floatSize As Single = 10  ' default to 10
                    Dim style As FontStyle = FontStyle.Regular
                    Dim strTemp As String = ReadAttribute(txtItem, "size", "10").Trim.ToLower
                    If IsNumeric(strTemp) Then
                        floatSize = CSng(strTemp)
                    End If
                    strTemp = ReadAttribute(txtItem, "bold", "false").Trim.ToLower
                    If strTemp = "true" Then
                        style = style Or FontStyle.Bold
                    End If
                    strTemp = ReadAttribute(txtItem, "italic", "false").Trim.ToLower
                    If strTemp = "true" Then
                        style = style Or FontStyle.Italic
                    End If
                    strTemp = ReadAttribute(txtItem, "underline", "false").Trim.ToLower
                    If strTemp = "true" Then
                        style = style Or FontStyle.Underline
                    End If
                    fntFont = New Font(strFont, floatSize, style, GraphicsUnit.Pixel)
                    Item.Font = fntFont
                Case "color"
                    Dim col As Drawing.Color
                    ' ParseColorAttributes always returns True, so a color element always assigns
                    ' a colour, which is opaque black when it has no channel attributes.
                    Dim bRet As Boolean = ParseColorAttributes(txtItem, col)
                    If bRet Then
                        Item.TextColor = col
                    End If
            End Select
        Next
    End Sub
    Friend Shared Function ParseColorAttributes(ByVal Node As XmlNode, ByRef Col As Drawing.Color) As Boolean
        Dim strR As String = String.Empty
        Dim strG As String = String.Empty
        Dim strB As String = String.Empty
        Dim strA As String = String.Empty
        ' Several aliases map to each channel; if an element has both r and red, the one later in
        ' attribute order wins.
        For Each attr As XmlAttribute In Node.Attributes
            Select Case (attr.Name.Trim.ToLower)
                Case "red", "r"
                    strR = attr.Value
                Case "green", "g"
                    strG = attr.Value
                Case "blue", "b"
                    strB = attr.Value
                Case "alpha", "a", "transparency"
                    strA = attr.Value
            End Select
        Next

        ' A missing or non-numeric alpha defaults to 255 (opaque), and missing channels default to
        ' 0. For example, r="255" g="128" gives FromArgb(255, 255, 128, 0). CInt rounds fractions,
        ' and any value outside 0 to 255 makes Color.FromArgb throw ArgumentException.
        Dim bytAlpha As Integer
        Dim bytR As Integer
        Dim bytG As Integer
        Dim bytB As Integer
        If strA <> String.Empty AndAlso IsNumeric(strA) Then
            bytAlpha = CInt(strA)
        Else
            bytAlpha = 255
        End If

        If strR <> String.Empty AndAlso IsNumeric(strR) Then
            bytR = CInt(strR)
        Else
            bytR = 0
        End If
        If strG <> String.Empty AndAlso IsNumeric(strG) Then
            bytG = CInt(strG)
        Else
            bytG = 0
        End If
        If strB <> String.Empty AndAlso IsNumeric(strB) Then
            bytB = CInt(strB)
        Else
            bytB = 0
        End If

        ' Final
        Col = Color.FromArgb(bytAlpha, bytR, bytG, bytB)
        Return True
    End Function
    ''' <summary>
    ''' Names are compared trimmed and case-insensitively, and the first match is returned; a
    ''' Nothing node or no match returns DefaultValue, which is an empty string when omitted.
    ''' </summary>
    Friend Shared Function ReadAttribute(ByVal NX As XmlNode, ByVal Name As String, Optional ByVal DefaultValue As String = "") As String
        If NX Is Nothing Then Return DefaultValue
        For Each attr As XmlAttribute In NX.Attributes()
            If attr.Name.Trim.ToLower = Name.Trim.ToLower Then
                Return attr.Value
            End If
        Next
        Return DefaultValue
    End Function

    ' Dispose
    ' ------------------------------------------------------------
    Private Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called. 
        If Not Me.disposed Then
            ' If disposing equals true, dispose all managed 
            ' and unmanaged resources. 
            If disposing Then
                mobjControls = Nothing
            End If

        End If
        ' Once the flag is set, later calls skip the clearing step.
        Me.disposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' The class declares no finalizer, so this call only completes the usual dispose pattern.
        GC.SuppressFinalize(Me)
    End Sub
End Class
