''' <summary>
''' Writes an Animation as XML: an Animation root carrying TimeDefinition, then one Track
''' element per animation key, named by that key's ToString, holding a Key element per track key.
''' </summary>
Public Class AnimationWriter(Of TTime, TKey)
    ''' <summary>
    ''' When neither this property nor the TimeConv argument is set, times are taken as ticks and
    ''' written in the TimeDefinition's unit (see ConvertTime).
    ''' </summary>
    Public Delegate Function TimeConversion(ByVal Value As TTime, ByVal TimeDef As TimeDefinition) As String
    Private mobjTimeConverter As TimeConversion = Nothing   ' Used to convert the Time from the native TTime to the designated TimeDefinition format.

    ' This is the property for the TimeConversion delegate.
    Public Property TimeConverter() As TimeConversion
        Get
            Return mobjTimeConverter
        End Get
        Set(ByVal value As TimeConversion)
            mobjTimeConverter = value
        End Set
    End Property

    ' This function will create, or open, the file found at the AnimationFile path and the call the overloaded
    ' Write routine for a stream.
    Public Sub Write(ByVal AnimationFile As String, ByVal Ani As Animation(Of TTime, TKey), Optional ByVal TimeConv As TimeConversion = Nothing, Optional ByVal DefaultTimeDefinition As TimeDefinition = TimeDefinition.Ticks)

        Dim objStream As System.IO.Stream = Nothing

        ' The delete runs outside the Try, so a failure to remove the old file propagates
        ' before any stream is opened.
        If System.IO.File.Exists(AnimationFile) = True Then
            System.IO.File.Delete(AnimationFile)    ' Keeps the stream from rewriting over an existing file and potentially leaving hanging garbage at the end of the file.
        End If
        Try
            objStream = System.IO.File.Create(AnimationFile)
            ' The stream overload leaves the stream open, so this overload closes the file it
            ' created.
            Me.Write(objStream, Ani, TimeConv, DefaultTimeDefinition)
        Catch ex As Exception
            Throw ex
        Finally
            objStream.Close()
            objStream = Nothing
        End Try
    End Sub

    ' This function will take the animation and write it to the stream in an XML format.
    Public Sub Write(ByVal Stream As System.IO.Stream, ByVal Ani As Animation(Of TTime, TKey), Optional ByVal TimeConv As TimeConversion = Nothing, Optional ByVal DefaultTimeDefinition As TimeDefinition = TimeDefinition.Ticks)

        Dim objXMLDoc As New System.Xml.XmlDocument
        Dim objAttr As System.Xml.XmlAttribute
        Dim objAniRoot, objTrackRoot As System.Xml.XmlElement
        Dim objKeys As TKey()
        Dim objKey As TKey
        Dim objTrack, objValue As Object
        Dim intNumOfKeys As Integer

        ' Pick the means to write the time of each key
        If TimeConv Is Nothing Then TimeConv = mobjTimeConverter
        If TimeConv Is Nothing Then TimeConv = AddressOf ConvertTime

        ' Write the header
        objXMLDoc.AppendChild(objXMLDoc.CreateXmlDeclaration("1.0", System.Text.Encoding.UTF8.WebName, "yes"))

        ' Write the required Animation attribute data
        objAniRoot = objXMLDoc.CreateElement("Animation")
        objAttr = objXMLDoc.CreateAttribute("TimeDefinition")
        ' The enum member name is written, and the reader turns it back with Enum.Parse.
        objAttr.Value = DefaultTimeDefinition.ToString
        objAniRoot.Attributes.Append(objAttr)

        ' Write each track in the animation.
        objKeys = Ani.GetKeys
        For Each objKey In objKeys

            ' Set up the Track node.
            objTrackRoot = objXMLDoc.CreateElement("Track")
            objTrack = Ani.GetItem(objKey)

            ' Write the required track attribute data
            objAttr = objXMLDoc.CreateAttribute("Name")
            objAttr.Value = objKey.ToString
            objTrackRoot.Attributes.Append(objAttr)
            ' The track is reached by reflection, so its type must expose public Enabled and
            ' PlayStyle properties or InvokeMember throws.
            objValue = objTrack.GetType.InvokeMember("Enabled", System.Reflection.BindingFlags.GetProperty, Nothing, objTrack, Nothing)
            objAttr = objXMLDoc.CreateAttribute("Enabled")
            objAttr.Value = objValue.ToString
            objTrackRoot.Attributes.Append(objAttr)
            objValue = objTrack.GetType.InvokeMember("PlayStyle", System.Reflection.BindingFlags.GetProperty, Nothing, objTrack, Nothing)
            objAttr = objXMLDoc.CreateAttribute("PlayStyle")
            ' PlayStyle is written as its number, e.g. "2"; Enum.Parse on the reading side
            ' accepts a number as well as a name.
            objAttr.Value = CInt(objValue).ToString
            objTrackRoot.Attributes.Append(objAttr)

            ' Write each key in the track.
            objValue = objTrack.GetType.InvokeMember("Count", System.Reflection.BindingFlags.GetProperty, Nothing, objTrack, Nothing)
            intNumOfKeys = objValue
            For cntr As Integer = 0 To intNumOfKeys - 1

                ' set up the key from the track
                Dim objItem As IKey(Of TTime) = GetKey(objTrack, cntr)
                Dim objKeyRoot As System.Xml.XmlElement = objXMLDoc.CreateElement("Key")

                ' Write the required key attribute data
                objAttr = objXMLDoc.CreateAttribute("Index")
                objAttr.Value = cntr.ToString
                objKeyRoot.Attributes.Append(objAttr)
                objAttr = objXMLDoc.CreateAttribute("Time")
                objAttr.Value = TimeConv(objItem.Time, DefaultTimeDefinition)
                objKeyRoot.Attributes.Append(objAttr)
                objAttr = objXMLDoc.CreateAttribute("Value")
                objAttr.Value = objItem.Value.ToString
                objKeyRoot.Attributes.Append(objAttr)
                objTrackRoot.AppendChild(objKeyRoot)
            Next

            objAniRoot.AppendChild(objTrackRoot)    ' Adds the contents of this track into the animation.
        Next

        objXMLDoc.AppendChild(objAniRoot)   ' write the animation to the document.
        ' Save writes to the caller's stream; this overload does not close it.
        objXMLDoc.Save(Stream)  ' Save the xml data to the stream.
        objXMLDoc = Nothing     'Cleanup the XML Doc
    End Sub

    ' Returns the key at the given index of the track.
    Public Function GetKey(ByVal Track As Object, ByVal Index As Integer) As IKey(Of TTime)
        Return CType(Track.GetType.InvokeMember("Item", System.Reflection.BindingFlags.GetProperty, Nothing, Track, New Object() {Index}), IKey(Of TTime))
    End Function

    ' Writes a time held in ticks in the unit of the TimeDefinition.
    Public Shared Function ConvertTime(ByVal Value As TTime, ByVal TimeDef As TimeDefinition) As String
        Dim dblTicks As Double = CDbl(CObj(Value))
        Select Case TimeDef
            Case TimeDefinition.MilliSeconds
                Return (dblTicks / TimeSpan.TicksPerMillisecond).ToString
            Case TimeDefinition.Seconds
                Return (dblTicks / TimeSpan.TicksPerSecond).ToString
            Case TimeDefinition.Minutes
                Return (dblTicks / TimeSpan.TicksPerMinute).ToString
            Case TimeDefinition.Hours
                Return (dblTicks / TimeSpan.TicksPerHour).ToString
            Case TimeDefinition.Days
                Return (dblTicks / TimeSpan.TicksPerDay).ToString
            Case Else
                Return Value.ToString
        End Select
    End Function
