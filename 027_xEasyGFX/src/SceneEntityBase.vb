Option Explicit On
Option Strict On

Imports System

''' <summary>
''' SceneEntityBase class.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class SceneEntityBase
  Implements ISceneEntity
  Implements IDXToolsReference
  Implements IDisposable

#Region " SceneEntityBase Events "

  Public Event BeforeParentChange(ByVal sender As Object, ByVal e As SceneEntityChangeEventArgs)
  Public Event AfterParentChange(ByVal sender As Object, ByVal e As SceneEntityEventArgs)
  Public Event BeforeAddChild(ByVal sender As Object, ByVal e As SceneEntityEventArgs)
  Public Event AfterAddChild(ByVal sender As Object, ByVal e As SceneEntityEventArgs)
  Public Event BeforeRemoveChild(ByVal sender As Object, ByVal e As SceneEntityEventArgs)
  Public Event AfterRemoveChild(ByVal sender As Object, ByVal e As SceneEntityEventArgs)

#End Region

  Public Sub New()
    MyBase.New()
  End Sub

#Region " SceneEntityBase Methods "

  ''' <summary>
  ''' Children list.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend mobjChildren As New Generic.List(Of ISceneEntity)

  ''' <summary>
  ''' Duplicates are allowed, and the child's own Parent is left unchanged.
  ''' </summary>
  Public Sub AddChild(ByVal Child As ISceneEntity)
    ' Check Child for null:
    If Child Is Nothing Then
      Throw New ArgumentNullException("Child")
    End If

    ' Prepare the SceneEntityEventArgs class:
    Dim objArguments As New SceneEntityEventArgs(Child)

    ' Raise the BeforeAddChild event:
    Try
      ' Listener exceptions are swallowed, and handlers after the throwing one do not run. A
      ' listener may replace Value, and that entity, even Nothing, is what gets added.
      RaiseEvent BeforeAddChild(Me, objArguments)
    Catch
    End Try

    ' Check to see if the event was canceled:
    If objArguments.Cancel Then
      ' ... the event was canceled...

      ' Clean up:
      objArguments = Nothing

      ' Exit Sub:
      Exit Sub
    End If

    ' Add the child to the children list:
    mobjChildren.Add(objArguments.Value)

    ' Raise the AfterAddChild event:
    Try
      RaiseEvent AfterAddChild(Me, objArguments)
    Catch
    End Try

    ' Clean up:
    objArguments = Nothing
  End Sub

  ''' <summary>
  ''' Only the first equal entry is removed. An entity not in the list is ignored and no event is
  ''' raised.
  ''' </summary>
  Public Sub RemoveChild(ByVal Child As ISceneEntity)
    ' Check Child for null:
    If Child Is Nothing Then
      Throw New ArgumentNullException("Child")
    End If

    ' Find Child in the children list:
    Dim intIndex As Integer = mobjChildren.IndexOf(Child)

    If intIndex = -1 Then
      ' ... Child could not be found in the children list...

      ' Do not throw an exception:
    Else
      ' ... Child was found in the children list...

      ' Prepare the SceneEntityEventArgs class:
      Dim objArguments As New SceneEntityEventArgs(mobjChildren(intIndex))

      ' Raise the BeforeRemoveChild event:
      Try
        ' Removal uses the index found beforehand, so changing Value here has no effect.
        RaiseEvent BeforeRemoveChild(Me, objArguments)
      Catch
      End Try

      ' Check to see if the event was canceled:
      If objArguments.Cancel Then
        ' ... the event was canceled...

        ' Clean up:
        objArguments = Nothing

        ' Exit Sub:
        Exit Sub
      End If

      ' Remove the child from the children list:
      mobjChildren.RemoveAt(intIndex)

      ' Raise the AfterRemoveChild event:
      Try
        RaiseEvent AfterRemoveChild(Me, objArguments)
      Catch
      End Try

      ' Clean up:
      objArguments = Nothing
    End If
  End Sub

  Public Sub RemoveChild(ByVal Index As Integer)
    ' Check Index for out of bounds:
    If Index < 0 Or Index > mobjChildren.Count - 1 Then
      Throw New IndexOutOfRangeException("Index")
    End If

    ' Prepare the SceneEntityEventArgs class:
    Dim objArguments As New SceneEntityEventArgs(mobjChildren(Index))

    ' Raise the BeforeRemoveChild event:
    Try
      ' Removal here goes by objArguments.Value. A listener that changes Value redirects it, and
      ' a duplicated entity loses its first occurrence, which may not be at Index.
      RaiseEvent BeforeRemoveChild(Me, objArguments)
    Catch
    End Try

    ' Check to see if the event was canceled:
    If objArguments.Cancel Then
      ' ... the event was canceled...

      ' Clean up:
      objArguments = Nothing

      ' Exit Sub:
      Exit Sub
    End If

    ' Remove the child from the children list:
    mobjChildren.Remove(objArguments.Value)

    ' Raise the AfterRemoveChild event:
    Try
      RaiseEvent AfterRemoveChild(Me, objArguments)
    Catch
    End Try

    ' Clean up:
    objArguments = Nothing
  End Sub

  ''' <summary>
  ''' Indexes apply one by one to the shrinking list. With children A, B, C, the array {0, 1}
  ''' removes A, then C. An out-of-range entry throws after the earlier removals have happened.
  ''' </summary>
  Public Sub RemoveChild(ByVal Index() As Integer)
    For Each i As Integer In Index
      RemoveChild(i)
    Next
  End Sub

  Public Overridable ReadOnly Property Children() As Generic.IList(Of ISceneEntity) Implements ISceneEntity.Children
    Get
      ' This is the live list, and edits made through it raise no events.
      Return mobjChildren
    End Get
  End Property


  ''' <summary>
  ''' The parent object.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend mobjParent As ISceneEntity

  Public Overridable Property Parent() As ISceneEntity Implements ISceneEntity.Parent
    Get
      Return mobjParent
    End Get
    Set(ByVal Value As ISceneEntity)
      ' Prepare the SceneEntityChangeEventArgs class:
      Dim objArguments As New SceneEntityChangeEventArgs(mobjParent, Value)

      ' Raise the BeforeParentChange event:
      Try
        ' The event is raised even when Value is the current parent. A listener may replace
        ' NewValue, and that value is what gets stored.
        RaiseEvent BeforeParentChange(Me, objArguments)
      Catch
      End Try

      ' Check to see if the event was canceled:
      If objArguments.Cancel Then
        ' ... the event was canceled...

        ' Clean up:
        objArguments = Nothing

        ' Exit Property:
        Exit Property
      End If

      ' Set the new Parent value, retrieved by the event args:
      mobjParent = objArguments.NewValue

      ' Clean up:
      objArguments = Nothing

      ' Raise the AfterParentChange event:
      Try
        ' The parent's Children list is not touched, and setting Cancel on these args has no
        ' effect.
        RaiseEvent AfterParentChange(Me, New SceneEntityEventArgs(mobjParent))
      Catch
      End Try
    End Set
  End Property

#End Region

#Region " xEasyGFX Reference "

  Protected Friend mobjDXToolsRef As xEasyGFX

  Public Overridable ReadOnly Property DXToolsReference() As xEasyGFX Implements IDXToolsReference.DXToolsReference
    Get
      Return mobjDXToolsRef
    End Get
  End Property

#End Region

#Region " IDisposable Support "
  Private disposedValue As Boolean = False        ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        ' ... dispose the parent interface...
        mobjParent = Nothing

        ' ... dispose the children list...
        mobjChildren.Clear()
        ' Children are released, not disposed. Afterwards, adding or removing a child throws
        ' NullReferenceException and Children returns Nothing.
        mobjChildren = Nothing

        ' ... dispose the xEasyGFX reference...
        mobjDXToolsRef = Nothing
      End If
    End If
    ' The flag is set even when disposing is False, so later calls do nothing.
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

#End Region

End Class
