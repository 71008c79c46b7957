' Stand-in for Managed DirectX 9 (Microsoft.DirectX.Direct3D): VertexInformation.DeclaratorFromFormat,
' the vertex declaration that lays out the same vertex as a flexible vertex format. Called by 029
' (also by 003 and 041).
Namespace Microsoft.DirectX.Direct3D

    Public Partial Class VertexInformation
        Private Sub New()
        End Sub

        ''' <summary>
        ''' One element per part of Format, in the order and at the offsets the format lays them out
        ''' (position, blend weights, normal, point size, diffuse, specular, texture sets), ended by
        ''' VertexDeclarationEnd.
        ''' </summary>
        Public Shared Function DeclaratorFromFormat(ByVal Format As VertexFormats) As VertexElement()
            Dim list As New List(Of VertexElement)
            Dim offset As Short = 0
            For Each e As KeyValuePair(Of String, Integer) In FvfLayout.Elements(Format)
                Dim type As DeclarationType = DeclarationType.Float3
                Dim usage As DeclarationUsage
                Dim index As Byte = 0
                Select Case e.Key
                    Case "P"
                        type = If(e.Value = 16, DeclarationType.Float4, DeclarationType.Float3)
                        usage = If((Format And VertexFormats.PositionMask) = VertexFormats.Transformed, DeclarationUsage.PositionTransformed, DeclarationUsage.Position)
                    Case "B"
                        type = CType(e.Value \ 4 - 1, DeclarationType)
                        usage = DeclarationUsage.BlendWeight
                    Case "N"
                        usage = DeclarationUsage.Normal
                    Case "S"
                        type = DeclarationType.Float1
                        usage = DeclarationUsage.PointSize
                    Case "D", "Sp"
                        type = DeclarationType.Color
                        usage = DeclarationUsage.Color
                        index = If(e.Key = "D", CByte(0), CByte(1))
                    Case Else
                        type = DeclarationType.Float2
                        usage = DeclarationUsage.TextureCoordinate
                        index = CByte(e.Key.Substring(1))
                End Select
                list.Add(New VertexElement(0, offset, type, DeclarationMethod.Default, usage, index))
                offset += CShort(e.Value)
            Next
            list.Add(VertexElement.VertexDeclarationEnd)
            Return list.ToArray()
        End Function
    End Class

End Namespace
