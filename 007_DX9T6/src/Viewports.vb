Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic

''' <summary>
''' Registry of named viewports plus the current name. The default viewport exists once InitGraphics
''' has run.
''' </summary>
Public Module Viewports
  ''' <summary>
  ''' This is a default string value used to identify a default viewport.
  ''' </summary>
  ''' <remarks></remarks>
  Public Const DEFAULTVIEWPORT As String = "{58A6DD2B-BFBF-4542-B931-9FF95A82F0B9}"

  ''' <summary>
  ''' Dictionary of "class libraries" for each Viewports. (should be 1 per monitor)
  ''' </summary>
  ''' <remarks></remarks>
  Friend mobjViewports As New Dictionary(Of String, Viewport)

  ' Simple string for tracking the current Viewport being manipulated (if any).
  Friend mstrCurrentViewport As String = String.Empty

  ''' <summary>
  ''' Removes all Viewports currently being managed by the Viewports class libraries,
  ''' keeping the default viewport.
  ''' </summary>
  ''' <remarks>
  ''' only removes if graphics has been inilized.
  ''' </remarks>
  Public Sub RemoveAllViewports()
    ' Nothing happens before init, since only InitGraphics creates the default viewport.
    If Graphics.mblnHasBeenInit = False Then Exit Sub

    ' The default is held aside, then re-added after Clear. A current viewport name that is removed
    ' falls back to the default.
    If mstrCurrentViewport <> DEFAULTVIEWPORT AndAlso mobjViewports.ContainsKey(mstrCurrentViewport) = True Then
      mstrCurrentViewport = DEFAULTVIEWPORT
    End If
    Dim objViewport As Viewport = Nothing
    If mobjViewports.ContainsKey(DEFAULTVIEWPORT) = True Then
      objViewport = mobjViewports(DEFAULTVIEWPORT)
    End If
    mobjViewports.Clear()
    If objViewport IsNot Nothing Then _
      mobjViewports.Add(DEFAULTVIEWPORT, objViewport)
  End Sub

  ''' <summary>
  '''   Returns the number of Viewports that are currently being tracked by the
  '''   Viewports manager.
  ''' </summary>
  ''' <returns>
  '''   Integer value representing the number of Viewports that are currently being
  '''   managed.
  ''' </returns>
  Public Function GetNumberOfViewports() As Integer
    Return mobjViewports.Count
  End Function

  ''' <summary>
  '''   Returns the Viewport Object that is currently active within the Viewports
  '''   manager.
  ''' </summary>
  ''' <returns>
  '''   Viewport Object reference to the Viewport that is marked as active for the 
  '''   manager.  Returns Nothing if there is no active Viewport or if the
  '''   desired Viewport name can not be found.
  ''' </returns>
  Public Function GetCurrentViewport() As Viewport
    ' Nothing is returned when the current name is empty or not registered.
    If mobjViewports.ContainsKey(mstrCurrentViewport) = False Then
      Return Nothing
    Else
      Return mobjViewports(mstrCurrentViewport)
    End If
  End Function

  ''' <summary>
  '''   Changes the currently active Viewport to the specified Viewport.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the Viewport to be made active.  If the Viewport does not
  '''   exist, no change will be made to the current active Viewport in
  '''   the manager.
  ''' </param>
  ''' <returns>
  '''   True if the specified Viewport became the active Viewport.  False if the
  '''   specified Viewports is not a part of the manager's dictionary or if "Name" is 
  '''   given as a Nothing value.
  ''' </returns>
  Public Function SetCurrentViewport(ByVal Name As String) As Boolean
    ' Nothing is tested before ContainsKey, which throws for a null key.
    If Name Is Nothing Then
      Return False
    ElseIf mobjViewports.ContainsKey(Name) = False Then
      Return False
    Else
      mstrCurrentViewport = Name
      Return True
    End If
  End Function

  ''' <summary>
  '''   Removes a Viewports from the class library.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the Viewports to removed from the class library.  If the
  '''   Viewports exists, the class library's dictionary will remove it.
  ''' </param>
  ''' <returns>
  '''   True if the Viewports was removed from the class library.  False if "Name" does
  '''   not exist in the class libraries dictionary, names the default viewport or if it
  '''   is given as a Nothing value.
  ''' </returns>
  Public Function RemoveViewport(ByVal Name As String) As Boolean
    If Name Is Nothing Then
      Return False
    ElseIf String.Compare(Name, DEFAULTVIEWPORT, True) = 0 Then
      Return False
    ElseIf mobjViewports.ContainsKey(Name) = False Then
      Return False
    Else
      ' Removing the current viewport falls back to the default, so BeginScene keeps a rectangle
      ' to use.
      If Name = mstrCurrentViewport Then
        mstrCurrentViewport = DEFAULTVIEWPORT
      End If
      mobjViewports.Remove(Name)
      Return True
    End If
  End Function

  ''' <summary>
  '''   Adds a Viewports to the class library.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the Viewports to add to the class library.  This will be the key 
  '''   used in the class libraries dictionary.
  ''' </param>
  ''' <param name="Value">
  '''   Viewports to be added to the class library and referenced by "Name" in
  '''   the dictionary.  It is assumed that the Viewport has been properly initialized
  '''   before being passed to the manager instance.
  ''' </param>
  ''' <returns>
  '''   True if the Viewport was added to the manager's dictionary.  False if "Name"
  '''   already exists in the class libraries dictionary or if it is given as a 
  '''   Nothing value.
  ''' </returns>
  Public Function AddViewport(ByVal Name As String, ByVal Value As Viewport) As Boolean
    If Name Is Nothing Then
      Return False
    ElseIf String.Compare(Name, DEFAULTVIEWPORT, True) = 0 Then
      Return False
    ElseIf mobjViewports.ContainsKey(Name) = True Then
      Return False
    Else
      ' The key is stamped into the viewport before it is stored.
      Value.mstrName = Name
      mobjViewports.Add(Name, Value)
      Return True
    End If
  End Function

  ''' <summary>
  '''   Stores a reference of a Viewport object in the Viewports
  '''   dictionary.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the Viewports object to replace.
  ''' </param>
  ''' <param name="Value">
  '''   Viewport to be stored under "Name" in the class libraries dictionary.
  ''' </param>
  ''' <returns>
  '''   True if the Viewport was stored.  False if "Name" does not exist in the
  '''   manager's dictionary or if it is given as a Nothing value.
  ''' </returns>
  Public Function SetViewport(ByVal Name As String, ByVal Value As Viewport) As Boolean
    If Name Is Nothing Then
      Return False
    ElseIf mobjViewports.ContainsKey(Name) = False Then
      Return False
    Else
      ' Only an existing key is replaced, including the default, and Value takes its name.
      mobjViewports(Name) = Value
      If Value IsNot Nothing Then Value.mstrName = Name
      Return True
    End If
  End Function

  ''' <summary>
  '''   Returns reference to a Viewport object stored by the Viewports
  '''   class libraries.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the Viewports object to return a reference to.
  ''' </param>
  ''' <param name="Value">
  '''   Viewports reference variable that references an existing Viewport from
  '''   the class libraries dictionary. Will be left alone if "Name" does not exist
  '''   in the dictionary.
  ''' </param>
  ''' <returns>
  '''   True if a valid Viewports is referenced by the "Value" parameter.  
  '''   False if "Name" does not exist in the manager's dictionary or if 
  '''   it is given as a Nothing value.
  ''' </returns>
  Public Function GetViewport(ByVal Name As String, _
                              ByRef Value As Viewport) As Boolean
    If Name Is Nothing Then
      Return False
    ElseIf mobjViewports.ContainsKey(Name) = False Then
      Return False
    Else
      ' Value is written only on success, so the caller's reference is untouched otherwise.
      Value = mobjViewports(Name)
      Return True
    End If
  End Function

End Module
