Imports System.Runtime.Serialization

''' <summary>
''' Occurs when trying to use a mesh that did not load correctly.
''' </summary>
<Serializable()> _
Public Class LoadMeshException
    Inherits ApplicationException
    ''' <summary>
    ''' Creates a new LoadMeshException with the message "The mesh did not load correctly."
    ''' </summary>
    Public Sub New()
        ' The default message comes from the project resources, not from code.
        MyBase.New(My.Resources.MeshDidNotLoad)
    End Sub
#Region "Base Constructors"
    ''' <summary>
    ''' Creates a new LoadMeshException with the specified message.
    ''' </summary>
    ''' <param name="message">The message to be passed to the parent class constructor.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Creates a new LoadMeshException with the specified message and 
    ''' inner exception.
    ''' </summary>
    ''' <param name="message">The message to be passed to the parent class constructor.</param>
    ''' <param name="inner">The inner exception to be passed to the parent class constructor.</param>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        ' Keeps the original failure as the inner exception when a load error is wrapped.
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Creates a new LoadMeshException from the specified serialization info and streaming
    ''' context.
    ''' </summary>
    ''' <param name="info">The serialization info to be passed to the parent class constructor.</param>
    ''' <param name="context">The streaming context to be passed to the parent class constructor.</param>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Deserialization of a Serializable exception calls this constructor to rebuild it,
        ' including its message, from the stream.
        MyBase.New(info, context)
    End Sub
#End Region
End Class
