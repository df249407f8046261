Option Strict On
Option Explicit On

Namespace Utils_Timers_Precision

    ''' <summary>
    ''' Seconds elapsed since StartTimer (or since New), from the high-resolution clock.
    ''' </summary>
    Friend Class PrecisionTimer
        Private ReadOnly Clock As Stopwatch = Stopwatch.StartNew()

        Friend Sub StartTimer()
            Clock.Restart()
        End Sub

        Friend Function GetPartialTime() As Single
            Return CSng(Clock.Elapsed.TotalSeconds)
        End Function
    End Class

End Namespace
