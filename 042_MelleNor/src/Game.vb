''' <summary>
''' Provides unique identification information about each game.
''' </summary>
Public Structure GamePackInfo
    ''' <summary>
    ''' As a Structure, GamePackInfo is copied on assignment, so setting Name on a copy leaves the
    ''' original value unchanged.
    ''' </summary>
    Private mstrName As String
    Private mstrDescription As String
    Private mstrFilename As String
    Private mstrID As String

    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal value As String)
            mstrName = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mstrDescription
        End Get
        Set(ByVal value As String)
            mstrDescription = value
        End Set
    End Property

    Public Property Filename() As String
        Get
            Return mstrFilename
        End Get
        Set(ByVal value As String)
            mstrFilename = value
        End Set
    End Property

    Public Property UniqueID() As String
        Get
            Return mstrID
        End Get
        Set(ByVal value As String)
            mstrID = value
        End Set
    End Property

    ''' <summary>
    ''' Parameters come as Name, Description, UniqueID, Filename, unlike the field order, so
    ''' positional callers pass the ID third and the file last.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Description As String, ByVal UniqueID As String, ByVal Filename As String)
        mstrName = Name
        mstrDescription = Description
        mstrFilename = Filename
        mstrID = UniqueID
    End Sub
End Structure

''' <summary>
''' Provides the base implementation of the IGame interface.
''' </summary>
Public MustInherit Class BaseGame
    Implements IGame, System.IDisposable

    ''' <summary>
    ''' Shared by Engine, Initilize, Terminate and Dispose; WithEvents lets derived games handle the
    ''' engine's events with Handles clauses.
    ''' </summary>
    Protected Friend WithEvents mobjEngine As ZiderGameEngine
    ''' <summary>
    ''' Set by Initilize and cleared by Terminate; while it is True, Initilize returns without
    ''' touching mobjEngine.
    ''' </summary>
    Protected Friend mblnIsInitilized As Boolean = False

#Region "Properties"

    Public ReadOnly Property Engine() As ZiderGameEngine
        Get
            Return mobjEngine
        End Get
    End Property
    Public MustOverride ReadOnly Property Description() As String Implements IGame.Description
    Public MustOverride ReadOnly Property Name() As String Implements IGame.Name
    Public MustOverride ReadOnly Property UniqueID() As String Implements IGame.UniqueID

#End Region

#Region "Initilizers"
    Private disposedValue As Boolean = False
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The body runs once, and the engine reference is dropped only if that first call has
        ' disposing True.
        If Not Me.disposedValue Then
            If disposing Then
                mobjEngine = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Methods"
    Public Overridable Sub Initilize(ByVal Engine As ZiderGameEngine) Implements IGame.Initilize
        ' A second Initilize is ignored instead of rebinding, so moving a game to another engine
        ' needs Terminate first.
        If mblnIsInitilized Then Return
        mobjEngine = Engine
        mblnIsInitilized = True
    End Sub

    ''' <summary>
    ''' Unlike BasePlugin.OnDisconnect, this also drops the engine, so Engine returns Nothing
    ''' afterwards and Initilize can bind again.
    ''' </summary>
    Public Overridable Sub Terminate() Implements IGame.Terminate
        mobjEngine = Nothing
        mblnIsInitilized = False
    End Sub
#End Region

#Region "Synced Properties"
    Public ReadOnly Property IsInitilized() As Boolean Implements IGame.IsInitilized
        Get
            Return mblnIsInitilized
        End Get
    End Property
#End Region

End Class
