''' <summary>
''' Holds one value of T and pushes it by reflection into a named public field or property of
''' each registered object.
''' </summary>
Public Class dBinder(Of T)
    Implements IDisposable

    ' This structure defines the objects and members to bind to.
    Friend Structure Entry
        Public mstrMemberName As String
        Public mobjObjRef As Object
        Public IA As System.Reflection.BindingFlags
    End Structure
    Friend mobjItems As List(Of Entry) = New List(Of Entry)()    ' This list contains the list of binding entries.
    ''' <summary>
    ''' InvokeMember takes its arguments as an array, so one single-element array is kept and
    ''' reused for every target.
    ''' </summary>
    Private mValue As Object() = New Object() {Nothing}          ' used to pass the value to be fed to the objects.
    Private mblnAutoUpdate As Boolean = True                     ' used to define if the update is automatic or not.

    ' Property for defining whether the bound objects are updated each time the value is set
    Public Property AutoUpdate() As Boolean
        Get
            Return mblnAutoUpdate
        End Get
        Set(ByVal Value As Boolean)
            mblnAutoUpdate = Value
        End Set
    End Property

    ' Property for acquiring the value to be inputted to that binded objects
    Public Property Value() As T
        Get
            Return CType(mValue(0), T)
        End Get
        Set(ByVal Value As T)
            mValue(0) = Value
            ' With AutoUpdate off the value is only stored; call Update to push it.
            If mblnAutoUpdate Then
                Update()
            End If
        End Set
    End Property

    ' Updates all the objects members with the latest value.
    Public Sub Update()
        Dim objEntry As Entry
        ' Targets are set in the order they were added; an exception from one stops the rest.
        For Each objEntry In mobjItems
            ' The value must be assignable to each member's type, or InvokeMember throws.
            objEntry.mobjObjRef.GetType.InvokeMember(objEntry.mstrMemberName, objEntry.IA, Nothing, objEntry.mobjObjRef, mValue)
        Next
    End Sub

    ' Adds a new entry of binding consisting of an object, it's member name, and the type of binding that is associated with the member.
    Public Sub Add(ByVal Obj As Object, ByVal MemberName As String)
        Dim objEntry As Entry
        Dim objFI As System.Reflection.FieldInfo

        objEntry.mobjObjRef = Obj           ' Object to bind to
        objEntry.mstrMemberName = MemberName   ' Member name to bind to

        Try
            objFI = Nothing
            objFI = Obj.GetType.GetField(MemberName)
            If objFI IsNot Nothing Then
                objEntry.IA = System.Reflection.BindingFlags.SetField
            Else
                Try
                    Dim objPI As System.Reflection.PropertyInfo = Nothing
                    objPI = Obj.GetType.GetProperty(MemberName)
                    If objPI Is Nothing Then
                        Throw New ArgumentException("Obj")
                    End If
                    objEntry.IA = System.Reflection.BindingFlags.SetProperty
                Catch ex As Exception
                    Throw New ArgumentException("Obj")
                End Try
            End If
        Catch
            Try
                Dim objPI As System.Reflection.PropertyInfo = Nothing
                objPI = Obj.GetType.GetProperty(MemberName)
                If objPI Is Nothing Then Throw New ArgumentException("Obj")
                objEntry.IA = System.Reflection.BindingFlags.SetProperty
            Catch ex As Exception
                Throw New ArgumentException("Obj")
            End Try
        End Try
        mobjItems.Add(objEntry)
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' After Dispose the list is Nothing, so Add and Update throw
                ' NullReferenceException.
                mobjItems.Clear()
                mobjItems = Nothing
                mValue(0) = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
