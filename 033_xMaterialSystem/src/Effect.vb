Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Refers to a loaded effect by name; the effect objects themselves stay in the MaterialSystem
''' resources list.
''' </summary>
Public Class Effect
    Implements IDisposable

    Private mstrFX As String                                '_Used in resources list to identify effect to create D3DMaterial with.
    Private mobjTechnique As EffectHandle
    Private mobjFile As String = String.Empty
    Protected Friend mstrPool As String = String.Empty
    Private mobjMSRef As MaterialSystem                     '_To access the resources list

    Public ReadOnly Property Pool() As String
        Get
            Return Me.mstrPool
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only this constructor links a MaterialSystem. Without it, Effect always returns Nothing
    ''' and EffectName can never be set.
    ''' </summary>
    Friend Sub New(ByVal MSRef As MaterialSystem)
        Me.mobjMSRef = MSRef
    End Sub

    Public Property File() As String
        Get
            Return Me.mobjFile
        End Get
        Set(ByVal Value As String)
            Me.mobjFile = Value
        End Set
    End Property

    Public Property Technique() As EffectHandle
        Get
            Return Me.mobjTechnique
        End Get
        Set(ByVal Value As EffectHandle)
            Me.mobjTechnique = Value
        End Set
    End Property

    Public Sub SetTechnique(ByVal Name As String)
        ' The string is converted to an EffectHandle by that type's conversion from String.
        Me.mobjTechnique = Name
    End Sub

    Public ReadOnly Property Effect() As Microsoft.DirectX.Direct3D.Effect
        Get
            '_Load the current FX file from the resources list
            If IsNothing(Me.mobjMSRef) Then
                Return Nothing
            Else
                ' Returns Nothing when the name has not been set or is not in the list.
                If Not IsNothing(Me.mstrFX) AndAlso Me.mobjMSRef.mobjD3DEffects.ContainsKey(Me.mstrFX) Then
                    Return Me.mobjMSRef.mobjD3DEffects.Item(Me.mstrFX)
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

    Public Property EffectName() As String
        Get
            Return Me.mstrFX
        End Get
        Set(ByVal Value As String)
            ' Names missing from the list are ignored and the previous name is kept.
            If Not IsNothing(Me.mobjMSRef) AndAlso Me.mobjMSRef.mobjD3DEffects.ContainsKey(Value) Then
                Me.mstrFX = Value
            End If
        End Set
    End Property

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
