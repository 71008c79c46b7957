Imports NUnit.Framework
Imports lanlaFen

<TestFixture>
Public Class FoundationTests

    ' A clock the test moves by hand: SystemTime is whatever Now holds.
    Private Class HandClock
        Implements ITimer
        ''' <summary>
        ''' Both interface methods read this field, so setting it before each Update decides what
        ''' time the code under test sees.
        ''' </summary>
        Public Now As Long
        Public Function GetTimeInfo(Info As TimeInformation) As Long Implements ITimer.GetTimeInfo
            ' Any other TimeInformation request gets 0 from this clock.
            Return If(Info = TimeInformation.SystemTime, Now, 0)
        End Function
        Public Function CaptureTime() As Long Implements ITimer.CaptureTime
            Return Now
        End Function
    End Class

    <Test>
    Public Sub TimeControllerScalesTimeAndNeverGoesBack()
        Dim objClock As New TimeController()
        ' Going by the asserts, Update scales the time since LastTime by TimeStep: (150 - 100) *
        ' 0.5 = 25.
        objClock.LastTime = 100
        objClock.TimeStep = 0.5F
        objClock.Update(150)
        Assert.AreEqual(25, objClock.CurrentTime)
        ' 120 is earlier than the last update, so CurrentTime stays at 25. The next step shows
        ' LastTime also stays at 150: 25 + (160 - 150) * 2 = 45.
        objClock.Update(120)
        Assert.AreEqual(25, objClock.CurrentTime)
        objClock.TimeStep = 2
        objClock.Update(160)
        Assert.AreEqual(45, objClock.CurrentTime)
    End Sub

    <Test>
    Public Sub IntervalUpdateFiresOnlyAfterItsInterval()
        Dim objClock As New HandClock With {.Now = 1000}
        Dim intFired As Integer
        Dim objUpdate As New IntervalUpdate(objClock, 500)
        AddHandler objUpdate.IntervalEllapsed, Sub() intFired += 1
        objUpdate.Update()
        objClock.Now = 1400
        objUpdate.Update()
        Assert.AreEqual(1, intFired)
        ' 1501 is 501 past the starting 1000, just over the 500 interval, which brings the count
        ' to two.
        objClock.Now = 1501
        objUpdate.Update()
        Assert.AreEqual(2, intFired)
    End Sub

    <Test>
    Public Sub TimedEventsRaiseAndCallEachIntervalOnItsOwnBeat()
        Dim objClock As New HandClock With {.Now = 0}
        Dim objFired As New List(Of String)
        Dim objEvents As New TimedEvents(Of String)(objClock)
        AddHandler objEvents.IntervalEllapsed, Sub(ID) objFired.Add(ID)
        objEvents.AddInterval(100, "fast")
        objEvents.AddInterval(250, "slow", False, Sub() objFired.Add("slow called"))
        ' "fast" fires at 101 and 202, each at least 100 after the last. "slow" is due at 260. The
        ' list shows that, with False, only its callback runs and no event is raised.
        For Each lngTime As Long In {50, 101, 202, 260}
            objClock.Now = lngTime
            objEvents.Update()
        Next
        Assert.AreEqual(New String() {"fast", "fast", "slow called"}, objFired.ToArray())
    End Sub

    <Test>
    Public Sub HiResolutionTimerCountsUnderMono()
        Dim objTimer As New HiResolutionTimer()
        Dim lngFrequency As Long = objTimer.GetTimeInfo(TimeInformation.Frequency)
        Threading.Thread.Sleep(20)
        Dim lngElapsed As Long = objTimer.GetTimeInfo(TimeInformation.DurationSinceStart)
        Assert.That(lngFrequency, [Is].GreaterThan(0))
        ' Sleeping 20 ms must show at least 0.015 s, which allows for timer granularity. The 1 s
        ' ceiling allows for a slow machine.
        Assert.That(lngElapsed / lngFrequency, [Is].InRange(0.015, 1.0))
    End Sub

End Class
