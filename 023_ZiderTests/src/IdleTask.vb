Imports lanlaFen

Public Class IdleTask
  Inherits IxdaTra.Utility.BaseEngineTask

  Private mlngLastTime As Long

  Public Overrides Sub Execute(ByVal sender As Object, ByVal e As IxdaTra.EngineTaskExecuteEventArgs)
    Dim lngdiff As Long

    MyBase.Execute(sender, e)

    ' Despite its name, holds the current tick count, not a difference.
    lngdiff = e.Engine.Timer.GetTimeInfo(TimeInformation.NowTicks)

    ' Pumps window messages at most once per timer interval.
    If lngdiff > mlngLastTime + e.Engine.Timer.GetTimeInfo(TimeInformation.IntervalTicks) Then
      Application.DoEvents()
      mlngLastTime = lngdiff
    End If 'lngdiff > mlngLastTime + e.Engine.Timer.GetTimeInfo(TimeInformation.IntervalTicks)
  End Sub
End Class
