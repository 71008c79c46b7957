Imports NUnit.Framework
Imports CommonBaseTypes

<TestFixture>
Public Class CommonTests

    <Test>
    Public Sub GenericCollectionBeforeEventsCancelAndAfterEventsFire()
        Dim objList As New GenericCollection(Of String)
        Dim objAfter As New List(Of String)
        ' Cancelling "no" keeps it out of the list, and the After handler never sees it.
        AddHandler objList.BeforeAdded, Sub(s, e) e.Cancel = (e.Value = "no")
        AddHandler objList.AfterAdded, Sub(s, e) objAfter.Add("added " & e.Value)
        ' BeforeChange may replace the incoming value, so the "c" set at index 1 is stored as "C".
        ' Index 1 holds "b" because "no" was refused.
        AddHandler objList.BeforeChange, Sub(s, e) e.NewValue = e.NewValue.ToUpper()
        AddHandler objList.AfterRemove, Sub(s, e) objAfter.Add("removed " & e.Value)

        objList.Add("a")
        objList.Add("no")
        objList.Add("b")
        objList(1) = "c"

        Assert.AreEqual(New String() {"a", "C"}, objList.ToArray())
        Assert.IsTrue(objList.Remove("a"))
        Assert.IsFalse(objList.Remove("missing"))
        ' "no" has no "added" entry, and the failed Remove of "missing" adds no "removed" entry.
        Assert.AreEqual(New String() {"added a", "added b", "removed a"}, objAfter.ToArray())
    End Sub

    <Test>
    Public Sub VectorObjectEventsAndMaths()
        Dim objVector As New VectorObject(1, 2, 3)
        Dim objAfter As New List(Of Single)
        AddHandler objVector.BeforeXChange, Sub(s, e) e.Cancel = (e.NewValue < 0)
        AddHandler objVector.AfterXChange, Sub(s, e) objAfter.Add(e.Value)

        ' -5 is refused, so X stays at 1, and AfterXChange fires only for the 4.
        objVector.X = -5
        objVector.X = 4
        Assert.AreEqual(4.0F, objVector.X)
        Assert.AreEqual(New Single() {4}, objAfter.ToArray())

        Dim objCross As VectorObject = VectorObject.Cross(New VectorObject(1, 0, 0), New VectorObject(0, 1, 0))
        Assert.IsTrue(objCross = New VectorObject(0, 0, 1))
        ' (4, 2, 3) · (1, 2, 3) = 4 + 4 + 9 = 17.
        Assert.AreEqual(4 + 4 + 9, VectorObject.Dot(objVector, New VectorObject(1, 2, 3)))

        ' A divisor that rounds to zero gives the zero vector, and Nothing is unequal to a vector.
        Assert.IsTrue((New VectorObject(4, 8, 12) \ 0.4F) = New VectorObject(0, 0, 0))
        ' A zero in any component of a vector divisor gives the whole zero vector, although 7 \ 2
        ' and 9 \ 4 on their own would not be zero.
        Assert.IsTrue((New VectorObject(7, 8, 9) \ New VectorObject(2, 0, 4)) = New VectorObject(0, 0, 0))
        Dim objNothing As VectorObject = Nothing
        Assert.IsFalse(objVector = objNothing)
        Assert.IsTrue(objVector <> objNothing)
    End Sub

End Class
