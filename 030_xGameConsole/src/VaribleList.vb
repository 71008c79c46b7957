''' <summary>
''' Stores named variables of eight types (Integer, Single, Short, Byte, Double, String, Object,
''' Boolean), with one dictionary per type, all sharing one set of TKey names. Each typed interface
''' is met by an overload chosen from the static type of the value, so Add(name, 5) reaches the
''' Integer store and Add(name, 5.0) the Double store. Add refuses a name held in any store, while
''' SetValue and GetValue succeed only in the store holding it. A variable therefore keeps its type
''' until Remove frees the name. Dispose releases every store.
''' </summary>
Public Class VaribleList(Of TKey)
    Implements IVaribleList(Of TKey, Integer), IVaribleList(Of TKey, Single), _
               IVaribleList(Of TKey, Short), IVaribleList(Of TKey, Byte), _
               IVaribleList(Of TKey, Double), IVaribleList(Of TKey, String), _
               IVaribleList(Of TKey, Object), IVaribleList(Of TKey, Boolean), _
               IDisposable

    ''' <summary>
    ''' One dictionary per type. DoVaribleExists, DoRemove and GetVaribleNames walk them in this
    ''' declared order, Integer first and Boolean last.
    ''' </summary>
    Protected Friend mobjIntVaribles As Dictionary(Of TKey, Integer) = New Dictionary(Of TKey, Integer)
    Protected Friend mobjSngVaribles As Dictionary(Of TKey, Single) = New Dictionary(Of TKey, Single)
    Protected Friend mobjShtVaribles As Dictionary(Of TKey, Short) = New Dictionary(Of TKey, Short)
    Protected Friend mobjBytVaribles As Dictionary(Of TKey, Byte) = New Dictionary(Of TKey, Byte)
    Protected Friend mobjDblVaribles As Dictionary(Of TKey, Double) = New Dictionary(Of TKey, Double)
    Protected Friend mobjStrVaribles As Dictionary(Of TKey, String) = New Dictionary(Of TKey, String)
    ''' <summary>
    ''' Chosen only when the argument's static type is Object, so a boxed Integer passed as Object
    ''' lands here, not in the Integer store.
    ''' </summary>
    Protected Friend mobjObjVaribles As Dictionary(Of TKey, Object) = New Dictionary(Of TKey, Object)
    Protected Friend mobjBlnVaribles As Dictionary(Of TKey, Boolean) = New Dictionary(Of TKey, Boolean)

    ''' <summary>
    ''' The name check handed out by ValidateName; it starts as DoValidateVaribleName, which accepts
    ''' every name.
    ''' </summary>
    Protected Friend mobjValidateCallback As ValidateVaribleName = AddressOf DoValidateVaribleName

    Public Delegate Function ValidateVaribleName(ByVal VaribleName As TKey) As Boolean
    ''' <summary>
    ''' Setting Nothing restores the default instead of leaving the callback empty, so ValidateName
    ''' never invokes a Nothing delegate.
    ''' </summary>
    Public Property ValidateVaribleMethod() As ValidateVaribleName
        Get
            Return mobjValidateCallback
        End Get
        Set(ByVal value As ValidateVaribleName)
            mobjValidateCallback = value
            If mobjValidateCallback Is Nothing Then mobjValidateCallback = AddressOf Me.DoValidateVaribleName
        End Set
    End Property

#Region "Add & Set Values"
    ''' <summary>
    ''' Returns False when the name exists in any store, even one of another type, so one name never
    ''' holds two values. Example: after Add("hp", 10), Add("hp", "ten") returns False and the
    ''' String store stays empty. When TKey is a reference type, a Nothing name makes ContainsKey
    ''' throw ArgumentNullException.
    ''' </summary>
    Public Function Add(ByVal VaribleName As TKey, ByVal Value As Integer) As Boolean Implements IVaribleList(Of TKey, Integer).Add
        If VaribleExists(VaribleName) Then Return False
        mobjIntVaribles.Add(VaribleName, Value)
        Return True
    End Function
    ''' <summary>
    ''' Both checks must pass: DoVaribleExists must report the name, and it must sit in the Integer
    ''' store. A name held as Double returns False, so SetValue never changes a variable's type;
    ''' that takes Remove followed by Add. An override of DoVaribleExists that returns False hides a
    ''' stored name here too.
    ''' </summary>
    Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Integer) As Boolean Implements IVaribleList(Of TKey, Integer).SetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjIntVaribles.ContainsKey(VaribleName) Then Return False
        mobjIntVaribles(VaribleName) = Value
        Return True
    End Function
    ''' <summary>
    ''' Same rules as the Integer pair, applied to the Single store.
    ''' </summary>
    Public Function Add(ByVal VaribleName As TKey, ByVal Value As Single) As Boolean Implements IVaribleList(Of TKey, Single).Add
        If VaribleExists(VaribleName) Then Return False
        mobjSngVaribles.Add(VaribleName, Value)
        Return True
    End Function
    Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Single) As Boolean Implements IVaribleList(Of TKey, Single).SetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjSngVaribles.ContainsKey(VaribleName) Then Return False
        mobjSngVaribles(VaribleName) = Value
        Return True
    End Function
    ''' <summary>
    ''' Reached only by a Short-typed argument such as CShort(3); a bare literal 3 is an Integer and
    ''' goes to the Integer overload.
    ''' </summary>
    Public Function Add(ByVal VaribleName As TKey, ByVal Value As Short) As Boolean Implements IVaribleList(Of TKey, Short).Add
        If VaribleExists(VaribleName) Then Return False
        mobjShtVaribles.Add(VaribleName, Value)
        Return True
    End Function
    Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Short) As Boolean Implements IVaribleList(Of TKey, Short).SetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjShtVaribles.ContainsKey(VaribleName) Then Return False
        mobjShtVaribles(VaribleName) = Value
        Return True
    End Function
    ''' <summary>
    ''' Reached only by a Byte-typed argument such as CByte(7), for the same reason as the Short
    ''' overload.
    ''' </summary>
    Public Function Add(ByVal VaribleName As TKey, ByVal Value As Byte) As Boolean Implements IVaribleList(Of TKey, Byte).Add
        If VaribleExists(VaribleName) Then Return False
        mobjBytVaribles.Add(VaribleName, Value)
        Return True
    End Function
    Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Byte) As Boolean Implements IVaribleList(Of TKey, Byte).SetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjBytVaribles.ContainsKey(VaribleName) Then Return False
        mobjBytVaribles(VaribleName) = Value
        Return True
    End Function
    ''' <summary>
    ''' A literal such as 2.5 is a Double in Visual Basic, so it lands here rather than in the
    ''' Single store.
    ''' </summary>
    Public Function Add(ByVal VaribleName As TKey, ByVal Value As Double) As Boolean Implements IVaribleList(Of TKey, Double).Add
        If VaribleExists(VaribleName) Then Return False
        mobjDblVaribles.Add(VaribleName, Value)
        Return True
    End Function
    Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Double) As Boolean Implements IVaribleList(Of TKey, Double).SetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjDblVaribles.ContainsKey(VaribleName) Then Return False
        mobjDblVaribles(VaribleName) = Value
        Return True
    End Function
    ''' <summary>
    ''' A Nothing String value is stored as is, and GetValue later returns it with True.
    ''' </summary>
    Public Function Add(ByVal VaribleName As TKey, ByVal Value As String) As Boolean Implements IVaribleList(Of TKey, String).Add
        If VaribleExists(VaribleName) Then Return False
        mobjStrVaribles.Add(VaribleName, Value)
        Return True
    End Function
    Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As String) As Boolean Implements IVaribleList(Of TKey, String).SetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjStrVaribles.ContainsKey(VaribleName) Then Return False
        mobjStrVaribles(VaribleName) = Value
        Return True
    End Function
    Public Function Add(ByVal VaribleName As TKey, ByVal Value As Object) As Boolean Implements IVaribleList(Of TKey, Object).Add
        If VaribleExists(VaribleName) Then Return False
        mobjObjVaribles.Add(VaribleName, Value)
        Return True
    End Function
    Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Object) As Boolean Implements IVaribleList(Of TKey, Object).SetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjObjVaribles.ContainsKey(VaribleName) Then Return False
        mobjObjVaribles(VaribleName) = Value
        Return True
    End Function
    ''' <summary>
    ''' Same rules as the Integer pair, applied to the Boolean store.
    ''' </summary>
    Public Function Add(ByVal VaribleName As TKey, ByVal Value As Boolean) As Boolean Implements IVaribleList(Of TKey, Boolean).Add
        If VaribleExists(VaribleName) Then Return False
        mobjBlnVaribles.Add(VaribleName, Value)
        Return True
    End Function
    Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Boolean) As Boolean Implements IVaribleList(Of TKey, Boolean).SetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjBlnVaribles.ContainsKey(VaribleName) Then Return False
        mobjBlnVaribles(VaribleName) = Value
        Return True
    End Function
#End Region
#Region "Remove"
    ''' <summary>
    ''' Default rule used while no callback is assigned: it accepts every name. Subclasses can
    ''' override it.
    ''' </summary>
    Protected Overridable Function DoValidateVaribleName(ByVal VaribleName As TKey) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' One private method answers ValidateVaribleName for all eight interfaces by forwarding to the
    ''' current callback. Within this class, Add, SetValue and GetValue do not call it, so a name is
    ''' checked only when a caller asks through an interface.
    ''' </summary>
    Private Function ValidateName(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Boolean).ValidateVaribleName, _
                                                                            IVaribleList(Of TKey, Double).ValidateVaribleName, _
                                                                            IVaribleList(Of TKey, Integer).ValidateVaribleName, _
                                                                            IVaribleList(Of TKey, Single).ValidateVaribleName, _
                                                                            IVaribleList(Of TKey, Object).ValidateVaribleName, _
                                                                            IVaribleList(Of TKey, Short).ValidateVaribleName, _
                                                                            IVaribleList(Of TKey, String).ValidateVaribleName, _
                                                                            IVaribleList(Of TKey, Byte).ValidateVaribleName
        Return mobjValidateCallback(VaribleName)
    End Function

    ''' <summary>
    ''' Builds a new list from every store's keys, grouped by type in store order. Add keeps names
    ''' unique across stores, so no name appears twice. The list is a separate copy; editing it
    ''' leaves the stores unchanged.
    ''' </summary>
    Public Overridable Function GetVaribleNames() As List(Of TKey)
        Dim objList As List(Of TKey) = New List(Of TKey)
        objList.AddRange(mobjIntVaribles.Keys)
        objList.AddRange(mobjSngVaribles.Keys)
        objList.AddRange(mobjShtVaribles.Keys)
        objList.AddRange(mobjBytVaribles.Keys)
        objList.AddRange(mobjDblVaribles.Keys)
        objList.AddRange(mobjStrVaribles.Keys)
        objList.AddRange(mobjObjVaribles.Keys)
        objList.AddRange(mobjBlnVaribles.Keys)
        Return objList
    End Function

    ''' <summary>
    ''' Checks existence first, then removes from the first store that holds the name. A name lives
    ''' in at most one store, so one removal suffices. An unknown name returns False.
    ''' </summary>
    Protected Friend Overridable Function DoRemove(ByVal VaribleName As TKey) As Boolean
        If Not VaribleExists(VaribleName) Then Return False
        If mobjIntVaribles.ContainsKey(VaribleName) Then mobjIntVaribles.Remove(VaribleName) : Return True
        If mobjSngVaribles.ContainsKey(VaribleName) Then mobjSngVaribles.Remove(VaribleName) : Return True
        If mobjShtVaribles.ContainsKey(VaribleName) Then mobjShtVaribles.Remove(VaribleName) : Return True
        If mobjBytVaribles.ContainsKey(VaribleName) Then mobjBytVaribles.Remove(VaribleName) : Return True
        If mobjDblVaribles.ContainsKey(VaribleName) Then mobjDblVaribles.Remove(VaribleName) : Return True
        If mobjStrVaribles.ContainsKey(VaribleName) Then mobjStrVaribles.Remove(VaribleName) : Return True
        If mobjObjVaribles.ContainsKey(VaribleName) Then mobjObjVaribles.Remove(VaribleName) : Return True
        If mobjBlnVaribles.ContainsKey(VaribleName) Then mobjBlnVaribles.Remove(VaribleName) : Return True
        Return False
    End Function
    ''' <summary>
    ''' The one removal entry point for all eight interfaces, so overriding DoRemove changes removal
    ''' for every type.
    ''' </summary>
    Public Function Remove(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Boolean).Remove, _
                                                                            IVaribleList(Of TKey, Double).Remove, _
                                                                            IVaribleList(Of TKey, Integer).Remove, _
                                                                            IVaribleList(Of TKey, Single).Remove, _
                                                                            IVaribleList(Of TKey, Object).Remove, _
                                                                            IVaribleList(Of TKey, Short).Remove, _
                                                                            IVaribleList(Of TKey, String).Remove, _
                                                                            IVaribleList(Of TKey, Byte).Remove

        Return DoRemove(VaribleName)

    End Function

#End Region
#Region "Get Value"
    ''' <summary>
    ''' The name must have been added with an Integer; a name held by another type returns False.
    ''' When False is returned, Value is left unchanged.
    ''' </summary>
    Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Integer) As Boolean Implements IVaribleList(Of TKey, Integer).GetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjIntVaribles.ContainsKey(VaribleName) Then Return False
        Value = mobjIntVaribles(VaribleName)
        Return True
    End Function
    ''' <summary>
    ''' Same two checks as SetValue. Value keeps its prior contents on False.
    ''' </summary>
    Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Single) As Boolean Implements IVaribleList(Of TKey, Single).GetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjSngVaribles.ContainsKey(VaribleName) Then Return False
        Value = mobjSngVaribles(VaribleName)
        Return True
    End Function
    Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Short) As Boolean Implements IVaribleList(Of TKey, Short).GetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjShtVaribles.ContainsKey(VaribleName) Then Return False
        Value = mobjShtVaribles(VaribleName)
        Return True
    End Function
    Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Byte) As Boolean Implements IVaribleList(Of TKey, Byte).GetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjBytVaribles.ContainsKey(VaribleName) Then Return False
        Value = mobjBytVaribles(VaribleName)
        Return True
    End Function
    ''' <summary>
    ''' Values are not converted across stores: a variable added as Single is not returned here for
    ''' a Double request, and the call returns False.
    ''' </summary>
    Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Double) As Boolean Implements IVaribleList(Of TKey, Double).GetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjDblVaribles.ContainsKey(VaribleName) Then Return False
        Value = mobjDblVaribles(VaribleName)
        Return True
    End Function
    Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As String) As Boolean Implements IVaribleList(Of TKey, String).GetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjStrVaribles.ContainsKey(VaribleName) Then Return False
        Value = mobjStrVaribles(VaribleName)
        Return True
    End Function
    ''' <summary>
    ''' Reads only the Object store; a variable added as Integer is not returned here boxed.
    ''' </summary>
    Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Object) As Boolean Implements IVaribleList(Of TKey, Object).GetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjObjVaribles.ContainsKey(VaribleName) Then Return False
        Value = mobjObjVaribles(VaribleName)
        Return True
    End Function
    Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Boolean) As Boolean Implements IVaribleList(Of TKey, Boolean).GetValue
        If Not VaribleExists(VaribleName) OrElse Not mobjBlnVaribles.ContainsKey(VaribleName) Then Return False
        Value = mobjBlnVaribles(VaribleName)
        Return True
    End Function
#End Region
#Region "Varible Exists"

    ''' <summary>
    ''' Stops at the first store holding the name. Add, SetValue, GetValue and DoRemove all call it
    ''' through VaribleExists, so an override changes what every one of them treats as present.
    ''' </summary>
    Protected Friend Overridable Function DoVaribleExists(ByVal VaribleName As TKey) As Boolean
        If mobjIntVaribles.ContainsKey(VaribleName) Then Return True
        If mobjSngVaribles.ContainsKey(VaribleName) Then Return True
        If mobjShtVaribles.ContainsKey(VaribleName) Then Return True
        If mobjBytVaribles.ContainsKey(VaribleName) Then Return True
        If mobjDblVaribles.ContainsKey(VaribleName) Then Return True
        If mobjStrVaribles.ContainsKey(VaribleName) Then Return True
        If mobjObjVaribles.ContainsKey(VaribleName) Then Return True
        If mobjBlnVaribles.ContainsKey(VaribleName) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Shared by all eight interfaces; forwards to the overridable check.
    ''' </summary>
    Public Function VaribleExists(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Boolean).VaribleExists, _
                                                                                    IVaribleList(Of TKey, Double).VaribleExists, _
                                                                                    IVaribleList(Of TKey, Integer).VaribleExists, _
                                                                                    IVaribleList(Of TKey, Single).VaribleExists, _
                                                                                    IVaribleList(Of TKey, Object).VaribleExists, _
                                                                                    IVaribleList(Of TKey, Short).VaribleExists, _
                                                                                    IVaribleList(Of TKey, String).VaribleExists, _
                                                                                    IVaribleList(Of TKey, Byte).VaribleExists
        Return DoVaribleExists(VaribleName)
    End Function
#End Region

#Region "Dispose"
    ''' <summary>
    ''' Set after the first Dispose so that later calls skip the clearing.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Empties each store and drops its reference. Afterward, any member that touches a store
    ''' throws NullReferenceException, so the list must not be used after Dispose.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then

                Me.mobjIntVaribles.Clear()
                Me.mobjIntVaribles = Nothing

                Me.mobjSngVaribles.Clear()
                Me.mobjSngVaribles = Nothing

                Me.mobjShtVaribles.Clear()
                Me.mobjShtVaribles = Nothing

                Me.mobjBytVaribles.Clear()
                Me.mobjBytVaribles = Nothing

                Me.mobjDblVaribles.Clear()
                Me.mobjDblVaribles = Nothing

                Me.mobjStrVaribles.Clear()
                Me.mobjStrVaribles = Nothing

                Me.mobjObjVaribles.Clear()
                Me.mobjObjVaribles = Nothing

                Me.mobjBlnVaribles.Clear()
                Me.mobjBlnVaribles = Nothing

            End If
        End If
        Me.disposed = True
    End Sub
    ''' <summary>
    ''' Overridable, so a subclass can extend disposal; the private Dispose(Boolean) is reached only
    ''' through this method.
    ''' </summary>
    Public Overridable Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
