''' <summary>
''' Copies a value computed from a source of type T into a named public field or property of another
''' object through reflection. The constructor stores the target, member name, source and callback,
''' then picks SetField if GetField finds the name, otherwise SetProperty if GetProperty finds it;
''' any failed or ambiguous lookup ends as ArgumentException. Syncronize calls the callback on the
''' source, stores the resulting Single in a one-element argument array reused on every call, and
''' sets the member by name with InvokeMember. For example, a callback returning 0.5 sets the target
''' member to 0.5.
''' </summary>
Public Class ValueBinder(Of T)
    Implements GameInput.IValueBinder
    Public Delegate Function GetValueCallback(ByVal Source As T) As Single
    Private mstrMemberName As String
    Private GetVal As GetValueCallback
    Private mValue As Object() = New Object(0) {}
    Private mobjObjRef As Object
    Private IA As System.Reflection.BindingFlags
    Private mSource As T

    Public Sub Syncronize() Implements GameInput.IValueBinder.Syncronize
        mValue(0) = GetVal(mSource)
        mobjObjRef.GetType().InvokeMember(mstrMemberName, IA, Nothing, mobjObjRef, mValue)
    End Sub
    Public Sub New(ByVal Obj As Object, ByVal MemberName As String, ByVal Source As T, ByVal CallBack As GetValueCallback)
        mobjObjRef = Obj
        Me.mstrMemberName = MemberName
        mSource = Source
        GetVal = CallBack
        'Determine if we are binding to a field,property and choose the due binding flag
        Try
            Dim f As System.Reflection.FieldInfo = Nothing
            f = Obj.GetType().GetField(MemberName)
            If Not f Is Nothing Then IA = System.Reflection.BindingFlags.SetField : GoTo DONE
            Dim p As System.Reflection.PropertyInfo = Nothing
            Try
                p = Obj.GetType().GetProperty(MemberName)
                If p Is Nothing Then Throw New ArgumentException("Obj")
                IA = System.Reflection.BindingFlags.SetProperty
            Catch ex As Exception
                Throw New ArgumentException("Obj")
            End Try
DONE:
        Catch
            Try
                Dim p As System.Reflection.PropertyInfo = Nothing
                p = Obj.GetType().GetProperty(MemberName)
                If p Is Nothing Then Throw New ArgumentException("Obj")
                IA = System.Reflection.BindingFlags.SetProperty
            Catch ex2 As Exception
                Throw New ArgumentException("Obj")
            End Try
        End Try
    End Sub
End Class
