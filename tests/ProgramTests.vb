Imports Microsoft.DirectX.Direct3D

Namespace Global.BraviMex.Tests

    ''' <summary>
    ''' One test for each thing the program does, driving the program as its start sets it up.
    ''' They share the one running program, so they run in order and the window closes last.
    ''' </summary>
    <TestFixture, NonParallelizable>
    Public Class ProgramTests

        ''' <summary>
        ''' Deleting the settings file before MainForm() first shows the form, whose Load runs the
        ''' start, makes the start run with no saved settings; with none, scene 15 is expected. The
        ''' body count must equal the object count, one physics body per 3D object.
        ''' </summary>
        <Test, Order(1)>
        Public Sub Start_OpensSceneAndRunsTheLoop()
            System.IO.File.Delete(Module_SaveLoad.INI_FileName)
            Dim f As Form1 = MainForm()
            Assert.That(DirectX.DX_Device, [Is].Not.Null)
            Assert.That(App.App_CurrentScene, [Is].EqualTo(15))
            Assert.That(App.Objects_3D.Length, [Is].GreaterThan(10))
            Assert.That(Bullet.Bullet_GetNumObjects(), [Is].EqualTo(App.Objects_3D.Length))
            ' Set before any frame runs, because the checks on lbl_objects, lbl_Fps and Label99
            ' come after the frames below.
            DirectX.DEBUG_ViewMainParams = True
            RunFrames(1)
            ' The first cycle is measured from the start of the timers, not from the clock's zero.
            Assert.That(CDbl(PrivateField(GetType(Timers), "NewTimeLoop")), [Is].LessThan(5))
            ' Four more frames give the labels time to be filled before they are read.
            RunFrames(4)
            Assert.That(f.lbl_objects.Visible, [Is].True)
            ' Trim drops any padding around the label text, so with 42 objects the text must read
            ' exactly "Objects 42".
            Assert.That(f.lbl_objects.Text.Trim, [Is].EqualTo("Objects " & App.Objects_3D.Length))
            Assert.That(f.lbl_Fps.Text, Does.Contain("Fps"))
            Assert.That(f.Label99.Text, [Is].Not.Empty)
        End Sub

        <Test, Order(2)>
        Public Sub Scenes_EveryNumberBuildsFromIndexZeroAndSteps()
            ' All 100 numbers are started one after another in the same running program. Object 0
            ' having BulletIndex 0 each time shows that the bodies are numbered from zero again
            ' for every scene, not carried on from the scene before.
            For scene As Integer = 0 To 99
                StartScene(scene)
                Assert.That(App.Objects_3D.Length, [Is].GreaterThan(0), "scene " & scene)
                Assert.That(App.Objects_3D(0).BulletIndex, [Is].EqualTo(0), "scene " & scene)
                RunFrames(3)
                For i As Integer = 0 To App.Objects_3D.Length - 1
                    ' M41 is the X translation of the Direct3D row-major matrix, so a NaN here
                    ' means a drawn position went bad during the three frames.
                    Assert.That(Single.IsNaN(App.Objects_3D(i).MeshX.mtx.M41), [Is].False, "scene " & scene)
                Next
            Next

            ' Every Mesh block of a multi-mesh file is a body of its own: the castle's stand until
            ' hit, the spider's fall.
            For Each pair As String() In {New String() {"92", "Media\xFiles\Castle\Castle_150.x"}, New String() {"95", "ExtraMedia\anim_ragno OK.x"}}
                StartScene(CInt(pair(0)))
                ' Counts lines that start, after spaces, with "Mesh" followed by a space or "{".
                ' "Mesh {" and "Mesh name {" count, while "MeshNormals" or "MeshMaterialList" do
                ' not, because a letter follows "Mesh".
                Dim pieces As Integer = Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(pair(1)), "^\s*Mesh[ {]", Text.RegularExpressions.RegexOptions.Multiline).Count
                ' Only moving objects drawn as CASTLE or GENERIC count as pieces of the loaded
                ' file, so static ground and other bodies are left out.
                Dim bodies() As Integer = Enumerable.Range(0, App.Objects_3D.Length).Where(Function(i) App.Objects_3D(i).IsMovingObject And (App.Objects_3D(i).DrawType = Bullet.DrawTypes.CASTLE Or App.Objects_3D(i).DrawType = Bullet.DrawTypes.GENERIC)).ToArray()
                Assert.That(bodies.Length, [Is].EqualTo(pieces), "scene " & pair(0))
                ' The height of the first piece is taken before stepping and compared after ten
                ' frames.
                Dim y As Single = BodyPosition(bodies(0)).Y
                RunFrames(10)
                ' A drop of more than 0.1 is expected only for scene 95: the comparison is True
                ' only when pair(0) is "95", so the castle of scene 92 must hold its height.
                Assert.That(BodyPosition(bodies(0)).Y < y - 0.1, [Is].EqualTo(pair(0) = "95"), "scene " & pair(0))
            Next

            ' Scene 98 reuses the castle mesh that scene 91 loaded, and draws it where its shape is.
            StartScene(98)
            ' The first object drawn as CASTLE is the one whose placement is checked.
            Dim castle As Integer = Array.FindIndex(App.Objects_3D, Function(o) o.DrawType = Bullet.DrawTypes.CASTLE)
            Assert.That(App.Objects_3D(castle).MeshX.mtx.M41, [Is].EqualTo(-270).Within(0.01))
        End Sub

        <Test, Order(3)>
        Public Sub Scene16_WallsStandAboveTheGround()
            StartScene(16)
            ' Sixty frames let the bodies settle before the snapshot, so the next 15 frames
            ' measure drift at rest, not the first fall.
            RunFrames(60)
            Dim before(App.Objects_3D.Length - 1) As Vector3
            For i As Integer = 0 To before.Length - 1
                before(i) = BodyPosition(i)
            Next
            RunFrames(15)
            For i As Integer = 0 To before.Length - 1
                ' Static bodies, cars and every shoot sphere from ShootSpheres_First to
                ' ShootSpheres_Last, both ends included, are skipped. Each of those may move on
                ' its own.
                If Not App.Objects_3D(i).IsMovingObject Or App.Objects_3D(i).ObjType = Bullet.ObjTypes.CAR Or (i >= App.ShootSpheres_First And i <= App.ShootSpheres_Last) Then Continue For
                Dim p As Vector3 = BodyPosition(i)
                ' A move under 0.05 in 15 frames means the wall is resting. The Y check below
                ' means it rests on the ground and has not sunk through it.
                Assert.That((p - before(i)).Length, [Is].LessThan(0.05), "body " & i)
                Assert.That(p.Y, [Is].GreaterThan(-0.1), "body " & i)
            Next
        End Sub

        <Test, Order(4)>
        Public Sub Camera_WheelLensAndArrowKeys()
            StartScene(15)
            ' Scene 15 starts driving its car: back to the free camera.
            DirectX.ControlType = DirectX.ControlTypes.MoveCamera
            ' HoldKey sends its keys through the X server, so the window must have the focus
            ' first.
            MainForm().Activate()
            RunFrames(1)
            ' The camera parameters are refreshed before Pos and Dir are read, so the baseline
            ' matches the frame just run.
            DirectX.DX_UpdateCameraParams()
            Dim pos As Vector3 = DirectX.Camera.Pos
            Dim dir As Vector3 = DirectX.Camera.Dir
            DirectX.DX_MouseWheel(120)
            DirectX.DX_UpdateCameraParams()
            ' The dot product keeps only the part of the move along the old view direction. One
            ' wheel step of 120 must carry the camera 2.4 units forward.
            Assert.That(Vector3.Dot(DirectX.Camera.Pos - pos, dir), [Is].EqualTo(2.4).Within(0.01))

            ' A change far beyond any range must leave the lens at 25, the lower bound this test
            ' expects.
            DirectX.DX_ChangeLens(-10000)
            Assert.That(DirectX.Camera.Lens, [Is].EqualTo(25))

            pos = DirectX.Camera.Pos
            HoldKey("Up", 5)
            DirectX.DX_UpdateCameraParams()
            Assert.That(Vector3.Dot(DirectX.Camera.Pos - pos, dir), [Is].GreaterThan(1))
            pos = DirectX.Camera.Pos
            ' After key-up, three more frames must leave the camera still, so no motion carries on
            ' once Up is released.
            RunFrames(3)
            DirectX.DX_UpdateCameraParams()
            Assert.That((DirectX.Camera.Pos - pos).Length, [Is].LessThan(0.001), "released")
        End Sub

        ' The form pixel under which a body's centre is drawn.
        Private Function ScreenPointOf(ByVal objIndex As Integer) As Drawing.Point
            DirectX.DX_UpdateCameraParams()
            ' Vector3.Project maps the world point through projection, then view, then an identity
            ' world matrix, giving pixel coordinates on the device viewport.
            Dim v As Vector3 = Vector3.Project(BodyPosition(objIndex), DirectX.DX_Device.Viewport, DirectX.mtx_CameraProj, DirectX.mtx_CameraView, Matrix.Identity)
            Dim f As Form1 = MainForm()
            ' Viewport pixels are scaled to the form's client area, which can differ in size from
            ' the back buffer. With an 800-wide viewport and a 1600-wide form, X 400 becomes 800.
            Return New Drawing.Point(CInt(v.X * f.DisplayRectangle.Width / DirectX.DX_Device.Viewport.Width), CInt(v.Y * f.DisplayRectangle.Height / DirectX.DX_Device.Viewport.Height))
        End Function

        <Test, Order(5)>
        Public Sub PickAndDrag_LeftButtonMovesTheBodyUnderTheCursor()
            StartScene(15)
            ' Thirty frames let the boxes settle, so the projected point stays on the body when
            ' the click comes.
            RunFrames(30)
            Dim target As Integer = -1
            For i As Integer = 0 To App.Objects_3D.Length - 1
                ' The loop overwrites target, so the last moving BOX is chosen. It stays -1 if the
                ' scene has none.
                If App.Objects_3D(i).IsMovingObject And App.Objects_3D(i).ObjType = Bullet.ObjTypes.BOX Then target = i
            Next
            Dim p As Drawing.Point = ScreenPointOf(target)
            DirectX.DX_MouseDown(New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
            Assert.That(DirectX.DX_EditingObject_DxObjectIndex, [Is].EqualTo(target))
            ' The picked point lies on the body's surface: in its own space, on its bounding box.
            Dim onSurface = Sub()
                                Dim l As Vector3 = Pick.ViewportPick_GetPickedPoint_Local()
                                Dim m As Matrix = App.Objects_3D(target).MeshX.mtx
                                ' The local picked point, carried through the body's own matrix,
                                ' must land on the global picked point within 0.001.
                                Assert.That((Vector3.TransformCoordinate(l, m) - Pick.ViewportPick_GetPickedPoint_Global()).Length, [Is].LessThan(0.001))
                                Dim bbMin As Vector3 = App.Objects_3D(target).MeshX.bbmin, bbMax As Vector3 = App.Objects_3D(target).MeshX.bbmax
                                ' Each entry is how far the local point lies outside one face of
                                ' the bounding box. Zero or negative means inside, and up to 0.01
                                ' is allowed for rounding.
                                For Each outside As Single In {bbMin.X - l.X, l.X - bbMax.X, bbMin.Y - l.Y, l.Y - bbMax.Y, bbMin.Z - l.Z, l.Z - bbMax.Z}
                                    Assert.That(outside, [Is].LessThan(0.01), "local " & l.ToString)
                                Next
                            End Sub
            onSurface()
            ' A ray from halfway between the camera and the body hits the body.
            Dim half As Vector3 = (DirectX.Camera.Pos + BodyPosition(target)) * 0.5F
            ' The direction is the unnormalised vector from the midpoint to the body centre, so
            ' the ray starts in front of the body and points straight at it.
            Pick.RayPick(half, BodyPosition(target) - half)
            Assert.That(Pick.Pick_GetPickedObjIndex(), [Is].EqualTo(target))
            onSurface()
            Dim start As Vector3 = BodyPosition(target)
            ' Moving the cursor 150 pixels up, with the left button held, must lift the dragged
            ' body more than 0.5 over the next 20 frames.
            DirectX.DX_MouseMove(New MouseEventArgs(MouseButtons.Left, 0, p.X, p.Y - 150, 0))
            RunFrames(20)
            ' The button is released before measuring, so the drag is ended whatever the result.
            DirectX.DX_MouseUp()
            Assert.That(BodyPosition(target).Y - start.Y, [Is].GreaterThan(0.5))
        End Sub

        <Test, Order(6)>
        Public Sub Shoot_RightButtonSendsTheNextSphereToTheCursor()
            StartScene(15)
            RunFrames(2)
            Dim f As Form1 = MainForm()
            ' After a fresh scene start, the sphere the shot is expected to use is the first of
            ' the shoot-sphere range.
            Dim sphere As Integer = App.ShootSpheres_First
            ' A right click at the centre of the form aims along the camera's view direction;
            ' integer division keeps the pixel whole.
            DirectX.DX_MouseDown(New MouseEventArgs(MouseButtons.Right, 1, f.DisplayRectangle.Width \ 2, f.DisplayRectangle.Height \ 2, 0))
            DirectX.DX_MouseUp()
            DirectX.DX_UpdateCameraParams()
            Dim start As Vector3 = DirectX.Camera.Pos
            Dim dir As Vector3 = DirectX.Camera.Dir
            RunFrames(3)
            Dim moved As Vector3 = BodyPosition(sphere) - start
            Assert.That(moved.Length, [Is].GreaterThan(2))
            ' A dot product above 0.95 between unit vectors keeps the flight within about 18
            ' degrees of the view direction.
            Assert.That(Vector3.Dot(Vector3.Normalize(moved), dir), [Is].GreaterThan(0.95))
        End Sub

        <Test, Order(7)>
        Public Sub Vehicles_ControlTypesCycleAndTheCarDrivesWithTheArrows()
            ' Scene 13 drives its master car on open ground.
            StartScene(13)
            ' Thirty frames let the car settle on its wheels before it is driven.
            RunFrames(30)
            ' The scene starts with the follow camera; C cycles free, internal, follow.
            Dim cycle() As DirectX.ControlTypes = {DirectX.ControlTypes.MoveCamera, DirectX.ControlTypes.MoveVehicleWithInternalCamera, DirectX.ControlTypes.MoveVehicle}
            ' Three changes starting from the follow camera pass through free and internal and end
            ' back on follow. The car is then driven from the same mode the scene set up.
            For Each expected As DirectX.ControlTypes In cycle
                DirectX.DX_ChangeControlType()
                Assert.That(DirectX.ControlType, [Is].EqualTo(expected))
            Next
            MainForm().Activate()
            Dim start As Vector3 = BodyPosition(App.VehicleActive)
            ' Up is held for 45 frames through the X server; the active vehicle must cover more
            ' than 5 units.
            HoldKey("Up", 45)
            Assert.That((BodyPosition(App.VehicleActive) - start).Length, [Is].GreaterThan(5))

            StartScene(14)
            ' Scene 14 must start in AnimateVehicles mode, where the cars move with no input.
            Assert.That(DirectX.ControlType, [Is].EqualTo(DirectX.ControlTypes.AnimateVehicles))
            RunFrames(30)
            ' Each CAR object is checked, and its start is taken after 30 settling frames.
            Dim cars() As Integer = Enumerable.Range(0, App.Objects_3D.Length).Where(Function(i) App.Objects_3D(i).ObjType = Bullet.ObjTypes.CAR).ToArray()
            Dim starts() As Vector3 = cars.Select(Function(i) BodyPosition(i)).ToArray()
            RunFrames(45)
            For k As Integer = 0 To cars.Length - 1
                Assert.That((BodyPosition(cars(k)) - starts(k)).Length, [Is].GreaterThan(1), "car " & cars(k))
            Next
        End Sub

        <Test, Order(8)>
        Public Sub InputSlots_SlotValuesDriveTheCarAndMinusOneLeavesIt()
            StartScene(13)
            RunFrames(30)
            MainForm().Activate()
            ' WriteSlot sizes the file to SlotCount*4 bytes and writes one Single at slot*4, so
            ' slot 7 fills bytes 28 to 31.
            WriteSlot(7, 0.0F)
            ' With SlotUp at -1 no slot is read, so the car must stay within 0.3 of where it was.
            App.SlotUp = -1
            Dim start As Vector3 = BodyPosition(App.VehicleActive)
            RunFrames(30)
            Assert.That((BodyPosition(App.VehicleActive) - start).Length, [Is].LessThan(0.3), "slot -1")
            ' With SlotUp pointing at slot 7, which holds 0, the car must travel more than 1 in 45
            ' frames.
            App.SlotUp = 7
            RunFrames(45)
            App.SlotUp = -1
            Assert.That((BodyPosition(App.VehicleActive) - start).Length, [Is].GreaterThan(1), "slot 7")

            ' The Rbutton slot shoots through the main window's own ticks; -1 reads no slot.
            Dim f As Form1 = MainForm()
            ' This snapshot holds every shoot sphere, Last-First+1 of them. With First 20 and Last
            ' 29 that makes 10.
            Dim parked() As Vector3 = Enumerable.Range(App.ShootSpheres_First, App.ShootSpheres_Last - App.ShootSpheres_First + 1).Select(Function(i) BodyPosition(i)).ToArray()
            ' A shot counts if any sphere has moved more than 1 from its snapshot.
            Dim shot = Function() Enumerable.Range(0, parked.Length).Any(Function(k) (BodyPosition(App.ShootSpheres_First + k) - parked(k)).Length > 1)
            ' Timer1 runs for about 200 ms of sleeps with DoEvents between them, then is stopped
            ' again, so RunFrames stays the only driver afterwards.
            Dim ticks = Sub()
                            f.Timer1.Start()
                            For i As Integer = 1 To 20
                                Application.DoEvents()
                                Threading.Thread.Sleep(10)
                            Next
                            f.Timer1.Stop()
                        End Sub
            WriteSlot(8, 1000.0F)
            ticks()
            ' Slot 8 holds 1000 but SlotRbutton is -1, so no sphere may move.
            Assert.That(shot(), [Is].False, "Rbutton slot -1")
            App.SlotRbutton = 8
            ticks()
            WriteSlot(8, 0.0F)
            ticks()
            App.SlotRbutton = -1
            ' The shot is expected after slot 8 went from 1000 to 0 while SlotRbutton pointed at
            ' it. SlotRbutton is set back to -1, as it started.
            Assert.That(shot(), [Is].True, "Rbutton slot 8")
        End Sub

        <Test, Order(9)>
        Public Sub Keys_TogglesOfTheMainWindowApplyAndSave()
            StartScene(15)
            Dim f As Form1 = MainForm()
            Dim shadowsOff As Boolean = DirectX.DEBUG_DisableShadows
            ' Calling the KeyDown handler directly, with the main form as sender, toggles shadows.
            ' The INI must already hold the new value, written with Boolean.ToString, e.g.
            ' "DEBUG_DisableShadows=True".
            f.Form1_KeyDown(f, New KeyEventArgs(Keys.S))
            Assert.That(DirectX.DEBUG_DisableShadows, [Is].EqualTo(Not shadowsOff))
            Assert.That(IO.File.ReadAllText(Module_SaveLoad.INI_FileName), Does.Contain("DEBUG_DisableShadows=" & (Not shadowsOff).ToString))
            ' A second S puts shadows back as they were for the later tests.
            f.Form1_KeyDown(f, New KeyEventArgs(Keys.S))

            f.Form1_KeyDown(f, New KeyEventArgs(Keys.P))
            Assert.That(Bullet.Bullet_Paused, [Is].True)
            ' The middle object, length \ 2, must not move during three paused frames.
            Dim p As Vector3 = BodyPosition(App.Objects_3D.Length \ 2)
            RunFrames(3)
            Assert.That(BodyPosition(App.Objects_3D.Length \ 2), [Is].EqualTo(p))
            ' A second P resumes the physics.
            f.Form1_KeyDown(f, New KeyEventArgs(Keys.P))

            Dim quality As Boolean = DirectX.DEBUG_HiQuality
            f.Form1_KeyDown(f, New KeyEventArgs(Keys.Q))
            Assert.That(DirectX.DEBUG_HiQuality, [Is].EqualTo(Not quality))

            ' RunInWindow is set first, so F is tested from the windowed state; Escape must bring
            ' the sizable border back.
            DirectX.DEBUG_RunInWindow = True
            f.Form1_KeyDown(f, New KeyEventArgs(Keys.F))
            Assert.That(f.FormBorderStyle, [Is].EqualTo(FormBorderStyle.None))
            f.Form1_KeyDown(f, New KeyEventArgs(Keys.Escape))
            Assert.That(f.FormBorderStyle, [Is].EqualTo(FormBorderStyle.Sizable))

            f.Form1_KeyDown(f, New KeyEventArgs(Keys.H))
            Assert.That(Global.BraviMex.My.MyProject.Forms.Form2.Visible, [Is].True)

            ' A key with the settings window open shows in its box, so a click on another box keeps it.
            Dim f2 As Form2 = Global.BraviMex.My.MyProject.Forms.Form2
            ' Here Form2 is passed as the sender, standing for a key pressed while the settings
            ' window is open.
            f.Form1_KeyDown(f2, New KeyEventArgs(Keys.S))
            Assert.That(f2.chk_DisableShadows.Checked, [Is].EqualTo(Not shadowsOff))
            f2.chk_DisableSounds.Checked = Not f2.chk_DisableSounds.Checked
            ' Flipping an unrelated checkbox must not reapply the older shadow box value.
            Assert.That(DirectX.DEBUG_DisableShadows, [Is].EqualTo(Not shadowsOff))
            f2.chk_DisableSounds.Checked = Not f2.chk_DisableSounds.Checked
            ' Both the sounds box and shadows are flipped back.
            f.Form1_KeyDown(f2, New KeyEventArgs(Keys.S))
        End Sub

        <Test, Order(10)>
        Public Sub SettingsWindow_ChangesApplyAtOnceAndAreSaved()
            ' H shows the settings window; it may already be open from the previous test.
            MainForm().Form1_KeyDown(MainForm(), New KeyEventArgs(Keys.H))
            Dim f2 As Form2 = Global.BraviMex.My.MyProject.Forms.Form2
            f2.txt_Shadow_Bias.Text = "0.02"
            Assert.That(DirectX_Effects.SHAD_Bias, [Is].EqualTo(0.02F).Within(0.0001))
            f2.txt_Shadow_Bias.Text = "abc"
            ' Text that is not a number must leave the last parsed bias, 0.02, in place.
            Assert.That(DirectX_Effects.SHAD_Bias, [Is].EqualTo(0.02F).Within(0.0001), "text keeps the last number")
            f2.cmb_SceneGroup.SelectedIndex = 3
            f2.cmb_SceneNumber.SelectedIndex = 1
            ' Group index 3 with entry 1 must open scene 31, and that scene must hold a soft body.
            Assert.That(App.App_CurrentScene, [Is].EqualTo(31))
            Assert.That(App.Objects_3D.Any(Function(o) o.ObjType = Bullet.ObjTypes.SOFT_OBJECT), [Is].True)
            Module_SaveLoad.Save_INI()
            App.App_CurrentScene = 15
            Module_SaveLoad.Load_INI()
            ' Scene 15 is written over the current value before loading, so reading 31 back proves
            ' it came from the file.
            Assert.That(App.App_CurrentScene, [Is].EqualTo(31))

            ' A preset button, clicked as a user clicks it, applies its values to the field too.
            Dim b As MyButton = f2.btn_ShadowDefaultsFast
            ' The button centre in screen pixels, for a real click through the X server.
            Dim pt As Drawing.Point = b.PointToScreen(New Drawing.Point(b.Width \ 2, b.Height \ 2))
            Process.Start("xdotool", "mousemove " & pt.X & " " & pt.Y & " click 1").WaitForExit()
            ' About 400 ms of DoEvents lets the click reach the form's message loop.
            For i As Integer = 1 To 20
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Next
            Assert.That(DirectX_Effects.SHAD_FilterGain, [Is].EqualTo(2.5F))
            ' The text box must show the preset value, not only the effect setting.
            Assert.That(f2.txt_Shadow_FilterGain.NumericValue, [Is].EqualTo(2.5).Within(0.001))

            ' A new back buffer size reopens the device, the media and the scene.
            f2.cmb_BackBufferSize.SelectedItem = "800x600"
            ' The reopened device's viewport must take the new width.
            Assert.That(DirectX.DX_Device.Viewport.Width, [Is].EqualTo(800))
            Assert.That(App.Objects_3D.Length, [Is].GreaterThan(0))

            ' The physics thread steps the world while the loop only reads it back.
            f2.chk_Multithreaded.Checked = True
            RunFrames(1)
            ' A sphere is shot so that a body is moving. The position is then read twice, 300 ms
            ' apart, with no frame run between the reads.
            DirectX.DX_ShootObject(400, 300)
            Dim p As Vector3 = BodyPosition(App.ShootSpheres_First)
            Threading.Thread.Sleep(300)
            Assert.That(BodyPosition(App.ShootSpheres_First), [Is].Not.EqualTo(p))
            f2.chk_Multithreaded.Checked = False
            ' One frame lets the unchecked box take effect before the still check.
            RunFrames(1)
            p = BodyPosition(App.ShootSpheres_First)
            Threading.Thread.Sleep(300)
            Assert.That(BodyPosition(App.ShootSpheres_First), [Is].EqualTo(p), "thread stopped")
            ' A thread stopped before it has begun to run is stopped all the same.
            DirectX.DX_ShootObject(400, 300)
            Dim cycles = Sub()
                             For i As Integer = 1 To 20
                                 Bullet.Bullet_Thread_Start()
                                 Bullet.Bullet_Thread_Stop()
                             Next
                         End Sub
            ' Twenty start/stop pairs run on a task; Wait(10000) returning True shows each stop
            ' returned within ten seconds in total.
            Assert.That(Threading.Tasks.Task.Run(cycles).Wait(10000), [Is].True, "stop returns")
            Dim all() As Vector3 = Enumerable.Range(0, App.Objects_3D.Length).Select(Function(i) BodyPosition(i)).ToArray()
            Threading.Thread.Sleep(300)
            ' After the cycles, every body must be exactly where it was 300 ms earlier.
            Assert.That(Enumerable.Range(0, App.Objects_3D.Length).Select(Function(i) BodyPosition(i)).ToArray(), [Is].EqualTo(all), "thread stopped before it ran")
        End Sub

        <Test, Order(11)>
        Public Sub Sounds_AnImpactStartsABuffer()
            StartScene(15)
            RunFrames(2)
            ' The first object whose sound type is Box is used.
            Dim box As Integer = Array.FindIndex(App.Objects_3D, Function(o) o.SoundType = Sounds.SoundTypes.Box)
            ' A large upward acceleration is set on the box before it is asked to play.
            App.Objects_3D(box).GlobalAcc = New Vector3(0, 100, 0)
            Sounds.PlayObjectSound(box)
            Dim q() As Microsoft.DirectX.DirectSound.SecondaryBuffer = PrivateField(GetType(Sounds), "q")
            ' At least one queued secondary buffer must be playing.
            Assert.That(q.Any(Function(b) b IsNot Nothing AndAlso b.Status.Playing), [Is].True)
            Sounds.Sounds_StopAllSounds()
            DirectX.DEBUG_DisableSounds = True
            Sounds.PlayObjectSound(box)
            DirectX.DEBUG_DisableSounds = False
            ' With sounds disabled during the call, no buffer may be playing after the earlier
            ' stop.
            Assert.That(q.Any(Function(b) b IsNot Nothing AndAlso b.Status.Playing), [Is].False)
        End Sub

        <Test, Order(12)>
        Public Sub Shadows_EveryFilterBuildsAndTheLightMatrixStaysFinite()
            StartScene(15)
            DirectX.DEBUG_DisableShadows = False
            ' Every filter type from -6 to 9 is tried, 16 in all. Each rebuild must keep shadows
            ' enabled.
            For filter As Integer = -6 To 9
                DirectX_Effects.SHAD_FilterType = filter
                DirectX_Effects.Effects_Init(True)
                Assert.That(DirectX.DEBUG_DisableShadows, [Is].False, "filter " & filter)
                RunFrames(1)
                ' The wheel moves the camera between filters, so each later filter builds its
                ' light matrix from a different camera place.
                DirectX.DX_MouseWheel(-200)
                Dim m As Matrix = PrivateField(GetType(DirectX_Effects), "mtx_LightViewProj")
                For Each v As Single In {m.M11, m.M12, m.M22, m.M33, m.M41, m.M42, m.M43, m.M44}
                    ' Only eight entries are checked, and none may be NaN or infinite.
                    Assert.That(Single.IsNaN(v) Or Single.IsInfinity(v), [Is].False, "filter " & filter)
                Next
            Next

            ' Where the effect's dump can't be written, shadows stay on; a message box that says
            ' otherwise is closed after a second.
            Dim dump As String = IO.Path.Combine(Application.StartupPath, "SmapFx.htm")
            IO.File.Delete(dump)
            ' The file is deleted and a folder of the same name created, so the dump cannot be
            ' written as a file.
            IO.Directory.CreateDirectory(dump)
            Dim closer As New Windows.Forms.Timer With {.Interval = 1000}
            ' A WinForms timer ticks on the UI thread, whose messages still run while a message
            ' box is open, so it presses Return every second.
            AddHandler closer.Tick, Sub() Process.Start("xdotool", "key Return").WaitForExit()
            closer.Start()
            Try
                DirectX_Effects.Effects_Init(True)
            Finally
                closer.Stop()
                ' The folder is removed even if Effects_Init throws, so later runs can write the
                ' dump.
                IO.Directory.Delete(dump)
            End Try
            Assert.That(DirectX.DEBUG_DisableShadows, [Is].False, "dump folder not writable")
        End Sub

        <Test, Order(13)>
        Public Sub Close_StopsEverythingAndSavesTheSettings()
            Dim f As Form1 = MainForm()
            ' Set just before closing, so finding "DEVICE_Multisamples=2" in the INI shows that
            ' closing saves the settings.
            DirectX.DEVICE_Multisamples = 2
            f.Close()
            ' DoEvents lets the close finish before the device and object list are checked.
            Application.DoEvents()
            Assert.That(DirectX.DX_Device, [Is].Null)
            Assert.That(App.Objects_3D, [Is].Empty)
            Assert.That(IO.File.ReadAllText(Module_SaveLoad.INI_FileName), Does.Contain("DEVICE_Multisamples=2"))
        End Sub

    End Class

End Namespace
