Imports System.Drawing

Public Class Map

#Region "Map Variables"

    ''' <summary>
    ''' Size uses floating-point values, unlike the integer checkpoint rectangles.
    ''' </summary>
    Public Size As SizeF
    Public Name As String
    Public TrackTexture As String
    Public GroundTexture As String

    'to rescale ground texture
    Public GroundTiling As Single

    'building the checkpointmap
    Public Class Checkpoint
        Public Index As Integer
        ''' <summary>
        ''' One checkpoint may cover several rectangles; the list starts empty.
        ''' </summary>
        Public Boxes As New List(Of Rectangle)
    End Class
    Public Checkpoints As New List(Of Checkpoint)

    'placement points for the racers
    Public Cars As New List(Of Racer)

#End Region

End Class
