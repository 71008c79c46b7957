' Engine task that runs the base task, then calls Application.DoEvents to process pending Windows
' messages, at most once per engine timer interval.
Imports lanlaFen

Public Class IdleTask
  Inherits IxdaTra.Utility.BaseEngineTask

  Private mlngLastTime As Long

  Public Overrides Sub Execute(ByVal sender As Object, ByVal e As IxdaTra.EngineTaskExecuteEventArgs)
    Dim lngNow As Long

    MyBase.Execute(sender, e)

    lngNow = e.Engine.Timer.GetTimeInfo(TimeInformation.NowTicks)

    If lngNow > mlngLastTime + e.Engine.Timer.GetTimeInfo(TimeInformation.IntervalTicks) Then
      Application.DoEvents()
      mlngLastTime = lngNow
    End If 'lngNow > mlngLastTime + e.Engine.Timer.GetTimeInfo(TimeInformation.IntervalTicks)
  End Sub
End Class
