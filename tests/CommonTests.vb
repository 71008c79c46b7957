Imports NUnit.Framework

<TestFixture>
Public Class CommonTests

    <Test>
    Public Sub Placeholder()
        Assert.AreEqual(1, 1)
    End Sub

End Class
