''' <summary>
''' Describes a tree node: a settable Parent of the same interface type and a read-only Children
''' list, whose reference is fixed but whose contents can still change.
''' </summary>
Public Interface ISceneEntity
#Region "Events"
#End Region

#Region "Member Variables"
#End Region

#Region "Constructors"
#End Region

#Region "Destructors"
#End Region

#Region "Public Properties"
    Property Parent() As ISceneEntity
    ReadOnly Property Children() As IList(Of ISceneEntity)
#End Region

#Region "Methods"
#End Region
End Interface
