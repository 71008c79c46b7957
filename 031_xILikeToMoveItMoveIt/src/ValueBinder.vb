''' <summary>
''' Binds a public field or property of an object, located by name through reflection, to a track.
''' The constructor decides which kind of member it is. Update takes a Single from the callback that
''' BindList supplies, gated by BindList's reset-state delegate, and writes it into that member
''' through InvokeMember.
''' </summary>
Public Class ValueBinder(Of TTime)
    Delegate Function GetTrackValueCallback(ByVal Track As ITrack(Of TTime), _
                                            ByVal TheTime As TTime) As Single

#Region "Member Variables"
    Private WithEvents mobjTrack As ITrack(Of TTime)
    Private mstrMemberName As String
    Private mobjReset As GetResetState
    Private mblnReset As Boolean = True
    Private GetVal As GetTrackValueCallback
    ''' <summary>
    ''' One-element argument array reused for every InvokeMember call; its only element is the value
    ''' that gets assigned.
    ''' </summary>
    Private mValue(0) As Object
    Private mobjObjRef As Object
    ''' <summary>
    ''' Set once by the constructor to SetField or SetProperty, telling InvokeMember to assign a
    ''' field or call a setter.
    ''' </summary>
    Private IA As Reflection.BindingFlags
#End Region

#Region "Methods"
    Public Sub Update(ByVal TheTime As TTime)
        ' The track is sampled while both the list state and this binder's flag are True, which
        ' nothing clears, so every update writes the track's value at TheTime.
        If (mobjReset() And mblnReset) Then mValue(0) = GetVal(mobjTrack, TheTime)
        mobjObjRef.GetType().InvokeMember(mstrMemberName, IA, Nothing, mobjObjRef, mValue)
    End Sub
    <DebuggerStepThrough()> _
    Public Sub Reset()
        mblnReset = True
    End Sub
#End Region

#Region "Constructors"
    Friend Sub New(ByVal Obj As Object, ByVal MemberName As String, ByVal Track As ITrack(Of TTime), ByVal CallBack As GetTrackValueCallback, ByVal ResetState As GetResetState)
        Dim objfield As Reflection.FieldInfo
        Dim objprop As Reflection.PropertyInfo
        
        mobjObjRef = Obj
        mstrMemberName = MemberName
        mobjTrack = Track
        mobjReset = ResetState
        GetVal = CallBack
        Try
            objfield = Nothing
            ' Fields are checked first, so a public field wins over a property with the same name.
            objfield = Obj.GetType.GetField(MemberName)
            If objfield IsNot Nothing Then
                IA = Reflection.BindingFlags.SetField
            Else
                Try
                    objprop = Nothing
                    objprop = Obj.GetType.GetProperty(MemberName)
                    If objprop Is Nothing Then Throw (New ArgumentException("Obj"))
                    IA = Reflection.BindingFlags.SetProperty
                Catch ex As Exception
                    Throw (New ArgumentException("Obj"))
                End Try
            End If
        Catch ex As Exception
            ' Reached on any failure above, including a null Obj or the inner ArgumentException,
            ' so every lookup failure ends as an ArgumentException named Obj.
            Try
                objprop = Nothing
                objprop = Obj.GetType.GetProperty(MemberName)
                If objprop Is Nothing Then Throw (New ArgumentException("Obj"))
                IA = Reflection.BindingFlags.SetProperty
            Catch ex1 As Exception
                Throw (New ArgumentException("Obj"))
            End Try
        End Try
    End Sub
#End Region
End Class
