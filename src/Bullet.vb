' Wraps a native Bullet physics DLL for the rest of the program: it declares the DLL's entry
' points and creates rigid, vehicle and soft bodies from Direct3D meshes by handing the locked
' vertex and index buffers to the native side. Each body is known by the integer index the DLL
' returns, kept in LastBtIndex and in each Objects_3D entry's BulletIndex. Once per frame
' Bullet_Step lets the world advance, either on a background thread or inline. It then copies node
' positions, matrices, activation states and velocities back into Objects_3D, derives
' accelerations to detect impacts and play sounds, and updates the debug labels. Bullet_Open
' initialises the world, and Bullet_Close stops the thread before destroying it.
Imports System.Threading
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module Bullet
    ''' <summary>
    ''' Checked at the top of each Bullet_Step; while true the background thread is stopped and
    ''' nothing is copied back, so every mesh keeps its last pose.
    ''' </summary>
    Friend Bullet_Paused As Boolean = False


    ''' <summary>
    ''' Only read in Bullet_Step, to fill the objects label of the debug overlay.
    ''' </summary>
    Friend Declare Function Bullet_GetNumObjects Lib "BulletWrapper.dll" () As Integer
    Friend Declare Function Bullet_CreateFlatPlane Lib "BulletWrapper.dll" (ByVal PlaneHeight As single) As Integer

    ' #### SIMPLE OBJECTS ########################################################
    Friend Declare Function Bullet_CreateSimpleObject Lib "BulletWrapper.dll" (ByVal OffsetPosition As Vector3, ByVal ShapeSize As Vector3, ByVal ShapeType As ObjTypes, Optional ByVal Mass As single = 1.0, _
                                                        Optional ByVal Margin As single = 0.05, Optional ByVal Activated As Boolean = True) As Integer
    ' #### OBJECTS #################################################################
    Private Declare Function Bullet_CreateObject Lib "BulletWrapper.dll" (ByVal pVertices As IntPtr, ByVal pIndices As IntPtr, ByVal numVertices As Integer, ByVal NumberBytesPerVertex As Integer, ByVal numFacs As Integer, ByVal Is16BitIndices As Boolean, ByVal WorldMatrix As Matrix, ByVal CollisionShapeType As CollisionShapeTypes, _
                                                                                   Optional ByVal Mass As single = 1.0, Optional ByVal Margin As single = 0.05, Optional ByVal Activated As Boolean = True) As Integer
    Friend Declare Sub Bullet_Object_ApplyCentralImpulse Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal Impulse As Vector3)
    Friend Declare Sub Bullet_Object_ApplyDamping Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal Damping As single)
    Friend Declare Sub Bullet_Object_ApplyTorqueImpulse Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal Torque As Vector3)
    Friend Declare Sub Bullet_Object_Translate Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal Translation As Vector3)
    Friend Declare Sub Bullet_Object_SetAdditionalDamping Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, Optional ByVal AngularDampingThresholdSqr As Single = 0.8, Optional ByVal AngularDampingFactor As Single = 0.8, Optional ByVal LinearDampingThresholdSqr As Single = 0.02, Optional ByVal LinearDampingFactor As Single = 0.8)
    Friend Declare Sub Bullet_Object_SetActivationState Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal state As ActivationState)
    Friend Declare Sub Bullet_Object_SetDamping Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal LinearDamping As single, ByVal AngularDamping As single)
    Friend Declare Sub Bullet_Object_SetFriction Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal Friction As Single)
    Friend Declare Sub Bullet_Object_SetKinematic Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal kinematic As Boolean)
    Friend Declare Sub Bullet_Object_SetMatrix Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal m As Matrix)
    Friend Declare Sub Bullet_Object_SetRestitution Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal Restitution As single)
    Friend Declare Sub Bullet_Object_SetSleepingThresholds Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, Optional ByVal LinearThreshold As Single = 1.6, Optional ByVal AngularThreshold As Single = 2.5)

    ''' <summary>
    ''' Bullet_Step tests the returned value as a bit against ACTIVE_TAG, not only for equality.
    ''' </summary>
    Friend Declare Function Bullet_Object_GetActivationState Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As ActivationState
    Friend Declare Function Bullet_Object_GetAngularDamping Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As single
    Friend Declare Function Bullet_Object_GetFriction Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As single
    Friend Declare Function Bullet_Object_GetLinearDamping Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As single
    Friend Declare Function Bullet_Object_GetLinearVelocity Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As Vector3
    Friend Declare Function Bullet_Object_GetMass Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As single
    Friend Declare Function Bullet_Object_GetMatrix Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As Matrix
    Friend Declare Function Bullet_Object_GetMatrixScaled Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As Matrix
    Friend Declare Function Bullet_Object_GetRestitution Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As single
    Friend Declare Function Bullet_Object_GetPosition Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As Vector3

    ' #### SHOOT ###################################################################
    Friend Declare Sub Bullet_Object_Shoot Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal Origin As Vector3, ByVal Destination As Vector3, ByVal ShootSpeed As Single)

    ' #### CONSTRAINTS #############################################################
    Friend Declare Sub Bullet_Constraint_ObjectPoint Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal PivotPoint As Vector3)
    Friend Declare Sub Bullet_Constraint_ObjectPointObject Lib "BulletWrapper.dll" (ByVal ObjIndex_A As Integer, ByVal ObjIndex_B As Integer, ByVal PivotPoint_A As Vector3, ByVal PivotPoint_B As Vector3)
    ' Hinge ______________________________________________________________________________________________________
    Friend Declare Sub Bullet_Constraint_ObjectHinge_Matrix Lib "BulletWrapper.dll" (ByVal ObjIndex_A As Integer, ByVal Matrix_A As Matrix, Optional ByVal useReferenceFrameA As Boolean = False)
    Friend Declare Sub Bullet_Constraint_ObjectHinge_PivotAndAxis Lib "BulletWrapper.dll" (ByVal ObjIndex_A As Integer, ByVal Pivot_A As Vector3, ByVal Axis_A As Vector3, Optional ByVal useReferenceFrameA As Boolean = False)
    Friend Declare Sub Bullet_Constraint_ObjectHingeObject_Matrix Lib "BulletWrapper.dll" (ByVal ObjIndex_A As Integer, ByVal ObjIndex_B As Integer, ByVal Matrix_A As Matrix, ByVal Matrix_B As Matrix, Optional ByVal useReferenceFrameA As Boolean = False)
    Friend Declare Sub Bullet_Constraint_ObjectHingeObject_PivotAndAxis Lib "BulletWrapper.dll" (ByVal ObjIndex_A As Integer, ByVal ObjIndex_B As Integer, ByVal PivotPoint_A As Vector3, ByVal PivotPoint_B As Vector3, _
                                                                                                             ByVal Axis_A As Vector3, ByVal Axis_B As Vector3, Optional ByVal useReferenceFrameA As Boolean = False)
    ' Slider _____________________________________________________________________________________________________
    Friend Declare Sub Bullet_Constraint_ObjectSlider Lib "BulletWrapper.dll" (ByVal ObjIndex_A As Integer, ByVal Matrix_A As Matrix, Optional ByVal useReferenceFrameA As Boolean = False)
    Friend Declare Sub Bullet_Constraint_ObjectSliderObject Lib "BulletWrapper.dll" (ByVal ObjIndex_A As Integer, ByVal ObjIndex_B As Integer, ByVal Matrix_A As Matrix, ByVal Matrix_B As Matrix, Optional ByVal useReferenceFrameA As Boolean = False)
    ' Cone Twist __________________________________________________________________________________________________
    Friend Declare Sub Bullet_Constraint_ObjectConeTwist Lib "BulletWrapper.dll" (ByVal ObjIndex_A As Integer, ByVal Matrix_A As Matrix)
    Friend Declare Sub Bullet_Constraint_ObjectConeTwistObject Lib "BulletWrapper.dll" (ByVal ObjIndex_A As Integer, ByVal ObjIndex_B As Integer, ByVal Matrix_A As Matrix, ByVal Matrix_B As Matrix)

    ' #### VEHICLES ################################################################
    Private Declare Function Bullet_Vehicle_Create Lib "BulletWrapper.dll" (ByVal pVertices As IntPtr, ByVal pIndices As IntPtr, ByVal numVertices As Integer, ByVal NumberBytesPerVertex As Integer, ByVal numFacs As Integer, ByVal Is16BitIndices As Boolean, ByVal ShapeDelta As Vector3, ByVal MassBarycenter As Vector3, _
                                   ByVal WorldMatrix As Matrix, Optional ByVal Mass As single = 100.0, Optional ByVal Margin As single = 0.05) As Integer
    ''' <summary>
    ''' The default direction (0,-0.5,0) points down the Y axis and the default axle (-0.5,0,0) lies
    ''' along negative X.
    ''' </summary>
    Friend Declare Sub Bullet_Vehicle_AddWheel Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal Dx As Single, ByVal Dy As Single, ByVal Dz As Single, ByVal Radius As Single, ByVal SuspensionRestLength As Single, ByVal IsFrontWheel As Boolean, _
                                        Optional ByVal DirectionX As Single = 0.0, Optional ByVal DirectionY As Single = -0.5, Optional ByVal DirectionZ As Single = 0.0, Optional ByVal AxleX As Single = -0.5, Optional ByVal AxleY As Single = 0.0, Optional ByVal AxleZ As Single = 0.0)
    Friend Declare Sub Bullet_Vehicle_SetWheelTuning Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal WheelIndex As Integer, Optional ByVal SuspensionStiffness As Single = 20.0, Optional ByVal SuspensionDamping As Single = 1.5, _
                                                                              Optional ByVal SuspensionCompression As Single = 1.0, Optional ByVal WheelFriction As Single = 6.0, Optional ByVal RollInfluence As Single = 0.1, Optional ByVal MaxSuspensionTravelCm As Single = 999.0)
    Friend Declare Function Bullet_Vehicle_GetMatrix Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As Matrix
    Friend Declare Function Bullet_Vehicle_GetMatrixScaled Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As Matrix
    ''' <summary>
    ''' Writes one matrix per wheel into the memory it is given; Bullet_Step passes each car's
    ''' WheelMatrix array, which must already be sized for all of that car's wheels before the first
    ''' step.
    ''' </summary>
    Private Declare Sub Bullet_Vehicle_GetWheelMatrices Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal pMatrices As IntPtr)
    Friend Declare Sub Bullet_Vehicle_SetEngineForce Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal WheelIndex As Integer, ByVal Force As Single)
    Friend Declare Sub Bullet_Vehicle_SetBrakingForce Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal WheelIndex As Integer, ByVal Force As Single)
    Friend Declare Sub Bullet_Vehicle_SetSteeringValue Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal WheelIndex As Integer, ByVal SteeringValue As Single)

    ' #### SOFT OBJECTS ############################################################
    Friend Declare Sub Bullet_SoftObj_TuneParams Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, Optional ByVal LinearStiffness As Single = 0.3, Optional ByVal AngularStiffness As Single = 0.3, Optional ByVal Damping As Single = 0.01, Optional ByVal DynamicFriction As Single = 0.02, Optional ByVal RigidContactHardness As Single = 0.5, Optional ByVal KineticContactHardness As Single = 0.3, Optional ByVal SoftContactHardness As Single = 0.3, Optional ByVal AnchorHardness As Single = 0.1)
    Friend Declare Sub Bullet_SoftObj_SetDamping Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, Optional ByVal Damping As Single = 0.01)
    Friend Declare Function Bullet_SoftObj_GetDamping Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As Single
    Friend Declare Sub Bullet_SoftObj_TuneAeroParams Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal WindVelocity As Vector3, Optional ByVal AeroLift As Single = 0.1, Optional ByVal AeroDrag As Single = 0.01)
    Friend Declare Sub Bullet_SoftObj_TuneVolumeParams Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, Optional ByVal VolumeStiffness As Single = 0.3, Optional ByVal PressureCoeff As Single = 0.1, Optional ByVal VolumeConversationCoeff As Single = 0.5, Optional ByVal PoseMatchingCoeff As Single = 0.5, Optional ByVal MaximumVolumeRatioForPose As Single = 1.0)
    Friend Declare Sub Bullet_SoftObj_TuneSolverParams Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, Optional ByVal VelocitiesCorrectionFactor As Single = 1.0, Optional ByVal VelocitiesSolverIterations As Integer = 0, Optional ByVal PositionsSolverIterations As Integer = 2, Optional ByVal DriftSolverIterations As Integer = 0, Optional ByVal ClusterSolverIterations As Integer = 4, Optional ByVal Timescale As Single = 1.0)
    Friend Declare Sub Bullet_SoftObj_UseClusters Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, Optional ByVal ClusterCount As Integer = 70, Optional ByVal SoftVsRigidHardness As Single = 0.3, Optional ByVal SoftVsRigidImpulseSplit As Single = 0.1, Optional ByVal SoftVsSoftHardness As Single = 0.1, Optional ByVal SoftVsSoftImpulseSplit As Single = 0.1, Optional ByVal SoftVsKineticHardness As Single = 0.1, Optional ByVal SoftVsKineticImpulseSplit As Single = 0.1)

    Private Declare Function Bullet_SoftObj_CreateSoftObject Lib "BulletWrapper.dll" (ByVal pVertices As IntPtr, ByVal pIndices As IntPtr, ByVal numVertices As Integer, ByVal NumberBytesPerVertex As Integer, ByVal numFacs As Integer, ByVal Is16BitIndices As Boolean, ByVal WorldMatrix As Matrix, _
                                                              Optional ByVal Mass As single = 1.0, Optional ByVal Margin As single = 0.05, Optional ByVal BendingConstraintsDist As Integer = 2) As Integer
    ''' <summary>
    ''' Unlike the mesh-based creators in this module, this function and CreateRope return the new
    ''' index without storing it in LastBtIndex.
    ''' </summary>
    Friend Declare Function Bullet_SoftObj_CreateCloth Lib "BulletWrapper.dll" (ByVal Size_x As Single, ByVal Size_z As Single, Optional ByVal NodeCount_x As Integer = 11, Optional ByVal NodeCount_z As Integer = 11, _
                                                          Optional ByVal Pos_x As Single = 0.0, Optional ByVal Pos_y As Single = 0.0, Optional ByVal Pos_z As Single = 0.0, Optional ByVal Yaw As Single = 0.0, Optional ByVal Pitch As Single = 0.0, Optional ByVal Roll As Single = 0.0, _
                                                          Optional ByVal FixedSides As Sides = Sides.none, Optional ByVal TotalMass As Single = 100.0, Optional ByVal Margin As Single = 0.2, Optional ByVal BendingConstraintsDist As Integer = 2) As Integer
    Friend Declare Function Bullet_SoftObj_CreateRope Lib "BulletWrapper.dll" (ByVal FromPoint As Vector3, ByVal ToPoint As Vector3, Optional ByVal SegmentCount As Integer = 31, Optional ByVal FixedSides As RopeSides = RopeSides.none, _
                                                          Optional ByVal TotalMass As Single = 1.0, Optional ByVal Margin As Single = 0.2, Optional ByVal BendingConstraintsDist As Integer = 2) As Integer

    Friend Declare Function Bullet_SoftObj_GetNodesCount Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As Integer
    ''' <summary>
    ''' Copies node positions into the caller's Vector3 array; callers in this module pass either
    ''' the array's Length or the node count as the last argument.
    ''' </summary>
    Friend Declare Sub Bullet_SoftObj_GetNodes Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal pNodes As IntPtr, Optional ByVal NodesCount As Integer = -1)

    Friend Declare Function Bullet_SoftObj_GetFacesCount Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer) As Integer
    ''' <summary>
    ''' Fills three Integer indices per face; Bullet_SoftObj_GetMesh sizes its buffer as 3 times the
    ''' face count for this reason.
    ''' </summary>
    Friend Declare Sub Bullet_SoftObj_GetFaces Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal pFaces As IntPtr)

    Friend Declare Sub Bullet_SoftObj_ApplyForce Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal Force As Vector3, ByVal Node As Integer)
    Friend Declare Sub Bullet_SoftObj_Cut Lib "BulletWrapper.dll" (ByVal ObjIndex As Integer, ByVal Position As Vector3, ByVal Radius As Single, Optional ByVal Accuracy As Single = 0.0001)

    Friend Declare Sub Bullet_SoftObj_LinkToRigid Lib "BulletWrapper.dll" (ByVal SoftBodyIndex As Integer, ByVal Node As Integer, ByVal RigidBodyIndex As Integer, Optional ByVal DisableCollisionBetweenLinkedBodies As Boolean = False)

    ''' <summary>
    ''' Joins two soft bodies without a direct soft-to-soft link: both nodes are pinned with
    ''' LinkToRigid to one tiny invisible box, so they move together through it. For example, nodes
    ''' at (0,2,0) and (2,2,0) get an anchor at (1,2,0).
    ''' </summary>
    Friend Sub Bullet_SoftObj_LinkToSoft(ByVal SoftBodyIndex1 As Integer, ByVal Node1 As Integer, ByVal SoftBodyIndex2 As Integer, ByVal Node2 As Integer, Optional ByVal DisableCollisionBetweenLinkedBodies As Boolean = False)
        ' Two soft bodies are linked through a small rigid anchor
        ' P1 and P2 are the positions of the nodes of the two soft bodies
        ' F is the midpoint of the two nodes
        Dim P1 As Vector3 = Bullet_SoftObj_GetNodePosition(SoftBodyIndex1, Node1)
        Dim P2 As Vector3 = Bullet_SoftObj_GetNodePosition(SoftBodyIndex2, Node2)
        Dim F As Vector3 = (P1 + P2) * 0.5

        ' create the connection point as an invisible small object
        App_CreateSimpleObject(F, Functions.VEC3(0.001, 0.001, 0.001), DrawTypes.INVISIBLE, ObjTypes.BOX, Sounds.SoundTypes.NoSound, 1.0, 0.05, True, 0.05, 0.1, 0.5, 0.8)

        ' Relies on App_CreateSimpleObject leaving the new body's index in LastBtIndex, the same
        ' module-wide value the create functions below assign before returning.
        Dim AnchorIndex As Integer = LastBtIndex


        ' some permanently glued rigid points
        Bullet_SoftObj_LinkToRigid(SoftBodyIndex1, Node1, AnchorIndex, True)
        Bullet_SoftObj_LinkToRigid(SoftBodyIndex2, Node2, AnchorIndex, True)
    End Sub

    ' #########################################################################
    '                  GENERAL INIT
    ' #########################################################################
    Friend Sub Bullet_Open()
        ' The world spans a cube from -1000 to 1000 on each axis, with gravity of 9.8 along
        ' negative Y.
        Dim BIG_DIMENSION As Single = 1000.0
        Bullet_Init(Functions.VEC3(-BIG_DIMENSION, -BIG_DIMENSION, -BIG_DIMENSION), Functions.VEC3(BIG_DIMENSION, BIG_DIMENSION, BIG_DIMENSION), Functions.VEC3(0, -9.8, 0))
    End Sub
    Private Declare Sub Bullet_Init Lib "BulletWrapper.dll" (ByVal worldMin As Vector3, ByVal worldMax As Vector3, ByVal Gravity As Vector3)

    Friend Declare Sub Bullet_Destroy Lib "BulletWrapper.dll" ()

    ''' <summary>
    ''' This native step takes the substep limit. Calls with a single argument resolve to the
    ''' managed Bullet_Step below, which decides between the thread and an inline call to this one.
    ''' </summary>
    Friend Declare Sub Bullet_Step Lib "BulletWrapper.dll" (ByVal elapsedTime As Single, ByVal maxSubSteps As Integer, Optional ByVal fixedTimestep As Single = 1 / 60.0)

    ' ______________________________________________________
    ' ______ CLOSE ________________________________________
    Friend Sub Bullet_Close()
        ' The thread is stopped first so ThreadProc can no longer call into the native world while
        ' Bullet_Destroy tears it down.
        Bullet_Thread_Stop()
        Bullet_Destroy()
    End Sub

    ' ___________________________________________________________________________________
    ' ___________________________________________________________________________________
    '                       THREAD CODE for bullet calculation
    ' ___________________________________________________________________________________
    ' ___________________________________________________________________________________

    Private Bullet_Thread_Exit As Boolean
    ''' <summary>
    ''' Set only by ThreadProc after its loop ends; Bullet_Thread_Stop polls it to learn that the
    ''' worker has finished its last native step, and Bullet_Thread_Exit is the request the worker
    ''' reads after each step.
    ''' </summary>
    Private Bullet_Thread_IsStopped As Boolean

    ''' <summary>
    ''' A non-Nothing value marks the worker as running: Start creates a thread only when this is
    ''' Nothing, and Stop sets it back only after the worker has ended.
    ''' </summary>
    Private Bullet_Thread As Thread = Nothing

    ' _____________________________________________________________________
    Friend Sub Bullet_Thread_Start()
        ' Cheap to call every frame, because once the thread exists the call does nothing.
        If Bullet_Thread Is Nothing Then
            ' The flags are reset before the new thread starts, so a Stop that comes before it
            ' runs waits for it, and a previous Stop's Exit = True does not end it at once.
            Bullet_Thread_IsStopped = False
            Bullet_Thread_Exit = False
            Bullet_Thread = New Thread(AddressOf ThreadProc)
            Bullet_Thread.Start()
        End If
    End Sub

    ' _____________________________________________________________________
    Friend Sub Bullet_Thread_Stop()
        ' With no thread running this returns at once, which lets Bullet_Step call it every frame
        ' in inline mode.
        If Bullet_Thread IsNot Nothing Then
            Bullet_Thread_Exit = True
            ' Polls every millisecond instead of joining. The worker checks the exit flag only
            ' after a completed step, so this can wait for the rest of the current 35 ms window
            ' plus one native step.
            Do
                Thread.Sleep(1)
            Loop While Not Bullet_Thread_IsStopped
            ' Cleared only after the worker has confirmed it stopped, so a later Start cannot
            ' create a second thread that overlaps the first.
            Bullet_Thread = Nothing
        End If
    End Sub

    ' _____________________________________________________________________
    Friend Sub ThreadProc()
        ' Measures real time since the last step, so the world advances by wall-clock time however
        ' often the loop spins.
        Dim stopWtch As New BraviMex.Utils_Timers_Precision.PrecisionTimer
        Dim elapsedTime As Single

        While True
            elapsedTime = stopWtch.GetPartialTime

            ' Sgloppy but works
            If elapsedTime > 0.035 Then
            Else
                ' Until more than 35 ms have passed, the loop sleeps 1 ms and checks again, so
                ' steps happen at most about 28 times a second. An elapsed 0.04 s, for example, is
                ' handed on in full, which is 2.4 steps of 1/60 s. Continue also skips the exit
                ' check below.
                System.Threading.Thread.Sleep(1)
                Continue While
            End If

            ' The timer restarts before the native step, so the time that step takes counts toward
            ' the next interval instead of being lost.
            stopWtch.StartTimer()
            ' step forward the world with maximum 5 sub steps
            ' internally these will be 60Hz steps

            Bullet_Step(elapsedTime, 5)

            ' Sleep(0) gives up the rest of the time slice so other threads can run between steps.
            Thread.Sleep(0)
            If Bullet_Thread_Exit Then
                Exit While
            End If
        End While
        ' Set last, after the final native step has returned; Bullet_Thread_Stop is waiting on
        ' this flag.
        Bullet_Thread_IsStopped = True
    End Sub


    ' _____________________________________________________________________
    Friend Sub Bullet_Step(ByVal Interval As Single)

        ' Returning here skips all copy-back, so the on-screen state stays frozen and the debug
        ' labels keep their last values.
        If Bullet_Paused Then
            Bullet_Thread_Stop()
            Exit Sub
        End If

        ' In threaded mode the world advances on the worker's own clock and this call only reads
        ' its state; in inline mode the caller's Interval is used with at most 2 substeps.
        If DEBUG_UseThreads Then
            Bullet_Thread_Start()
        Else
            ' When the thread is not running surely stop it
            Bullet_Thread_Stop()
            ' Without use of a separate thread, use the most accurate possible interval
            Bullet_Step(Interval, 2)
        End If


        Dim v As Vector3
        Dim vLocal As Vector3
        ' Counted before the loop and shown only in the debug overlay; CountCol counts the impacts
        ' detected during this call.
        Dim objCount As Integer = Bullet_GetNumObjects()
        Dim CountCol As Integer = 0


        ' » Loop 1 — "For 3D Objects" ¯¯¯¯¯¯¯¯¯
        For ObjIndex As Integer = 0 To UBound(Objects_3D, 1)     ' < 3D >
            ' Node transfer happens before the activation test, so cloth, soft and rope meshes are
            ' refreshed even while their body sleeps.
            If Objects_3D(ObjIndex).ObjType = ObjTypes.CLOTH _
            Or Objects_3D(ObjIndex).ObjType = ObjTypes.SOFT_OBJECT Then
                ' ____Transfer the objects nodes from bullet to mesh
                Bullet_SoftObj_GetNodes(Objects_3D(ObjIndex).BulletIndex, VarPtr(Objects_3D(ObjIndex).SoftObjNodes), Objects_3D(ObjIndex).SoftObjNodes.Length)
                ' Writes node i to vertex i, so the mesh must have been built with the same vertex
                ' order as the native nodes, as Bullet_SoftObj_GetMesh does.
                TranferSoftObjNodesToMesh(Objects_3D(ObjIndex).SoftObjNodes, Objects_3D(ObjIndex).MeshX.msh)
            End If

            If Objects_3D(ObjIndex).ObjType = ObjTypes.ROPE Then
                ' ____Transfer the objects nodes from bullet to mesh
                Bullet_SoftObj_GetNodes(Objects_3D(ObjIndex).BulletIndex, VarPtr(Objects_3D(ObjIndex).SoftObjNodes), Objects_3D(ObjIndex).SoftObjNodes.Length)
                ' Builds a tube around the node chain instead of copying nodes one to one;
                ' RopeFaces sets the ring size and RopeRadius the thickness.
                TranferRopeNodesToMesh(Objects_3D(ObjIndex).SoftObjNodes, Objects_3D(ObjIndex).RopeFaces, Objects_3D(ObjIndex).RopeRadius, Objects_3D(ObjIndex).MeshX.msh)
            End If

            ' ____Read activation state
            Objects_3D(ObjIndex).Activation = Bullet_Object_GetActivationState(Objects_3D(ObjIndex).BulletIndex)
            ' The state counts as active when its lowest bit is set or it equals
            ' DISABLE_DEACTIVATION: ACTIVE_TAG (1), WANTS_DEACTIVATION (3), DISABLE_DEACTIVATION
            ' (4) and DISABLE_SIMULATION (5) pass, while ISLAND_SLEEPING (2) does not.
            Objects_3D(ObjIndex).IsActive = (Objects_3D(ObjIndex).Activation And ActivationState.ACTIVE_TAG) <> 0 _
                                     Or Objects_3D(ObjIndex).Activation = ActivationState.DISABLE_DEACTIVATION
            ' Sleeping bodies keep their last matrix, speeds and acceleration, so a body that
            ' wakes later computes its first acceleration against the speed saved before it slept.
            If Not Objects_3D(ObjIndex).IsActive Then Continue For
            ' Bodies with IsMovingObject false get no matrix, speed, sound or deactivation updates
            ' here.
            If Objects_3D(ObjIndex).IsMovingObject Then
                ' ____Read matrix
                If Objects_3D(ObjIndex).ObjType = ObjTypes.CAR Then
                    ' without the y offset (0.1) the car pénetrates in the ground
                    Dim Yoffset As Vector3 = Functions.VEC3(0.0, 0.1, 0.0)

                    ' With DirectX row-vector order the translation applies first, so the 0.1 lift
                    ' is along the car's own Y axis and is scaled by any scale in the returned
                    ' matrix.
                    Objects_3D(ObjIndex).MeshX.mtx = Matrix.Translation(Yoffset) * Bullet_Vehicle_GetMatrixScaled(Objects_3D(ObjIndex).BulletIndex)
                    Bullet_Vehicle_GetWheelMatrices(Objects_3D(ObjIndex).BulletIndex, VarPtr(Objects_3D(ObjIndex).WheelMatrix))

                    ' Play car sound
                    Sounds.PlayCarMotor(ObjIndex)

                Else
                    Objects_3D(ObjIndex).MeshX.mtx = Bullet_Object_GetMatrixScaled(Objects_3D(ObjIndex).BulletIndex)
                End If

                ' ____Speed management (Bullet Physics don't make acceleration, so we calculate it)
                ' global speed
                v = Bullet_Object_GetLinearVelocity(Objects_3D(ObjIndex).BulletIndex)
                ' local speed
                vLocal = Vector3.TransformNormal(v, Matrix.Invert(Objects_3D(ObjIndex).MeshX.mtx))

                ' global acceleration    
                Objects_3D(ObjIndex).GlobalAcc = (v - Objects_3D(ObjIndex).GlobalSpeed) * Timers.k_FPS
                'local acceleration    
                Objects_3D(ObjIndex).LocalAcc = (vLocal - Objects_3D(ObjIndex).LocalSpeed) * Timers.k_FPS

                ' save last values
                Objects_3D(ObjIndex).GlobalSpeed = v
                ' Both accelerations are computed from the previous speeds before these overwrite
                ' them. Acceleration is the change since the last call times Timers.k_FPS, so a
                ' change of 0.5 with k_FPS = 60 gives 30, over the impact threshold of 25.
                ' TransformNormal ignores translation, so the car's Y offset does not affect
                ' vLocal.
                Objects_3D(ObjIndex).LocalSpeed = vLocal        ' Save the values (we fetched them before)

                ' ____Speed and position (for doppler)
                Objects_3D(ObjIndex).Position = Matrix_GetVectorPos(Objects_3D(ObjIndex).MeshX.mtx)

                ' ____Check for collisions (if acceleration > an arbitrary value 25.0), used also for doppler
                If Objects_3D(ObjIndex).GlobalAcc.Length > 25.0 Then
                    ' Special case: if a ball is colliding with a cloth and is not shooted, then we change the ball impulse and play the cloth sound
                    If Objects_3D(ObjIndex).ObjType = ObjTypes.SPHERE Then
                        ' Position and GlobalSpeed were set earlier in this same pass, so the pick
                        ' ray starts at the body's current pose and follows this frame's velocity.
                        ' A negative result is treated as no hit.
                        Dim ObjColldingIndex As Integer = DX_FindCollidingObject(ObjIndex)
                        If ObjColldingIndex >= 0 AndAlso Objects_3D(ObjColldingIndex).ObjType = ObjTypes.CLOTH AndAlso Not Objects_3D(ObjIndex).Shooted Then
                            Dim mass As Single = Bullet_Object_GetMass(Objects_3D(ObjIndex).BulletIndex)
                            ' The impulse is -0.25 × mass × velocity, which removes a quarter of
                            ' the sphere's speed. A ball of mass 2 moving at (0,-8,0) gets (0,4,0)
                            ' and continues at (0,-6,0). The cloth's sound plays instead of the
                            ' ball's, and Continue For skips the deactivation check for this ball
                            ' this frame.
                            Bullet_Object_ApplyCentralImpulse(Objects_3D(ObjIndex).BulletIndex, Objects_3D(ObjIndex).GlobalSpeed * -mass * 0.25F)
                            CountCol += 1
                            Sounds.PlayObjectSound(ObjColldingIndex)
                            Continue For  ' jump
                        End If
                    End If

                    ' Any other impact above the threshold plays the moving object's own sound and
                    ' counts once.
                    CountCol += 1
                    Sounds.PlayObjectSound(ObjIndex)
                End If

                ' Force the deactivation of moving bodies so we can see the physical status without any simulated movement
                If Objects_3D(ObjIndex).GlobalSpeed.Length < DeactivationSpeed Then
                    ' DeactivationSpeed starts at 0 and a speed length is never below 0, so this
                    ' forced sleep happens only after Bullet_SetDeactivationSpeed has set a
                    ' positive value.
                    Bullet_Object_SetActivationState(Objects_3D(ObjIndex).BulletIndex, ActivationState.WANTS_DEACTIVATION)
                End If

            End If

        Next    ' End loop 1 — For 3D Objects ----------------------------------------------------------------------------------------------------------------------------------------


        ' Visibility of On Screen Debug data
        If DEBUG_ViewMainParams Then
            ' These Form1 updates run on the caller's thread on every unpaused call, in both
            ' threaded and inline modes.
            Form1.lbl_objects.Text = "   Objects " & objCount.ToString
            Form1.lbl_collisions.Text = "Collisions " & CountCol.ToString

            SetVisibleLabels(True)
        Else
            SetVisibleLabels(False)
        End If

    End Sub

    ' _____________________________________________________________________
    Private Sub SetVisibleLabels(ByVal visible As Boolean)
        ' Visibility of On Screen Debug data
        If Form1.Label99.Visible <> visible Then
            ' Label99 stands for the whole group: the seven labels are written only when its
            ' visibility differs, so repeated calls with the same value touch nothing.
            Form1.Label99.Visible = visible
            Form1.lbl_objects.Visible = visible
            Form1.lbl_collisions.Visible = visible
            Form1.lbl_TimePhysics.Visible = visible
            Form1.lbl_TimeTotal.Visible = visible
            Form1.lbl_Fps.Visible = visible
            Form1.lbl_FpsStab.Visible = visible
        End If

    End Sub

    ' _____________________________________________________________________
    Dim DeactivationSpeed As Single = 0.0

    ''' <summary>
    ''' Sets the speed below which Bullet_Step asks moving bodies to deactivate; with no argument it
    ''' uses 0.05, and 0 turns the forced deactivation off.
    ''' </summary>
    Friend Sub Bullet_SetDeactivationSpeed(Optional ByVal speed As Single = 0.05)
        DeactivationSpeed = speed
    End Sub

    ' _____________________________________________________________________
    ' _____ Find colliding Objects in 3D ______________________________
    Private Function DX_FindCollidingObject(ByVal ObjIndex As Integer) As Integer
        ' Pick3D if exists
        RayPick(Objects_3D(ObjIndex).Position, Objects_3D(ObjIndex).GlobalSpeed, ObjIndex)
        Return Pick_GetPickedObjIndex()
    End Function

    ' _____________________________________________________________________
    Friend Function Bullet_CreateSimpleObjectFromMesh(ByVal objMesh As Microsoft.DirectX.Direct3D.Mesh, ByVal mtx As Matrix) As Integer
        ' Builds a box body from the mesh's bounding box. The size is the full extent, so bounds
        ' (-1,0,-2) to (1,3,2) give (2,3,4). The box sits at the matrix translation (M41, M42,
        ' M43) with mass 20, so any rotation in mtx is ignored.
        Dim sizeMin As Vector3, sizeMax As Vector3
        DX_ComputeBoundingBoxFromMesh(objMesh, sizeMin, sizeMax)
        Dim size As Vector3 = sizeMax - sizeMin
        LastBtIndex = Bullet_CreateSimpleObject(VEC3(mtx.M41, mtx.M42, mtx.M43), size, ObjTypes.BOX, 20)
        Return LastBtIndex
    End Function
    ' _____________________________________________________________________
    Friend Function Bullet_CreateObjectFromMesh(ByVal objMesh As Microsoft.DirectX.Direct3D.Mesh, ByVal WorldMatrix As Matrix, _
                                                Optional ByVal CollisionShapeType As CollisionShapeTypes = CollisionShapeTypes.TRIANGLE_MESH_SHAPE, _
                                                Optional ByVal Mass As single = 1.0, Optional ByVal Margin As single = 0.05, Optional ByVal Activated As Boolean = True) As Integer
        ' The buffers are locked read-only to get raw pointers; the native call has to finish
        ' reading them before the Unlock calls below, after which the pointers are no longer
        ' valid.
        Dim vertices As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        Dim indices As GraphicsStream = objMesh.IndexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        ' Is16BitIndices tells the native side whether each index is 2 or 4 bytes; the result is
        ' also left in LastBtIndex for callers that read it afterwards.
        LastBtIndex = Bullet_CreateObject(vertices.InternalData, indices.InternalData, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, objMesh.NumberFaces, objMesh.IndexBuffer.Description.Is16BitIndices, WorldMatrix, CollisionShapeType, Mass, Margin, Activated)
        objMesh.VertexBuffer.Unlock()
        objMesh.IndexBuffer.Unlock()
        Return LastBtIndex
    End Function

    ' _____________________________________________________________________
    Friend Function Bullet_CreateVehicle(ByVal objMesh As Microsoft.DirectX.Direct3D.Mesh, ByVal ShapeDelta As Vector3, ByVal MassBarycenter As Vector3, ByVal WorldMatrix As Matrix, _
                                    Optional ByVal Mass As Single = 100.0, Optional ByVal Margin As Single = 0.05) As Integer
        ' Same lock, pass and unlock pattern as Bullet_CreateObjectFromMesh; ShapeDelta and
        ' MassBarycenter pass through unchanged.
        Dim vertices As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        Dim indices As GraphicsStream = objMesh.IndexBuffer.Lock(0, 0, LockFlags.ReadOnly)

        LastBtIndex = Bullet_Vehicle_Create(vertices.InternalData, indices.InternalData, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, _
                                                    objMesh.NumberFaces, objMesh.IndexBuffer.Description.Is16BitIndices, ShapeDelta, MassBarycenter, WorldMatrix, Mass, Margin)
        objMesh.VertexBuffer.Unlock()
        objMesh.IndexBuffer.Unlock()
        Return LastBtIndex
    End Function

    ' #########################################################################
    '                  SOFT BODY
    ' #########################################################################
    ' _____________________________________________________________________
    Private Sub TranferSoftObjNodesToMesh(ByRef SoftNodes() As Vector3, ByRef m As Direct3D.Mesh)
        ' save collision nodes to the vertex buffer
        Dim vertices As GraphicsStream
        ' Each vertex is found by the format's stride and only its first 12 bytes, the position,
        ' are overwritten. Position must therefore be the first element of the vertex format, and
        ' SoftNodes must hold at least NumberVertices entries.
        Dim sizeCustomVertex As Integer = VertexInformation.GetFormatSize(m.VertexFormat)
        For i As Integer = 0 To m.NumberVertices - 1
            ' One lock per vertex leaves the other vertex fields untouched, at the cost of
            ' NumberVertices lock and unlock pairs on each call.
            vertices = m.VertexBuffer.Lock(i * sizeCustomVertex, 12, LockFlags.None)
            vertices.Write(SoftNodes(i))
            m.VertexBuffer.Unlock()
        Next
        ' recompute normals if present (better than any math formula)
        If (VertexFormats.Normal And m.VertexFormat) <> 0 Then m.ComputeNormals()
    End Sub

    ' _____________________________________________________________________
    Private Sub TranferRopeNodesToMesh(ByRef SoftNodes() As Vector3, ByVal nFaces As Integer, ByVal Radius As Single, ByRef m As Direct3D.Mesh)
        ' Node k gets a ring of nFaces+1 vertices starting at vertex k*(nFaces+1), the extra
        ' vertex closing the ring at the starting angle. The mesh therefore needs
        ' SoftNodes.Length*(nFaces+1) vertices: 32 nodes and 8 faces need 288.
        Dim vertices As GraphicsStream
        Dim sizeCustomVertex As Integer = VertexInformation.GetFormatSize(m.VertexFormat)

        ' The angle between ring vertices: 8 faces give π/4 (45°). The vector is rotated after
        ' every write, so the last write of a ring lands at the full 2π.
        Dim da As Single = 2 * Math.PI / nFaces

        Dim PosA As Vector3 = SoftNodes(0)
        Dim PosB As Vector3
        Dim PosN As Vector3
        Dim CircleAxis As Vector3
        ' The loop runs one past the last segment. On that pass i equals Length, so PosB and
        ' CircleAxis keep the last segment's values and the final ring is drawn around the last
        ' node with the last segment's axis.
        For i As Integer = 1 To SoftNodes.Length
            If i < SoftNodes.Length Then
                PosB = SoftNodes(i)
                CircleAxis = PosB - PosA
            End If

            ' (Z-Y, X-Z, Y-X) has a zero dot product with (X, Y, Z), so it is perpendicular to the
            ' segment; it is the zero vector when all three axis components are equal.
            PosN = New Vector3(CircleAxis.Z - CircleAxis.Y, CircleAxis.X - CircleAxis.Z, CircleAxis.Y - CircleAxis.X)
            PosN = Radius * Vector3.Normalize(PosN)
            For a As Integer = 0 To nFaces
                vertices = m.VertexBuffer.Lock(((i - 1) * (nFaces + 1) + a) * sizeCustomVertex, 12, LockFlags.None)
                vertices.Write(PosA + PosN)
                m.VertexBuffer.Unlock()
                PosN = Vector3.TransformNormal(PosN, Matrix.RotationAxis(CircleAxis, da))

            Next
            PosA = PosB
        Next
        ' recompute normals (better than any math formula)
        m.ComputeNormals()
    End Sub

    ' _____________________________________________________________________
    Friend Function Bullet_SoftObj_GetMesh(ByVal obj As App.Object_3D) As Direct3D.Mesh
        ' Builds a render mesh matching the soft body: one vertex per node and the body's own face
        ' list, with a position, a normal and one texture coordinate per vertex.
        Dim nNodes As Integer = Bullet_SoftObj_GetNodesCount(obj.BulletIndex)
        Dim nFaces As Integer = Bullet_SoftObj_GetFacesCount(obj.BulletIndex)
        Dim ret As New Direct3D.Mesh(nFaces, nNodes, MeshFlags.Managed, VertexFormats.Normal Or VertexFormats.Position Or VertexFormats.Texture1, DX_Device)

        ' Sized to the node count so the per-frame transfer in Bullet_Step can pass
        ' SoftObjNodes.Length as the count.
        ReDim obj.SoftObjNodes(nNodes - 1)
        Bullet_SoftObj_GetNodes(obj.BulletIndex, VarPtr(obj.SoftObjNodes), nNodes)

        TranferSoftObjNodesToMesh(obj.SoftObjNodes, ret)
        ' create texture coordinates
        Dim vertices As GraphicsStream
        ' This pass rewrites every vertex whole, with position (0,0,0), normal (0,1,0) and texture
        ' coordinates. The node transfer in Bullet_Step writes the positions again for cloth and
        ' soft objects.
        vertices = ret.VertexBuffer.Lock(0, 0, LockFlags.None)
        Dim P0, P1 As Vector3
        ' The first and last nodes are taken as opposite corners of the sheet, and U and V are the
        ' X and Z fractions between them. With P0.X = -5 and P1.X = 5, a node at X = 0 gets U =
        ' 0.5. Lx and Lz must be non-zero, so the two nodes must differ in both X and Z.
        P0 = obj.SoftObjNodes(0)
        P1 = obj.SoftObjNodes(nNodes - 1)

        Dim Lx As Single = P1.X - P0.X ' size x
        Dim Lz As Single = P1.Z - P0.Z ' size z
        For i As Integer = 0 To nNodes - 1
            Dim Pn As Vector3 = obj.SoftObjNodes(i)
            Dim Tx As Single = (Pn.X - P0.X) / Lx
            Dim Ty As Single = (Pn.Z - P0.Z) / Lz
            ' Using 1 - Ty maps P0 to V = 1 and P1 to V = 0.
            vertices.Write(New Direct3D.CustomVertex.PositionNormalTextured(0, 0, 0, 0, 1, 0, Tx, 1 - Ty))
        Next
        ret.VertexBuffer.Unlock()

        ' create and then fill index buffer
        Dim Indices(3 * nFaces - 1) As Integer
        ' The native call writes 32-bit indices, but the mesh was created without the 32-bit flag
        ' and so has a 16-bit index buffer. Each index is narrowed to Short, which holds values
        ' only up to 32767.
        Dim IndicesShort(3 * nFaces - 1) As Short
        Bullet_SoftObj_GetFaces(obj.BulletIndex, VarPtr(Indices))
        For i As Integer = 0 To 3 * nFaces - 1
            IndicesShort(i) = Indices(i)
        Next
        ret.IndexBuffer.SetData(IndicesShort, 0, LockFlags.None)

        Return ret
    End Function

    ' _____________________________________________________________________
    Friend Function Bullet_CreateSoftObjectFromMesh(ByVal objMesh As Microsoft.DirectX.Direct3D.Mesh, ByVal WorldMatrix As Matrix, _
                                        Optional ByVal Mass As single = 1.0, Optional ByVal Margin As single = 0.05, Optional ByVal BendingConstraintsDist As Integer = 2) As Integer
        ' Same lock pattern as the other mesh creators; BendingConstraintsDist passes straight to
        ' the native soft body creation.
        Dim vertices As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        Dim indices As GraphicsStream = objMesh.IndexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        LastBtIndex = Bullet_SoftObj_CreateSoftObject(vertices.InternalData, indices.InternalData, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, objMesh.NumberFaces, objMesh.IndexBuffer.Description.Is16BitIndices, WorldMatrix, Mass, Margin, BendingConstraintsDist)
        objMesh.VertexBuffer.Unlock()
        objMesh.IndexBuffer.Unlock()
        Return LastBtIndex
    End Function

    ' _____________________________________________________________________
    Friend Enum Sides
        ''' <summary>
        ''' Bit flags: the four corners are 1, 2, 4 and 8 and all_corners is their sum, 15, so
        ''' values combine with Or, as in corner00 Or corner11 = 9.
        ''' </summary>
        none = 0
        corner00 = 1
        corner01 = 2
        corner10 = 4
        corner11 = 8
        all_corners = 15
        upper_middle = 16
        left_middle = 32
        right_middle = 64
        lower_middle = 128
        center = 256
    End Enum
    Friend Enum RopeSides
        ''' <summary>
        ''' Plain values 0, 1 and 2 rather than flags; startSide Or endSide gives 3, which is not a
        ''' member.
        ''' </summary>
        none
        startSide
        endSide
    End Enum

    Friend Enum CollisionShapeTypes
        ''' <summary>
        ''' These numbers reach the native CreateObject call unchanged, so they must match the
        ''' wrapper's shape codes.
        ''' </summary>
        BOX = 0             ' Box shape, with half of the size provided in each direction
        CONVEX_HULL = 50    ' Convex hull will be generated for the given vertices. Convex includes tetrahedron, convex sphere caps, capsule(convex hull of two spheres).
        TRIANGLE_MESH_SHAPE = 99    ' Triangle mesh shape created. Usually used for static envrionment.
    End Enum


    ' _____________________________________________________________________
    Friend Enum ActivationState
        ''' <summary>
        ''' Exchanged with the native side as plain integers through the activation getter and
        ''' setter.
        ''' </summary>
        ACTIVE_TAG = 1
        ISLAND_SLEEPING = 2
        WANTS_DEACTIVATION = 3
        DISABLE_DEACTIVATION = 4
        DISABLE_SIMULATION = 5
    End Enum

    ' _____________________________________________________________________
    Friend Enum DrawTypes
        ''' <summary>
        ''' No member has an explicit value, so they number from 0 in order and INVISIBLE, used for
        ''' soft-link anchors, is 16; inserting a member shifts every later value.
        ''' </summary>
        SOFT_OBJECT
        CAMERA
        GENERIC

        TERRAIN_CASTLE
        TERRAIN_FLAT
        TERRAIN_MESH
        MILL
        ROPE
        CLOTH
        CAR
        EIFFEL
        CASTLE
        BOX
        BALL
        BARREL
        CHROME
        INVISIBLE
    End Enum

    ' _____________________________________________________________________
    Friend Enum ObjTypes
        ''' <summary>
        ''' The non-negative members are shape codes for Bullet_CreateSimpleObject, whose ShapeType
        ''' parameter is this enum; the negative ones CAR, ROPE, CLOTH and SOFT_OBJECT tag the kinds
        ''' Bullet_Step branches on.
        ''' </summary>
        BOX = 0     '  A box
        SPHERE = 8  '  A sphere
        CAPSULE = 10      '  A capsule
        CONE = 11      '  A cone
        CYLINDER = 13      '  A cylinder
        CAR = -1

        ROPE = -2
        CLOTH = -3
        SOFT_OBJECT = -4
        GENERIC = -99
    End Enum

    ' _____________________________________________________________________
    Friend Function Bullet_SoftObj_GetNodePosition(ByVal BtIndex As Integer, ByVal Node As Integer) As Vector3
        ' Get nodes count from physical bullet object
        Dim nNodes As Integer = Bullet_SoftObj_GetNodesCount(BtIndex)
        ' Create and load the vertices
        Dim Nodes(nNodes) As Vector3
        ' The array has upper bound nNodes, one element more than the node count, and every node
        ' is copied just to read one. An out-of-range Node yields the zero vector rather than an
        ' error, and Bullet_SoftObj_LinkToSoft would then use that as a node position.
        Bullet_SoftObj_GetNodes(BtIndex, VarPtr(Nodes), nNodes)

        If Node >= 0 And Node < nNodes Then
            Return Nodes(Node)
        Else
            Return New Vector3(0, 0, 0)
        End If
    End Function

    ' _____________________________________________________________________
    Friend Function Bullet_SoftObj_FindNearestNode(ByVal BtIndex As Integer, ByVal Position As Vector3) As Integer

        ' Get nodes count from physical bullet object
        Dim nNodes As Integer = Bullet_SoftObj_GetNodesCount(BtIndex)

        ' Create and load the vertices
        Dim Nodes(nNodes) As Vector3
        Bullet_SoftObj_GetNodes(BtIndex, VarPtr(Nodes), nNodes)
        ' Starts far above any real distance. NodeMin stays 0 when the body has no nodes, so an
        ' empty body returns node 0, and the strict < keeps the lower index on ties.
        Dim DistanceMin As Single = 3.0E+33F
        Dim NodeMin As Integer
        For i As Integer = 0 To nNodes - 1
            Dim distance As Single = (Position - Nodes(i)).Length
            If distance < DistanceMin Then
                NodeMin = i
                DistanceMin = distance
            End If
        Next
        Return NodeMin
    End Function

End Module
