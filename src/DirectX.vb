' Holds the Direct3D device, the camera and the mouse and keyboard handling for a physics scene
' whose bodies are driven through the Bullet wrapper. DX_Open builds the device through a chain of
' fallbacks, loads resources and sets the starting camera. DX_Step then runs once per frame: it
' applies any mouse drag as a force or impulse, updates the view matrix according to ControlType,
' rebuilds the projection and draws. The mouse handlers only record state (the picked object, the
' target cursor position and the node); the physics push itself happens in the next DX_Step.
' mtx_CameraView is the master camera state, and the Camera structure is rebuilt from its inverse
' by DX_UpdateCameraParams, so code that reads Camera.Pos must run after that call.
Option Explicit On
Option Strict On
Option Infer Off
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.VisualBasic
Imports System.Threading

Module DirectX

    ''' <summary>
    ''' Chooses what DX_Step does with keys and the camera. DX_ChangeControlType cycles it, and
    ''' MoveVehicleWithInternalCamera also turns off the height floor in LimitCameraMovements.
    ''' </summary>
    Friend ControlType As ControlTypes
    ''' <summary>
    ''' Index into App.Objects_3D that the camera keeps aiming at each step. Any negative value
    ''' turns this off.
    ''' </summary>
    Friend LookAtObjectIndex As Integer


    Friend DX_Device As Device
    Friend DX_Wnd As Control

    '------------------------------------------------------------------------------------------------DEBUG

    Friend DEVICE_BackBufferWidth As Integer
    ''' <summary>
    ''' When DEVICE_BackBufferWidth is 0, CreateDevice ignores these and uses the primary screen
    ''' size.
    ''' </summary>
    Friend DEVICE_BackBufferHeight As Integer
    ''' <summary>
    ''' Cast straight to MultiSampleType. CreateDevice writes back the level that actually
    ''' succeeded, which may be None after a fallback.
    ''' </summary>
    Friend DEVICE_Multisamples As Integer
    ''' <summary>
    ''' CreateDevice clears this if no hardware-vertex-processing device could be made, so later
    ''' re-creations go straight to software vertex processing.
    ''' </summary>
    Friend DEVICE_HardwareVertexProcessing As Boolean

    Friend DEBUG_ViewMainParams As Boolean
    Friend DEBUG_ViewShadowMap As Boolean
    Friend DEBUG_ViewFinalMap As Boolean
    Friend DEBUG_DisableShadows As Boolean
    Friend DEBUG_DisableSounds As Boolean
    Friend DEBUG_HiQuality As Boolean
    Friend DEBUG_DrawWireFrame As Boolean
    Friend DEBUG_RunInWindow As Boolean
    Friend DEBUG_UseThreads As Boolean
    Friend DEBUG_ShowMovements As Boolean
    Friend DEBUG_ViewDebugParams As Boolean

    '------------------------------------------------------------------------------------------------

    Friend f_ViewAspect As Single
    ''' <summary>
    ''' Launch speed passed to Bullet_Object_Shoot for each right-click shot.
    ''' </summary>
    Friend f_ShootSpeed As Single
    Friend f_NearPlane As Single
    ''' <summary>
    ''' Near and far clip distances used when DX_Step rebuilds the projection every frame.
    ''' </summary>
    Friend f_FarPlane As Single

    Friend mtx_World As Matrix
    Friend mtx_CameraView As Matrix
    ''' <summary>
    ''' Rebuilt every step from Camera.Lens. Picking and ObjectPosToScreenPos rely on it matching
    ''' the last drawn frame.
    ''' </summary>
    Friend mtx_CameraProj As Matrix

    Friend tex_AmbientPosZ As Texture
    Friend tex_AmbientPosX As Texture
    Friend tex_AmbientNegZ As Texture
    Friend tex_AmbientNegX As Texture
    Friend tex_AmbientNegY As Texture
    Friend tex_AmbientPosY As Texture

    Friend Camera As CameraStruct
    ''' <summary>
    ''' Multiplying by this converts degrees to radians.
    ''' </summary>
    Friend Const KRAD As Single = CSng(System.Math.PI / 180.0)
    Friend Present_Params As PresentParameters

    Private StartCursorPos As Point
    Friend DX_EditingObject As Boolean
    ''' <summary>
    ''' Object being dragged, or -1 after release. It is only meaningful while DX_EditingObject is
    ''' True.
    ''' </summary>
    Friend DX_EditingObject_DxObjectIndex As Integer

    ''' <summary>
    ''' Last sphere fired. It wraps round inside App.ShootSpheres_First..Last.
    ''' </summary>
    Private ShootIndex As Integer
    Private UseCameraObject As Boolean
    ' =======================================================================================================================================================================


    '************************************************************************************               APP

    ' --------------------------------------------------------------------------------------------------------  CREATE   and   RESET   --------------------------------------------------------------------------------------------------------------------------

    Friend Sub DX_Open(ByVal Wnd As Control)

        ' The window and its aspect ratio are stored before the device is created, because
        ' DX_Step's projection and DX_Resize read them.
        DX_Wnd = Wnd
        f_ViewAspect = CSng(Wnd.Width / Wnd.Height)

        ' The device must exist before the following loaders run, since meshes, textures,
        ' materials, lights and effects are all created on it.
        CreateDevice(Wnd.Handle)

        DirectX_Drawings.DX_LoadMeshAndTextures()

        DX_SetCamera()

        DirectX_Drawings.DX_InitMaterials()
        DirectX_Drawings.DX_InitLights()

        DirectX_Effects.Effects_Init(False)

    End Sub

    ''' <summary>
    ''' The counterpart of DX_Open: effects and render targets first, then the device.
    ''' </summary>
    Friend Sub DX_Close()
        DirectX_Effects.Effects_Close()
        If DX_Device IsNot Nothing Then
            DX_Device.Dispose()
            DX_Device = Nothing
        End If
    End Sub

    Friend Sub DX_Resize(ByVal Wnd As Control)
        ' Only the aspect ratio is updated, and the back buffer keeps the size chosen in
        ' CreateDevice. Before DX_Open has run there is no device and nothing is changed.
        If DX_Device Is Nothing Then Return

        f_ViewAspect = CSng(DX_Wnd.Width / DX_Wnd.Height)
    End Sub

    Friend Sub DX_ResetDevice()
        ' Reset fails while the device is still lost, so it is retried, 100 ms apart, until the
        ' cooperative level reports the device usable again.
        Do
            Try
                DX_Device.Reset(New PresentParameters() {Present_Params})
            Catch
                Thread.Sleep(100)
            End Try
        Loop While Not DX_Device.CheckCooperativeLevel()

        ' A device Reset discards fixed-function state such as lights, so they are set again
        ' before drawing resumes.
        DirectX_Drawings.DX_InitLights()
        Thread.Sleep(500)
        Form1.Focus()
        Form1.Refresh()
    End Sub

    Friend Sub DX_ReinitDevice()
        ' A full teardown and rebuild, so the scene and the timers have to be started again
        ' afterwards.
        DX_Close()
        DX_Open(Form1)
        App.App_StartScene()
        Timers.StartTimers()
    End Sub


    ' --------------------------------------------------------------------------------------------------------  CREATE-DEVICE  -----------------------------------------------------------------------------------------------------------------------------------------

    Private Sub CreateDevice(ByVal WindowHandle As IntPtr)

        ' Any previous device is released first, so calling DX_Open twice never leaves two devices
        ' alive.
        If Not DX_Device Is Nothing Then
            DX_Device.Dispose()
            DX_Device = Nothing
        End If

        If Present_Params Is Nothing Then Present_Params = New PresentParameters

        With Present_Params
            .Windowed = True
            ' A width of 0 means "use the full primary screen". The height setting is then ignored
            ' as well.
            If DEVICE_BackBufferWidth = 0 Then
                .BackBufferWidth = Screen.PrimaryScreen.Bounds.Width
                .BackBufferHeight = Screen.PrimaryScreen.Bounds.Height
            Else
                .BackBufferWidth = DEVICE_BackBufferWidth
                .BackBufferHeight = DEVICE_BackBufferHeight
            End If
            .DeviceWindowHandle = WindowHandle
            .BackBufferCount = 1
            .AutoDepthStencilFormat = DepthFormat.D24S8
            .EnableAutoDepthStencil = True
            .MultiSample = CType(DEVICE_Multisamples, MultiSampleType)
            .SwapEffect = SwapEffect.Discard
            .PresentationInterval = PresentInterval.Immediate
        End With


        ' The fallback order is: hardware vertex processing with the requested multisampling, then
        ' the same without multisampling, then software vertex processing with and without
        ' multisampling, and finally the software device type. Each failed attempt is swallowed,
        ' and the next step runs only while DX_Device is still Nothing.
        If DEVICE_HardwareVertexProcessing Then
            Try
                DX_Device = New Device(0, DeviceType.Hardware, WindowHandle, CreateFlags.HardwareVertexProcessing, New PresentParameters() {Present_Params})
            Catch
            End Try
        End If

        ' The second try drops multisampling, which is the most common reason a hardware device is
        ' refused.
        If DX_Device Is Nothing And DEVICE_HardwareVertexProcessing Then
            Try
                Present_Params.MultiSample = MultiSampleType.None
                DX_Device = New Device(0, DeviceType.Hardware, WindowHandle, CreateFlags.HardwareVertexProcessing, New PresentParameters() {Present_Params})
            Catch
            End Try
        End If

        If DX_Device Is Nothing Then
            Try
                ' From here on the flag records that hardware vertex processing was not available.
                ' The requested multisample level is restored for one more try.
                DEVICE_HardwareVertexProcessing = False
                Present_Params.MultiSample = CType(DEVICE_Multisamples, MultiSampleType)
                DX_Device = New Device(0, DeviceType.Hardware, WindowHandle, CreateFlags.SoftwareVertexProcessing, New PresentParameters() {Present_Params})
            Catch
            End Try
        End If

        If DX_Device Is Nothing Then
            Try
                Present_Params.MultiSample = MultiSampleType.None
                DX_Device = New Device(0, DeviceType.Hardware, WindowHandle, CreateFlags.SoftwareVertexProcessing, New PresentParameters() {Present_Params})
            Catch
            End Try
        End If

        If DX_Device Is Nothing Then
            Try
                ' The last attempt keeps whatever multisample value is left, which is None after
                ' the previous step. If this fails too, the program shows a message and ends.
                DX_Device = New Device(0, DeviceType.Software, WindowHandle, CreateFlags.SoftwareVertexProcessing, New PresentParameters() {Present_Params})
            Catch
                MsgBox("Change PC che l'e' mei.", MsgBoxStyle.Information)
                End
            End Try
        End If
        ' Records the multisample level actually in use, so a later re-creation starts from a
        ' setting known to work.
        DEVICE_Multisamples = CInt(Present_Params.MultiSample)

    End Sub

    '************************************************************************************               EVENTS

    ' --------------------------------------------------------------------------------------------------------  MOUSE EVENTS  ----------------------------------------------------------------------------------------------------------------------------

    Friend Sub DX_MouseDown(ByVal e As MouseEventArgs)
        ' The press position is the baseline for the relative deltas computed in DX_MouseMove.
        StartCursorPos.X = e.X
        StartCursorPos.Y = e.Y
        ' A left press tries to pick a body to drag, and a right press fires a sphere toward the
        ' cursor.
        If e.Button = Windows.Forms.MouseButtons.Left Then DirectX_MoveObjectStart(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Right Then DX_ShootObject(e.X, e.Y)
    End Sub

    Friend Sub DX_MouseMove(ByVal e As MouseEventArgs)

        ' DX_MouseUp sets X to -1, so moves with no press since the last release are ignored.
        If StartCursorPos.X < 0 Then Return

        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            If DX_EditingObject Then
                DX_MoveObject(e.X, e.Y)
            Else
                ' With nothing being dragged, a left drag rotates the camera by the pixel movement
                ' since the previous event. For example, 50 px to the right gives 50 × 0.004 = 0.2
                ' rad.
                DX_MoveCamera(e.X - StartCursorPos.X, e.Y - StartCursorPos.Y)
            End If
        End If

        ' Storing the current position makes the next delta relative to this event, not to the
        ' original press.
        StartCursorPos.X = e.X
        StartCursorPos.Y = e.Y
    End Sub

    Private oldDamping As Single
    Private oldLinearDamping As Single
    ''' <summary>
    ''' Damping values saved at pick time. DX_MouseUp restores them after MoveObject has overwritten
    ''' them while dragging.
    ''' </summary>
    Private oldAngularDamping As Single
    Friend Sub DX_MouseUp()
        If DX_EditingObject Then
            Dim o As App.Object_3D = App.Objects_3D(DX_EditingObject_DxObjectIndex)
            ' Soft bodies (cloth, soft objects and ropes) have a single damping value, while rigid
            ' bodies have separate linear and angular values.
            If o.ObjType = Bullet.ObjTypes.CLOTH Or o.ObjType = Bullet.ObjTypes.SOFT_OBJECT Or o.ObjType = Bullet.ObjTypes.ROPE Then
                Bullet.Bullet_SoftObj_SetDamping(o.BulletIndex, oldDamping)
            Else
                Bullet.Bullet_Object_SetDamping(o.BulletIndex, oldLinearDamping, oldAngularDamping)
            End If
            ' Puts back non-zero sleeping thresholds, which were set to 0 at pick time, and wakes
            ' the body so that it settles under physics.
            Bullet.Bullet_Object_SetSleepingThresholds(o.BulletIndex, 0.5F, 0.5F)
            Bullet.Bullet_Object_SetActivationState(o.BulletIndex, Bullet.ActivationState.ACTIVE_TAG)
            DX_EditingObject = False
            DX_EditingObject_DxObjectIndex = -1
        End If
        StartCursorPos.X = -1
    End Sub


    '************************************************************************************               CONTROL OBJECTS WITH MOUSE

    '------------------------------------------------------------------------------------------------Transform coordinates from Form to Viewport

    Private Sub TransformXyToViewportSize(ByRef x As Integer, ByRef y As Integer)
        ' Scales window pixels to back-buffer pixels with integer division. With a 1920-wide
        ' viewport and a 960-wide form, x = 100 becomes 200.
        x = x * DX_Device.Viewport.Width \ Form1.DisplayRectangle.Width
        y = y * DX_Device.Viewport.Height \ Form1.DisplayRectangle.Height
    End Sub

    '------------------------------------------------------------------------------------------------Pick object

    Friend Sub DirectX_MoveObjectStart(ByVal x As Integer, ByVal y As Integer)
        TransformXyToViewportSize(x, y)
        ' Picking builds its ray from the camera, so Camera has to match mtx_CameraView first.
        DX_UpdateCameraParams()

        Dim AddMask As Integer = -1
        ' In internal-camera mode the active vehicle index goes to the picker in place of the
        ' default -1.
        If ControlType = ControlTypes.MoveVehicleWithInternalCamera Then AddMask = App.VehicleActive

        Pick.Pick_FromViewport(x, y, AddMask)

        DX_EditingObject_DxObjectIndex = Pick.Pick_GetPickedObjIndex()

        ' A negative result means nothing was hit, and no drag starts.
        If DX_EditingObject_DxObjectIndex < 0 Then Return

        Dim o As App.Object_3D = App.Objects_3D(DX_EditingObject_DxObjectIndex)
        If Form2.Visible Then
            Form2.Label_Debug1.Text = "    DX_Object = " & DX_EditingObject_DxObjectIndex.ToString & vbCr
            Form2.Label_Debug1.Text &= "Bullet object = " & o.BulletIndex.ToString & vbCr
        End If
        ' Sleeping thresholds of 0 keep the body awake while it is held. DX_MouseUp sets them back
        ' to 0.5.
        Bullet.Bullet_Object_SetSleepingThresholds(o.BulletIndex, 0, 0)
        Bullet.Bullet_Object_SetActivationState(o.BulletIndex, Bullet.ActivationState.ACTIVE_TAG)
        ' Moving rigid bodies are dragged as a whole. Other bodies can be dragged only if they are
        ' soft, and then only by a single node.
        If o.IsMovingObject Then
            DX_EditingObject = True
            MouseX = x
            Mousey = y
            oldLinearDamping = Bullet.Bullet_Object_GetLinearDamping(o.BulletIndex)
            oldAngularDamping = Bullet.Bullet_Object_GetAngularDamping(o.BulletIndex)
        Else
            If o.ObjType = Bullet.ObjTypes.CLOTH Or o.ObjType = Bullet.ObjTypes.SOFT_OBJECT Then
                DX_EditingObject = True
                MouseX = x
                Mousey = y
                ' For cloth and soft objects the picked mesh vertex is used directly as the node
                ' to pull.
                Node = Pick.ViewportPick_GetVertexId()
                oldDamping = Bullet.Bullet_SoftObj_GetDamping(o.BulletIndex)
            End If
            If o.ObjType = Bullet.ObjTypes.ROPE Then
                DX_EditingObject = True
                MouseX = x
                Mousey = y
                ' For ropes the vertex id is divided by RopeFaces + 1 to get the node. With
                ' RopeFaces = 6, vertex 20 gives node 20 \ 7 = 2.
                Node = Pick.ViewportPick_GetVertexId() \ (o.RopeFaces + 1)
                oldDamping = Bullet.Bullet_SoftObj_GetDamping(o.BulletIndex)
            End If
            If Form2.Visible Then Form2.Label_Debug1.Text &= "  Picked node = " & Node.ToString
        End If
    End Sub

    '------------------------------------------------------------------------------------------------Move object

    Friend Sub DX_MoveObject(ByVal x As Integer, ByVal y As Integer)
        ' Only the target is recorded here. MoveObject reads it on the next DX_Step and turns the
        ' gap between the target and the object's screen position into a push.
        TransformXyToViewportSize(x, y)
        MouseX = x
        Mousey = y
    End Sub


    Dim MouseX As Integer
    Dim Mousey As Integer
    ''' <summary>
    ''' Soft-body node index chosen at pick time and pulled by MoveObject. It has no meaning for
    ''' rigid bodies.
    ''' </summary>
    Dim Node As Integer

    ''' <summary>
    ''' Runs every step while dragging. It compares the object's projected screen position with the
    ''' cursor target, and pushes harder the farther the object lags.
    ''' </summary>
    Private Sub MoveObject()
        Dim oX As App.Object_3D = App.Objects_3D(DX_EditingObject_DxObjectIndex)

        Select Case oX.ObjType
            Case Bullet.ObjTypes.SOFT_OBJECT, Bullet.ObjTypes.CLOTH, Bullet.ObjTypes.ROPE

                Dim NodePos As Vector3 = oX.SoftObjNodes(Node)
                Dim p As Point = ObjectPosToScreenPos(NodePos)
                Dim DeltaX As Integer = MouseX - p.X
                Dim DeltaY As Integer = Mousey - p.Y
                ' Zm is the camera distance × 10, or 0 closer than 2 units. At 5 units Zm = 50,
                ' and a plain drag with DeltaX = 40 gives a screen-space force X of 40 × 0.005 ×
                ' 50 = 10.
                Dim Zm As Single = (NodePos - Camera.Pos).Length
                If Zm < 2 Then Zm = 0
                Zm *= 10

                Dim Force As Vector3
                ' Shift pushes the node away from the camera and Ctrl pulls it closer, with a
                ' depth component equal to Zm. Without either key the push stays in the screen
                ' plane and scales with distance.
                If Functions.Key(Keys.ShiftKey) Then
                    Force = VEC3(DeltaX, -DeltaY, Zm) * 0.3F
                ElseIf Functions.Key(Keys.ControlKey) Then
                    Force = VEC3(DeltaX, -DeltaY, -Zm) * 0.3F
                Else
                    Force = VEC3(DeltaX, -DeltaY, 0) * 0.005F * Zm
                End If

                ' The force is built in camera space (x right, y up, z forward), so the inverse
                ' view rotates it into world space before it is limited.
                Force.TransformNormal(Matrix.Invert(mtx_CameraView))
                Force = LimitVector3(Force, 100)

                ' A low damping value is set during the drag. DX_MouseUp restores the saved one.
                Bullet.Bullet_SoftObj_SetDamping(oX.BulletIndex, 0.07F)
                Dim Mass As Single = Bullet.Bullet_Object_GetMass(oX.BulletIndex)
                ' Scaling by mass makes the acceleration the same whatever the body weighs.
                Bullet.Bullet_SoftObj_ApplyForce(oX.BulletIndex, Force * Mass, Node)

            Case Else
                Dim ObjPos As Vector3 = Functions.Matrix_GetVectorPos(oX.MeshX.mtx)
                Dim p As Point = ObjectPosToScreenPos(ObjPos)

                Dim DeltaX As Integer = MouseX - p.X
                Dim DeltaY As Integer = Mousey - p.Y
                Dim Zm As Single = (ObjPos - Camera.Pos).Length
                If Zm < 2 Then Zm = 0
                Zm *= 10

                Dim Velocity As Vector3
                If Functions.Key(Keys.ShiftKey) Then
                    Velocity = VEC3(DeltaX, -DeltaY, Zm) * 0.07F
                ElseIf Functions.Key(Keys.ControlKey) Then
                    Velocity = VEC3(DeltaX, -DeltaY, -Zm) * 0.07F
                Else
                    ' In contrast to soft bodies, the rigid-body velocity does not scale with
                    ' camera distance, and it is capped at 10, not 100.
                    Velocity = VEC3(DeltaX, -DeltaY, 0) * 0.07F
                End If

                Velocity.TransformNormal(Matrix.Invert(mtx_CameraView))
                Velocity = LimitVector3(Velocity, 10)

                Bullet.Bullet_Object_SetActivationState(oX.BulletIndex, Bullet.ActivationState.ACTIVE_TAG)
                Dim Mass As Single = Bullet.Bullet_Object_GetMass(oX.BulletIndex)
                ' Heavy damping plus an impulse every step makes the body follow the cursor
                ' without building up speed or spin.
                Bullet.Bullet_Object_SetDamping(oX.BulletIndex, 0.999F, 0.99F)
                Bullet.Bullet_Object_ApplyDamping(oX.BulletIndex, 0.1F)
                Bullet.Bullet_Object_ApplyCentralImpulse(oX.BulletIndex, Velocity * Mass)
        End Select

    End Sub

    Private Function LimitVector3(ByVal vector As Vector3, ByVal max As Single) As Vector3
        If vector.Length > max Then
            ' Keeps the direction and cuts the length to max. For example, (300, 400, 0) with max
            ' 100 becomes (60, 80, 0).
            Return Vector3.Normalize(vector) * max
        Else
            Return vector
        End If
    End Function

    Private Function ObjectPosToScreenPos(ByVal ObjPos As Vector3) As Point


        ' An identity world matrix is used because ObjPos is already in world space.
        Dim v As Vector3 = Vector3.Project(ObjPos, DX_Device.Viewport, mtx_CameraProj, mtx_CameraView, Matrix.Identity)

        ' The projected coordinates are clamped because points near or behind the camera plane can
        ' project to huge values. The clamp keeps CInt in range and the drag deltas bounded.
        If v.X > 9000 Then v.X = 9000
        If v.X < -9000 Then v.X = -9000
        If v.Y > 9000 Then v.Y = 9000
        If v.Y < -9000 Then v.Y = -9000

        Return New Point(CInt(v.X), CInt(v.Y))

    End Function

    '------------------------------------------------------------------------------------------------Shoot object


    Friend Sub DX_ShootObject(ByVal x As Integer, ByVal y As Integer)
        ' An empty range (Last < First) means there are no spheres to shoot.
        If App.ShootSpheres_Last < App.ShootSpheres_First Then Return

        ShootIndex += 1
        ' Round robin through the range. With First = 10 and Last = 14, a ShootIndex of 14 becomes
        ' 15 and wraps to 10. The starting value 0 also jumps straight to First.
        If ShootIndex < App.ShootSpheres_First Or ShootIndex > App.ShootSpheres_Last Then ShootIndex = App.ShootSpheres_First
        DX_UpdateCameraParams()
        Dim RayTo As Vector3 = Pick.ViewportPick_GetRayTo(x, y)

        ' The sphere starts one unit in front of the camera and flies toward the world point under
        ' the cursor.
        Bullet.Bullet_Object_Shoot(App.Objects_3D(ShootIndex).BulletIndex, Camera.Pos + Camera.Dir * 1, RayTo, f_ShootSpeed)

        App.Objects_3D(ShootIndex).Shooted = True
    End Sub


    '************************************************************************************               STEP

    Friend Sub DX_Step()

        ' The drag push is applied before any camera movement, so it uses the camera from the
        ' previous frame, which matches what the user saw when moving the mouse.
        If DX_EditingObject Then MoveObject()

        If LookAtObjectIndex >= 0 Then LookAtObject()

        MoveByKeys()

        CameraFollowVehicle()
        CameraInternalToVehicle()
        ' The height limit is applied after every mode has written mtx_CameraView.
        ' DX_UpdateCameraParams then brings Camera up to date for this frame's sound and drawing.
        LimitCameraMovements()
        DX_UpdateCameraParams()

        ' Camera.Lens sets the field of view as 50 / Lens radians. Lens 50 gives 1 rad, and the
        ' clamps in DX_ChangeLens keep it between 0.5 and 2 rad.
        mtx_CameraProj = Matrix.PerspectiveFovLH(50.0F / Camera.Lens, f_ViewAspect, f_NearPlane, f_FarPlane)
        Sounds.SetSoundListenerWithMatrix(mtx_CameraView)

        DirectX_Drawings.DX_DrawAll()

    End Sub

    ''' <summary>
    ''' Camera-only and animation modes steer the free camera. Both vehicle modes hand the keys to
    ''' the vehicles and leave the camera to CameraFollowVehicle or CameraInternalToVehicle.
    ''' </summary>
    Private Sub MoveByKeys()
        Select Case ControlType
            Case ControlTypes.MoveCamera
                MoveCamera()
            Case ControlTypes.MoveVehicle
                App.App_MoveVehiclesWithKeys()

            Case ControlTypes.MoveVehicleWithInternalCamera
                App.App_MoveVehiclesWithKeys()

            Case ControlTypes.AnimateVehicles
                MoveCamera()
                App.App_AnimateVehicles()
        End Select
    End Sub

    Private Sub MoveCamera()
        ' Keys are ignored while the render form lacks focus.
        If Not Form1.Focused Then Return

        Dim x As Single
        Dim y As Single
        Dim hs As Single = 0.4F
        Dim vs As Single = 0.05F

        If My.Computer.Keyboard.CtrlKeyDown Then
            hs *= 6
            vs *= 2
        End If

        If Functions.Key(Keys.Up) Then
            If Not Functions.Key(Keys.ShiftKey) Then
                ' Right-multiplying the view matrix acts in camera space, so these moves are
                ' relative to where the camera faces. Up moves it forward 0.6 units per step, or
                ' 3.6 with Ctrl.
                mtx_CameraView *= Matrix.Translation(VEC3(0, 0, (-hs * 1.5F)))
            Else
                mtx_CameraView *= Matrix.RotationAxis(VEC3(1, 0, 0), vs)
            End If
        End If
        If Functions.Key(Keys.Down) Then
            If Not Functions.Key(Keys.ShiftKey) Then
                mtx_CameraView *= Matrix.Translation(VEC3(0, 0, (hs * 1.5F)))
            Else
                mtx_CameraView *= Matrix.RotationAxis(VEC3(1, 0, 0), -vs)
            End If
        End If
        If Functions.Key(Keys.Left) Then
            If Not Functions.Key(Keys.ShiftKey) Then
                mtx_CameraView *= Matrix.Translation(VEC3(hs, 0, 0))
            Else
                mtx_CameraView *= Matrix.RotationAxis(Functions.Matrix_GetVectorUp(mtx_CameraView), vs)
            End If
        End If
        If Functions.Key(Keys.Right) Then
            If Not Functions.Key(Keys.ShiftKey) Then
                mtx_CameraView *= Matrix.Translation(VEC3(-hs, 0, 0))
            Else
                mtx_CameraView *= Matrix.RotationAxis(Functions.Matrix_GetVectorUp(mtx_CameraView), -vs)
            End If
        End If
        If Functions.Key(Keys.PageUp) Then
            mtx_CameraView *= Matrix.Translation(VEC3(0, -hs, 0))
        End If
        If Functions.Key(Keys.PageDown) Then
            mtx_CameraView *= Matrix.Translation(VEC3(0, hs, 0))
        End If

        '--------------------------------------------------------

        If App.SlotUp >= 0 Then
            ' Slot values run from 0 to 1000, with 500 as the rest point. 1000 gives y = -50 and 0
            ' gives +50, which DX_MoveCamera then turns into rotation.
            y = Pribevel.Slots.ReadSlot_NoNan_0_1000(App.SlotUp)
            y = -0.1F * (y - 500.0F)
        End If
        If App.SlotDir >= 0 Then
            x = Pribevel.Slots.ReadSlot_NoNan_0_1000(App.SlotDir)
            x = 0.1F * (x - 500.0F)
        End If

        If y <> 0 Or x <> 0 Then
            DX_MoveCamera(CInt(x), CInt(y))
        End If
    End Sub

    ''' <summary>
    ''' Turns pixel deltas into pitch about the camera x-axis and yaw about the view matrix's up
    ''' vector, at 0.004 rad per pixel.
    ''' </summary>
    Private Sub DX_MoveCamera(ByVal dx As Integer, ByVal dy As Integer)
        If UseCameraObject Then
            Dim nCamera As Integer = App.CameraIndex
            App.Objects_3D(nCamera).MeshX.mtx = App.Objects_3D(nCamera).MeshX.mtx * Matrix.RotationAxis(VEC3(1, 0, 0), -dy * 0.004F)
            App.Objects_3D(nCamera).MeshX.mtx = App.Objects_3D(nCamera).MeshX.mtx * Matrix.RotationAxis(Functions.Matrix_GetVectorUp(mtx_CameraView), -dx * 0.004F)
            mtx_CameraView = App.Objects_3D(nCamera).MeshX.mtx

            ' In camera-object mode the rotated matrix is also pushed to the physics body, so the
            ' body and the view stay together.
            Bullet.Bullet_Object_SetMatrix(App.Objects_3D(nCamera).BulletIndex, App.Objects_3D(nCamera).MeshX.mtx)
        Else
            mtx_CameraView *= Matrix.RotationAxis(VEC3(1, 0, 0), -dy * 0.004F)
            mtx_CameraView *= Matrix.RotationAxis(Functions.Matrix_GetVectorUp(mtx_CameraView), -dx * 0.004F)
        End If
    End Sub

    Friend Sub DX_MouseWheel(ByVal delta As Integer)
        ' One wheel notch of 120 moves the camera 2.4 units along its view axis, or 24 with Ctrl.
        If My.Computer.Keyboard.CtrlKeyDown Then delta *= 10
        If UseCameraObject Then
            Dim nCamera As Integer = App.CameraIndex
            App.Objects_3D(nCamera).MeshX.mtx = App.Objects_3D(nCamera).MeshX.mtx * Matrix.Translation(VEC3(0, 0, (-delta * 0.02F)))
            mtx_CameraView = App.Objects_3D(nCamera).MeshX.mtx
        Else
            mtx_CameraView *= Matrix.Translation(VEC3(0, 0, (-delta * 0.02F)))
        End If
    End Sub

    Friend Sub DX_ChangeLens(ByVal delta As Integer)
        ' The lens changes multiplicatively. A delta of 100 multiplies it by 1.1, and the result
        ' is clamped to 25..100.
        Camera.Lens *= (1 + delta / 1000.0F)
        If Camera.Lens < 25 Then Camera.Lens = 25
        If Camera.Lens > 100 Then Camera.Lens = 100
    End Sub


    Friend Sub DX_ChangeControlType()
        If App.VehicleActive >= 0 Then

            ' With a vehicle present, modes cycle through values 0, 1 and 2. AnimateVehicles (3)
            ' becomes (3 + 1) Mod 3 = 1.
            ControlType = CType((CInt(ControlType) + 1) Mod 3, ControlTypes)
        Else
            ControlType = ControlTypes.MoveCamera
            LookAtObjectIndex = -1
        End If
        If ControlType = ControlTypes.MoveCamera Then App.App_Vehicle_StopMotors()
        If App.VehicleActive >= 0 And ControlType = ControlTypes.MoveCamera Then
            ' A wheel value of -300 moves the free camera 6 units back from where the vehicle
            ' camera left it.
            DX_MouseWheel(-300)
        End If
    End Sub

    Private Sub CameraFollowVehicle()
        If App.VehicleActive < 0 Then Return
        If ControlType <> ControlTypes.MoveVehicle Then Exit Sub

        Dim ov As App.Object_3D = App.Objects_3D(App.VehicleActive)
        Dim vel As Single = ov.LocalSpeed.Z

        Dim mtx As Matrix = ov.MeshX.mtx

        Dim objPos As Vector3 = Functions.Matrix_GetVectorPos(mtx)
        Dim objDir As Vector3 = Functions.Matrix_GetVectorDir(mtx)
        objDir.Y = 0
        ' The follow target sits 10 units behind the vehicle along its heading, with the vertical
        ' part of the heading dropped.
        Dim atPos As Vector3 = objPos - (objDir * 10.0F)

        Dim vd As Vector3 = atPos - Camera.Pos
        Dim Delta As Single = 4.0F
        Dim Speed As Single = 0.005F + System.Math.Abs(vel / 200.0F)
        ' The camera moves toward the target by Dist × Speed of the gap. It stops within 4 units,
        ' and moves faster the faster the vehicle goes. For a gap of 14 at LocalSpeed.Z = 20, it
        ' moves 1 × 0.105 of the gap, about 1.47 units.
        Dim Dist As Single = vd.Length - Delta
        If Dist > 1.0F Then Dist = 1.0F
        If Dist < 0.0F Then Dist = 0.0F
        Camera.Pos += vd * Dist * Speed
        ' The camera height is fixed relative to the vehicle, not eased.
        Camera.Pos.Y = objPos.Y + App.VehicleCameraHeight
        mtx_CameraView = Matrix.LookAtLH(Camera.Pos, objPos, VEC3(0, 1, 0))
    End Sub


    Private Sub CameraInternalToVehicle()
        If App.VehicleActive < 0 Then Return
        If ControlType <> ControlTypes.MoveVehicleWithInternalCamera Then Exit Sub

        Dim ov As App.Object_3D = App.Objects_3D(App.VehicleActive)
        Dim Mtx As Matrix = ov.MeshX.mtx

        Dim Pos As Vector3 = Functions.Matrix_GetVectorPos(Mtx)
        Dim VectorRight As Vector3 = Functions.Matrix_GetVectorRight(Mtx)
        Dim VectorUp As Vector3 = Functions.Matrix_GetVectorUp(Mtx)
        Dim VectorDir As Vector3 = Functions.Matrix_GetVectorDir(Mtx)

        ' The eye point is offset in the vehicle's own axes (0.3 left, 1 up, 1.05 forward), so it
        ' turns and tilts with the body.
        Pos += -0.3F * VectorRight
        Pos += 1.0F * VectorUp
        Pos += 1.05F * VectorDir

        mtx_CameraView = Matrix.LookAtLH(Pos, Pos + VectorDir, VectorUp)
    End Sub

    Private Sub LookAtObject()
        Dim o As App.Object_3D = App.Objects_3D(LookAtObjectIndex)
        Dim ObjPos As Vector3 = Bullet.Bullet_Object_GetPosition(o.BulletIndex)
        DX_UpdateCameraParams()
        ' A NaN position from the physics body is skipped, which leaves the previous view in place
        ' rather than building a matrix from NaN values.
        If Not Single.IsNaN(ObjPos.X) Then mtx_CameraView = Matrix.LookAtLH(Camera.Pos, ObjPos, VEC3(0, 1, 0))

    End Sub

    ' --------------------------------------------------------------------------------------------------------  CAMERA INITIALIZE  -----------------------------------------------------------------------------------------------------------------------------------------------------------------

    Structure CameraStruct
        Dim Lens As Single
        Dim Pos As Vector3
        Dim At As Vector3
        Dim Right As Vector3
        Dim Dir As Vector3
        Dim Up As Vector3
    End Structure

    Friend Enum ControlTypes
        MoveCamera
        MoveVehicleWithInternalCamera
        MoveVehicle
        AnimateVehicles
    End Enum

    ''' <summary>
    ''' Default view: from (0, 3, -13) toward (0, 3, 0), with the lens at 50 giving a 1 rad field of
    ''' view.
    ''' </summary>
    Friend Sub DX_SetCamera()
        Camera.Lens = 50
        Camera.Pos = VEC3(0, 3, -13)
        Camera.At = VEC3(0, 3, 0)
        Camera.Up = VEC3(0, 1, 0)
        mtx_CameraView = Matrix.LookAtLH(Camera.Pos, Camera.At, Camera.Up)
    End Sub

    Friend Sub DX_SetCamera(ByVal Pos As Vector3, ByVal At As Vector3)
        Camera.Pos = Pos
        Camera.At = At
        Camera.Up = VEC3(0, 1, 0)
        mtx_CameraView = Matrix.LookAtLH(Camera.Pos, Camera.At, Camera.Up)
    End Sub

    ''' <summary>
    ''' Changes only the height and keeps the stored At and Up. Those are refreshed from the view
    ''' each frame by DX_UpdateCameraParams, so the aim follows the current view.
    ''' </summary>
    Friend Sub DX_SetCamera(ByVal CameraY As Single)
        Camera.Pos.Y = CameraY
        mtx_CameraView = Matrix.LookAtLH(Camera.Pos, Camera.At, Camera.Up)
    End Sub

    Friend Sub DX_UpdateCameraParams()
        ' The inverse of the view matrix is the camera's world matrix, and its rows give the
        ' position and axes. At is set one unit ahead along Dir.
        Dim Cam As Matrix = Matrix.Invert(mtx_CameraView)
        Camera.Pos = Functions.Matrix_GetVectorPos(Cam)
        Camera.Dir = Functions.Matrix_GetVectorDir(Cam)
        Camera.Up = Functions.Matrix_GetVectorUp(Cam)
        Camera.Right = Functions.Matrix_GetVectorRight(Cam)
        Camera.At = Camera.Pos + Camera.Dir
    End Sub

    Private Sub LimitCameraMovements()
        If ControlType = ControlTypes.MoveVehicleWithInternalCamera Then Return
        Dim Cam As Matrix = Matrix.Invert(mtx_CameraView)
        ' M42 of the camera's world matrix is its height. It is held at 1.8 or above, except in
        ' the internal vehicle camera, which follows the vehicle freely.
        If Cam.M42 < 1.8 Then
            Cam.M42 = 1.8F
            mtx_CameraView = Matrix.Invert(Cam)
        End If
    End Sub


End Module
