Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' A named Direct3D material. While the Materials dictionary exists, an instance renamed through
''' Name is kept registered under its current name.
''' </summary>
Public NotInheritable Class Material
  ''' <summary>
  ''' Stores the string key for the material class libraries dictionary.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mstrName As String

  ''' <summary>
  ''' D3D Material structure.
  ''' </summary>
  ''' <remarks></remarks>
  Public c As Microsoft.DirectX.Direct3D.Material

  ''' <summary>
  ''' Returns the key used in the material class libraries dictionary that is associated
  ''' with this instance.
  ''' </summary>
  ''' <value>
  ''' Sets the name of the Material object (used for the key in the class dictionary).
  ''' An exception will be thrown if the value trims down to string.empty.
  ''' </value>
  ''' <returns>
  ''' The string reference used for the key in the classes dictionary that is
  ''' associated with this instance.
  ''' </returns>
  Public Property Name() As String
    Get
      Return mstrName
    End Get
    Set(ByVal Value As String)
      ' Blank or whitespace-only names are refused, so no empty key reaches the dictionary.
      If Value.Trim() = String.Empty Then
        Throw New ArgumentNullException("Value")
      End If
      ' The old key is removed before the new one is added. An exception is thrown before any change
      ' if another material already holds the new name.
      If Materials.mobjMaterials IsNot Nothing AndAlso Materials.mobjMaterials.ContainsKey(Value) AndAlso Materials.mobjMaterials(Value) IsNot Me Then
        Throw New ArgumentException("A material with the same name already exists.", "Value")
      End If
      If Materials.mobjMaterials IsNot Nothing AndAlso mstrName IsNot Nothing AndAlso Materials.mobjMaterials.ContainsKey(mstrName) Then
        Materials.mobjMaterials.Remove(mstrName)
      End If
      mstrName = Value
      If Materials.mobjMaterials IsNot Nothing Then Materials.mobjMaterials.Add(mstrName, Me)
    End Set
  End Property
End Class
