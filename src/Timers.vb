Module Timers

  '=========================================================================================================================================
  '   BENCHMARK COUNTERS


  '------------------
  ' timers for single  task
  Private frequency As Long = 0
  Private tStart As Long
  Private tStop As Long
  Private tMainLoopStart As Long
  Private tStartWait As Long
  Private tEndWait As Long

  Private NewTimePhysics As Double, OldTimePhysics As Double
  Private NewTimeRender As Double, OldTimeRender As Double
  Private NewFpsRender As Double, OldFpsRender As Double
  Private NewTimeTotal As Double, OldTimeTotal As Double
  Private NewTimeLoop As Double, OldTimeLoop As Double

  Dim newTime(10) As Double
  Dim oldTime(10) As Double

  ' The high-resolution clock, in ticks of QueryPerformanceFrequency per second.
  Private Sub QueryPerformanceCounter(ByRef count As Long)
    count = Stopwatch.GetTimestamp()
  End Sub
  Private Sub QueryPerformanceFrequency(ByRef freq As Long)
    freq = Stopwatch.Frequency
  End Sub

  Private Sub InitTimers()
    QueryPerformanceFrequency(frequency)
  End Sub

  Private Sub InitStartTime()
    QueryPerformanceCounter(tMainLoopStart)
  End Sub

  Private Sub GetTimePhysics()
    QueryPerformanceCounter(tStop)
    NewTimePhysics = (tStop - tMainLoopStart) / frequency
  End Sub
  Private Sub GetTimeRender()
    QueryPerformanceCounter(tStop)
    NewTimeRender = (tStop - tMainLoopStart) / frequency
  End Sub
  Private Sub GetTimeTotal()
    QueryPerformanceCounter(tStop)
    NewTimeTotal = (tStop - tMainLoopStart) / frequency
  End Sub
  Private Sub GetTimeLoop()
    QueryPerformanceCounter(tStop)
    NewTimeLoop = (tStop - tMainLoopStart) / frequency
    ' A negative reading is replaced by a full second.
    If NewTimeLoop < 0 Then NewTimeLoop = 1
  End Sub

  '----------------------------------
  Friend k_FPS, k_FPS2, k_TIME As Single


  Friend StopRender As Boolean = False
  Private Const LoopTime As Single = 0.0334F

  ''-----------------------------------------
  ''CODE EXECUTED 1 TIME AT EVERY LOOP
  Friend Sub PrepareTimersForStart()
    '----  Initial preparations ----
    If frequency <> 0 Then Return
    InitTimers()
    ' Starting guess, used until CalcTimes measures real cycles.
    k_FPS = 25 : k_TIME = 1 / k_FPS
  End Sub


  '-----------------------------------------
  ' CODE EXECUTED BY TIMER INTO THE MAIN LOOP
  ' -----------------------------------------
  '   Some code attempts to obtain a calculation interval as constant as possible.
  '   But the frame rate for screen rendering varies 
  '   according to the speed of zooms and scrolls. 
  Friend Sub ExecFromTimer()

    ' exec this at every TimerStart
    PrepareTimersForStart()


    '------------------------
    '  stabilize interval
    GetTimeTotal()              ' read timer
    GetTimeLoop()
    ' Sleep in 1 ms slices until the cycle is within 11 ms of LoopTime, then spin in the next loop
    ' for the rest, so the end point is exact without holding the processor the whole time.
    ' Setting StopRender ends both waits at once.
    While (NewTimeLoop < LoopTime - 0.011) And Not StopRender
      Threading.Thread.Sleep(1) : GetTimeLoop()   ' give the processor to other programs
    End While
    While (NewTimeLoop < LoopTime) And Not StopRender
      GetTimeLoop()
    End While
    ' The reference restarts only after the wait, so the next NewTimeLoop spans physics, render
    ' and wait together. Physics, render and total times are all measured from this point, so
    ' render time includes physics time.
    InitStartTime()

    '------------------------
    '  Physics step
    Bullet_Step(CSng(NewTimeLoop))
    GetTimePhysics()            ' read timer


    '------------------------
    '  Render step
    DX_Step()
    GetTimeRender()            ' read timer


    '------------------------
    ' Calc times, k_FPS, PRINT, etc.
    CalcTimes()
    If DEBUG_ViewMainParams Then PrintFPS()

  End Sub


  '-----------------------------------------
  '-----------------------------------------
  '-----------------------------------------
  Private Sub CalcTimes()
    ' smooth jitters in following values
    ' speed is proportional to jitter distance
    Dim delta As Double
    delta = NewTimeRender - OldTimeRender
    ' A jump above 10 ms is taken at once. A smaller one moves 1/12 of the way, e.g. old 0.030 and
    ' new 0.036 give 0.0305.
    If Math.Abs(delta) > 0.01 Then
      OldTimeRender = NewTimeRender
    Else
      OldTimeRender = OldTimeRender + delta / 12
    End If
    NewFpsRender = 1 / NewTimeRender
    Smoot_value(OldFpsRender, NewFpsRender)  ' smooth using "Smoot" function
    If OldFpsRender > 9999 Then OldFpsRender = 9999

    delta = NewTimePhysics - OldTimePhysics
    If Math.Abs(delta) > 0.1 Then
      OldTimePhysics = NewTimePhysics
    Else
      OldTimePhysics = OldTimePhysics + delta / 12
    End If

    delta = NewTimeTotal - OldTimeTotal
    If Math.Abs(delta) > 0.1 Then
      OldTimeTotal = NewTimeTotal
    Else
      OldTimeTotal = OldTimeTotal + delta / 12
    End If

    delta = NewTimeLoop - OldTimeLoop
    If Math.Abs(delta) > 0.01 Then
      OldTimeLoop = NewTimeLoop
    Else
      OldTimeLoop = OldTimeLoop + delta / 12
    End If
    ' Keeps k_FPS within 3..30. Example: OldTimeLoop 0.0334 gives 29.94.
    If OldTimeLoop > 0 Then k_FPS = CSng(1 / OldTimeLoop)
    If k_FPS < 3 Then k_FPS = 3
    If k_FPS > 30 Then k_FPS = 30
    k_FPS2 = k_FPS * k_FPS
    k_TIME = 1 / k_FPS

  End Sub


  '---------------------------------------------------
  ' smooth jitters in following values
  '---------------------------------------------------
  ' "Smoot" function 
  '    smooth=the higher the value, the slower is smoothing
  ' speed is proportional to jitter distance
  '---------------------------------------------------
  Private Sub Smoot_value(ByRef value As Double, ByVal new_value As Double)
    Dim delta As Double, delta_sml As Double, m2 As Double
    Dim s As Double
    delta = new_value - value
    s = System.Math.Sign(delta)
    delta_sml = Math.Abs(delta)
    ' The step grows with the square of the relative jump. Example: value 30, new 36 gives m2 =
    ' (10*6/30)^2 = 4, so value becomes 34. For value 30 and new 33, m2 = 1 and value becomes 31.
    m2 = (10 * delta_sml / Math.Min(Math.Abs(new_value), Math.Abs(value))) ^ 2
    If m2 >= delta_sml Then
      value = new_value
    Else
      value = value + s * m2
    End If
  End Sub


  '---------------------------------------------------
  'print actual rendering  time (DO NOT read timer)
  '---------------------------------------------------
  Private Sub PrintFPS()

    Dim str As String
    If Bullet_Paused Then
      str = "Ph(paused) " & Int(OldTimePhysics * 1000) & " mS "
    ElseIf DEBUG_UseThreads Then
      str = "Ph(thread) " & Int(OldTimePhysics * 1000) & " mS "
    Else
      str = "   Physics " & Int(OldTimePhysics * 1000) & " mS "
    End If
    ' Each label is written only when its text changes.
    If str <> Form1.lbl_TimePhysics.Text Then Form1.lbl_TimePhysics.Text = str

    str = "     Total " & Int(OldTimeRender * 1000) & " mS "
    If str <> Form1.lbl_TimeTotal.Text Then Form1.lbl_TimeTotal.Text = str

    str = "       Fps " & Int(OldFpsRender) & " "
    If str <> Form1.lbl_Fps.Text Then Form1.lbl_Fps.Text = str

    str = " Fps(stab) " & Int(1 / OldTimeLoop + 0.9) & " "
    If str <> Form1.lbl_FpsStab.Text Then Form1.lbl_FpsStab.Text = str

  End Sub


  Friend Sub StartTimers()
    ' Ticks come as often as possible, and ExecFromTimer paces the cycle itself.
    Form1.Timer1.Interval = 1 ' 1 msec
    ' The first cycle is measured from here, not from the last cycle before a stop.
    InitStartTime()
    Form1.Timer1.Start()
  End Sub

  Friend Sub StopTimers()
    ' The physics thread is stopped before the timer.
    Bullet_Thread_Stop()
    Form1.Timer1.Stop()
  End Sub


End Module
