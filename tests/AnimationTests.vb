Imports NUnit.Framework
Imports xILikeToMoveItMoveIt

<TestFixture>
Public Class AnimationTests

    Public Value As Single

    ''' <summary>
    ''' Builds a three-key track started at time 1000, so the tests below read it at 1000 plus an
    ''' offset into its keys.
    ''' </summary>
    Private Function NewTrack(ByVal Style As TrackPlayStyle) As Track(Of Long)
        Dim T As New Track(Of Long)
        T.PlayStyle = Style
        ' Keys at times 0, 100 and 200 with values 0, 10 and 30; the round-trip test reads the
        ' last pair back as Time and Value.
        T.Add(New Long() {0, 100, 200}, 0, 10, 30)
        T.Reset(1000)
        Return T
    End Function

    <Test>
    Public Sub PlayStylesGiveValuesAtTimes()
        ' CycleLerp blends between keys: 1050 is halfway from 0 to 10, giving 5, and 1150 is
        ' halfway from 10 to 30, giving 20.
        Dim T As Track(Of Long) = NewTrack(TrackPlayStyle.CycleLerp)
        Assert.AreEqual(5.0F, AnimationHelpers.GetTrackValue(T, 1050))
        Assert.AreEqual(20.0F, AnimationHelpers.GetTrackValue(T, 1150))
        ' Loop gives the value of the last key passed, with no blending: 0 at 1050 and 10 at 1150.
        T = NewTrack(TrackPlayStyle.Loop)
        Assert.AreEqual(0.0F, AnimationHelpers.GetTrackValue(T, 1050))
        Assert.AreEqual(10.0F, AnimationHelpers.GetTrackValue(T, 1150))
        T = NewTrack(TrackPlayStyle.Once)
        ' Once is read at rising times, through and past its last key, before the value after its
        ' end is checked.
        For Each lngTime As Long In New Long() {1050, 1150, 1250, 1300}
            AnimationHelpers.GetTrackValue(T, lngTime)
        Next
        Assert.AreEqual(30.0F, AnimationHelpers.GetTrackValue(T, 1400))
    End Sub

    <Test>
    Public Sub BindListWritesTrackValueOnEachUpdate()
        Dim L As New BindList(Of Long)
        ' The public field Value is named by its string here, and each Update writes the track's
        ' value into it at the same numbers as the CycleLerp case.
        L.Add(Me, "Value", NewTrack(TrackPlayStyle.CycleLerp), AddressOf AnimationHelpers.GetTrackValue)
        L.Update(1050)
        Assert.AreEqual(5.0F, Value)
        L.Update(1150)
        Assert.AreEqual(20.0F, Value)
    End Sub

    <Test>
    Public Sub WrittenAnimationReadsBack()
        Dim Ani As New Animation(Of Long, String)
        Ani.Add("X", NewTrack(TrackPlayStyle.CycleLerp))
        Dim S As New IO.MemoryStream
        Call New AnimationWriter(Of Long, String)().Write(S, Ani)
        ' Rewound so that the reader starts at the first written byte.
        S.Position = 0
        Dim Read As New Dictionary(Of String, ITrack(Of Long))
        Dim R As New AnimationReader(Of Long)
        R.AddTrackCallback = Sub(K, T) Read.Add(K, T)
        ' The two lambdas turn each stored time into a Long and each stored value into a Single.
        R.Read(S, Function(V, D) CLng(V), Function(V) CSng(V))
        Dim X As Track(Of Long) = CType(Read("X"), Track(Of Long))
        Assert.AreEqual(TrackPlayStyle.CycleLerp, X.PlayStyle)
        Assert.AreEqual(3, X.Count)
        Assert.AreEqual(200L, X(2).Time)
        Assert.AreEqual(30.0F, X(2).Value)
    End Sub

    <Test>
    Public Sub RemoveIndexesTakesTheNamedKeys()
        Dim T As Track(Of Long) = NewTrack(TrackPlayStyle.Loop)
        ' Indexes 0 and 1 are removed together, which leaves only the key whose value is 30.
        T.Remove(New Integer() {0, 1})
        Assert.AreEqual(1, T.Count)
        Assert.AreEqual(30.0F, T(0).Value)
    End Sub

End Class
