Imports System.Runtime.Serialization

''' <summary>
''' Occurs when trying to use any of the Blockanoidz_DXRenderer interface
''' classes with another type of game pack.
''' </summary>
<Serializable()> _
Public Class InvalidGamePackException
    Inherits ApplicationException
    ''' <summary>
    ''' Creates a new InvalidGamePackException with the message "Blockanoidz_DXRenderer only supports
    ''' the Blockanoidz game pack."
    ''' </summary>
    Public Sub New()
        ' The default message is read from the project resources, so it follows the resource
        ' culture rather than being fixed in code.
        MyBase.New(My.Resources.OnlySupportsBlockanoidzGamePack)
    End Sub
#Region "Base Constructors"
    ''' <summary>
    ''' Creates a new InvalidGamePackException with the specified message.
    ''' </summary>
    ''' <param name="message">The message to be passed to the parent class constructor.</param>
    Public Sub New(ByVal message As String)
        ' Lets callers replace the default resource message with a more specific one.
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Creates a new InvalidGamePackException with the specified message and 
    ''' inner exception.
    ''' </summary>
    ''' <param name="message">The message to be passed to the parent class constructor.</param>
    ''' <param name="inner">The inner exception to be passed to the parent class constructor.</param>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Creates a new InvalidGamePackException from the specified serialization info and streaming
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
