''' <summary>
''' Adds typed stores for BaseRenderer and BaseInput to the base list. A name is unique across
''' all three stores because every Add checks them all.
''' </summary>
Public Class VaribleList(Of TKey)
    Inherits xCoreEngine.VaribleList(Of TKey)
    Implements xCoreEngine.IVaribleList(Of TKey, BaseRenderer), xCoreEngine.IVaribleList(Of TKey, BaseInput)

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Members "

    Protected Friend mobjBRVaribles As New Dictionary(Of TKey, BaseRenderer)
    Protected Friend mobjInputVaribles As New Dictionary(Of TKey, BaseInput)

#End Region

#Region " Miscellaneous - Renderer "

    ''' <summary>
    ''' Returns False on a duplicate name, while the BaseInput overload throws ArgumentException
    ''' instead.
    ''' </summary>
    Public Overloads Function Add(ByVal VaribleName As TKey, ByVal Value As BaseRenderer) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseRenderer).Add
        'First check to see if this location exist in the list.
        If VaribleExists(VaribleName) Then Return False

        'Going through the base class won't let us know what type of varible we are adding..
        'Thus add the new key and object to the dictonaries.
        mobjBRVaribles.Add(VaribleName, Value)

        Return True
    End Function

    ''' <summary>
    ''' Only replaces a value under an existing name and never adds one; returns False for an
    ''' unknown name.
    ''' </summary>
    Public Overloads Function SetValue(ByVal VaribleName As TKey, ByVal Value As BaseRenderer) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseRenderer).SetValue
        'First check to see if this location exist in the list.
        If Not mobjBRVaribles.ContainsKey(VaribleName) Then Return False

        'Going through the base class won't let us know what type of varible we are adding..
        'Thus add the new key and object to the dictonaries.
        mobjBRVaribles(VaribleName) = Value

        Return True
    End Function

    ''' <summary>
    ''' DoRemove deletes the name from whichever store holds it, not only the renderer store.
    ''' </summary>
    Private Function IRendererList_Remove(ByVal VaribleName As TKey) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseRenderer).Remove
        Return DoRemove(VaribleName)
    End Function

    ''' <summary>
    ''' Returns False and leaves Value untouched for an unknown name, and for one added through
    ''' another overload than the renderer one.
    ''' </summary>
    Public Overloads Function GetValue(ByVal VaribleName As TKey, ByRef Value As BaseRenderer) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseRenderer).GetValue
        'First check to see if this location exist in the list.
        If Not mobjBRVaribles.ContainsKey(VaribleName) Then Return False

        Value = mobjBRVaribles(VaribleName)

        Return True
    End Function

    Private Function IRendererList_VaribleExists(ByVal VaribleName As TKey) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseRenderer).VaribleExists
        Return DoVaribleExists(VaribleName)
    End Function

    Private Function IRendererList_ValidateVaribleName(ByVal VaribleName As TKey) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseRenderer).ValidateVaribleName
        Return mobjValidateCallback(VaribleName)
    End Function

#End Region

#Region " Miscellaneous - Input "

    Public Overloads Function Add(ByVal VaribleName As TKey, ByVal Value As BaseInput) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseInput).Add
        'First check to see if this location exist in the list.
        If VaribleExists(VaribleName) Then Throw New ArgumentException("A varible with that name already exists.", "VaribleName")

        'Going through the base class won't let us know what type of varible we are adding..
        'Thus add the new key and object to the dictonaries.
        mobjInputVaribles.Add(VaribleName, Value)

        Return True
    End Function

    Public Overloads Function SetValue(ByVal VaribleName As TKey, ByVal Value As BaseInput) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseInput).SetValue
        'First check to see if this location exist in the list.
        If Not mobjInputVaribles.ContainsKey(VaribleName) Then Return False

        'Going through the base class won't let us know what type of varible we are adding..
        'Thus add the new key and object to the dictonaries.
        mobjInputVaribles(VaribleName) = Value

        Return True
    End Function

    Private Function IInputList_Remove(ByVal VaribleName As TKey) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseInput).Remove
        Return DoRemove(VaribleName)
    End Function

    ''' <summary>
    ''' Returns False and leaves Value untouched for an unknown name, and for one added through
    ''' another overload than the input one.
    ''' </summary>
    Public Overloads Function GetValue(ByVal VaribleName As TKey, ByRef Value As BaseInput) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseInput).GetValue
        'First check to see if this location exist in the list.
        If Not mobjInputVaribles.ContainsKey(VaribleName) Then Return False

        Value = mobjInputVaribles(VaribleName)

        Return True
    End Function

    Private Function IInputList_VaribleExists(ByVal VaribleName As TKey) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseInput).VaribleExists
        Return DoVaribleExists(VaribleName)
    End Function

    Private Function IInputList_ValidateVaribleName(ByVal VaribleName As TKey) As Boolean Implements xCoreEngine.IVaribleList(Of TKey, BaseInput).ValidateVaribleName
        Return mobjValidateCallback(VaribleName)
    End Function
#End Region

    ''' <summary>
    ''' Checked in order: base store, renderer, input. True if any one holds the name.
    ''' </summary>
    Protected Overrides Function DoVaribleExists(ByVal VaribleName As TKey) As Boolean
        'First check to see if this location exist in the list.
        If MyBase.DoVaribleExists(VaribleName) Then Return True

        'check the renderer varible dictonary for the key.
        If mobjBRVaribles.ContainsKey(VaribleName) Then Return True

        'check the input varible dictonary for the key.
        If mobjInputVaribles.ContainsKey(VaribleName) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Names are unique across stores, so removing from the first store that holds the name is
    ''' enough.
    ''' </summary>
    Protected Overrides Function DoRemove(ByVal VaribleName As TKey) As Boolean
        'First check to see if this location exist in the list.
        If MyBase.DoRemove(VaribleName) Then Return True

        If mobjBRVaribles.ContainsKey(VaribleName) Then
            mobjBRVaribles.Remove(VaribleName)
            Return True

        ElseIf mobjInputVaribles.ContainsKey(VaribleName) Then
            mobjInputVaribles.Remove(VaribleName)
            Return True

        Else
            Return False

        End If
    End Function

    ''' <summary>
    ''' Returns a new list each call: base names first, then renderer names, then input names.
    ''' </summary>
    Public Overrides Function GetVaribleNames() As System.Collections.Generic.List(Of TKey)
        Dim mstrNames As New List(Of TKey)

        'Get the names of all vaibles in the base class.
        mstrNames.AddRange(MyBase.GetVaribleNames.ToArray)

        'Get the names from the (BaseRenderer varible dictionary)..
        mstrNames.AddRange(mobjBRVaribles.Keys)

        'Get the names from the (BaseInput varible dictionary)..
        mstrNames.AddRange(mobjInputVaribles.Keys)

        Return mstrNames
    End Function

#Region " Clean-Up "

    ''' <summary>
    ''' Only drops the references; the components stored here are not disposed by this list.
    ''' After this the dictionaries are Nothing.
    ''' </summary>
    Public Overrides Sub Dispose()
        'Cleanup the renderer and input varibles.
        mobjBRVaribles.Clear()
        mobjBRVaribles = Nothing

        mobjInputVaribles.Clear()
        mobjInputVaribles = Nothing

        MyBase.Dispose()
    End Sub

#End Region

End Class