End Class


''' <summary>
''' Reads the XML written above; each Track element becomes a Track(Of TTime) handed to
''' AddTrackCallback, and the reader keeps nothing itself.
''' </summary>
Public Class AnimationReader(Of TTime)
    Public Delegate Function TimeConversion(ByVal Value As String, ByVal TimeDef As TimeDefinition) As TTime
    Public Delegate Function ValueConversion(ByVal Value As String) As Single
    Public Delegate Sub AddTrack(ByVal Key As String, ByVal Track As ITrack(Of TTime))

    Private mobjTimeConverter As TimeConversion = Nothing       ' Used to convert the data in the TimeDefinition format into TTime
    Private mobjValueConverter As ValueConversion = Nothing     ' Used to convert the data in the String format to Single
    ''' <summary>
    ''' Read invokes this without a null check, so it must be set before reading any file that
    ''' holds a Track.
    ''' </summary>
    Private mobjAddTrack As AddTrack = Nothing                  ' Delegate used to add a new track to the animation

    ' property to set the AddTrack Method as the callback from the animation.
    Public Property AddTrackCallback() As AddTrack
        Get
            Return mobjAddTrack
        End Get
        Set(ByVal Value As AddTrack)
            mobjAddTrack = Value
        End Set
    End Property

    ' property to set the TimeConverter method
    Public Property TimeConverter() As TimeConversion
        Get
            Return mobjTimeConverter
        End Get
        Set(ByVal Value As TimeConversion)
            mobjTimeConverter = Value
        End Set
    End Property

    ' property to set the ValueConverter method
    Public Property ValueConverter() As ValueConversion
        Get
            Return mobjValueConverter
        End Get
        Set(ByVal Value As ValueConversion)
            mobjValueConverter = Value
        End Set
    End Property

    ' This routine will extract the animation name and TimeDefinition.
    Private Function ReadAnimationAttributes(ByVal TrackNode As System.Xml.XmlNode, ByRef Name As String, ByRef TD As TimeDefinition) As Boolean
        Dim intCountOfAttributes As Integer = 0
        Dim objXMLAttribute As System.Xml.XmlAttribute
        Dim strName As String = String.Empty
        Dim objTimeDef As Object
        Dim intTimeDef As TimeDefinition = TimeDefinition.Ticks

        For Each objXMLAttribute In TrackNode.Attributes
            ' Attribute names are trimmed and lower-cased, so "TIMEDEFINITION" matches;
            ' unknown attributes are ignored.
            Select Case objXMLAttribute.Name.Trim.ToLower
                Case "name"
                    strName = objXMLAttribute.Value
                    intCountOfAttributes += 1
                Case "timedefinition"
                    objTimeDef = Nothing
                    ' Enum.Parse is case-sensitive on the value and throws ArgumentException
                    ' on an unknown name, which aborts Read.
                    objTimeDef = System.Enum.Parse(intTimeDef.GetType, objXMLAttribute.Value)
                    intTimeDef = objTimeDef
                    intCountOfAttributes += 1
                Case Else
            End Select
        Next

        If intCountOfAttributes >= 1 Then
            Name = strName
            TD = intTimeDef
            Return True
        Else
            Return False
        End If
    End Function

    ' This routine will read the Track Attibiutes.
    Private Function ReadTrackAttributes(ByVal TrackNode As System.Xml.XmlNode, ByRef Name As String, ByRef Enabled As Boolean, ByRef PlayStyle As TrackPlayStyle) As Boolean
        Dim intCountOfAttributes As Integer = 0
        Dim objXMLAttribute As System.Xml.XmlAttribute
        Dim strName As String = String.Empty
        Dim objPlayStyle As Object
        Dim intPlayStyle As TrackPlayStyle
        Dim strEnabled As String = String.Empty

        For Each objXMLAttribute In TrackNode.Attributes
            Select Case objXMLAttribute.Name.Trim.ToLower
                Case "name"
                    strName = objXMLAttribute.Value
                    intCountOfAttributes += 1
                Case "enabled"
                    strEnabled = objXMLAttribute.Value.ToLower.Trim
                    ' Only true, false, 1 and 0 are accepted, in any case and with surrounding
                    ' spaces.
                    If strEnabled <> "false" And strEnabled <> "true" And strEnabled <> "1" And strEnabled <> "0" Then
                        Return False
                    End If
                    intCountOfAttributes += 1
                Case "playstyle"
                    objPlayStyle = Nothing
                    ' A name or a number is accepted; an unknown name throws ArgumentException
                    ' out of Read instead of returning False.
                    objPlayStyle = System.Enum.Parse(intPlayStyle.GetType, objXMLAttribute.Value)
                    Try
                        intPlayStyle = objPlayStyle
                    Catch
                        Return False
                    End Try
                    intCountOfAttributes += 1
                Case Else
            End Select
        Next

        If intCountOfAttributes = 3 Then
            Name = strName
            ' The string is converted by Visual Basic rules, so "1" gives True and "0" gives
            ' False.
            Enabled = strEnabled
            PlayStyle = intPlayStyle
            Return True
        Else
            Return False
        End If
    End Function

    ' This routine will read the Key attributes.
    Private Function ReadKeyAttributes(ByVal TrackNode As System.Xml.XmlNode, ByRef Index As Integer, ByRef Time As TTime, ByVal TimeDef As TimeDefinition, ByRef Value As Single, Optional ByVal TimeConv As TimeConversion = Nothing, Optional ByVal ValueConv As ValueConversion = Nothing) As Boolean
        Dim intCountOfAttributes As Integer = 0
        Dim objXMLAttribute As System.Xml.XmlAttribute
        Dim strTime As String = String.Empty
        Dim strValue As String = String.Empty
        Dim intIndex As Integer

        For Each objXMLAttribute In TrackNode.Attributes
            Select Case objXMLAttribute.Name.Trim.ToLower
                Case "index"
                    If IsNumeric(objXMLAttribute.Value) Then
                        ' IsNumeric accepts decimals, and CInt rounds half to even, so "2.5"
                        ' gives Index 2.
                        intIndex = CInt(objXMLAttribute.Value)
                        If intIndex < 0 Then
                            Throw New IndexOutOfRangeException("Track key attribute ""Index"" is less then 0.")
                        End If
                        intCountOfAttributes += 1
                    Else
                        Throw New TypeLoadException("Track key attribute ""Index"" contains a non numeric value.")
                    End If

                Case "time"
                    strTime = objXMLAttribute.Value
                    intCountOfAttributes += 1
                Case "value"
                    strValue = objXMLAttribute.Value
                    intCountOfAttributes += 1
                Case Else
            End Select
        Next

        If intCountOfAttributes = 3 Then
            Index = intIndex
            If Not TimeConv Is Nothing Then
                Time = TimeConv(strTime, TimeDef)
            Else
                Time = mobjTimeConverter(strTime, TimeDef)
            End If
            If Not ValueConv Is Nothing Then
                Value = ValueConv(strValue)
            Else
                Value = mobjValueConverter(strValue)
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ' This Routine will read the information from a stream.
    Public Sub Read(ByVal Stream As System.IO.Stream, Optional ByVal TimeConv As TimeConversion = Nothing, Optional ByVal ValueConv As ValueConversion = Nothing)
        Dim objXMLDoc As New System.Xml.XmlDocument
        Dim objXMLAniRoot As System.Xml.XmlNode
        Dim objXMLTrackRoot As System.Xml.XmlNode
        Dim objKeyList As List(Of IKey(Of TTime))
        Dim cntr, Index As Integer
        Dim time As TTime
        Dim value As Single
        Dim pl As TrackPlayStyle
        Dim tl As TimeDefinition
        Dim objTrack As Track(Of TTime)

        'Raise an exception if we don't have a means to convert TTime
        If TimeConv Is Nothing And mobjTimeConverter Is Nothing Then
            Throw New NullReferenceException("No TimeConversion delegate was specified.")
        End If
        'Raise an exception if we don't have a means to convert the value
        If ValueConv Is Nothing And mobjValueConverter Is Nothing Then
            Throw New NullReferenceException("No ValueConversion delegate was specified.")
        End If

        objXMLDoc.Load(Stream) ' load the stream into the XMLDoc

        ' A root element other than Animation (any case) returns silently and adds no tracks.
        If objXMLDoc.DocumentElement.Name.Trim.ToLower <> "animation" Then
            Exit Sub
        Else

            Dim strName As String = String.Empty  'Holds the name read for the animation and for each track.
            Dim isEnabled As Boolean = True         'used to determine if this track is enabled.

            If Not ReadAnimationAttributes(objXMLDoc.DocumentElement, strName, tl) Then
                objXMLDoc = Nothing
                Throw New System.IO.FileLoadException("Animation did not contain adequate attribute data.")
            End If

            ' Only Track children are read; other root children are skipped.
            For Each objXMLAniRoot In objXMLDoc.DocumentElement.ChildNodes
                Select Case objXMLAniRoot.Name.Trim.ToLower
                    Case "track"
                        ' Create a new track!
                        If ReadTrackAttributes(objXMLAniRoot, strName, isEnabled, pl) Then
                            objTrack = New Track(Of TTime)
                            objKeyList = New List(Of IKey(Of TTime))
                            objTrack.mblnEnabled = isEnabled
                            objTrack.mintPlayStyle = pl
                            ' Every child of a Track is read as a key whatever its element
                            ' name; one lacking the key attributes aborts the whole read.
                            For Each objXMLTrackRoot In objXMLAniRoot.ChildNodes
                                Try
                                    If ReadKeyAttributes(objXMLTrackRoot, Index, time, tl, value, TimeConv, ValueConv) Then
                                        'add a key
                                        If Index > objKeyList.Count Then Index = objKeyList.Count
                                        objKeyList.Insert(Index, New Key(Of TTime)(time, value))
                                    Else
                                        objXMLDoc = Nothing
                                        Throw New System.IO.FileLoadException("Track key did not contain adequate attribute data.")
                                    End If
                                Catch ex As Exception
                                    objXMLDoc = Nothing
                                    Throw ex
                                End Try
                            Next

                            ' Keys are buffered first, so the track receives them already
                            ' ordered by Index.
                            For cntr = 0 To objKeyList.Count - 1
                                objTrack.Add(objKeyList(cntr))
                            Next
                            ' Each track is delivered as soon as it is complete, so an error
                            ' in a later track leaves the earlier ones already added.
                            mobjAddTrack(strName, objTrack)
                        Else
                            objXMLDoc = Nothing
                            Throw New System.IO.FileLoadException("Track did not contain adequate attribute data.")
                        End If
                End Select
            Next

        End If
        objXMLDoc = Nothing
    End Sub

    ' this routine will load the animation from a filepath.
    Public Sub Read(ByVal AnimationFile As String, Optional ByVal TimeConv As TimeConversion = Nothing, Optional ByVal ValueConv As ValueConversion = Nothing)
        Dim objStream As System.IO.Stream = Nothing

        If System.IO.File.Exists(AnimationFile) = False Then
            Exit Sub
        End If
        Try
            objStream = System.IO.File.OpenRead(AnimationFile)
            Read(objStream, TimeConv, ValueConv)
        Catch ex As Exception
            Throw ex
        Finally
            objStream.Close()
            objStream = Nothing
        End Try
    End Sub
End Class
