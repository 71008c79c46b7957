Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic

''' <summary>
''' Registry of materials keyed by name, plus the name of the current one. An empty current name
''' means no material is current.
''' </summary>
Public Module Materials
  ''' <summary>
  ''' Dictionary of "class libraries" for each material type managed.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mobjMaterials As New Dictionary(Of String, Material)
  ''' <summary>
  ''' Simple string for tracking the current material being manipulated (if any).
  ''' </summary>
  ''' <remarks></remarks>
  Friend mstrCurrentMaterial As String = String.Empty
  ''' <summary>
  '''   Returns the Material Object that is currently active in the Material manager.
  ''' </summary>
  ''' <returns>
  '''   Material Object reference to the Material that is marked as active in the Material
  '''   manager.  Returns Nothing if there is no active material or if the active material
  '''   name can not be found.
  ''' </returns>
  Public Function GetCurrentMaterial() As Material
    ' A current name that is not a key returns Nothing rather than throwing. This covers the empty
    ' name and names that were removed.
    If mobjMaterials.ContainsKey(mstrCurrentMaterial) = False Then
      Return Nothing
    Else
      Return mobjMaterials(mstrCurrentMaterial)
    End If
  End Function

  ''' <summary>
  '''   Changes the currently active Material to the specified Material.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the Material to be made active.  If the Material does not exist, no change will
  '''   be made to the current active Material in the Material manager.
  ''' </param>
  ''' <returns>
  '''   True if the specified Material became the active Material.  False if the specified Material
  '''   is not a part of the Material managers dictionary or if "Name" is given as a Nothing value.
  ''' </returns>
  Public Function SetCurrentMaterial(ByVal Name As String) As Boolean
    ' Nothing is tested first because Dictionary.ContainsKey throws ArgumentNullException for a
    ' null key.
    If Nothing Is Name Then
      Return False
    ElseIf mobjMaterials.ContainsKey(Name) = False Then
      Return False
    Else
      mstrCurrentMaterial = Name
      Return True
    End If
  End Function

  ''' <summary>
  '''   Returns the number of Materials that are currently being tracked by the material manager.
  ''' </summary>
  ''' <returns>
  '''   Integer value representing the number of Materials that are currently being managed.
  ''' </returns>
  Public Function GetNumberOfMaterials() As Integer
    ' Counts every registered material, whether or not one is current.
    Return mobjMaterials.Count
  End Function

  ''' <summary>
  '''   Removes all existing Materials in the material manager.
  ''' </summary>
  ''' <remarks>
  '''   As the Materials object does not have a default material to fall back to, a call to remove
  '''   all Materials effectively shuts them down.  Accordingly, the current material is set to 
  '''   Empty...
  ''' </remarks>
  Public Sub RemoveAllMaterials()
    ' The current name is cleared too, so GetCurrentMaterial and BeginScene do not look up a name
    ' that is gone.
    mobjMaterials.Clear()
    mstrCurrentMaterial = String.Empty
  End Sub

  ''' <summary>
  '''   Removes a Material from the class library.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the Material to be removed from the class library.  If the material exists, 
  '''   the class library's dictionary will remove it.
  ''' </param>
  ''' <returns>
  '''   True if the Material was removed from the class library.  False if "Name" does not exist
  '''   in the class libraries dictionary.
  ''' </returns>
  Public Function RemoveMaterial(ByVal Name As String) As Boolean
    ' Nothing is tested before ContainsKey, which throws for a null key.
    If Nothing Is Name Then
      Return False
    ElseIf mobjMaterials.ContainsKey(Name) = False Then
      Return False
    Else
      ' Removing the current material leaves no current material. Nothing else is chosen in its
      ' place.
      If Name = mstrCurrentMaterial Then
        mstrCurrentMaterial = String.Empty
      End If
      mobjMaterials.Remove(Name)
      Return True
    End If
  End Function

  ''' <summary>
  '''   Adds a Material to the class library.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the Material to add to the class library.  This will be the key used in the 
  '''   class libraries dictionary.
  ''' </param>
  ''' <param name="Value">
  '''   Material to be added to the class library and referenced by "Name" in the dictionary.  It
  '''   is assumed that the material has been properly initialized before being passed to the 
  '''   class library instance.
  ''' </param>
  ''' <returns>
  '''   True if the Material was added to the class libraries dictionary.  False if "Name" 
  '''   already exists in the class libraries dictionary or if "Name" is given as a Nothing value.
  ''' </returns>
  Public Function AddMaterial(ByVal Name As String, _
                              ByVal Value As Material, _
                     Optional ByVal SetAsCurrent As Boolean = False) As Boolean
    ' A duplicate name is refused rather than replaced. The existing entry and the current name
    ' are untouched.
    If Nothing Is Name Then
      Return False
    ElseIf mobjMaterials.ContainsKey(Name) = True Then
      Return False
    Else
      ' The key is stamped into the material so a later rename through Material.Name can move its
      ' dictionary entry.
      Value.mstrName = Name
      mobjMaterials.Add(Name, Value)
      ' The first material added becomes current automatically. SetAsCurrent moves the current
      ' name to later additions. Both checks can apply.
      If mstrCurrentMaterial = String.Empty Then
        mstrCurrentMaterial = Name
      End If
      If SetAsCurrent = True Then
        mstrCurrentMaterial = Name
      End If
      Return True
    End If
  End Function

  ''' <summary>
  '''   Returns reference to a Material object stored by the class library.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the Material object to return a reference to.
  ''' </param>
  ''' <param name="Value">
  '''   Material reference variable that references an existing material from the class
  '''   libraries dictionary.  Will be left alone if "Name" does not exist in the dictionary.
  ''' </param>
  ''' <returns>
  '''   True if a valid material is referenced by the "Value" parameter.  False if "Name"
  '''   does not exist in the class libraries dictionary or if it is given as a Nothing
  '''   value.
  ''' </returns>
  Public Function GetMaterial(ByVal Name As String, _
                              ByRef Value As Material) As Boolean
    If Nothing Is Name Then
      Return False
    ElseIf mobjMaterials.ContainsKey(Name) = False Then
      Return False
    Else
      ' Value is written only on success, so the caller's reference is left unchanged on a False
      ' result.
      Value = mobjMaterials(Name)
      Return True
    End If
  End Function
End Module
