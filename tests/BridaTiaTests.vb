Imports NUnit.Framework
Imports System.Reflection

<TestFixture>
Public Class BridaTiaTests

    ' The start sequence of 010 without its message loop: the application's own objects, reached as
    ' My.Application reaches them (they are Friend to the program).
    Private Function MyApplication() As Object
        Dim asm As Assembly = GetType(BridaTia.MainForm).Assembly
        Return asm.GetType("BridaTia.My.MyProject").GetProperty("Application", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
    End Function

    <Test>
    Public Sub SplashFlagsAnAddinsFileWithTheWrongRoot()
        IO.File.WriteAllText("Addins.xml", "<plugins/>")
        Try
            Dim splash As BridaTiaExt.ISplashGUI = CType(MyApplication().GetType().GetProperty("SplashGUI").GetValue(MyApplication()), BridaTiaExt.ISplashGUI)
            CType(splash, Form).Show()
            Application.DoEvents()
            Assert.AreEqual("Problems loading addins file", splash.StatusText)
            Assert.AreEqual(Color.Red, splash.StatusColor)
            CType(splash, Form).Close()
        Finally
            IO.File.WriteAllText("Addins.xml", "<addins/>")
        End Try
    End Sub

End Class
