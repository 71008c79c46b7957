''' <summary>
''' Counts calls to Update within a time window and, when the window closes, publishes that count as
''' FPS and keeps the last three results in a ring used by AverageFPS. Callers pass their own clock
''' value and set Frequency as the window length in the same units.
''' </summary>
Public Class FPSCounter
    Private mintCount As Integer
    Private mintLastTime As Long
    Private mintFreq As Long
    Private mintFPS As Integer
    Private mintNextFPSRecordIndex As Integer
    ''' <summary>
    ''' Upper bound 2 gives three slots, which mintNextFPSRecordIndex cycles through as 0, 1, 2.
    ''' </summary>
    Private mintFPSRecords(2) As Integer

    Public Sub New()

    End Sub
    Public Sub New(ByVal Freq As Long)
        MyBase.New()

        mintFreq = Freq
    End Sub

    Public Property Frequency() As Long
        Get
            Return mintFreq
        End Get
        Set(ByVal value As Long)
            mintFreq = value
        End Set
    End Property

    Public ReadOnly Property LastUpdateTime() As Long
        Get
            Return mintLastTime
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mintCount
        End Get
    End Property

    Public ReadOnly Property FPS() As Integer
        Get
            Return mintFPS
        End Get
    End Property

    Public ReadOnly Property AverageFPS() As Single
        Get
            'return average 
            Dim intSum As Integer
            For i As Integer = 0 To mintFPSRecords.Length - 1
                intSum += mintFPSRecords(i)
            Next
            ' All three slots are divided in, so until three windows close, unwritten zeros count
            ' too: 60, 0, 0 averages to 20.
            Return CSng(intSum / mintFPSRecords.Length)
        End Get
    End Property


    Public Sub Update(ByVal TheTime As Long)
        mintCount += 1
        ' With LastUpdateTime 5000 and Frequency 1000, a call at 6000 is only counted, while one
        ' at 6001 closes the window.
        If TheTime > mintLastTime + mintFreq Then
            'save FPS
            mintFPS = mintCount
            'save FPS to FPS record array
            mintFPSRecords(mintNextFPSRecordIndex) = mintFPS
            mintNextFPSRecordIndex = (mintNextFPSRecordIndex + 1) Mod mintFPSRecords.Length
            'reset the count
            mintCount = 0
            'set time
            mintLastTime = TheTime
        End If
    End Sub

End Class
