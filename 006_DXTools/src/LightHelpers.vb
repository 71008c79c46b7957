' Builds Direct3D Light values: a directional light from a position and a direction, or a point
' light from a position and a range. Both kinds use the one colour for ambient and diffuse.
Imports Microsoft.DirectX

Public Module LightHelpers

#Region "Public Functions"

    Public Function CreateDirectionalLight(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal DirectionX As Single, ByVal DirectionY As Single, ByVal DirectionZ As Single, ByVal Color As System.Drawing.Color) As Direct3D.Light

        Return CreateDirectionalLight(New Vector3(X, Y, Z), New Vector3(DirectionX, DirectionY, DirectionZ), Color)

    End Function

    Public Function CreateDirectionalLight(ByVal Position As Vector3, ByVal Direction As Vector3, ByVal Color As System.Drawing.Color) As Direct3D.Light

        Dim mlitTemp As New Direct3D.Light

        With mlitTemp

            .Type = Direct3D.LightType.Directional
            .Position = Position
            .Direction = Direction
            .Ambient = Color
            .Diffuse = .Ambient
            .Range = 1000000

        End With

        Return mlitTemp

    End Function

    Public Function CreatePointLight(ByVal Color As System.Drawing.Color, ByVal Position As Vector3, ByVal Range As Single) As Direct3D.Light

        Dim mlitTemp As New Direct3D.Light()

        With mlitTemp

            .Type = Direct3D.LightType.Point
            .Position = Position
            ' A constant attenuation of 1 with a linear term of 0 keeps the light at full strength
            ' out to Range instead of fading with distance.
            .Attenuation0 = 1
            .Attenuation1 = 0

            .Range = Range
            .Ambient = Color
            .Diffuse = .Ambient

        End With

        Return mlitTemp

    End Function

#End Region

End Module
