' Reads a layout of controls from XML into a ControlCollection, and holds one such collection as
' the object's state. Load(filename) opens the file and passes its stream to Load(stream). That
' overload parses the document and, only when the root element is named xfrippery in any letter
' case, hands it to LoadControls. LoadControls runs each top-level control element through
' LoadControl, which recurses into nested control elements and uses LoadText and
' ParseColorAttributes for text settings; every attribute read goes through ReadAttribute. Load
' returns a new collection and does not replace the one held in Controls, and Dispose clears and
' drops that held collection.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

Public Enum ControlUnits
   [Pixel] = 0
   [Percent] = 1
End Enum

Public Class xFrippery : Implements IDisposable
   ''' <summary>
   ''' Shared by the Controls property, by the Do mouse methods of this class, which hit-test each
   ''' item in it, and by Dispose, which sets it to Nothing.
   ''' </summary>
   Protected Friend mobjControls As ControlCollection
   Private disposed As Boolean

   Public Sub New()
      mobjControls = New ControlCollection
      disposed = False
   End Sub

   Public Property Controls As ControlCollection
      Get
         Return mobjControls
      End Get
      Set(value As ControlCollection)
         mobjControls = value
      End Set
   End Property

   ''' <summary>
   ''' A root element with any other name yields an empty collection rather than Nothing, while
   ''' malformed XML makes doc.Load throw to the caller.
   ''' </summary>
   Public Function Load(stream As Stream) As ControlCollection
      Dim doc As New XmlDocument
      Dim col As New ControlCollection

      ' Do not resolve external entities
      doc.XmlResolver = Nothing

      ' Load the xml from the stream into a document object
      doc.Load(stream)

      ' Make sure that we have loaded a valid xFrippery xml file.
      If doc.DocumentElement.Name.ToLower() = "xfrippery" Then col = LoadControls(doc.DocumentElement)

      doc = Nothing
      Return col
   End Function

   ''' <summary>
   ''' Returns Nothing for an empty name or a missing file, so callers must tell that apart from the
   ''' empty collection returned for a file whose root element has the wrong name.
   ''' </summary>
   Public Function Load(filename As String) As ControlCollection
      Dim reader As StreamReader
      Dim col As ControlCollection

      ' Make sure that we were sent a filename
      If filename = String.Empty Then Return Nothing

      ' Make sure that the file actually exists
      If Not My.Computer.FileSystem.FileExists(filename) Then Return Nothing

      ' Create the stream reader object
      reader = New StreamReader(filename)

      ' The Finally closes the reader even when parsing throws; the exception still reaches the
      ' caller and nothing is returned.
      Try
         ' Load the ControlCollection from the xml directly from the stream
         col = Load(reader.BaseStream)
      Finally
         ' Clean up
         reader.Close()
         reader = Nothing
      End Try

      ' Return the control collection to the caller
      Return col
   End Function

   ''' <summary>
   ''' Assuming our base element is a xFrippery element, load the PrimaryControls in the collection
   ''' </summary>
   ''' <param name="node"></param>
   ''' <returns></returns>
   Private Function LoadControls(node As XmlNode) As ControlCollection
      Dim col As New ControlCollection

      ' Iterate through the xFrippery element and pick up our controls
      For Each item As XmlNode In node.ChildNodes
         ' Names are lower-cased and trimmed before matching, so Control and CONTROL both count,
         ' while other elements and whitespace text nodes fall through and are ignored.
         Select Case item.Name.ToLower().Trim()
            Case "control"
               Dim pc As Control = LoadControl(item)
               If Not pc Is Nothing Then col.Add(pc)
         End Select
      Next item

      Return col
   End Function

   ''' <summary>
   ''' Load a single control from the node
   ''' </summary>
   ''' <param name="Node"></param>
   ''' <returns></returns>
   Private Function LoadControl(Node As XmlNode) As Control
      ' A missing name attribute gives an empty name. Nested control elements recurse and are added
      ' as children in document order.
      Dim ctrl As Control = New Control
      ctrl.mstrName = ReadAttribute(Node, "name")

      Dim units As String = ReadAttribute(Node, "units")

      For Each item As XmlNode In Node.ChildNodes
         Select Case item.Name.ToLower().Trim()
            Case "anchor"
               Dim value As String
               Dim aTop, aLeft, aRight, aBottom As AnchorStyles
               ' These starting values match the attribute defaults read below, so a bare anchor
               ' element gives Top Or Left.
               aTop = AnchorStyles.Top : aLeft = AnchorStyles.Left : aRight = AnchorStyles.None : aBottom = AnchorStyles.None
               value = ReadAttribute(item, "top", "true").Trim().ToLower()
               ' Only the exact text true, after trimming and lower-casing, sets a side; any other
               ' value, such as yes or 1, clears it.
               If value = "true" Then
                  aTop = AnchorStyles.Top
               Else
                  aTop = AnchorStyles.None
               End If

               value = ReadAttribute(item, "left", "true").Trim().ToLower()
               If value = "true" Then
                  aLeft = AnchorStyles.Left
               Else
                  aLeft = AnchorStyles.None
               End If

               value = ReadAttribute(item, "right", "false").Trim().ToLower()
               If value = "true" Then
                  aRight = AnchorStyles.Right
               Else
                  aRight = AnchorStyles.None
               End If

               value = ReadAttribute(item, "bottom", "false").Trim().ToLower()
               If value = "true" Then
                  aBottom = AnchorStyles.Bottom
               Else
                  aBottom = AnchorStyles.None
               End If

               ' For example, right="TRUE" with no other attributes gives Top Or Left Or Right.
               ctrl.Anchor = aTop Or aLeft Or aRight Or aBottom

            Case "bounds"
               Dim value As String
               ' A missing attribute defaults to 0 and sets that bound to 0, while a present but
               ' non-numeric value skips the assignment and leaves the control's existing value.
               value = ReadAttribute(item, "left", "0").Trim().ToLower()
               If IsNumeric(value) Then ctrl.Left = CType(value, Single)
               value = ReadAttribute(item, "top", "0").Trim().ToLower()
               If IsNumeric(value) Then ctrl.Top = CType(value, Single)
               value = ReadAttribute(item, "width", "0").Trim().ToLower()
               If IsNumeric(value) Then ctrl.Width = CType(value, Single)
               value = ReadAttribute(item, "height", "0").Trim().ToLower()
               If IsNumeric(value) Then ctrl.Height = CType(value, Single)

            Case "material"
               ' InnerText includes the text of any elements nested inside material.
               ctrl.Material = item.InnerText

            Case "control"
               Dim nCtrl As Control = LoadControl(item)
               ctrl.Children.Add(nCtrl)

            Case "text"
               LoadText(ctrl, item)

            Case Else
         End Select
      Next item

      Return ctrl
   End Function

   ''' <summary>
   ''' Children of the text element are applied in document order, so a later alignment, value, font
   ''' or color element overrides an earlier one.
   ''' </summary>
   Private Sub LoadText(ByVal Item As Control, ByVal Node As XmlNode)
      For Each n As XmlNode In Node.ChildNodes
         Select Case n.Name.ToLower().Trim()
            Case "alignment"
               Dim al As String = n.InnerText
               ' The text is compared with the lower-cased enum names, so middlecenter and
               ' MiddleCenter both match; an unknown name leaves TextAlignment unchanged.
               Select Case al.Trim().ToLower()
                  Case ContentAlignment.BottomCenter.ToString().Trim().ToLower() : Item.TextAlignment = ContentAlignment.BottomCenter
                  Case ContentAlignment.BottomLeft.ToString().Trim().ToLower() : Item.TextAlignment = ContentAlignment.BottomLeft
                  Case ContentAlignment.BottomRight.ToString().Trim().ToLower() : Item.TextAlignment = ContentAlignment.BottomRight
                  Case ContentAlignment.MiddleCenter.ToString().Trim().ToLower() : Item.TextAlignment = ContentAlignment.MiddleCenter
                  Case ContentAlignment.MiddleLeft.ToString().Trim().ToLower() : Item.TextAlignment = ContentAlignment.MiddleLeft
                  Case ContentAlignment.MiddleRight.ToString().Trim().ToLower() : Item.TextAlignment = ContentAlignment.MiddleRight
                  Case ContentAlignment.TopCenter.ToString().Trim().ToLower() : Item.TextAlignment = ContentAlignment.TopCenter
                  Case ContentAlignment.TopLeft.ToString().Trim().ToLower() : Item.TextAlignment = ContentAlignment.TopLeft
                  Case ContentAlignment.TopRight.ToString().Trim().ToLower() : Item.TextAlignment = ContentAlignment.TopRight
                  Case Else
               End Select

            Case "value"
               Item.Text = n.InnerText

            Case "font"
               Dim fnt As Font = Nothing
               Dim nm As String = n.InnerText
               ' Size 10 and Regular style apply when attributes are missing or size is not
               ' numeric; style flags combine, so bold="true" italic="true" gives Bold Or Italic.
               Dim sz As Single = 10
               Dim st As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular

               Dim val As String = ReadAttribute(n, "size", "10").Trim.ToLower()
               If IsNumeric(val) Then sz = CType(val, Single)

               val = ReadAttribute(n, "bold", "false").Trim.ToLower()
               If val = "true" Then st = st Or FontStyle.Bold

               val = ReadAttribute(n, "italic", "false").Trim.ToLower()
               If val = "true" Then st = st Or FontStyle.Italic

               val = ReadAttribute(n, "underline", "false").Trim.ToLower()
               If val = "true" Then st = st Or FontStyle.Underline

               ' The family name is the element's own text and the size is in pixels, not points;
               ' a size of zero or less makes the Font constructor throw, which escapes Load.
               fnt = New Font(nm, sz, st, GraphicsUnit.Pixel)

               Item.Font = fnt

            Case "color"
               Dim clr As Color
               If ParseColorAttributes(n, clr) Then
                  Item.TextColor = clr
               End If
         End Select
      Next

   End Sub


   ''' <summary>
   ''' Accepts full or one-letter channel names, plus transparency for alpha; if a channel appears
   ''' twice, the later attribute wins. It returns True for every input, so the caller's check
   ''' always passes.
   ''' </summary>
   Private Function ParseColorAttributes(Node As XmlNode, ByRef Col As Color) As Boolean
      Dim alpha, red As String
      Dim green, blue As String
      Dim R, G, B, A As Integer

      red = String.Empty
      green = String.Empty
      blue = String.Empty
      alpha = String.Empty

      For Each attr As XmlAttribute In Node.Attributes
         Select Case attr.Name.Trim().ToLower()
            Case "red", "r" : red = attr.Value
            Case "green", "g" : green = attr.Value
            Case "blue", "b" : blue = attr.Value
            Case "alpha", "a", "transparency" : alpha = attr.Value
            Case Else
         End Select
      Next attr

      ' A missing or non-numeric alpha means fully opaque (255), while the colour channels default
      ' to 0; decimal text is rounded to an integer.
      If alpha <> String.Empty AndAlso IsNumeric(alpha) Then
         A = CType(alpha, Integer)
      Else
         A = 255
      End If

      If red <> String.Empty AndAlso IsNumeric(red) Then
         R = CType(red, Integer)
      Else
         R = 0
      End If

      If green <> String.Empty AndAlso IsNumeric(green) Then
         G = CType(green, Integer)
      Else
         G = 0
      End If

      If blue <> String.Empty AndAlso IsNumeric(blue) Then
         B = CType(blue, Integer)
      Else
         B = 0
      End If

      ' For example, r="255" a="128" gives alpha 128, red 255, green 0, blue 0; any channel
      ' outside 0 to 255 makes Color.FromArgb throw.
      Col = Color.FromArgb(A, R, G, B)
      Return True
   End Function

   ''' <summary>
   ''' Return the value of the named attribute of the node, or the default value if it has none
   ''' </summary>
   ''' <param name="NX">The node to read</param>
   ''' <param name="Name">The attribute's name</param>
   ''' <param name="DefaultValue">The value returned when the attribute is missing</param>
   ''' <returns>String</returns>
   Private Function ReadAttribute(ByVal NX As XmlNode, ByVal Name As String, Optional DefaultValue As String = "") As String
      ' Names are compared case-insensitively and ignoring surrounding spaces, and the first match
      ' wins; an attribute that is present but empty returns empty text, not DefaultValue.
      If NX Is Nothing Then Return DefaultValue

      For Each item As XmlAttribute In NX.Attributes
         If item.Name.Trim().ToLower() = Name.Trim().ToLower() Then Return item.Value
      Next item

      Return DefaultValue
   End Function

   ' Private implementation of Dispose pattern.
   Private Sub Dispose(disposing As Boolean)
      ' The flag makes repeated calls do nothing, and with disposing False only the flag is set.
      If Not Me.disposed Then
         If disposing Then
            ' Dispose managed resources.
            Me.mobjControls.Clear()
            ' After this, Controls returns Nothing until a new collection is assigned.
            Me.mobjControls = Nothing
         End If
      End If
      Me.disposed = True
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      Me.Dispose(True)
      GC.SuppressFinalize(Me)
   End Sub

End Class
