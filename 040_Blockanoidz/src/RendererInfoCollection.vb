''' <summary>
''' RendererInfoCollection is a read-only wrapper over a list of RendererInfo, and only code inside
''' this assembly can construct it.
''' </summary>
Public Class RendererInfoCollection
    Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of RendererInfo)

    '.:: INTERNAL SUBROUTINES ::.

    Friend Sub New(ByVal Items As System.Collections.Generic.IList(Of RendererInfo))
        MyBase.New(Items)
    End Sub

End Class
