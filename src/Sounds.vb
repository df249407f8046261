' Plays collision and engine sounds through DirectSound, placed in 3D around a listener that
' follows a matrix. Sounds_Init opens the device and creates a deferred listener on the primary
' buffer. It then loads a fixed table of 3D-capable secondary buffers into q, grouped into one
' slot range per kind of object, plus a motor slot after the car range. PlayObjectSound uses
' FindNextFreeIndex to pick a slot in the object's range, derives pitch and volume from the
' object, and hands them to Start3DSound. Start3DSound wraps the slot in a Buffer3D the first time
' and sets its position as a deferred setting. Deferred settings take effect when the listener
' commits them. Sounds_Init must run first; while the device is Nothing the play routines return
' without doing anything.
Imports Microsoft.DirectX

Module Sounds

    ' ============================================================================================================= SOUND OBJECTS
    ' ------------------------------------------------------------------


    Private DS_Device As Microsoft.DirectX.DirectSound.Device
    ''' <summary>
    ''' Built on the primary buffer in Sounds_Init and stays Nothing if the device can't be opened,
    ''' which SetSoundListenerWithMatrix checks for.
    ''' </summary>
    Private DS_Listener As Microsoft.DirectX.DirectSound.Listener3D


    ' ------------------------------------------------------------------
    ' ============================================================================================================= SOUND FILES
    ' ------------------------------------------------------------------
    Private soundPath As String    ' This vars will be contain the path to every sound file

    ''' <summary>
    ''' Inclusive, contiguous slot ranges into q and Sound3D; the car motor takes the next slot
    ''' after CAR_LAST.
    ''' </summary>
    Private Const CYLINDER_FIRST As Integer = 0
    Private Const CYLINDER_LAST As Integer = 17
    Private Const BOX_FIRST As Integer = 18
    Private Const BOX_LAST As Integer = 24
    Private Const BALL_FIRST As Integer = 25
    Private Const BALL_LAST As Integer = 30
    Private Const CRASH_FIRST As Integer = 31
    Private Const CRASH_LAST As Integer = 34
    Private Const CAR_FIRST As Integer = 35
    Private Const CAR_LAST As Integer = 37
    ''' <summary>
    ''' Round-robin cursors, one per range, passed ByRef to FindNextFreeIndex so each search starts
    ''' after the slot handed out last. Castle, Cloth and Box share BoxIndex, and all sphere kinds
    ''' share BallIndex.
    ''' </summary>
    Private CylIndex As Integer
    Private BoxIndex As Integer
    Private BallIndex As Integer
    Private CrashIndex As Integer
    Private CarIndex As Integer

    ''' <summary>
    ''' Sound3D(i) wraps q(i) only after Start3DSound first plays slot i, and the same wrapper is
    ''' reused afterwards.
    ''' </summary>
    Private Sound3D(39) As DirectSound.Buffer3D
    Private q(39) As DirectSound.SecondaryBuffer

    Private CarMotorIndex As Integer = CAR_LAST + 1
    ''' <summary>
    ''' Until a 3D sound has started, SetSoundListenerWithMatrix does not commit deferred settings.
    ''' </summary>
    Private SomeSoundPlayed As Boolean = False


    ' ============================================================================================================= SOUNDS INITS
    ' ------------------------------------------------------------------
    ' Loads sound definition, initialize allocator and so on
    ' note: will be better if form show will be done at first installation
    Friend Sub Sounds_Init()

        ' need form for audio, stopping all apps when using 3d world
        Form1.Show()

        ' If the device can't be created, DS_Device and DS_Listener stay Nothing, so later
        ' listener updates and play calls return early.
        Try
            DS_Device = New DirectSound.Device()
        Catch
            MsgBox("Can not open Direct Sound Device")
            Exit Sub
        End Try
        ' Priority level is tied to Form1's window handle, which is why the form is shown before
        ' this point.
        DS_Device.SetCooperativeLevel(Form1.Handle, DirectSound.CooperativeLevel.Priority)

        ' create primary buffer
        Dim DS_PrimarySoundBuffer As New DirectSound.Buffer(New DirectSound.BufferDescription With {.PrimaryBuffer = True, .Control3D = True}, DS_Device)

        ' playing absolutely 2d audio you need at least primary sound buffer to change volume previously set from your code
        DS_Listener = New DirectSound.Listener3D(DS_PrimarySoundBuffer)
        ' Listener changes accumulate until CommitDeferredSettings is called.
        DS_Listener.Deferred = True

        ' Inverting the identity leaves it unchanged, so the listener sits at the origin with top
        ' (0,1,0) and front (0,0,1).
        SetSoundListenerWithMatrix(Matrix.Identity)

        soundPath = System.Windows.Forms.Application.StartupPath + "\Media\Sounds\" ' path to sounds

        ' load sounds into sound buffer
        Load3DSound(CYLINDER_FIRST, "Bar01.wav")
        ' Slots 9 to 13 reload Bar01 to Bar05, so 18 separate buffers come from 13 files and the
        ' same clip can overlap itself.
        Load3DSound(1, "Bar02.wav")
        Load3DSound(2, "Bar03.wav")
        Load3DSound(3, "Bar04.wav")
        Load3DSound(4, "Bar05.wav")
        Load3DSound(5, "Bar06.wav")
        Load3DSound(6, "Bar07.wav")
        Load3DSound(7, "Bar08.wav")
        Load3DSound(8, "Bar09.wav")
        Load3DSound(9, "Bar01.wav")
        Load3DSound(10, "Bar02.wav")
        Load3DSound(11, "Bar03.wav")
        Load3DSound(12, "Bar04.wav")
        Load3DSound(13, "Bar05.wav")
        Load3DSound(14, "Bar10.wav")
        Load3DSound(15, "Bar11.wav")
        Load3DSound(16, "Bar12.wav")
        Load3DSound(CYLINDER_LAST, "Bar13.wav")

        Load3DSound(BOX_FIRST, "Box01.wav")
        Load3DSound(19, "Box02.wav")
        Load3DSound(20, "Box03.wav")
        Load3DSound(21, "Box04.wav")
        Load3DSound(22, "Box05.wav")
        Load3DSound(23, "Box06.wav")
        Load3DSound(BOX_LAST, "Box07.wav")

        ' All six ball slots hold the same clip; only the random frequency chosen at play time
        ' varies.
        Load3DSound(BALL_FIRST, "Ball05.wav")
        Load3DSound(26, "Ball05.wav")
        Load3DSound(27, "Ball05.wav")
        Load3DSound(28, "Ball05.wav")
        Load3DSound(29, "Ball05.wav")
        Load3DSound(BALL_LAST, "Ball05.wav")

        Load3DSound(CRASH_FIRST, "Crash01.wav")
        Load3DSound(32, "Crash02.wav")
        Load3DSound(33, "Crash03.wav")
        Load3DSound(CRASH_LAST, "Crash04.wav")

        Load3DSound(CAR_FIRST, "Car01.wav")
        Load3DSound(36, "Car02.wav")
        Load3DSound(CAR_LAST, "Car03.wav")

        Load3DSound(CarMotorIndex, "Motor_Car1.wav")

    End Sub

    ' ------------------------------------------------------------------
    Friend Sub Sounds_Close()
        ' Afterwards every slot in q is Nothing, so FindNextFreeIndex returns -1 and PlayCarMotor
        ' exits early.
        For i As Integer = 0 To UBound(q)
            If q(i) IsNot Nothing Then
                q(i).Stop()
                q(i).Dispose()
                q(i) = Nothing
            End If
        Next
    End Sub

    ' ------------------------------------------------------------------
    Friend Sub Sounds_StopAllSounds()
        For i As Integer = 0 To UBound(q)
            If q(i) IsNot Nothing Then
                q(i).Stop()
            End If
        Next
    End Sub

    ' ------------------------------------------------------------------
    Private Sub LoadAmbientSound(ByVal index As Integer, ByVal SoundFileName As String)
        Try
            q(index) = New Microsoft.DirectX.DirectSound.SecondaryBuffer(soundPath + SoundFileName, New DirectSound.BufferDescription() With {.ControlVolume = True}, DS_Device)
        Catch
            MsgBox("Can not find: """ + soundPath + SoundFileName, MsgBoxStyle.Information)
        End Try
    End Sub

    ' .............................................STATUS OF AMBIENT SOUNDS
    Private Sub StartAmbientSound(ByVal SoundIndex As Integer, ByVal Volume As Single)
        If q(SoundIndex) Is Nothing Then Exit Sub
        ' Clamped to -100..0, then scaled by 100 into DirectSound's hundredths of a decibel, e.g.
        ' -35 becomes -3500.
        If Volume > 0.0F Then Volume = 0.0F
        If Volume < -100.0F Then Volume = -100.0F
        With q(SoundIndex)
            .Volume = Volume * 100.0F
            .Play(0, DirectSound.BufferPlayFlags.Looping)
        End With
    End Sub
    ' ---------------------------------------------------------------------------------------------------------------------------------------- 3D Sounds load
    Private Sub Load3DSound(ByVal index As Integer, ByVal SoundFileName As String)
        ' Enables the 3D, volume and frequency controls that Start3DSound sets. A missing file
        ' leaves the slot Nothing.
        Try ' load point type sound
            q(index) = New Microsoft.DirectX.DirectSound.SecondaryBuffer(soundPath + SoundFileName, New DirectSound.BufferDescription() With {.Control3D = True, .ControlVolume = True, .ControlFrequency = True, .Guid3DAlgorithm = DirectSound.DSoundHelper.Guid3DAlgorithmDefault}, DS_Device)
        Catch
            MsgBox("Can not find: """ + soundPath + SoundFileName, MsgBoxStyle.Information)
        End Try
    End Sub

    ' ------------------------------------------------------------------
    Private Sub Start3DSound(ByVal SoundIndex As Integer, ByVal Position As Vector3, ByVal frequency As Single, ByVal Volume As Single, Optional ByVal Looping As DirectSound.BufferPlayFlags = DirectSound.BufferPlayFlags.Default)
        If Volume > 0.0F Then Volume = 0.0F
        If Volume < -100.0F Then Volume = -100.0F
        If frequency > 192000 Then frequency = 192000
        ' Frequency is held within 100..192000 Hz.
        If frequency < 100 Then frequency = 100

        ' Requires q(SoundIndex) to be loaded; the callers reach it only through slots that
        ' FindNextFreeIndex or PlayCarMotor found non-Nothing.
        With q(SoundIndex)
            .Volume = Volume * 100.0F            ' Valore arrotondato
            .Frequency = frequency

            If Sound3D(SoundIndex) Is Nothing Then
                Sound3D(SoundIndex) = New DirectSound.Buffer3D(q(SoundIndex))
            End If

            With Sound3D(SoundIndex)
                ' AUDIO EFFECT
                .Mode = DirectSound.Mode3D.Normal
                .MinDistance = 10
                ' SOUND POSITION
                .Position = Position
                ' The position is deferred and takes effect at the next CommitDeferredSettings on
                ' the listener.
                .Deferred = True
            End With

            ' A slot that is already playing is not restarted; it keeps playing with the new
            ' volume, frequency and position.
            If Not .Status.Playing Then .Play(0, Looping)
        End With
        SomeSoundPlayed = True
    End Sub

    ' ------------------------------------------------------------------
    Friend Sub SetSoundListenerWithMatrix(ByVal mtx As Matrix)
        Dim Lstn As DirectSound.Listener3DOrientation

        If DS_Listener Is Nothing Then Exit Sub

        ' Inverting gives the camera-to-world frame: row 2 is up, row 3 is forward and row 4 is
        ' the position.
        mtx.Invert()
        Lstn.Top = VEC3(mtx.M21, mtx.M22, mtx.M23)
        Lstn.Front = VEC3(mtx.M31, mtx.M32, mtx.M33)

        With DS_Listener
            .Position = VEC3(mtx.M41, mtx.M42, mtx.M43)
            .Orientation = Lstn
            If SomeSoundPlayed Then
                .CommitDeferredSettings()
            End If
        End With
    End Sub

    ' ------------------------------------------------------------------ 
    Private Function FindNextFreeIndex(ByRef index As Integer, ByVal indexmin As Integer, ByVal indexmax As Integer) As Integer
        ' Volumes are at most 0 after clamping, so any playing slot passes the first comparison;
        ' on ties the later slot examined wins.
        Dim MinLoudIndex As Integer
        Dim MinLoud As Integer = 0

        ' Steps indexmax - indexmin times, e.g. the box range 18..24 gives six steps from the
        ' cursor.
        For k As Integer = 1 To indexmax - indexmin
            index = index + 1
            ' A cursor outside the range, such as BoxIndex starting at 0, wraps to indexmin.
            If index < indexmin Or index > indexmax Then index = indexmin

            ' An unloaded slot ends the search with -1, and PlayObjectSound then plays nothing.
            If q(index) Is Nothing Then Return -1  ' No sound in these index entries

            ' Get min loudness and relative index
            If Not q(index).Status.Playing Then Return index
            Dim l As Integer = q(index).Volume
            If l <= MinLoud Then
                MinLoud = l
                MinLoudIndex = index
            End If
        Next
        ' When every examined slot is busy, the quietest one is reused and the cursor moves to it.
        index = MinLoudIndex
        Return index
    End Function

    ' ------------------------------------------------------------------
    Friend Sub PlayObjectSound(ByVal objIndex As Integer)
        Dim index As Integer
        Dim frequency, Volume As Single

        If DEBUG_DisableSounds Then Exit Sub
        If DS_Device Is Nothing Then Exit Sub
        ' The object currently being edited makes no sound.
        If DX_EditingObject_DxObjectIndex = objIndex Then Exit Sub

        With Objects_3D(objIndex)

            ' Louder for harder impacts, e.g. an acceleration of length 100 gives -35 + 16 = -19;
            ' lengths above about 219 reach 0 after clamping.
            Volume = -35 + CSng(.GlobalAcc.Length * 0.16)

            Select Case .SoundType

                Case SoundTypes.Castle ' similar to the Box, but slightly lower tones
                    index = FindNextFreeIndex(BoxIndex, BOX_FIRST, BOX_LAST)
                    ' Each case draws a random pitch from its own band, e.g. Castle plays between
                    ' 10000 and 20000 Hz.
                    frequency = 10000 + 10000 * Rnd()

                Case SoundTypes.Cloth  ' similar to the Box, but slightly lower tones
                    index = FindNextFreeIndex(BoxIndex, BOX_FIRST, BOX_LAST)
                    frequency = 3000 + 5000 * Rnd()
                    Volume += 12 ' Little louder than the box

                Case SoundTypes.Cylinder
                    index = FindNextFreeIndex(CylIndex, CYLINDER_FIRST, CYLINDER_LAST)
                    frequency = 12000 + 10000 * Rnd()

                Case SoundTypes.Box
                    index = FindNextFreeIndex(BoxIndex, BOX_FIRST, BOX_LAST)
                    frequency = 20000 + 20000 * Rnd()

                Case SoundTypes.Sphere
                    ' The first bounce after a shot is silent; clearing the flag lets later
                    ' bounces play.
                    If .Shooted Then                                               ' Do not play first bounce shooted
                        .Shooted = False                                           ' Clear flag
                        index = -1
                    Else                                                           ' Play all other bounces
                        index = FindNextFreeIndex(BallIndex, BALL_FIRST, BALL_LAST)
                        frequency = 8000 + 15000 * Rnd()
                    End If

                Case SoundTypes.LittleSphere
                    index = FindNextFreeIndex(BallIndex, BALL_FIRST, BALL_LAST)
                    frequency = 30000

                Case SoundTypes.VeryLittleSphere
                    index = FindNextFreeIndex(BallIndex, BALL_FIRST, BALL_LAST)
                    frequency = 80000

                Case SoundTypes.Car
                    ' Sideways-dominant local acceleration on an upright car (up-vector Y above
                    ' 0.3) picks the car-to-wall clips. For example, LocalAcc (5,1,2) gives 5 > 3.
                    If Math.Abs(.LocalAcc.X) > Math.Abs(.LocalAcc.Z) + Math.Abs(.LocalAcc.Y) And Matrix_GetVectorUp(.MeshX.mtx).Y > 0.3 Then
                        ' car to wall
                        Volume += 4                     ' Little louder for car crash
                        index = FindNextFreeIndex(CarIndex, CAR_FIRST, CAR_LAST)
                        frequency = 20000 + 40000 * Rnd()
                    Else
                        ' impact instead a car crash
                        Volume -= 8                     ' Little lower for impacts
                        index = FindNextFreeIndex(CrashIndex, CRASH_FIRST, CRASH_LAST)
                        frequency = 25000 + 25000 * Rnd()
                    End If
                Case Else
                    ' NoSound, UseShape and any other value play nothing.
                    index = -1
            End Select

            If index >= 0 Then
                ' Stores the world translation from row 4 of the mesh matrix as the sound's
                ' position.
                .Position = VEC3(.MeshX.mtx.M41, .MeshX.mtx.M42, .MeshX.mtx.M43)
                Start3DSound(index, .Position, frequency, Volume)
            End If
        End With

    End Sub
    ' ------------------------------------------------------------------
    Friend Sub PlayCarMotor(ByVal objIndex As Integer)
        If DEBUG_DisableSounds Then Exit Sub
        If DS_Device Is Nothing Then Exit Sub
        If DX_EditingObject_DxObjectIndex = objIndex Then Exit Sub

        With Objects_3D(objIndex)

            ' -------------------------------------------------------------- MOTOR SOUND
            If .ObjType = Bullet.ObjTypes.CAR AndAlso objIndex = VehicleActive Then
                Dim s As DirectSound.SecondaryBuffer = q(CarMotorIndex)
                If s Is Nothing Then Exit Sub
                ' Pitch follows engine rpm, e.g. MotorRpm 0.5 gives 7750 Hz and volume -14, which
                ' becomes -1400 hundredths of a dB. Below 1500 Hz (rpm under about 0.069) the loop
                ' stops.
                Dim frequency As Single = CInt(500 + .MotorRpm * 14500.0F)
                Dim Volume As Single = -6 + (.MotorRpm - 0.9F) * 20
                Dim v As Single = Volume * 100.0F
                If frequency < 1500 Then
                    If s.Status.Playing Then s.Stop()
                Else
                    ' Start3DSound only starts the loop and creates Sound3D for the motor slot;
                    ' the next lines then set frequency and volume directly and replace the empty
                    ' position.
                    If Not s.Status.Playing Then Start3DSound(CarMotorIndex, Nothing, frequency, v, DirectSound.BufferPlayFlags.Looping)
                    s.Frequency = CInt(frequency)
                    s.Volume = CInt(v)
                    Sound3D(CarMotorIndex).Position = VEC3(.MeshX.mtx.M41, .MeshX.mtx.M42, .MeshX.mtx.M43)
                    ' Committing here makes the motor position take effect in the same frame.
                    DS_Listener.CommitDeferredSettings()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' An object's SoundType chooses the slot range and pitch band in PlayObjectSound.
    ''' </summary>
    Friend Enum SoundTypes
        NoSound = 0
        Cylinder
        Box
        Sphere
        LittleSphere
        VeryLittleSphere
        Car
        Castle
        Cloth
        UseShape
    End Enum
End Module
