Imports NUnit.Framework.Api
Imports NUnit.Framework.Interfaces
Imports NUnit.Framework.Internal

' Runs every NUnit test of this assembly on the main thread (WinForms under Mono wants one UI thread)
' and ends with the line "N passed, N failed". A test name given on the command line runs only the
' tests whose full name contains it.
Module Program

    Private Class Listener
        Implements ITestListener
        Public Passed, Failed As Integer
        ''' <summary>
        ''' Captured once at construction, so output goes to the console writer of that moment even
        ''' if Console.Out is later replaced.
        ''' </summary>
        Public ReadOnly Out As IO.TextWriter = Console.Out
        Public Sub TestStarted(test As ITest) Implements ITestListener.TestStarted
        End Sub
        ''' <summary>
        ''' Suites report results too, so they are skipped to count each test once; other statuses,
        ''' such as skipped, are printed but counted in neither total.
        ''' </summary>
        Public Sub TestFinished(result As ITestResult) Implements ITestListener.TestFinished
            If result.Test.IsSuite Then Return
            If result.ResultState.Status = TestStatus.Passed Then
                Passed += 1
                Out.WriteLine("PASS " & result.FullName)
            ElseIf result.ResultState.Status = TestStatus.Failed Then
                Failed += 1
                Out.WriteLine("FAIL " & result.FullName & ": " & result.Message)
                If result.StackTrace IsNot Nothing Then Out.WriteLine(result.StackTrace)
            Else
                Out.WriteLine(result.ResultState.Status.ToString().ToUpper() & " " & result.FullName & " " & result.Message)
            End If
        End Sub
        Public Sub TestOutput(output As TestOutput) Implements ITestListener.TestOutput
            Out.Write(output.Text)
        End Sub
        Public Sub SendMessage(message As TestMessage) Implements ITestListener.SendMessage
        End Sub
    End Class

    Private Class NameFilter
        Inherits TestFilter
        Private ReadOnly mText As String
        Public Sub New(text As String)
            mText = text
        End Sub
        Public Overrides Function Match(test As ITest) As Boolean
            ' A case-sensitive substring test on the full name, so a fixture name selects all its
            ' tests.
            Return test.FullName.Contains(mText)
        End Function
        Public Overrides Function AddToXml(parentNode As TNode, recursive As Boolean) As TNode
            ' Adds nothing to the filter's XML form.
            Return parentNode
        End Function
    End Class

    Function Main(args As String()) As Integer
        ' Makes relative paths in the tests resolve next to the test assembly, wherever the runner
        ' was started.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim runner As New NUnitTestAssemblyRunner(New DefaultTestAssemblyBuilder())
        Dim settings As New Dictionary(Of String, Object)
        ' Synchronous events and no worker threads keep every test and every listener call on this
        ' main thread.
        settings("SynchronousEvents") = True
        settings("NumberOfTestWorkers") = 0
        runner.Load(GetType(Program).Assembly, settings)
        Dim filter As ITestFilter = TestFilter.Empty
        ' Only the first argument is used.
        If args.Length > 0 Then filter = New NameFilter(args(0))
        Dim listener As New Listener()
        runner.Run(listener, filter)
        Console.WriteLine(listener.Passed & " passed, " & listener.Failed & " failed")
        ' Exit code 1 only on failures; skipped or inconclusive tests still give 0.
        Return If(listener.Failed = 0, 0, 1)
    End Function

End Module
