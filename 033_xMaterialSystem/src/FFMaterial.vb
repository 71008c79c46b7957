Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Fixed-function material with one pass per texture stage. A pass's list index is also the device
''' stage it writes to.
''' </summary>
Public Class FFMaterial
    Inherits BaseMaterial

#Region " Base Member Variables "
    Protected Friend mobjPasses As New List(Of FFRenderPass)
    Private mintCurrentPass As Integer = -1
    Private mintStartPass As Integer
    Private mintEndPass As Integer
#End Region

#Region " Base Class Public Property Procedures "
    Public Property Passes() As List(Of FFRenderPass)
        Get
            Return mobjPasses
        End Get

        Set(ByVal Value As List(Of FFRenderPass))
            mobjPasses = Value
        End Set
    End Property
#End Region

    '***
    'Description: Moves to the start pass and returns the number of passes, _
    '             or -1 if there are none.
    '***
    Public Function Begin() As Integer
        ' An empty pass list returns -1 rather than 0.
        If mobjPasses.Count = 0 Then Return -1

        mintCurrentPass = mintStartPass
        ' Passes may be added or removed after loading, so the last pass is taken here.
        mintEndPass = mobjPasses.Count - 1

        'Return the number of passes
        Return mobjPasses.Count
    End Function

    '***
    'Description: Sets the texture stage states of the device from the given pass.
    '***
    Private Sub RebuildState(ByVal Pass As Integer, ByVal Dev As Device)
        ' Pass must be a valid index into both the pass list and the device's texture stages.
        With Dev.TextureState(Pass)
            .ColorOperation = Me.mobjPasses.Item(Pass).ColorOperation
            .AlphaOperation = Me.mobjPasses.Item(Pass).mintAlphaOperation
            .ColorArgument0 = Me.mobjPasses.Item(Pass).mintColorArgument0
            .ColorArgument1 = Me.mobjPasses.Item(Pass).mintColorArgument1
            .ColorArgument2 = Me.mobjPasses.Item(Pass).mintColorArgument2
            .AlphaArgument0 = Me.mobjPasses.Item(Pass).mintAlphaArgument0
            .AlphaArgument1 = Me.mobjPasses.Item(Pass).mintAlphaArgument1
            .AlphaArgument2 = Me.mobjPasses.Item(Pass).mintAlphaArgument2
            .ResultArgument = Me.mobjPasses.Item(Pass).mintResultArgument
        End With
    End Sub

    '***
    'Description: Applies all bound effect states to the HAL.
    '***
    Public Sub Apply(ByVal Pass As Integer, ByVal Dev As Device)
        Dim blnMatrix As Boolean = False

        RebuildState(Pass, Dev)

        '_Handle to active material
        With Me.mobjPasses.Item(Pass)
            Dev.Material = .D3DMaterial

            '_Calculate matrix parameters
            Dim objMatrix As Matrix = Matrix.Identity
            ' Scaling is applied before the offset. With repeat (2,3) and offset (0.5,0.25),
            ' coordinate (1,1) becomes (2,3) and then (2.5,3.25).
            objMatrix.Multiply(Matrix.Scaling(.TextureRepeat.X, .TextureRepeat.Y, 1))
            objMatrix.Multiply(Matrix.Translation(.mobjTextureOffset.X, .mobjTextureOffset.Y, 1))

            ' Direct3D 9 has eight texture transform slots, and each pass writes the slot for its
            ' own stage.
            If Pass = 0 Then Dev.Transform.Texture0 = objMatrix
            If Pass = 1 Then Dev.Transform.Texture1 = objMatrix
            If Pass = 2 Then Dev.Transform.Texture2 = objMatrix
            If Pass = 3 Then Dev.Transform.Texture3 = objMatrix
            If Pass = 4 Then Dev.Transform.Texture4 = objMatrix
            If Pass = 5 Then Dev.Transform.Texture5 = objMatrix
            If Pass = 6 Then Dev.Transform.Texture6 = objMatrix
            If Pass = 7 Then Dev.Transform.Texture7 = objMatrix

            ' A pass with no texture binds Nothing, which clears this stage.
            Dev.SetTexture(Pass, .Texture)
        End With
    End Sub

    '***
    'Description: Resets the current pass.
    '***
    Public Sub [End]()
        ' With -1 stored, the next MoveNext moves to pass 0.
        mintCurrentPass = -1
    End Sub

    Public Function MoveNext() As Boolean
        If mintCurrentPass = mintEndPass Then Return False

        mintCurrentPass += 1

        Return True
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        ' Textures are released as references only and are not disposed. After this, Passes is
        ' Nothing and Begin and Apply throw.
        Do While Me.mobjPasses IsNot Nothing AndAlso Me.mobjPasses.Count <> 0
            Me.mobjPasses(0).Texture = Nothing
            Me.mobjPasses.RemoveAt(0)
        Loop
        Me.mobjPasses = Nothing
    End Sub
End Class
