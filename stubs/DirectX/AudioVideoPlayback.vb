' Stand-in for Managed DirectX 9 (Microsoft.DirectX.AudioVideoPlayback): a Video that opens a file and
' keeps its playing state; the position advances with time while playing. Nothing is decoded; the
' duration comes from an AVI file's main header when there is one.
Imports System.IO
Imports System.Windows.Forms

Namespace Microsoft.DirectX.AudioVideoPlayback

    <Flags()> Public Enum SeekPositionFlags
        NoPositioning = 0
        AbsolutePositioning = 1
        RelativePositioning = 2
        IncrementalPositioning = 3
    End Enum

    Public Enum StateFlags
        Stopped = 0
        Paused = 1
        Running = 2
    End Enum

    Public Partial Class TextureRenderEventArgs
        Inherits EventArgs
        Private mobjTexture As Direct3D.Texture
        Public Sub New(ByVal Texture As Direct3D.Texture)
            mobjTexture = Texture
        End Sub
        Public ReadOnly Property Texture() As Direct3D.Texture
            Get
                Return mobjTexture
            End Get
        End Property
    End Class

    Public Partial Class Video
        Implements IDisposable
        Private mstrFile As String
        Private mobjOwner As Control
        Private mobjState As StateFlags = StateFlags.Stopped
        Private mdblPosition As Double
        Private mdblDuration As Double
        Private mobjClock As New Stopwatch
        Private mobjSize As Drawing.Size
        Private mblnDisposed As Boolean

        ''' <summary>
        ''' This stub never raises TextureReadyToRender, whereas in Managed DirectX the video raises
        ''' it when a frame has been rendered to a texture.
        ''' </summary>
        Public Event TextureReadyToRender As EventHandler(Of TextureRenderEventArgs)

        Public Sub New(ByVal FileName As String)
            Me.New(FileName, False)
        End Sub
        Public Sub New(ByVal FileName As String, ByVal AutoRun As Boolean)
            Open(FileName, AutoRun)
        End Sub

        Public Sub Open(ByVal FileName As String, Optional ByVal AutoRun As Boolean = False)
            If FileName Is Nothing Then Throw New ArgumentNullException("FileName")
            If Not File.Exists(FileName) Then Throw New FileNotFoundException("Video file not found.", FileName)
            mstrFile = FileName
            mdblPosition = 0
            mobjState = StateFlags.Stopped
            ReadAviHeader()
            If AutoRun Then Play()
        End Sub

        Private Sub ReadAviHeader()
            ' RIFF 'AVI ' ... 'avih': microseconds per frame at +0, total frames at +16, width/height at +32/+36.
            mdblDuration = 0
            Dim data As Byte()
            Using fs As New FileStream(mstrFile, FileMode.Open, FileAccess.Read)
                Dim n As Integer = CInt(Math.Min(fs.Length, 4096))
                ReDim data(n - 1)
                fs.Read(data, 0, n)
            End Using
            If data.Length < 12 OrElse Text.Encoding.ASCII.GetString(data, 8, 4) <> "AVI " Then Return
            For i As Integer = 12 To data.Length - 48
                If Text.Encoding.ASCII.GetString(data, i, 4) = "avih" Then
                    Dim usPerFrame As Integer = BitConverter.ToInt32(data, i + 8)
                    Dim frames As Integer = BitConverter.ToInt32(data, i + 24)
                    mdblDuration = usPerFrame / 1000000.0 * frames
                    mobjSize = New Drawing.Size(BitConverter.ToInt32(data, i + 40), BitConverter.ToInt32(data, i + 44))
                    Return
                End If
            Next
        End Sub

        ''' <summary>
        ''' Owner is only stored here, whereas in Managed DirectX it is the control the video is
        ''' shown in.
        ''' </summary>
        Public Property Owner() As Control
            Get
                Return mobjOwner
            End Get
            Set(ByVal value As Control)
                mobjOwner = value
            End Set
        End Property
        Public ReadOnly Property Duration() As Double
            Get
                Return mdblDuration
            End Get
        End Property
        Public ReadOnly Property Size() As Drawing.Size
            Get
                Return mobjSize
            End Get
        End Property
        ''' <summary>Seconds from the start; advances while playing and stops at the end.</summary>
        Public Property CurrentPosition() As Double
            Get
                Advance()
                Return mdblPosition
            End Get
            Set(ByVal value As Double)
                SeekCurrentPosition(value, SeekPositionFlags.AbsolutePositioning)
            End Set
        End Property
        Private Sub Advance()
            If mobjState <> StateFlags.Running Then Return
            mdblPosition += mobjClock.Elapsed.TotalSeconds
            mobjClock.Reset() : mobjClock.Start()
            If mdblPosition >= mdblDuration Then
                mdblPosition = mdblDuration
                mobjState = StateFlags.Stopped
                mobjClock.Stop()
            End If
        End Sub
        Public Sub SeekCurrentPosition(ByVal Position As Double, ByVal Flags As SeekPositionFlags)
            Advance()
            If Flags = SeekPositionFlags.RelativePositioning Then Position += mdblPosition
            mdblPosition = Math.Max(0, Math.Min(mdblDuration, Position))
        End Sub
        Public ReadOnly Property State() As StateFlags
            Get
                Advance()
                Return mobjState
            End Get
        End Property
        Public ReadOnly Property Playing() As Boolean
            Get
                Return State = StateFlags.Running
            End Get
        End Property
        Public ReadOnly Property Paused() As Boolean
            Get
                Return State = StateFlags.Paused
            End Get
        End Property
        Public Sub Play()
            If mblnDisposed Then Throw New ObjectDisposedException("Video")
            If mdblPosition >= mdblDuration Then mdblPosition = 0
            mobjState = StateFlags.Running
            mobjClock.Reset() : mobjClock.Start()
        End Sub
        Public Sub Pause()
            Advance()
            If mobjState = StateFlags.Running Then
                mobjState = StateFlags.Paused
                mobjClock.Stop()
            End If
        End Sub
        Public Sub [Stop]()
            Advance()
            mobjState = StateFlags.Stopped
            mobjClock.Stop()
        End Sub
        ''' <summary>
        ''' Apart from the null check this does nothing, whereas in Managed DirectX it makes the
        ''' video render its frames to textures on Device.
        ''' </summary>
        Public Sub RenderToTexture(ByVal Device As Direct3D.Device)
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
        End Sub
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property
        Public Sub Dispose() Implements IDisposable.Dispose
            If mblnDisposed Then Return
            mobjState = StateFlags.Stopped
            mblnDisposed = True
        End Sub
    End Class

End Namespace
