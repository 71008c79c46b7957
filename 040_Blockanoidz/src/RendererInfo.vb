' Stores a renderer's name, description, unique ID and file name as plain settable strings, and
' compares two instances by those four values.
Option Strict On
Option Explicit On

Imports System.Xml
Imports xCoreEngine


Public Class RendererInfo
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    ' The same instance is equal at once. Another RendererInfo is equal only when all four fields
    ' match; otherwise the With block is left and the function returns its default False. Nothing
    ' and other types reach the Else.
    If obj Is Me Then
      Return True
    ElseIf TypeOf (obj) Is RendererInfo Then
      With CType(obj, RendererInfo)
        If .mstrDescription = Me.mstrDescription AndAlso .mstrFilename = Me.mstrFilename AndAlso .mstrName = Me.mstrName AndAlso .mstrID = Me.mstrID Then
          Return True
        End If
      End With
    Else
      Return False
    End If
  End Function

#Region "  Variables / Properties  "

  Private mstrName As String
  Public Property Name() As String
    Get
      Return mstrName
    End Get
    Set(ByVal value As String)
      mstrName = value
    End Set
  End Property

  Private mstrDescription As String
  Public Property Description() As String
    Get
      Return mstrDescription
    End Get
    Set(ByVal value As String)
      mstrDescription = value
    End Set
  End Property

  Private mstrID As String
  Public Property UniqueID() As String
    Get
      Return mstrID
    End Get
    Set(ByVal value As String)
      mstrID = value
    End Set
  End Property

  Private mstrFilename As String
  Public Property Filename() As String
    Get
      Return mstrFilename
    End Get
    Set(ByVal value As String)
      mstrFilename = value
    End Set
  End Property

#End Region
#Region "  Methods  "

  ''' <summary>
  ''' Note the argument order: UniqueID comes third and Filename fourth.
  ''' </summary>
  Public Sub New(ByVal Name As String, ByVal Description As String, ByVal UniqueID As String, ByVal Filename As String)
    mstrName = Name
    mstrDescription = Description
    mstrFilename = Filename
    mstrID = UniqueID
  End Sub

#End Region
End Class
