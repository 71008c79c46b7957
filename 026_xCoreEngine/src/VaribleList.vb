' Keeps named values of nine types in one store, with one Dictionary per type, so callers read and
' write each name with its own type instead of casting from Object. Each typed Add, SetValue and
' GetValue works on its own dictionary. Remove, VaribleExists and name validation are
' type-agnostic and shared by all nine interface views. Add checks the name against every
' dictionary first, so a name added through Add is held under one type. Every change runs as a
' before-event, the change, then an after-event. The before-event can cancel, and exceptions
' thrown by any handler are swallowed.
Option Explicit On
Option Strict On

Imports System.Drawing

''' <summary>
''' Implementing the generic interface once per type lets one instance be handed out as nine
''' differently typed views. Members whose signatures do not involve the value type (Remove,
''' VaribleExists, ValidateVaribleName) all route to the same helpers, so calling Remove through the
''' Byte view also deletes a String entry of that name.
''' </summary>
Public Class VaribleList(Of TKey)
	Implements IDisposable
	Implements IVaribleList(Of TKey, Integer)
	Implements IVaribleList(Of TKey, Single)
	Implements IVaribleList(Of TKey, Int16)
	Implements IVaribleList(Of TKey, Byte)
	Implements IVaribleList(Of TKey, Double)
	Implements IVaribleList(Of TKey, String)
	Implements IVaribleList(Of TKey, Object)
	Implements IVaribleList(Of TKey, Boolean)
	Implements IVaribleList(Of TKey, Color)

	''' <summary>
	''' Returns True to accept a name. Add consults it only after confirming the name is not yet
	''' used, and a False result makes Add return False without raising any event.
	''' </summary>
	Public Delegate Function ValidateVaribleName(ByVal VaribleName As TKey) As Boolean

	''' <summary>
	''' One dictionary per stored type. Protected Friend lets derived and same-assembly code read
	''' and write them directly, and such writes bypass the uniqueness check and the events that Add
	''' and SetValue apply.
	''' </summary>
	Protected Friend mobjIntVaribles As New Dictionary(Of TKey, Integer)
	Protected Friend mobjSngVaribles As New Dictionary(Of TKey, Single)
	Protected Friend mobjShtVaribles As New Dictionary(Of TKey, Int16)
	Protected Friend mobjBytVaribles As New Dictionary(Of TKey, Byte)
	Protected Friend mobjDblVaribles As New Dictionary(Of TKey, Double)
	Protected Friend mobjStrVaribles As New Dictionary(Of TKey, String)
	Protected Friend mobjObjVaribles As New Dictionary(Of TKey, Object)
	Protected Friend mobjBlnVaribles As New Dictionary(Of TKey, Boolean)
	Protected Friend mobjColVaribles As New Dictionary(Of TKey, Color)
	''' <summary>
	''' Starts bound to the overridable DoValidateVaribleName, so an override in a derived class is
	''' used without anyone setting ValidateVaribleMethod.
	''' </summary>
	Protected Friend mobjValidateCallback As ValidateVaribleName = New ValidateVaribleName(AddressOf DoValidateVaribleName)


	Public Property ValidateVaribleMethod() As ValidateVaribleName
		Get
			Return mobjValidateCallback
		End Get
		Set(ByVal NewValue As ValidateVaribleName)
			' Assigning Nothing restores the default delegate. This property therefore never
			' leaves the callback as Nothing, which the unguarded delegate calls in Add and the
			' ValidateVaribleName members rely on.
			mobjValidateCallback = NewValue
			If mobjValidateCallback Is Nothing Then
				mobjValidateCallback = New ValidateVaribleName(AddressOf DoValidateVaribleName)
			End If
		End Set
	End Property

	''' <summary>
	''' Every typed Add follows the same steps: check that the name is valid and free, raise BeforeAdd,
	''' store, then raise AfterAdd. It returns False for an invalid or duplicate name and for a cancelled
	''' add, and callers cannot tell the two apart. A Nothing name for a reference-type TKey
	''' makes the Dictionary lookup throw ArgumentNullException.
	''' </summary>
	Public Function Add(ByVal VaribleName As TKey, ByVal Value As Color) As Boolean Implements IVaribleList(Of TKey, Color).Add
		' OrElse skips the callback for names already in use. VaribleExists scans all nine
		' dictionaries, so on a String-keyed list, Add("x", 5) followed by this Add("x",
		' Color.Red) fails even though the Color dictionary is empty.
		If VaribleExists(VaribleName) OrElse Not mobjValidateCallback(VaribleName) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			' Value is boxed to Object for the event, and a handler sets Cancel to True to veto.
			' The empty Catch drops a handler's exception. In a multicast delegate, a throwing
			' handler also keeps later handlers from seeing this raise, while the add itself still
			' goes ahead.
			RaiseEvent BeforeAdd(blnCancel, VaribleName, Value)
		Catch
		End Try
		If blnCancel Then
			' Exit Function leaves the default Boolean False as the result.
			Exit Function
		End If
		' A BeforeAdd handler that itself adds the same name makes this Dictionary.Add throw
		' ArgumentException, because the existence check ran before the event.
		mobjColVaribles.Add(VaribleName, Value)
		Try
			' Raised only after the value is stored, so handlers can already read it back through
			' GetValue.
			RaiseEvent AfterAdd(VaribleName, Value)
		Catch
		End Try
		Return True
	End Function

	''' <summary>
	''' Every typed SetValue only changes an existing name and never creates one. This one
	''' checks its own dictionary, so a name held under a different type returns False.
	''' </summary>
	Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Color) As Boolean Implements IVaribleList(Of TKey, Color).SetValue
		If Not (mobjColVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			' The current value is read before the veto so handlers see the old and new values
			' together. Both arrive boxed.
			RaiseEvent BeforeSetValue(blnCancel, VaribleName, mobjColVaribles(VaribleName), Value)
		Catch
		End Try
		If blnCancel Then
			' A vetoed set keeps the stored value and returns False, the same result as a missing
			' name.
			Exit Function
		End If
		' Captured before the overwrite because the indexer assignment replaces the entry, and
		' AfterSetValue reports both values.
		Dim OldValue As Object = mobjColVaribles(VaribleName)
		' The ContainsKey check above ensures this indexer assignment only replaces an entry. It
		' never inserts a new name, which would skip the cross-type uniqueness check in Add.
		mobjColVaribles(VaribleName) = Value
		Try
			RaiseEvent AfterSetValue(VaribleName, OldValue, Value)
		Catch
		End Try
		Return True
	End Function

	''' <summary>
	''' Removal goes by name alone, so this Color view deletes the name from whichever dictionary
	''' holds it.
	''' </summary>
	Private Function IVaribleList_Remove_Color(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Color).Remove
		Return DoRemove(VaribleName)
	End Function

	''' <summary>
	''' On False, Value keeps whatever the caller passed in, also for a name stored under another type.
	''' </summary>
	Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Color) As Boolean Implements IVaribleList(Of TKey, Color).GetValue
		If Not (mobjColVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Value = mobjColVaribles(VaribleName)
		Return True
	End Function

	Private Function IVaribleList_VaribleExists_Color(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Color).VaribleExists
		Return DoVaribleExists(VaribleName)
	End Function

	''' <summary>
	''' Goes through the current callback, so it reflects a rule installed through
	''' ValidateVaribleMethod as well as the default.
	''' </summary>
	Private Function IVaribleList_ValidateVaribleName_Color(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Color).ValidateVaribleName
		Return mobjValidateCallback(VaribleName)
	End Function

	''' <summary>
	''' The argument's type picks the overload: 5 lands here, 5S in Int16, 1.5 in Double rather than
	''' Single. A later GetValue must use a variable of that same type to find the entry.
	''' </summary>
	Public Function Add(ByVal VaribleName As TKey, ByVal Value As Integer) As Boolean Implements IVaribleList(Of TKey, Integer).Add
		If VaribleExists(VaribleName) OrElse Not mobjValidateCallback(VaribleName) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeAdd(blnCancel, VaribleName, Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		mobjIntVaribles.Add(VaribleName, Value)
		Try
			RaiseEvent AfterAdd(VaribleName, Value)
		Catch
		End Try
		Return True
	End Function

	''' <summary>
	''' Looks only in the Integer dictionary, so a name added as a Short cannot be changed through
	''' this overload and returns False.
	''' </summary>
	Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Integer) As Boolean Implements IVaribleList(Of TKey, Integer).SetValue
		If Not (mobjIntVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeSetValue(blnCancel, VaribleName, mobjIntVaribles(VaribleName), Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		Dim OldValue As Object = mobjIntVaribles(VaribleName)
		mobjIntVaribles(VaribleName) = Value
		Try
			RaiseEvent AfterSetValue(VaribleName, OldValue, Value)
		Catch
		End Try
		Return True
	End Function

	''' <summary>
	''' This is the public Remove. The other eight interface Remove members are private and call the
	''' same DoRemove, so removal behaves identically through any view.
	''' </summary>
	Public Function Remove(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Integer).Remove
		Return DoRemove(VaribleName)
	End Function

	''' <summary>
	''' After Add("n", 5S), for example, this returns False and leaves Value untouched, because the
	''' Short went to mobjShtVaribles.
	''' </summary>
	Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Integer) As Boolean Implements IVaribleList(Of TKey, Integer).GetValue
		If Not (mobjIntVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Value = mobjIntVaribles(VaribleName)
		Return True
	End Function

	''' <summary>
	''' Public entry for the type-agnostic existence test. Every Add overload calls this, so an
	''' override of DoVaribleExists changes the duplicate check for all types.
	''' </summary>
	Public Function VaribleExists(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Integer).VaribleExists
		Return DoVaribleExists(VaribleName)
	End Function

	Private Function IVaribleList_ValidateVaribleName_Integer(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Integer).ValidateVaribleName
		Return mobjValidateCallback(VaribleName)
	End Function

	''' <summary>
	''' Reached by Single-typed arguments such as 1.5F or a Single variable. A plain 1.5 is a Double
	''' literal and goes to the Double overload instead.
	''' </summary>
	Public Function Add(ByVal VaribleName As TKey, ByVal Value As Single) As Boolean Implements IVaribleList(Of TKey, Single).Add
		If VaribleExists(VaribleName) OrElse Not mobjValidateCallback(VaribleName) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeAdd(blnCancel, VaribleName, Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		mobjSngVaribles.Add(VaribleName, Value)
		Try
			RaiseEvent AfterAdd(VaribleName, Value)
		Catch
		End Try
		Return True
	End Function

	Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Single) As Boolean Implements IVaribleList(Of TKey, Single).SetValue
		If Not (mobjSngVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeSetValue(blnCancel, VaribleName, mobjSngVaribles(VaribleName), Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		Dim OldValue As Object = mobjSngVaribles(VaribleName)
		mobjSngVaribles(VaribleName) = Value
		Try
			RaiseEvent AfterSetValue(VaribleName, OldValue, Value)
		Catch
		End Try
		Return True
	End Function

	Private Function IVaribleList_Remove_Single(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Single).Remove
		Return DoRemove(VaribleName)
	End Function

	Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Single) As Boolean Implements IVaribleList(Of TKey, Single).GetValue
		If Not (mobjSngVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Value = mobjSngVaribles(VaribleName)
		Return True
	End Function

	Private Function IVaribleList_VaribleExists_Single(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Single).VaribleExists
		Return DoVaribleExists(VaribleName)
	End Function

	Private Function IVaribleList_ValidateVaribleName_Single(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Single).ValidateVaribleName
		Return mobjValidateCallback(VaribleName)
	End Function

	''' <summary>
	''' Reached by Short-typed arguments such as 5S. An Integer literal picks the Integer overload
	''' even when its value fits in 16 bits.
	''' </summary>
	Public Function Add(ByVal VaribleName As TKey, ByVal Value As Int16) As Boolean Implements IVaribleList(Of TKey, Int16).Add
		If VaribleExists(VaribleName) OrElse Not mobjValidateCallback(VaribleName) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeAdd(blnCancel, VaribleName, Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		mobjShtVaribles.Add(VaribleName, Value)
		Try
			RaiseEvent AfterAdd(VaribleName, Value)
		Catch
		End Try
		Return True
	End Function

	Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Int16) As Boolean Implements IVaribleList(Of TKey, Int16).SetValue
		If Not (mobjShtVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeSetValue(blnCancel, VaribleName, mobjShtVaribles(VaribleName), Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		Dim OldValue As Object = mobjShtVaribles(VaribleName)
		mobjShtVaribles(VaribleName) = Value
		Try
			RaiseEvent AfterSetValue(VaribleName, OldValue, Value)
		Catch
		End Try
		Return True
	End Function

	Private Function IVaribleList_Remove_Int16(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Int16).Remove
		Return DoRemove(VaribleName)
	End Function

	Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Int16) As Boolean Implements IVaribleList(Of TKey, Int16).GetValue
		If Not (mobjShtVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Value = mobjShtVaribles(VaribleName)
		Return True
	End Function

	Private Function IVaribleList_VaribleExists_Int16(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Int16).VaribleExists
		Return DoVaribleExists(VaribleName)
	End Function

	Private Function IVaribleList_ValidateVaribleName_Int16(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Int16).ValidateVaribleName
		Return mobjValidateCallback(VaribleName)
	End Function

	''' <summary>
	''' Reached by Byte-typed arguments. A literal such as 200 is an Integer and goes to the Integer
	''' overload, so a Byte entry needs CByte(200) or a Byte variable.
	''' </summary>
	Public Function Add(ByVal VaribleName As TKey, ByVal Value As Byte) As Boolean Implements IVaribleList(Of TKey, Byte).Add
		If VaribleExists(VaribleName) OrElse Not mobjValidateCallback(VaribleName) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeAdd(blnCancel, VaribleName, Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		mobjBytVaribles.Add(VaribleName, Value)
		Try
			RaiseEvent AfterAdd(VaribleName, Value)
		Catch
		End Try
		Return True
	End Function

	Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Byte) As Boolean Implements IVaribleList(Of TKey, Byte).SetValue
		If Not (mobjBytVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeSetValue(blnCancel, VaribleName, mobjBytVaribles(VaribleName), Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		Dim OldValue As Object = mobjBytVaribles(VaribleName)
		mobjBytVaribles(VaribleName) = Value
		Try
			RaiseEvent AfterSetValue(VaribleName, OldValue, Value)
		Catch
		End Try
		Return True
	End Function

	Private Function IVaribleList_Remove_Byte(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Byte).Remove
		Return DoRemove(VaribleName)
	End Function

	Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Byte) As Boolean Implements IVaribleList(Of TKey, Byte).GetValue
		If Not (mobjBytVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Value = mobjBytVaribles(VaribleName)
		Return True
	End Function

	Private Function IVaribleList_VaribleExists_Byte(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Byte).VaribleExists
		Return DoVaribleExists(VaribleName)
	End Function

	Private Function IVaribleList_ValidateVaribleName_Byte(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Byte).ValidateVaribleName
		Return mobjValidateCallback(VaribleName)
	End Function

	''' <summary>
	''' Floating-point literals like 1.5 are Double and land here, so GetValue with a Single
	''' variable will not find them.
	''' </summary>
	Public Function Add(ByVal VaribleName As TKey, ByVal Value As Double) As Boolean Implements IVaribleList(Of TKey, Double).Add
		If VaribleExists(VaribleName) OrElse Not mobjValidateCallback(VaribleName) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeAdd(blnCancel, VaribleName, Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		mobjDblVaribles.Add(VaribleName, Value)
		Try
			RaiseEvent AfterAdd(VaribleName, Value)
		Catch
		End Try
		Return True
	End Function

	Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Double) As Boolean Implements IVaribleList(Of TKey, Double).SetValue
		If Not (mobjDblVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeSetValue(blnCancel, VaribleName, mobjDblVaribles(VaribleName), Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		Dim OldValue As Object = mobjDblVaribles(VaribleName)
		mobjDblVaribles(VaribleName) = Value
		Try
			RaiseEvent AfterSetValue(VaribleName, OldValue, Value)
		Catch
		End Try
		Return True
	End Function

	Private Function IVaribleList_Remove_Double(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Double).Remove
		Return DoRemove(VaribleName)
	End Function

	Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Double) As Boolean Implements IVaribleList(Of TKey, Double).GetValue
		If Not (mobjDblVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Value = mobjDblVaribles(VaribleName)
		Return True
	End Function

	Private Function IVaribleList_VaribleExists_Double(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Double).VaribleExists
		Return DoVaribleExists(VaribleName)
	End Function

	Private Function IVaribleList_ValidateVaribleName_Double(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Double).ValidateVaribleName
		Return mobjValidateCallback(VaribleName)
	End Function

	''' <summary>
	''' A Nothing string is stored as a real entry. GetValue then returns True with Value set to
	''' Nothing, unlike a missing name, which returns False.
	''' </summary>
	Public Function Add(ByVal VaribleName As TKey, ByVal Value As String) As Boolean Implements IVaribleList(Of TKey, String).Add
		If VaribleExists(VaribleName) OrElse Not mobjValidateCallback(VaribleName) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeAdd(blnCancel, VaribleName, Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		mobjStrVaribles.Add(VaribleName, Value)
		Try
			RaiseEvent AfterAdd(VaribleName, Value)
		Catch
		End Try
		Return True
	End Function

	Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As String) As Boolean Implements IVaribleList(Of TKey, String).SetValue
		If Not (mobjStrVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeSetValue(blnCancel, VaribleName, mobjStrVaribles(VaribleName), Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		Dim OldValue As Object = mobjStrVaribles(VaribleName)
		mobjStrVaribles(VaribleName) = Value
		Try
			RaiseEvent AfterSetValue(VaribleName, OldValue, Value)
		Catch
		End Try
		Return True
	End Function

	Private Function IVaribleList_Remove_String(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, String).Remove
		Return DoRemove(VaribleName)
	End Function

	Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As String) As Boolean Implements IVaribleList(Of TKey, String).GetValue
		If Not (mobjStrVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Value = mobjStrVaribles(VaribleName)
		Return True
	End Function

	Private Function IVaribleList_VaribleExists_String(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, String).VaribleExists
		Return DoVaribleExists(VaribleName)
	End Function

	Private Function IVaribleList_ValidateVaribleName_String(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, String).ValidateVaribleName
		Return mobjValidateCallback(VaribleName)
	End Function

	''' <summary>
	''' Any value typed as Object lands here. Add("c", CObj(Color.Red)) therefore stores under
	''' Object, and GetValue with a Color variable returns False for that name.
	''' </summary>
	Public Function Add(ByVal VaribleName As TKey, ByVal Value As Object) As Boolean Implements IVaribleList(Of TKey, Object).Add
		If VaribleExists(VaribleName) OrElse Not mobjValidateCallback(VaribleName) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeAdd(blnCancel, VaribleName, Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		mobjObjVaribles.Add(VaribleName, Value)
		Try
			RaiseEvent AfterAdd(VaribleName, Value)
		Catch
		End Try
		Return True
	End Function

	''' <summary>
	''' Accepts any Object, so the stored value's runtime type can change between sets. Only the
	''' dictionary's declared type stays fixed.
	''' </summary>
	Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Object) As Boolean Implements IVaribleList(Of TKey, Object).SetValue
		If Not (mobjObjVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeSetValue(blnCancel, VaribleName, mobjObjVaribles(VaribleName), Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		Dim OldValue As Object = mobjObjVaribles(VaribleName)
		mobjObjVaribles(VaribleName) = Value
		Try
			RaiseEvent AfterSetValue(VaribleName, OldValue, Value)
		Catch
		End Try
		Return True
	End Function

	Private Function IVaribleList_Remove_Object(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Object).Remove
		Return DoRemove(VaribleName)
	End Function

	Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Object) As Boolean Implements IVaribleList(Of TKey, Object).GetValue
		If Not (mobjObjVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Value = mobjObjVaribles(VaribleName)
		Return True
	End Function

	Private Function IVaribleList_VaribleExists_Object(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Object).VaribleExists
		Return DoVaribleExists(VaribleName)
	End Function

	Private Function IVaribleList_ValidateVaribleName_Object(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Object).ValidateVaribleName
		Return mobjValidateCallback(VaribleName)
	End Function

	''' <summary>
	''' Boolean entries follow the same add path. A False value is stored like any other, and
	''' GetValue distinguishes it from a missing name through its return value.
	''' </summary>
	Public Function Add(ByVal VaribleName As TKey, ByVal Value As Boolean) As Boolean Implements IVaribleList(Of TKey, Boolean).Add
		If VaribleExists(VaribleName) OrElse Not mobjValidateCallback(VaribleName) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeAdd(blnCancel, VaribleName, Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		mobjBlnVaribles.Add(VaribleName, Value)
		Try
			RaiseEvent AfterAdd(VaribleName, Value)
		Catch
		End Try
		Return True
	End Function

	Public Function SetValue(ByVal VaribleName As TKey, ByVal Value As Boolean) As Boolean Implements IVaribleList(Of TKey, Boolean).SetValue
		If Not (mobjBlnVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeSetValue(blnCancel, VaribleName, mobjBlnVaribles(VaribleName), Value)
		Catch
		End Try
		If blnCancel Then
			Exit Function
		End If
		Dim OldValue As Object = mobjBlnVaribles(VaribleName)
		mobjBlnVaribles(VaribleName) = Value
		Try
			RaiseEvent AfterSetValue(VaribleName, OldValue, Value)
		Catch
		End Try
		Return True
	End Function

	Private Function IVaribleList_Remove_Boolean(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Boolean).Remove
		Return DoRemove(VaribleName)
	End Function

	Public Function GetValue(ByVal VaribleName As TKey, ByRef Value As Boolean) As Boolean Implements IVaribleList(Of TKey, Boolean).GetValue
		If Not (mobjBlnVaribles.ContainsKey(VaribleName)) Then
			Return False
		End If
		Value = mobjBlnVaribles(VaribleName)
		Return True
	End Function

	Private Function IVaribleList_VaribleExists_Boolean(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Boolean).VaribleExists
		Return DoVaribleExists(VaribleName)
	End Function

	Private Function IVaribleList_ValidateVaribleName_Boolean(ByVal VaribleName As TKey) As Boolean Implements IVaribleList(Of TKey, Boolean).ValidateVaribleName
		Return mobjValidateCallback(VaribleName)
	End Function

	''' <summary>
	''' The default rule accepts every name. The initial callback is bound to this method, so
	''' overriding it restricts names for all nine Add overloads at once.
	''' </summary>
	Protected Overridable Function DoValidateVaribleName(ByVal VaribleName As TKey) As Boolean
		Return True
	End Function

	''' <summary>
	''' Builds a fresh list on each call, so callers may change it freely. Names come grouped by
	''' type in the order Integer, Single, Int16, Byte, Double, String, Object, Boolean, Color, and
	''' within a group in Dictionary enumeration order. An empty store yields an empty list rather
	''' than Nothing.
	''' </summary>
	Public Overridable Function GetVaribleNames() As List(Of TKey)
		Dim colNames As List(Of TKey) = New List(Of TKey)

		colNames.AddRange(mobjIntVaribles.Keys)
		colNames.AddRange(mobjSngVaribles.Keys)
		colNames.AddRange(mobjShtVaribles.Keys)
		colNames.AddRange(mobjBytVaribles.Keys)
		colNames.AddRange(mobjDblVaribles.Keys)
		colNames.AddRange(mobjStrVaribles.Keys)
		colNames.AddRange(mobjObjVaribles.Keys)
		colNames.AddRange(mobjBlnVaribles.Keys)
		colNames.AddRange(mobjColVaribles.Keys)

		Return colNames
	End Function

	''' <summary>
	''' Unlike GetValue, this returns the value boxed as Object without the caller knowing its type.
	''' It throws KeyNotFoundException for an unknown name instead of returning False. If direct
	''' field access placed a name in more than one dictionary, the first match in Integer-to-Color
	''' order wins.
	''' </summary>
	Public Overridable Function ReturnValue(ByVal VaribleName As TKey) As Object
		If mobjIntVaribles.ContainsKey(VaribleName) Then
			Return mobjIntVaribles(VaribleName)
		ElseIf mobjSngVaribles.ContainsKey(VaribleName) Then
			Return mobjSngVaribles(VaribleName)
		ElseIf mobjShtVaribles.ContainsKey(VaribleName) Then
			Return mobjShtVaribles(VaribleName)
		ElseIf mobjBytVaribles.ContainsKey(VaribleName) Then
			Return mobjBytVaribles(VaribleName)
		ElseIf mobjDblVaribles.ContainsKey(VaribleName) Then
			Return mobjDblVaribles(VaribleName)
		ElseIf mobjStrVaribles.ContainsKey(VaribleName) Then
			Return mobjStrVaribles(VaribleName)
		ElseIf mobjObjVaribles.ContainsKey(VaribleName) Then
			Return mobjObjVaribles(VaribleName)
		ElseIf mobjBlnVaribles.ContainsKey(VaribleName) Then
			Return mobjBlnVaribles(VaribleName)
		ElseIf mobjColVaribles.ContainsKey(VaribleName) Then
			Return mobjColVaribles(VaribleName)
		Else
			Throw New KeyNotFoundException
		End If
	End Function

	''' <summary>
	''' BeforeRemove is raised before the method knows whether the name exists, so handlers also see
	''' requests for unknown names. Every dictionary is checked rather than stopping at the first
	''' hit, so a name placed in several dictionaries directly is cleared from all of them.
	''' </summary>
	Protected Friend Overridable Function DoRemove(ByVal VaribleName As TKey) As Boolean
		Dim blnCancel As Boolean = False
		Try
			RaiseEvent BeforeRemove(blnCancel, VaribleName)
		Catch
		End Try
		' A veto returns the default False, the same result as a name that is not stored anywhere.
		If blnCancel Then Exit Function
		Dim blnRemoved As Boolean = False
		If mobjIntVaribles.ContainsKey(VaribleName) Then
			mobjIntVaribles.Remove(VaribleName)
			blnRemoved = True
		End If
		If mobjSngVaribles.ContainsKey(VaribleName) Then
			mobjSngVaribles.Remove(VaribleName)
			blnRemoved = True
		End If
		If mobjShtVaribles.ContainsKey(VaribleName) Then
			mobjShtVaribles.Remove(VaribleName)
			blnRemoved = True
		End If
		If mobjBytVaribles.ContainsKey(VaribleName) Then
			mobjBytVaribles.Remove(VaribleName)
			blnRemoved = True
		End If
		If mobjDblVaribles.ContainsKey(VaribleName) Then
			mobjDblVaribles.Remove(VaribleName)
			blnRemoved = True
		End If
		If mobjStrVaribles.ContainsKey(VaribleName) Then
			mobjStrVaribles.Remove(VaribleName)
			blnRemoved = True
		End If
		If mobjObjVaribles.ContainsKey(VaribleName) Then
			mobjObjVaribles.Remove(VaribleName)
			blnRemoved = True
		End If
		If mobjBlnVaribles.ContainsKey(VaribleName) Then
			mobjBlnVaribles.Remove(VaribleName)
			blnRemoved = True
		End If
		If mobjColVaribles.ContainsKey(VaribleName) Then
			mobjColVaribles.Remove(VaribleName)
			blnRemoved = True
		End If
		' AfterRemove fires only when at least one entry was actually removed.
		If blnRemoved Then
			Try
				RaiseEvent AfterRemove(VaribleName)
			Catch
			End Try
		End If
		Return blnRemoved
	End Function

	''' <summary>
	''' ElseIf stops at the first dictionary holding the name, and the result is True if any of the
	''' nine has it. It is Overridable, so a derived class can widen the duplicate test used by
	''' every Add.
	''' </summary>
	Protected Friend Overridable Function DoVaribleExists(ByVal VaribleName As TKey) As Boolean
		If mobjIntVaribles.ContainsKey(VaribleName) Then
			Return True
		ElseIf mobjSngVaribles.ContainsKey(VaribleName) Then
			Return True
		ElseIf mobjShtVaribles.ContainsKey(VaribleName) Then
			Return True
		ElseIf mobjBytVaribles.ContainsKey(VaribleName) Then
			Return True
		ElseIf mobjDblVaribles.ContainsKey(VaribleName) Then
			Return True
		ElseIf mobjStrVaribles.ContainsKey(VaribleName) Then
			Return True
		ElseIf mobjObjVaribles.ContainsKey(VaribleName) Then
			Return True
		ElseIf mobjBlnVaribles.ContainsKey(VaribleName) Then
			Return True
		ElseIf mobjColVaribles.ContainsKey(VaribleName) Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Before-events pass Cancel ByRef, and a handler sets it to True to stop the change, after
	''' which the method returns False. Values travel as Object, so value types arrive boxed and
	''' handlers must cast them back.
	''' </summary>
	Public Event BeforeAdd(ByRef Cancel As Boolean, ByVal Name As TKey, ByVal Value As Object)
	Public Event AfterAdd(ByVal Name As TKey, ByVal Value As Object)

	''' <summary>
	''' Carries no value, because the name's type is not known until the dictionaries are searched.
	''' </summary>
	Public Event BeforeRemove(ByRef Cancel As Boolean, ByVal Name As TKey)
	Public Event AfterRemove(ByVal Name As TKey)


	''' <summary>
	''' OldValue is the stored value at the time of the raise, and NewValue is exactly what the
	''' caller passed in.
	''' </summary>
	Public Event BeforeSetValue(ByRef Cancel As Boolean, ByVal Name As TKey, ByVal OldValue As Object, ByVal NewValue As Object)
	Public Event AfterSetValue(ByVal Name As TKey, ByVal OldValue As Object, ByVal NewValue As Object)

	''' <summary>
	''' Guards the release so a second Dispose call does not touch the dictionaries again.
	''' </summary>
	Private disposed As Boolean = False

	''' <summary>
	''' The public Dispose passes True. The dictionaries are cleared and released only on that path.
	''' </summary>
	Private Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposed Then
			If disposing Then
				mobjIntVaribles.Clear()
				mobjIntVaribles = Nothing

				mobjSngVaribles.Clear()
				mobjSngVaribles = Nothing

				mobjShtVaribles.Clear()
				mobjShtVaribles = Nothing

				mobjBytVaribles.Clear()
				mobjBytVaribles = Nothing

				mobjDblVaribles.Clear()
				mobjDblVaribles = Nothing

				mobjStrVaribles.Clear()
				mobjStrVaribles = Nothing

				mobjObjVaribles.Clear()
				mobjObjVaribles = Nothing

				mobjBlnVaribles.Clear()
				mobjBlnVaribles = Nothing

				mobjColVaribles.Clear()
				mobjColVaribles = Nothing

			End If
		End If
		' Set outside both If blocks, so the instance counts as disposed whichever path ran.
		Me.disposed = True
	End Sub

	''' <summary>
	''' Overridable, so a derived class can release its own state. An override that does not call
	''' this base method leaves the dictionaries in place.
	''' </summary>
	Public Overridable Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		' Tells the runtime not to run a finalizer for this instance once it has been disposed
		' explicitly.
		GC.SuppressFinalize(Me)
	End Sub

End Class
