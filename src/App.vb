Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports BraviMex.Bullet
Imports BraviMex.DirectX_Drawings
Imports BraviMex.DirectX_FileLoad

Partial Module App

    ''' <summary>
    ''' Physics index of the most recently created body. Most creation helpers set it, and scene
    ''' code reads it right after a creation call, so nothing may be created between the call
    ''' and the read.
    ''' </summary>
    Friend LastBtIndex As Integer
    ''' <summary>
    ''' Set only by App_CreateObjectCamera, which scene 99 does not call.
    ''' </summary>
    Friend CameraIndex As Integer

    ' Default size of all shapes
    Private Const BuildingSize As Single = 0.7F
    ''' <summary>
    ''' Used for spheres and cubes; cylinders keep this width but are 1.33 tall.
    ''' </summary>
    Private Const ShapeSize As Single = 0.95F
    Private SphereSize As Vector3
    Private CubeSize As Vector3
    Private CylinderSize As Vector3

    ' Range of the projectiles in Objects_3D()
    Friend ShootSpheres_First As Integer
    ''' <summary>
    ''' Inclusive range set by App_CreateShootSpheres; Last is First - 1 when no spheres were
    ''' made.
    ''' </summary>
    Friend ShootSpheres_Last As Integer

    ''' <summary>
    ''' Object_3D is a Structure, so reading Objects_3D(i) into a local variable copies it.
    ''' Changes must be written through the array element, as this module does.
    ''' </summary>
    Friend Structure Object_3D
        ' ===========================================================================
        '   PLACE HERE THE DATA THAT THE APPLICATION USES FOR EACH 3D OBJECT
        ' ===========================================================================

        ' Moving objects are optimized for speed
        Public IsMovingObject As Boolean                          ' Is this a moving object?
        ''' <summary>
        ''' Set from the objType passed to App_Create3dObject. The vehicle loops pick out cars
        ''' by ObjType = CAR.
        ''' </summary>
        Public ObjType As ObjTypes                                ' Corresponding shape type (set by the physics engine)

        ' Sound type
        Public SoundType As BraviMex.Sounds.SoundTypes

        ' ----------------------------------------------
        '  Physics data (common for all shapes)
        ' ----------------------------------------------
        Public Position As Vector3
        ''' <summary>
        ''' The physics index, stored separately from this entry's position in Objects_3D.
        ''' </summary>
        Public BulletIndex As Integer                             ' Index of the physics object
        Public IsActive As Boolean
        Public Activation As Bullet.ActivationState

        ' 3D drawing parameters (common for all shapes)
        Public DrawType As Bullet.DrawTypes                       ' Type of shape and draw procedure
        Public Texture As Microsoft.DirectX.Direct3D.Texture      ' Texture to be used
        Public MeshX As ExtendedMeshStruct                        ' Contains msh and mtx and Bounding boxes

        ' Speeds and Accelerations
        Public GlobalSpeed As Vector3
        Public GlobalAcc As Vector3
        ''' <summary>
        ''' The vehicle code reads LocalSpeed.Z as forward speed for the speed limit, steering
        ''' sensitivity and rpm.
        ''' </summary>
        Public LocalSpeed As Vector3
        Public LocalAcc As Vector3

        ' This object has been shooted (to be selectable)
        Public Shooted As Boolean

        ' Custom data of soft bodies, to calculate the mesh to draw 
        Public SoftObjNodes() As Vector3

        ' Ropes data
        Public RopeFaces As Integer
        ''' <summary>
        ''' Set only by App_CreateRope.
        ''' </summary>
        Public RopeRadius As Single

        ' Data for the Car Objects
        Public MotorRpm As Single
        ''' <summary>
        ''' Gear runs 0..5, GearRapport holds the ratio already divided by motorRPS, and
        ''' MotorRpm is 0..1.
        ''' </summary>
        Public Gear As Integer
        Public GearRapport As Single
        ''' <summary>
        ''' Four entries for cars, one per wheel, in the order the wheels are added.
        ''' </summary>
        Public WheelMatrix() As Matrix
        ''' <summary>
        ''' Limits: +/-0.6 from keys, +/-0.8 absolute, +/-0.3 automatic.
        ''' </summary>
        Public Steering As Single

        ' Shadow Parameters 
        Public ShadowCaster As Boolean
        ''' <summary>
        ''' Both flags come from the creation call: terrains only receive, and the camera does
        ''' neither.
        ''' </summary>
        Public ShadowReceiver As Boolean

        ' View of the object (for optimization of shadows creation)
        Public DrawAsShadowCaster As Boolean
        Public DrawAsShadowReceiver As Boolean
        Public DrawAsVisible As Boolean
    End Structure

    ''' <summary>
    ''' Starts as an empty array, not Nothing, so Length and UBound work before the first scene
    ''' is built.
    ''' </summary>
    Friend Objects_3D() As Object_3D = {}

    ''' <summary>
    ''' InitObjects builds whatever scene this holds; the default is 15.
    ''' </summary>
    Friend App_CurrentScene As Integer = 15

    ' Input slots for the vehicle controls (-1 = not used)
    Friend SlotDir As Integer = -1
    ''' <summary>
    ''' Slots are read with ReadSlot_NoNan_0_1000, giving 0..1000; -1 leaves the vehicle to the
    ''' keyboard alone.
    ''' </summary>
    Friend SlotUp As Integer = -1
    Friend SlotLbutton As Integer = -1
    Friend SlotRbutton As Integer = -1


    ''' <summary>
    ''' DirectX opens first because scene creation builds meshes on DX_Device. The physics world
    ''' opens before the scene is built, and timers start last, once every layer exists.
    ''' </summary>
    Friend Sub Application_Init(Optional ByVal scene As Integer = -1)
        ' ===============================================================
        '   Initialize all modules used and start the application
        ' ===============================================================

        If scene < 0 Then scene = App_CurrentScene
        App_CurrentScene = scene

        ' Init DirectX (load devices and fonts)
        DX_Open(Form1)

        ' Init the physics engine
        Bullet_Open()

        ' Init the scene
        App_StartScene()

        ' Init the sounds
        Sounds_Init()

        ' Start the timer
        StartTimers()
    End Sub


    ''' <summary>
    ''' Timers stop first so no tick runs against layers that are being closed.
    ''' </summary>
    Friend Sub Application_Close()
        ' ===============================================================
        '   Cleanup everything used at the end of the application
        ' ===============================================================

        ' Stop the timer
        StopTimers()

        ' Cleanup sounds layer
        Sounds_Close()

        ' Cleanup the physics engine
        Bullet_Close()

        ' Cleanup DirectX (destroy devices and fonts)
        DX_Close()

        ' Cleanup the application layer
        Applicaton_DestroyObjects()
    End Sub

    ''' <summary>
    ''' Set when the main window closes, so Form2's handlers ignore the controls being torn down.
    ''' </summary>
    Friend Application_Closing As Boolean

    ''' <summary>
    ''' Empties the object list; the meshes it shares are owned by the DirectX layer.
    ''' </summary>
    Friend Sub Applicaton_DestroyObjects()
        ReDim Objects_3D(-1)
    End Sub

    ''' <summary>
    ''' Sounds are stopped first. Bullet_Close empties the physics world so InitObjects can
    ''' rebuild it.
    ''' </summary>
    Friend Sub App_StartScene()
        ' ==================================================
        '   Initialize the scene
        ' ==================================================

        ' Stop sounds
        Sounds_StopAllSounds()

        ' ---------------------------------------
        '   Empty
        ' ---------------------------------------
        Bullet_Close()          ' Delete all existing objects

        ' ---------------------------------------
        ' Create the objects
        ' ---------------------------------------
        InitObjects()           ' Initialize the application objects

        ' Called after InitObjects so the second form shows the parameters of the new scene.
        Form2.DisplaySceneParams()

    End Sub

    ''' <summary>
    ''' Builds the scene held in App_CurrentScene. Every creation call appends to Objects_3D in
    ''' order, so the order of calls within a case decides the indices, LastBtIndex, and what
    ''' later tune and link calls refer to.
    ''' </summary>
    Private Sub InitObjects()
        ' ==================================================
        '   Initialize the objects
        '   (create all 3D objects of the world)
        ' ==================================================
        DX_SetCamera()                              ' Default camera position 

        ' Default mode 
        ControlType = ControlTypes.MoveCamera

        ' Stop motors in vehicles
        App_Vehicle_StopMotors()
        ' Reset before building. Only App_CreateCar with MasterCar True sets it again, so a
        ' scene without a master car leaves it at -1.
        VehicleActive = -1


        ' Empty objects
        LastBtIndex = -1
        LookAtObjectIndex = -1
        ' ReDim to -1 leaves an empty array, so UBound is -1 and the first object created gets
        ' index 0.
        ReDim Objects_3D(-1)

        ' Define the default size of all shapes
        SphereSize = VEC3(ShapeSize, ShapeSize, ShapeSize)
        ' These sizes are rebuilt at every scene start, so per-scene changes such as
        ' SphereSize.X *= 1.5 never accumulate.
        CubeSize = VEC3(ShapeSize, ShapeSize, ShapeSize)
        CylinderSize = VEC3(ShapeSize, 1.33F, ShapeSize)

        ' Setup projectiles and shoot speed
        f_ShootSpeed = 70.0F
        ' Reset to 0 for every scene; the high-definition castle scenes raise it to 0.05 after
        ' loading.
        Bullet_SetDeactivationSpeed(0)


        ' d stays empty unless a scene sets a description; an empty d shows the help text
        ' instead.
        Dim d As String = ""

        ' Recreate the objects in the world
        Select Case App_CurrentScene


            Case 10


            Case 11
                ' ---------------------------------------------------------------------------
                '   Demolition and Vehicle 
                ' ---------------------------------------------------------------------------
                ' Create some objects
                App_CreateWall(VEC3(-7, 0, 1), 2, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(-1, 0, 1), 3, CubeSize, ObjTypes.BOX)

                App_CreateWall(VEC3(3, 0, -3), 3, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(2, 0, 5), 2, CylinderSize, ObjTypes.CYLINDER)

                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, 0, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create a chain
                App_CreateObjectChain(VEC3(-4.6F, 13, 5.2F), 7, ObjTypes.CYLINDER)
                App_CreateObjectChain(VEC3(-16, 6, 3.5F), 4, ObjTypes.BOX)

                ' Create terrain
                CreateTerrain_Flat()

                ' Create the vehicle
                App_CreateCar(VEC3(0, 2, 0))

            Case 12
                ' ---------------------------------------------------------------------------
                '   Moving cars 
                ' ---------------------------------------------------------------------------
                ' Create some objects
                App_CreateWall(VEC3(0, 12, 3), 2, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(-2, 0, 4), 2, CubeSize, ObjTypes.BOX)

                App_CreateWall(VEC3(6, 0, -2), 4, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(0, 5, 3), 2, CylinderSize, ObjTypes.CYLINDER)

                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, 0, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create a chain
                App_CreateObjectChain(VEC3(-4.6F, 13, 5.2F), 7, ObjTypes.CYLINDER)
                App_CreateObjectChain(VEC3(-16, 6, 3.5F), 4, ObjTypes.BOX)

                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Hill()

                ' Create the vehicles
                For i As Integer = 1 To 5
                    ' Rotation 0 and scale (1, 0.7, 1). Cars i = 1..5 are placed from (1, 2,
                    ' 7) to (-3, 2, 27).
                    App_CreateCar(VEC3(2 - i, 2, 2 + i * 5), 0, 0, 0, 1, 0.7, 1, False)
                Next

                ' Create the vehicle
                App_CreateCar(VEC3(-2, 2, 6), 0, 0, 0, 1, 0.7, 1, True)

                ControlType = ControlTypes.MoveVehicle

            Case 13
                ' ---------------------------------------------------------------------------
                '   Moving cars and playing with shootspheres
                ' ---------------------------------------------------------------------------
                ' Set camera position and direction
                DX_SetCamera(VEC3(-10, 4, -12.0), VEC3(0, 4, 0))

                ' Create some objects
                App_CreateWall(VEC3(4, 0, 30), 2, CylinderSize, ObjTypes.CYLINDER)
                App_CreateWall(VEC3(-2, 0, 30), 10, CubeSize, ObjTypes.BOX)
                ' Only the projectiles' X size grows, from 0.95 to 1.425. It takes effect
                ' because App_CreateShootSpheres runs after the Select and reads SphereSize
                ' then.
                SphereSize.X *= 1.5

                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Hill()

                ' Create the vehicles
                For i As Integer = 1 To 5
                    ' RotationY of i * 1.5 radians turns each car differently; the two rows
                    ' sit at Z 20 and Z 40.
                    App_CreateCar(VEC3(-20 + i * 5, 0.5, 20), 0, i * 1.5, 0, 1, 1, 1, False)
                    App_CreateCar(VEC3(-20 + i * 5, 0.5, 40), 0, i * 1.5, 0, 1, 1, 1, False)
                Next

                ' Create the vehicle
                App_CreateCar(VEC3(-7, 1, 0), MasterCar:=True)
                ControlType = ControlTypes.MoveVehicle

            Case 14
                ' ---------------------------------------------------------------------------
                '   Moving cars
                '       (to see if the physics engine degenerates with many cars)
                ' ---------------------------------------------------------------------------
                ' Set camera position and direction
                DX_SetCamera(VEC3(-25, 4, 35), VEC3(0, -5, 0))

                ' ---------------------------------------------
                App_CreateWall(VEC3(-20, 0, 15), 8, CylinderSize, ObjTypes.CYLINDER)
                App_CreateWall(VEC3(-10, 0, 25), 10, CubeSize, ObjTypes.BOX)
                App_CreateWall(VEC3(4, 0, -10), 9, CubeSize, ObjTypes.BOX)
                SphereSize.X *= 1.5

                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Island()

                ' Create the vehicles
                For i As Integer = 1 To 5
                    ' Rows are spaced 20 apart in X: -100..-20 at Z -60 and -90..-10 at Z 0.
                    App_CreateCar(VEC3(-120 + i * 20, 0.5, -60), 0, 1, 0, 1, 1, 1, False)
                    App_CreateCar(VEC3(-110 + i * 20, 0.5, 0), 0, 1, 0, 1, 1, 1, False)
                Next


                ' Create the vehicle
                App_CreateCar(VEC3(-60, 1, 0), MasterCar:=True)
                ' In AnimateVehicles mode every car, master included, is driven with 1100 and
                ' steered back toward the origin once beyond 30.
                ControlType = ControlTypes.AnimateVehicles

            Case 15
                ' ---------------------------------------------------------------------------
                '   Demolition and Vehicle 
                ' ---------------------------------------------------------------------------
                ' Create some objects
                App_CreateWall(VEC3(-5, 0, -3), 6, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(-2, 0, -6), 3, CubeSize, ObjTypes.BOX)

                App_CreateWall(VEC3(0, 0, 4), 13, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(4, 0, -4), 3, CylinderSize, ObjTypes.CYLINDER)

                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, 0, 0, BuildingSize, BuildingSize, BuildingSize)

                App_CreateObjectChain(VEC3(-2, 8, 8), 5, ObjTypes.BOX)
                App_CreateObjectChain(VEC3(-4.6F, 13, 5.2F), 7, ObjTypes.CYLINDER)

                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Island()

                ' Create the vehicle
                App_CreateCar(VEC3(0, 2, 0), MasterCar:=True)
                ControlType = ControlTypes.MoveVehicle


            Case 16
                ' ---------------------------------------------------------------------------
                '   Walls of cilinders and boxes  
                ' ---------------------------------------------------------------------------
                ' For more cilinders see case 17
                ' ---------------------------------------------------------------------------

                ' Camera position and orientation
                DX_SetCamera(VEC3(-2.0, 3.0, -15.0), VEC3(1, 3, 0))
                Dim cyl As Boolean = True
                App_CreateWall(VEC3(-3, 0, -3), 6, CylinderSize, ObjTypes.CYLINDER, cyl)
                App_CreateWall(VEC3(-10, 0, 22), 10, CubeSize, ObjTypes.BOX, cyl)
                App_CreateWall(VEC3(10, 0, 4), 8, CubeSize, ObjTypes.BOX, cyl)
                App_CreateWall(VEC3(4, 0, -7), 4, CylinderSize, ObjTypes.CYLINDER, cyl)
                App_CreateWall(VEC3(10, 0, 22), 9, CylinderSize, ObjTypes.CYLINDER, cyl)
                App_CreateWall(VEC3(0, 0, 30), 9, CylinderSize, ObjTypes.CYLINDER, cyl)
                App_CreateWall(VEC3(20, 0, 40), 11, CylinderSize, ObjTypes.CYLINDER, cyl)
                App_CreateWall(VEC3(30, 0, 20), 10, CylinderSize, ObjTypes.CYLINDER, cyl)
                CreateTerrain_Island()


                ' create the vehicle (movable) 
                App_CreateCar(VEC3(1, 0.3, -3), MasterCar:=True)


            Case 17
                ' ---------------------------------------------------------------------------
                '   Walls of cilinders and boxes  
                ' ---------------------------------------------------------------------------

                ' Camera position and orientation
                DX_SetCamera(VEC3(-2.0, 3.0, -15.0), VEC3(1, 3, 0))
                Dim cyl As Boolean = True
                App_CreateWall(VEC3(-3, 0, -3), 6, CylinderSize, ObjTypes.CYLINDER, cyl)
                App_CreateWall(VEC3(-10, 0, 22), 13, CubeSize, ObjTypes.BOX, cyl)
                App_CreateWall(VEC3(10, 0, 4), 8, CubeSize, ObjTypes.BOX, cyl)
                App_CreateWall(VEC3(4, 0, -7), 4, CylinderSize, ObjTypes.CYLINDER, cyl)
                App_CreateWall(VEC3(10, 0, 22), 12, CylinderSize, ObjTypes.CYLINDER, cyl)
                App_CreateWall(VEC3(0, 0, 30), 12, CylinderSize, ObjTypes.CYLINDER, cyl)
                App_CreateWall(VEC3(20, 0, 40), 13, CylinderSize, ObjTypes.CYLINDER, cyl)
                App_CreateWall(VEC3(30, 0, 20), 13, CylinderSize, ObjTypes.CYLINDER, cyl)
                CreateTerrain_Island()


                ' create the vehicle (movable) 
                App_CreateCar(VEC3(1, 0.3, -3), MasterCar:=True)

            Case 18

            Case 19

            Case 20


            Case 21
                ' ---------------------------------------------------------------------------
                '   Pyramid on top of a pyramid  
                ' ---------------------------------------------------------------------------

                ' Create some objects
                App_CreateWall(VEC3(-4, 0, -5), 5, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(4, 0, -4), 4, CubeSize, ObjTypes.BOX)

                ' Wall overlapped to pyramid
                App_CreateWall(VEC3(-2, 0, -3), 5, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(2, 30, -3), 5, CylinderSize, ObjTypes.CYLINDER)


                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, 0, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create a chain
                App_CreateObjectChain(VEC3(-4.6F, 13, 5.2F), 7, ObjTypes.CYLINDER)
                App_CreateObjectChain(VEC3(-16, 6, 3.5F), 4, ObjTypes.BOX)

                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Hill()

                ' Create the vehicle
                App_CreateCar(VEC3(0, 2, 0), MasterCar:=True)


            Case 22
                ' ---------------------------------------------------------------------------
                '   Pyramids with cilinders
                ' ---------------------------------------------------------------------------
                ' The cylinders are created with the function  App_CreatePyramid()
                ' ---------------------------------------------------------------------------

                ' Create a pyramid of cylinder
                App_CreatePyramid(VEC3(-4, 20, 6), 7, CylinderSize, ObjTypes.CYLINDER)


                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, 0, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create a chain
                App_CreateObjectChain(VEC3(-4.6F, 13, 5.2F), 7, ObjTypes.CYLINDER)
                App_CreateObjectChain(VEC3(-16, 6, 3.5F), 4, ObjTypes.BOX)

                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Island()

                ' Create the vehicle
                App_CreateCar(VEC3(0, 2, 0), MasterCar:=True)

            Case 23
                ' ---------------------------------------------------------------------------
                '   Illogical Stacks
                ' ---------------------------------------------------------------------------
                ' Illogical stacks with a box on a cilinder
                App_CreateWall(VEC3(3, 15, -0.7), 4, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(-3, 20, -0.7), 4, CylinderSize, ObjTypes.CYLINDER)
                SphereSize.X *= 1.5

                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, -0.7, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create a chain
                App_CreateObjectChain(VEC3(-4.2F, 9.8F, 0), 7, ObjTypes.BOX)
                App_CreateObjectChain(VEC3(-2.8F, 9.8F, 0), 5, ObjTypes.CYLINDER)
                App_CreateObjectChain(VEC3(-1.4F, 9.8F, 0), 7, ObjTypes.BOX)
                App_CreateObjectChain(VEC3(0, 9.8F, 0), 5, ObjTypes.CYLINDER)
                App_CreateObjectChain(VEC3(1.4F, 9.8F, 0), 7, ObjTypes.BOX)
                App_CreateObjectChain(VEC3(2.8F, 9.8F, 0), 5, ObjTypes.CYLINDER)
                App_CreateObjectChain(VEC3(4.2F, 9.8F, 0), 7, ObjTypes.BOX)
                App_CreateObjectChain(VEC3(5.6F, 9.8F, 0), 5, ObjTypes.CYLINDER)

                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Hill()

                ' Create the vehicle
                App_CreateCar(VEC3(2, 2, -4), MasterCar:=True)

            Case 24

            Case 25

            Case 26

            Case 27

            Case 28

            Case 29

            Case 30

                ' ---------------------------------------------------------------------------
                '   SoftBodies
                ' ---------------------------------------------------------------------------
            Case 31
                ' ---------------------------------------------------------------------------
                ' Camera position and orientation
                DX_SetCamera(VEC3(-1.0, 3.0, -10.0), VEC3(0, 1, 0))

                ' Create SoftBodies
                For i As Integer = 0 To 0
                    ' Create a DUCK
                    App_CreateSoftObject(LoadMesh("Duck812.x", True), Tex.Duck_spheric, VEC3(-1.0 + i * 3, 16, 0.0), VEC3(2, 2, 2), 500, 0.2, 1)
                    ' These three tune calls read LastBtIndex, so they must come straight
                    ' after App_CreateSoftObject, which sets it.
                    Bullet_SoftObj_TuneParams(LastBtIndex, 0.9, 0.9, 0.0, 0.2, 0.99, 0.99, 0.3, 0.1)
                    Bullet_SoftObj_TuneVolumeParams(LastBtIndex, 0, 0, 0, 0.2, 0)
                    Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 2, 0, 4, 1.0)
                Next
                ' Create a FROG
                App_CreateSoftObject(LoadMesh("Frog400.x", True), Tex.Frog_spheric, VEC3(-4.0, 12, 0), VEC3(2, 2, 2), 500, 0.2, 1)
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.9, 0.9, 0.0, 0.2, 0.99, 0.99, 0.3, 0.1)
                Bullet_SoftObj_TuneVolumeParams(LastBtIndex, 0, 0, 0, 0.2, 0)
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 2, 0, 4, 1.0)

                ' Create a CLOTH
                App_CreateSoftObject(LoadMesh("Spring300.x", False), Tex.Cloth2, VEC3(-4, 6, 4), VEC3(5, 5, 5), 500, 0.3, 1)
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.7, 0.3, 0.01, 0.5, 0.7, 0.9, 0.3, 0.1)
                Bullet_SoftObj_TuneVolumeParams(LastBtIndex, 0, 0, 0, 0.4, 0)
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 2, 0, 4, 1.0)

                ' Create a CLOTH
                App_CreateSoftObject(LoadMesh("Spring300.x", False), Tex.Cloth3, VEC3(4, 5, 4), VEC3(5, 5, 5), 500, 0.3, 1)
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.7, 0.3, 0.01, 0.5, 0.7, 0.9, 0.3, 0.1)
                Bullet_SoftObj_TuneVolumeParams(LastBtIndex, 0, 0, 0, 0.4, 0)
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 2, 0, 4, 1.0)

                ' Create terrain
                CreateTerrain_Island()

                ' Create the vehicle
                App_CreateCar(VEC3(3, 4, -1), MasterCar:=True)


            Case 32
                ' -----------------------------------------------------------------------
                '   ROPES (with birds sitting on them)  
                '   Rope to soft body and softbody to rope
                ' -----------------------------------------------------------------------

                ' -----------------------------------------------------------------------
                ' Set camera position and direction
                DX_SetCamera(VEC3(0, 2, 0), VEC3(0, 3, +5))


                ' -----------------------------------------------------------------------
                ' Create one rope and the ducks sitting on it

                ' First set the paramenters for creation
                Const ropeSegmentCount As Integer = 30
                Const ropeFaces As Integer = 6          ' 1=plane 2=angle 3=triangle 4=square 5=pentagon 6=hexagon ...
                Const ropeRadius As Single = 0.03

                ' Then create the rope
                Dim bodyAcc As Integer
                ' Both rope ends are fixed (startSide Or endSide).
                bodyAcc = App_CreateRope(VEC3(-6, 5, 9), VEC3(5.7, 4, 6.5F), _
                                         ropeSegmentCount, ropeFaces, ropeRadius, _
                                         Bullet.RopeSides.startSide Or Bullet.RopeSides.endSide, Tex.Rope2, _
                                         30, 0.5, 100, 0.2, 2)
                ' Then tune params for this object
                Bullet_SoftObj_TuneParams(bodyAcc, 0.7, 0.3, 0.01, 0.5, 0.99, 0.99, 0.3, 0.99)

                ' Get the rope node used for attaching the butterfly on the rope
                Dim rp As Vector3 = Bullet_SoftObj_GetNodePosition(bodyAcc, 7)

                ' Create the first butterfly
                Dim acc_b As Integer
                ' rp is read before any simulation step, so it is node 7's initial position.
                ' The butterfly is placed relative to it and later joined to the rope through
                ' its nearest node ri.
                acc_b = App_CreateSoftObject(LoadMesh("Band82.x", False), Tex.Cloth3, _
                                              rp + VEC3(0, -0.2, 0.48) _
                                              , VEC3(2, 2, 2), 10, 0.1, 1)
                ' Then tune params for this object
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.7, 0.3, 0.01, 0.5, 0.7, 0.9, 0.3, 0.9)
                Bullet_SoftObj_TuneVolumeParams(LastBtIndex, 0, 0, 0, 0.003, 0)
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 2, 0, 4, 1.0)
                ' ri is a butterfly node chosen near rp, so the two linked nodes start close
                ' together.
                Dim ri As Integer = Bullet_SoftObj_FindNearestNode(acc_b, rp) ' <-- find node to connect butterfly to the rope


                ' Create a DUCK
                Dim acc_f1, acc_f2 As Integer
                Dim rduck1, rduck2 As Vector3
                ' The ducks are placed 0.5 below rope nodes 16 and 23 and are joined to them
                ' through duck node 288.
                rduck1 = Bullet_SoftObj_GetNodePosition(bodyAcc, 16)
                acc_f1 = App_CreateSoftObject(LoadMesh("Duck812.x", True), Tex.Duck_spheric, rduck1 + VEC3(0, -0.5, 0), _
                                              VEC3(1, 1, 1), 10, 0.1, 1)
                ' Then tune params for this object
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.7, 0.3, 0.01, 0.5, 0.99, 0.99, 0.3, 0.99)
                Bullet_SoftObj_TuneVolumeParams(LastBtIndex, 0, 0, 0, 0.4, 0)
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 2, 0, 4, 1.0)

                ' Create another DUCK
                rduck2 = Bullet_SoftObj_GetNodePosition(bodyAcc, 23)
                acc_f2 = App_CreateSoftObject(LoadMesh("Duck812.x", True), Tex.Duck_spheric, rduck2 + VEC3(0, -0.5, 0), _
                                              VEC3(1, 1, 1), 10, 0.1, 1)
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.7, 0.3, 0.01, 0.5, 0.7, 0.9, 0.3, 0.9)
                Bullet_SoftObj_TuneVolumeParams(LastBtIndex, 0, 0, 0, 0.4, 0)
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 2, 0, 4, 1.0)

                ' The links are made only after all three soft bodies exist, because each link
                ' needs both indices.
                Bullet_SoftObj_LinkToSoft(bodyAcc, 7, acc_b, ri, True)

                Bullet_SoftObj_LinkToSoft(bodyAcc, 16, acc_f1, 288, True)
                Bullet_SoftObj_LinkToSoft(bodyAcc, 23, acc_f2, 288, True)

                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, 0, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create terrain
                CreateTerrain_Island()


            Case 33

            Case 34


            Case 35
                ' -----------------------------------------------------------------------
                '   Caduta con successivo libero movimento 
                ' -----------------------------------------------------------------------

                ' ---------------------------------------------------
                DX_SetCamera(VEC3(-1.0, 3.0, -5.0), VEC3(0, 1, 0))

                ' Create a building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, 0, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create a pyramid of spheres
                App_CreatePyramid(VEC3(0.0, 4, 0.0), 2, VEC3(1.0, 0.5, 1.0), ObjTypes.SPHERE)

                ' Create a bowl
                CreateStaticObject(LoadMesh("Ciotola2.x", False), Tex.OldWood, Bullet.DrawTypes.MILL, 0, 0.5, 0, 4, 4, 4)


                ' Create the objects
                App_CreateSoftObject(LoadMesh("Sphere480.x", False), Tex.CastleGold, VEC3(0, 2, 0), VEC3(1.0, 1.0, 1.0), 10, 0.1, 2)

                Bullet_SoftObj_TuneParams(LastBtIndex, 0.3, 0.1, 0.0001, 0.05, 0.9, 0.9, 0.3, 0.1)

                ' Params to enable soft body to collide with other body (in this example to move without shapes overlapping) 
                Bullet_SoftObj_TuneVolumeParams(LastBtIndex, 0.001, 1000, 100, 0.01, 0.5)

                ' Solver params
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 2, 0, 4, 1.0)

                ' Create terrain
                CreateTerrain_Island()

            Case 36
                ' -----------------------------------------------------------------------
                '   Soft sphere
                ' -----------------------------------------------------------------------

                ' ---------------------------------------------------
                DX_SetCamera(VEC3(-1.0, 3.0, -5.0), VEC3(0, 1, 0))

                ' Create a building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, 0, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create the object
                App_CreateSoftObject(LoadMesh("Sphere480.x", False), Tex.CastleGold, VEC3(0, 2, 0), VEC3(2.0, 2.0, 2.0), 10, 0.05, 2)

                ' Params tuned NON flapping sphere
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.3, 0.1, 0.0001, 0.05, 0.9, 0.9, 0.3, 0.1)
                ' Params to enable soft body to collide with other body (in this example to move without shapes overlapping) 
                Bullet_SoftObj_TuneVolumeParams(LastBtIndex, 0.0, 0, 0, 0.01, 0)
                ' Solver params
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 20, 0, 4, 1.0)

                ' Create terrain
                CreateTerrain_Island()

                ' Create the vehicle
                App_CreateCar(VEC3(0.5, 0.5, 1), MasterCar:=True)

            Case 37
                ' -----------------------------------------------------------------------
                '   Sfera a pagoda sul tavolo
                ' -----------------------------------------------------------------------

                ' Camera position and orientation
                DX_SetCamera(VEC3(-3, 3, -3), VEC3(-6, 2, 0))

                ' Create a building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, 0, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create small objects
                ' ----------------------------------------
                For i As Integer = 1 To 8
                    ' Eight boxes, one unit apart, from Y 6 to Y 13.
                    App_CreateSimpleObject(VEC3(-9, 5 + i, 5), VEC3(0.6, 0.6, 0.6), DrawTypes.BOX, ObjTypes.BOX, Sounds.SoundTypes.UseShape, 1.0, 0.05, True, 0.05, 0.1, 0.5, 0.8)
                Next

                ' Create the ball
                App_CreateSoftObject(LoadMesh("Sphere480.x", False), Tex.Cloth2, VEC3(-9, 9, 4.5), VEC3(0.9, 0.9, 0.9), 10, 0.05, 2)
                ' Params tuned NON flapping ball
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.3, 0.1, 0.0001, 0.05, 0.9, 0.9, 0.3, 0.1)
                ' Params to enable soft body to collide with other body (in this example to move without shapes overlapping) 
                Bullet_SoftObj_TuneVolumeParams(LastBtIndex, 0.0, 0, 0, 0.02, 0)
                ' Solver params
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 10, 0, 4, 1.0)

                ' Create terrain
                CreateTerrain_Island()


            Case 38

            Case 39


            Case 40


            Case 41


            Case 42

            Case 43

            Case 44

            Case 45

            Case 46

            Case 47

            Case 48


            Case 49


            Case 51
                ' ---------------------------------------------------------------------------
                '   Cloth Wall  
                ' ---------------------------------------------------------------------------

                ' Camera position and orientation
                ' ---------------------------------------------------------------------------
                DX_SetCamera(VEC3(0, 3, -8), VEC3(0, 3, 0))
                ' Create some objects
                App_CreateWall(VEC3(-7, 0, 1), 2, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(-1, 0, 1), 3, CubeSize, ObjTypes.BOX)

                App_CreateWall(VEC3(3, 0, -3), 3, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(2, 0, 5), 2, CylinderSize, ObjTypes.CYLINDER)

                ' Create a Cloth
                App_CreateCloth(8, 8, 15, 15, -1, 7, 3, 0, 0, 0, Bullet.Sides.corner00 Or Bullet.Sides.corner01, Tex.Cloth1, 100, 0.3)
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 6, 0, 4, 1.0)
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.1, 0.3, 0.005, 0.02, 0.5, 0.3, 0.3, 0.1)

                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, 0, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create a chain
                App_CreateObjectChain(VEC3(-4.6F, 13, 5.2F), 7, ObjTypes.CYLINDER)
                App_CreateObjectChain(VEC3(-16, 6, 3.5F), 4, ObjTypes.BOX)

                ' Create terrain
                CreateTerrain_Flat()

                ' Create the vehicle
                App_CreateCar(VEC3(0, 2, 0), MasterCar:=True)

            Case 52
                ' ---------------------------------------------------------------------------
                '   Cloth Balcony  
                ' ---------------------------------------------------------------------------

                ' Create some objects
                App_CreateWall(VEC3(0, 12, 3), 2, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(-2, 0, 4), 2, CubeSize, ObjTypes.BOX)

                App_CreateWall(VEC3(6, 0, -2), 4, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(0, 5, 3), 2, CylinderSize, ObjTypes.CYLINDER)

                ' Create a Cloth
                App_CreateCloth(8, 8, 15, 15, 0, 3, 0, 0, -0.5, 0, Bullet.Sides.all_corners, Tex.Cloth1, 100, 0.2)
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 12, 0, 4, 1.0)

                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, 0, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create a chain
                App_CreateObjectChain(VEC3(-4.6F, 13, 5.2F), 7, ObjTypes.CYLINDER)
                App_CreateObjectChain(VEC3(-16, 6, 3.5F), 4, ObjTypes.BOX)

                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Hill()

                ' Create the vehicle
                App_CreateCar(VEC3(3, 2, -6), MasterCar:=True)

            Case 53
                ' ---------------------------------------------------------------------------
                '   Cloth on Pyramid
                '   view it from below and partial shadow cast
                ' ---------------------------------------------------------------------------

                ' Create a Pyramid
                App_CreatePyramid(VEC3(4, 3, -2), 3, CylinderSize, ObjTypes.CYLINDER)
                SphereSize.X *= 1.5

                ' Create a Cloth
                App_CreateCloth(12, 12, 19, 19, 0, 3, 0, 0, -0.2, 0, Bullet.Sides.all_corners, Tex.Cloth1, 200, 0.3)
                Bullet_SoftObj_TuneSolverParams(LastBtIndex, 1.0, 0, 12, 0, 4, 1.0)
                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Hill()

                ' Create also one vehicle
                App_CreateCar(VEC3(-7, 1, 0), MasterCar:=True)


            Case 54
                ' -------------------------------------------------------
                '    Clothes with Aero properties - Wind forces 
                ' -------------------------------------------------------
                DX_SetCamera(10)

                ' Create first cloth
                App_CreateCloth(8, 8, 12, 12, 0, 40, 0, 1, 1, 0, Bullet.Sides.none, Tex.Cloth1, 10, 0.2)
                ' Tuning                               Margin    FlxGrv .  Damping   VelCorr   PresCoeff   
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.2, 0.3, 0.001, 0.02, 0.5, 0.3, 0.3, 0.1)
                Bullet_SoftObj_TuneAeroParams(LastBtIndex, VEC3(0, 0, 0), 0.1, 0.01)


                ' Create second cloth
                App_CreateCloth(8, 8, 12, 12, 0, 42, 0, 1, 1, 0, Bullet.Sides.none, Tex.Cloth2, 10, 0.2)
                ' Tuning                               Margin    FlxGrv .  Damping   VelCorr   PresCoeff   
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.2, 0.3, 0.001, 0.02, 0.5, 0.3, 0.3, 0.1)
                Bullet_SoftObj_TuneAeroParams(LastBtIndex, VEC3(0, 0, 0), 0.1, 0.01)

                LookAtObjectIndex = LastBtIndex


                ' Create terrain
                CreateTerrain_Island()


            Case 55
                ' -------------------------------------------------------
                '    Clothes with Aero properties - Wind forces 
                ' -------------------------------------------------------
                DX_SetCamera(10)

                ' Create first cloth
                App_CreateCloth(8, 8, 12, 12, 0, 32, 0, 0, 1, 1, Bullet.Sides.none, Tex.Cloth2, 10, 0.2)
                ' Tuning                               Margin    FlxGrv .  Damping   VelCorr   PresCoeff   
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.2, 0.3, 0.002, 0.02, 0.5, 0.3, 0.3, 0.1)
                Bullet_SoftObj_TuneAeroParams(LastBtIndex, VEC3(0, 0, 0), 0.1, 0.01)

                ' Create second cloth
                App_CreateCloth(8, 8, 12, 12, 0, 34, 0, 0, 1, 1, Bullet.Sides.none, Tex.Cloth1, 10, 0.2)
                ' Tuning                               Margin    FlxGrv .  Damping   VelCorr   PresCoeff 
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.2, 0.3, 0.002, 0.02, 0.5, 0.3, 0.3, 0.1)
                Bullet_SoftObj_TuneAeroParams(LastBtIndex, VEC3(0, 0, 0), 0.1, 0.01)

                ' Create third cloth
                App_CreateCloth(8, 8, 12, 12, 0, 36, 0, 0, 1, 1, Bullet.Sides.none, Tex.Cloth2, 10, 0.2)
                ' Tuning                               Margin    FlxGrv .  Damping   VelCorr   PresCoeff  
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.2, 0.3, 0.002, 0.02, 0.5, 0.3, 0.3, 0.1)
                Bullet_SoftObj_TuneAeroParams(LastBtIndex, VEC3(0, 0, 0), 0.1, 0.01)

                ' Create fourth cloth
                App_CreateCloth(8, 8, 12, 12, 0, 38, 0, 0, 1, 1, Bullet.Sides.none, Tex.Cloth1, 10, 0.2)
                ' Tuning                               Margin    FlxGrv .  Damping   VelCorr   PresCoeff 
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.2, 0.3, 0.002, 0.02, 0.5, 0.3, 0.3, 0.1)
                Bullet_SoftObj_TuneAeroParams(LastBtIndex, VEC3(0, 0, 0), 0.1, 0.01)

                LookAtObjectIndex = LastBtIndex

                ' Create terrain
                CreateTerrain_Island()


            Case 56
                ' ----------------------------------------------------------
                '   Cloth and platforms
                ' ----------------------------------------------------------

                SphereSize.X *= 1.5

                ' Create a Cloth  
                App_CreateCloth(9, 9, 20, 20, 0, 3, 0, 0, 0, 0, Bullet.Sides.all_corners, Tex.Cloth1, 100, 0.2)

                ' Create some platforms
                App_CreateSimpleObject(VEC3(-16, 6, 0), VEC3(30, 0.1, 5), DrawTypes.BOX, ObjTypes.BOX, Sounds.SoundTypes.UseShape, 1.0, 0.05, True, 0.05, 0.1, 0.5, 0.8)
                App_CreateSimpleObject(VEC3(0, 4, 0), VEC3(5, 0.1, 5), DrawTypes.BOX, ObjTypes.BOX, Sounds.SoundTypes.UseShape, 1.0, 0.05, True, 0.05, 0.1, 0.5, 0.8)

                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Hill()

                ' Create the vehicle
                App_CreateCar(VEC3(-7, 1, 0), MasterCar:=True)

            Case 57
                ' ---------------------------------------------------------------------------
                '   Cloth with High Stiffness Coeff 
                ' ---------------------------------------------------------------------------

                ' Create a Pyramid
                DX_SetCamera(VEC3(2, 3, -10.0), VEC3(1, 3, 0))
                App_CreateWall(VEC3(8, 0, 0), 3, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(7, 0, 3), 2, CylinderSize, ObjTypes.CYLINDER)

                ' ---------------------------------------------------------------------------
                ' Create the Cloth
                ' ---------------------------------------------------------------------------
                App_CreateCloth(8, 8, 19, 19, 0, 3, 0, 0, 0, 0, Bullet.Sides.all_corners, Tex.Cloth1, 800, 0.3)
                '                                       Margin    FlxGrv .  Damping   VelCorr   PresCoeff   
                Bullet_SoftObj_TuneParams(LastBtIndex, 0.3, 0.9, 0.03, 0.02, 0.7, 0.3, 0.3, 0.1)


                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Island()

                ' Create also one vehicle
                App_CreateCar(VEC3(0, 4, 0), MasterCar:=True)

            Case 58
                ' ----------------------------------------------------------------------------------
                '   Scena con stack
                ' ----------------------------------------------------------------------------------
                d = "Without clusters the cloth is stable but can self-penetrate"

                App_CreateWall(VEC3(-5, 0, -2), 2, CubeSize, ObjTypes.BOX)

                App_CreateCloth(8, 8, 29, 29, -2, 5, -3, 1, 0, 0, Bullet.Sides.none, Tex.Cloth1, 100, 0.2)

                Bullet_SoftObj_TuneParams(LastBtIndex, 0.5, 0.99, 0.005, 0.02, 0.5, 0.3, 0.3, 0.1)
                '                                    Margin    FlxGrv .  Damping   VelCorr   PresCoeff

                CreateTerrain_Island()

                ' Create also one vehicle
                App_CreateCar(VEC3(-2, 2, -3), MasterCar:=True)


            Case 59
                ' ----------------------------------------------------------------------------------
                '   Cloth with clusters
                ' ----------------------------------------------------------------------------------
                d = "Using clusters the cloth is not self-penetrating but can explode and never stops to move"

                App_CreateWall(VEC3(-5, 0, -2), 2, CubeSize, ObjTypes.BOX)

                App_CreateCloth(8, 8, 29, 29, -2, 5, -3, 1, 0, 0, Bullet.Sides.none, Tex.Cloth1, 100, 0.2)

                Bullet_SoftObj_TuneParams(LastBtIndex, 0.5, 0.99, 0.01, 0.02, 0.5, 0.3, 0.3, 0.1)
                '                                      Margin    FlxGrv .  Damping   VelCorr   PresCoeff

                Bullet_SoftObj_UseClusters(LastBtIndex, 1000, 0.7, 0.1, 0.1, 0.1, 0.1, 0.1)

                CreateTerrain_Island()

                ' Create also one vehicle
                App_CreateCar(VEC3(-2, 2, -3), MasterCar:=True)

            Case 50
                ' ---------------------------------------------------------------------------
                '   Due Clothes vicine e sovrapposte
                ' ---------------------------------------------------------------------------

                ' Create some objects
                App_CreateWall(VEC3(-3, 0, 6), 3, CubeSize, ObjTypes.BOX)
                App_CreatePyramid(VEC3(3, 0, 6), 3, CylinderSize, ObjTypes.CYLINDER)


                ' Create two Cloths
                App_CreateCloth(8, 8, 15, 15, -2, 8, -5, -0.5, 0, 0, Bullet.Sides.corner00 Or Bullet.Sides.corner01, Tex.Cloth1, 100, 0.2)
                App_CreateCloth(8, 8, 15, 15, 0, 9, -6, 0, 0, 0, Bullet.Sides.corner11, Tex.Cloth1, 100, 0.2)
                Bullet_SoftObj_UseClusters(LastBtIndex, 1000, 0.1, 0.1, 0.1, 0.1, 0.1, 0.1)


                ' Create terrain
                CreateTerrain_Flat()
                CreateTerrain_Hill()

                ' Create the vehicle
                App_CreateCar(VEC3(0, 2, 0), MasterCar:=True)

            Case 60

            Case 61

            Case 62


            Case 63

            Case 64


            Case 65


            Case 66

            Case 67

            Case 68

            Case 69

            Case 71
                ' ---------------------------------------------------------------------------
                '   Pendolo
                ' ---------------------------------------------------------------------------

                ' Create some walls
                App_CreateWall(VEC3(0, 0, 7), 6, CubeSize, ObjTypes.BOX)


                ' Create a box
                Dim c_center As Vector3 = VEC3(-4.5, 1.4, 5)
                Dim acc_c As Integer
                acc_c = App_CreateSimpleObject(c_center, VEC3(2, 2, 1.5), DrawTypes.BOX, ObjTypes.BOX, Sounds.SoundTypes.UseShape, 20, 0.05, True, 0.001, 0.1, 0.001, 0.8)

                ' Create the rope
                Dim ropeSegmentCount As Integer = 30
                Dim ropeFixedSides As Integer = 4
                Dim ropeRadius As Single = 0.05
                Const ropeTexture As Integer = 30


                Dim r4 As Vector3 = VEC3(-4.6, 13.65, 5.2)
                Dim r3 As Vector3 = c_center + VEC3(0, 0.9, 0)
                ' ropeFixedSides goes into the RopeFaces parameter (4 faces). The pinned end
                ' is chosen by RopeSides.startSide, which fixes r4. The free end at r3, 0.9
                ' above the box centre, is then linked to the box with index -1.
                Dim acc_r As Integer = App_CreateRope(r4, r3, ropeSegmentCount, ropeFixedSides, ropeRadius, Bullet.RopeSides.startSide, Tex.Rope1, ropeTexture, 0.5, 20, 0.3)


                ' Tune the params for moving
                Bullet_SoftObj_TuneParams(acc_r, 0.5, 0.5, 0.01, 0.0001, 0.5, 0.3, 0.3, 0.1)

                ' Link the rope to the box
                Bullet_SoftObj_LinkToRigid(acc_r, -1, acc_c, False)

                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, -0.7, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create terrain
                CreateTerrain_Hill()


            Case 72
                ' ---------------------------------------------------------------------------
                '   Asta con due corde
                ' ---------------------------------------------------------------------------

                ' Create some walls
                App_CreateWall(VEC3(2, 0, 7), 5, CubeSize, ObjTypes.BOX)

                ' Create a moving object
                Dim ac_c As Integer : Dim c_center As Vector3 = VEC3(2, 1, 5)
                ac_c = App_CreateSimpleObject(c_center, VEC3(2, 2, 1.5), DrawTypes.BOX, ObjTypes.BOX, Sounds.SoundTypes.UseShape, 20, 0.05, True, 0.001, 0.001, 0.5, 0.8)

                ' Create the ropes
                Dim ropeSegmentCount As Integer = 30
                Dim ropeFixedSides As Integer = 4
                Dim ropeRadius As Single = 0.05
                Const ropeTexture As Integer = 30


                ' Left rope: create, tune and link to the bar
                Dim r_sx As Vector3 = VEC3(-4.6, 13.65, 5.2)
                Dim r_si As Vector3 = c_center + VEC3(-0.4, 0.9, 0)
                ' Both ropes follow the scene 71 pattern: top end pinned, ToPoint end linked
                ' to the bar with -1. Their lower ends are 0.8 apart across the bar's top.
                Dim acc_sx As Integer = App_CreateRope(r_sx, r_si, ropeSegmentCount, ropeFixedSides, ropeRadius, Bullet.RopeSides.startSide, Tex.Rope1, ropeTexture, 0.5, 10, 0.3)
                Bullet_SoftObj_TuneParams(acc_sx, 0.5, 0.5, 0.01, 0.0001, 0.5, 0.3, 0.3, 0.1)
                Bullet_SoftObj_LinkToRigid(acc_sx, -1, ac_c, False)

                ' Right rope: create, tune and link to the bar
                Dim r_dx As Vector3 = VEC3(6.9, 10.8, 4.1)
                Dim r_di As Vector3 = c_center + VEC3(+0.4, 0.9, 0)
                Dim acc_dx As Integer = App_CreateRope(r_dx, r_di, ropeSegmentCount, ropeFixedSides, ropeRadius, Bullet.RopeSides.startSide, Tex.Rope1, ropeTexture, 0.5, 10, 0.3)
                Bullet_SoftObj_TuneParams(acc_dx, 0.5, 0.5, 0.01, 0.0001, 0.5, 0.3, 0.3, 0.1)
                Bullet_SoftObj_LinkToRigid(acc_dx, -1, ac_c, False)


                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, -0.7, 0, BuildingSize, BuildingSize, BuildingSize)

                ' Create terrain
                CreateTerrain_Hill()

            Case 73
                ' ---------------------------------------------------
                '   Pendoli collegati in successione 
                ' ---------------------------------------------------
                DX_SetCamera(VEC3(-15.0, 5.0, -6.0), VEC3(-15, 4.5, 0))

                ' -------------------------------------------------
                ' Creazione del pendolo composto da: box - corda - barile
                ' -------------------------------------------------
                Dim position_c1, position_p1 As Vector3
                position_c1 = VEC3(-18, 8, 5)
                position_p1 = VEC3(-10, 8, 4)

                For i As Integer = 1 To 4
                    Dim acc_c, acc_p As Integer
                    Dim acc_cr As Integer
                    ' Each pass makes a box and a barrel joined by a rope with no fixed side,
                    ' so only the two links hold it. Node 0 goes to the box and -1 to the
                    ' barrel.
                    acc_c = App_CreateSimpleObject(position_c1, VEC3(0.9, 0.9, 0.9), DrawTypes.BOX, ObjTypes.BOX, Sounds.SoundTypes.UseShape, 5.0, 0.05, True, 0.001, 0.001, 0.5, 0.8)
                    acc_p = App_CreateSimpleObject(position_p1, VEC3(0.9, 0.9, 0.9), DrawTypes.BARREL, ObjTypes.CYLINDER, Sounds.SoundTypes.UseShape, 5.0, 0.05, True, 0.001, 0.001, 0.5, 0.8)

                    ' La corda DEVE COLLEGARE ENTRAMBI GLI OGGETTI ad ogni estremo
                    acc_cr = App_CreateRope(position_c1 + VEC3(0, 0.5, 0), position_p1 + VEC3(0, 0.3, 0), 30, 4, 0.05, Bullet.RopeSides.none, Tex.Rope1, 30, 0.5, 50, 0.15, 1, True)
                    Bullet_SoftObj_TuneParams(acc_cr, 0.9, 0.9, 0.02, 0.00001, 0.5, 0.99, 0.5, 0.9)
                    Bullet_SoftObj_LinkToRigid(acc_cr, 0, acc_c, False)
                    Bullet_SoftObj_LinkToRigid(acc_cr, -1, acc_p, False)

                    ' Each pair sits 2.0 above the previous one, giving four pairs at Y 8, 10,
                    ' 12 and 14.
                    position_c1.Y += 2.0
                    position_p1.Y += 2.0
                Next

                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, -0.7, 0, BuildingSize, BuildingSize, BuildingSize)

                ' create terrain
                CreateTerrain_Hill()


            Case 74
                ' ---------------------------------------------------
                '   Pendoli collegati al veicolo 
                ' ---------------------------------------------------
                DX_SetCamera(VEC3(0.0, 5.0, -12.0), VEC3(0, 4.5, 0))

                ' Create the Vehicle
                ControlType = ControlTypes.MoveVehicle
                Dim position_c0, position_p0 As Vector3
                position_c0 = VEC3(0, 0, 10)
                position_p0 = VEC3(-6, 0, 4)
                Dim acc_cr0 As Integer


                ' acc_car is the car's Objects_3D index and serves as the anchor for every
                ' rope in the loop.
                Dim acc_car As Integer = App_CreateCar(position_c0, MasterCar:=True)

                For i As Integer = 1 To 6

                    ' Create the barrel or the box
                    Dim acc_p As Integer
                    ' Loads 1 to 4 are barrels and 5 and 6 are boxes, spaced 2 apart in X from
                    ' -6 to +4.
                    If i < 5 Then
                        acc_p = App_CreateSimpleObject(position_p0, VEC3(0.5, 0.5, 0.5), DrawTypes.BARREL, ObjTypes.CYLINDER, Sounds.SoundTypes.UseShape, 5.0, 0.05, True, 0.001, 0.001, 0.5, 0.8)
                    Else
                        acc_p = App_CreateSimpleObject(position_p0, VEC3(0.5, 0.5, 0.5), DrawTypes.BOX, ObjTypes.BOX, Sounds.SoundTypes.UseShape, 5.0, 0.05, True, 0.001, 0.001, 0.5, 0.8)
                    End If
                    Bullet_Object_SetDamping(acc_p, 0.3, 0.01)

                    ' La corda DEVE COLLEGARE ENTRAMBI GLI OGGETTI ad ogni estremo
                    acc_cr0 = App_CreateRope(position_c0 + VEC3(-0.2, 0.25, -3), position_p0 + VEC3(0, 0.3, 0), 40, 4, 0.025, Bullet.RopeSides.none, Tex.Rope3, 30, 1, 2, 0.1)
                    ' Every rope starts at the same point, 3 behind and 0.25 above the car
                    ' origin, at (-0.2, 0.25, 7), so all six loads hang from one spot on the
                    ' car.
                    Bullet_SoftObj_TuneParams(acc_cr0, 0.99, 0.9, 0.01, 0.01, 0.5, 0.99, 0.3, 0.1)
                    Bullet_SoftObj_LinkToRigid(acc_cr0, 0, acc_car, False)
                    Bullet_SoftObj_LinkToRigid(acc_cr0, -1, acc_p, False)

                    position_p0.X += 2.0
                Next

                ' create terrain
                CreateTerrain_Hill()

                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, -0.7, 0, BuildingSize, BuildingSize, BuildingSize)

            Case 75

                ' ---------------------------------------------------
                ' Creazione delle culle - origine da ODE scene BALLS
                ' ---------------------------------------------------
                Dim distX As Single = 1.5
                Dim sph_size As Single = 1.3
                Dim ropeLen As Single = 7.0
                Dim a_displacement As Single = 6.0
                ' Five balls; only i = 0 is lifted.
                For i As Integer = 0 To 4

                    ' Misure per scene calibrate sulla scena ODE
                    ' ------------------------------------------
                    Dim pt1, pt2 As Vector3

                    ' ---------
                    ' Corde e sfere
                    '
                    ' 1.  Point for the rope top
                    pt1 = VEC3(-3.0 + i * distX, 9.5, 6.0)
                    ' The two rope tops are 6.8 apart in Z, with their midpoint at Z 9.4, the
                    ' Z at which the cradle mesh is placed below.
                    pt2 = VEC3(-3.0 + i * distX, 9.5, 12.8)


                    ' 2.  Point for the sphere center
                    Dim position_palla1 As Vector3
                    ' Each ball hangs ropeLen straight below the midpoint of its two rope
                    ' tops.
                    position_palla1 = (pt1 + pt2) * 0.5 + VEC3(0, -ropeLen, 0)
                    ' The first ball is lifted along its swing arc: moved a_displacement
                    ' sideways and raised by ropeLen - sqrt(ropeLen^2 - a_displacement^2), so
                    ' the rope length stays the same. Example: ropeLen 7 and a_displacement 6
                    ' give sqrt(13), about 3.606, so the ball rises about 3.394.
                    ' a_displacement must not exceed ropeLen, or Sqrt returns NaN.
                    If i = 0 Then position_palla1 = position_palla1 + VEC3(-(a_displacement), ropeLen - CSng(Math.Sqrt(ropeLen * ropeLen - a_displacement * a_displacement)), 0)

                    ' Punti per attaccare le funi: due corde per ogni palla
                    Dim r_i, r_d As Vector3
                    ' Both ropes of a ball end 0.1 either side of one point, so the pair forms
                    ' a V below the two tops.
                    r_i = position_palla1 - VEC3(0, 0, 0.1)
                    r_d = position_palla1 + VEC3(0, 0, 0.1)

                    ' Corde e sfere
                    Dim ac_1, ac_2 As Integer
                    ' 5 segments, 6 faces, radius 0.02. The two trailing False values keep
                    ' these thin ropes from casting or receiving shadows.
                    ac_1 = App_CreateRope(pt1, r_i, 5, 6, 0.02, Bullet.RopeSides.startSide, Tex.DefaultGrey, 30, 0.5, 30, 0.2, 1, False, False)
                    Bullet_SoftObj_TuneParams(ac_1, 1.0, 1.0, 0.0, 0.02, 0.5, 0.3, 0.3, 1.0)
                    ac_2 = App_CreateRope(pt2, r_d, 5, 6, 0.02, Bullet.RopeSides.startSide, Tex.DefaultGrey, 30, 0.5, 30, 0.2, 1, False, False)
                    Bullet_SoftObj_TuneParams(ac_2, 1.0, 1.0, 0.0, 0.02, 0.5, 0.3, 0.3, 1.0)
                    ' Ball parameters in order: mass 600, linear damping 0.0, angular damping
                    ' 0.5, restitution 1.0, friction 0.0. Its centre sits 0.5 below the rope
                    ' ends.
                    App_CreateSimpleObject(position_palla1 + VEC3(0, -0.5, 0), VEC3(sph_size, sph_size, sph_size), DrawTypes.BALL, ObjTypes.SPHERE, Sounds.SoundTypes.UseShape, 600, 0.05, True, 0.0, 0.5, 1.0, 0.0)
                    ' LastBtIndex is read right after App_CreateSimpleObject, so it names this
                    ' ball. Both ropes' ToPoint ends (-1) are linked to it.
                    Bullet_SoftObj_LinkToRigid(ac_1, -1, LastBtIndex, False)
                    Bullet_SoftObj_LinkToRigid(ac_2, -1, LastBtIndex, False)
                Next


                ' Create a static building
                CreateStaticObject(LoadMesh("Cradle.x", False), Tex.DefaultGrey, DrawTypes.CHROME, 0, 4.75, 9.4, 1.0, 0.85, 1.0)
                DX_SetCamera(VEC3(0.0, 4.0, -7.0), VEC3(0, 3, +6.0))

                ' create terrain
                CreateTerrain_Hill()
                CreateTerrain_Flat()

                App_CreateCar(VEC3(4, 0.3, 3), MasterCar:=True)

            Case 76
                ' ---------------------------------------------------
                '   Culla da 5 palline con corde da 2 estremi 
                ' ---------------------------------------------------
                Dim distX As Single = 0.3 : Dim sph_size As Single = 0.26
                Dim ropeLen As Single = 1.4 : Dim a_displacement As Single = 1.0

                For i As Integer = 0 To 4

                    ' ---------
                    ' Corde e sfere
                    Dim pt1, pt2 As Vector3

                    ' 1.  Point for the rope top
                    pt1 = VEC3(-0.6 + i * distX, 1.9, 1.2)
                    ' Rope tops are 1.36 apart with their midpoint at Z 1.88, where the cradle
                    ' mesh is placed.
                    pt2 = VEC3(-0.6 + i * distX, 1.9, 2.56)


                    ' 2.  Point for the sphere center
                    Dim position_palla1 As Vector3
                    position_palla1 = (pt1 + pt2) * 0.5 + VEC3(0, -ropeLen, 0)
                    ' Same lift as the large cradle: ropeLen 1.4 and a_displacement 1.0 give
                    ' sqrt(0.96), about 0.980, so the first ball rises about 0.420.
                    If i = 0 Then position_palla1 = position_palla1 + VEC3(-(a_displacement), ropeLen - CSng(Math.Sqrt(ropeLen * ropeLen - a_displacement * a_displacement)), 0)

                    ' Punti per attaccare le funi: due corde per ogni palla
                    Dim r_i, r_d As Vector3
                    r_i = position_palla1 - VEC3(0, 0, 0.02)
                    r_d = position_palla1 + VEC3(0, 0, 0.02)

                    ' Corde e sfere
                    Dim ac_1, ac_2 As Integer
                    ac_1 = App_CreateRope(pt1, r_i, 3, 6, 0.004, Bullet.RopeSides.startSide, Tex.DefaultGrey, 30, 0.5, 1.0, 0.2, 1, False, False)
                    Bullet_SoftObj_TuneParams(ac_1, 1.0, 1.0, 0.0, 0.02, 0.5, 0.3, 0.3, 1.0)
                    ac_2 = App_CreateRope(pt2, r_d, 3, 6, 0.004, Bullet.RopeSides.startSide, Tex.DefaultGrey, 30, 0.5, 1.0, 0.2, 1, False, False)
                    Bullet_SoftObj_TuneParams(ac_2, 1.0, 1.0, 0.0, 0.02, 0.5, 0.3, 0.3, 1.0)
                    App_CreateSimpleObject(position_palla1 + VEC3(0, -0.05, 0), VEC3(sph_size, sph_size, sph_size), DrawTypes.CHROME, ObjTypes.SPHERE, Sounds.SoundTypes.LittleSphere, 5.0, 0.04, True, 0.05, 0.5, 1.1, 0.0)
                    Bullet_SoftObj_LinkToRigid(ac_1, -1, LastBtIndex, False)
                    Bullet_SoftObj_LinkToRigid(ac_2, -1, LastBtIndex, False)
                Next


                ' Create a static building
                CreateStaticObject(LoadMesh("Cradle.x", False), Tex.DefaultGrey, DrawTypes.CHROME, 0, 0.95, 1.88, 0.2, 0.17, 0.2)
                DX_SetCamera(VEC3(0.0, 2.0, -2.0), VEC3(0, 1, +1.0))

                ' create terrain
                CreateTerrain_Hill()
                CreateTerrain_Flat()

                App_CreateCar(VEC3(4, 0.3, 3), MasterCar:=True)

            Case 77

                ' ---------------------------------------------------
                '   Culla da 5 palline leggere con corde da 1 segmento 
                ' ---------------------------------------------------
                Dim distX As Single = 0.15 : Dim sph_size As Single = 0.135
                Dim ropeLen As Single = 0.6 : Dim a_displacement As Single = 0.45

                For i As Integer = 0 To 4

                    ' ---------
                    ' Corde e sfere
                    Dim pt1, pt2 As Vector3

                    ' 1.  Point for the rope top
                    pt1 = VEC3(-0.3 + i * distX, 1.75, 0.6)
                    ' Midpoint Z is 0.94, matching the cradle mesh placement below.
                    pt2 = VEC3(-0.3 + i * distX, 1.75, 1.28)


                    ' 2.  Point for the sphere center
                    Dim position_palla1 As Vector3
                    position_palla1 = (pt1 + pt2) * 0.5 + VEC3(0, -ropeLen, 0)
                    ' ropeLen 0.6 and a_displacement 0.45 give sqrt(0.1575), about 0.397, so
                    ' the first ball rises about 0.203.
                    If i = 0 Then position_palla1 = position_palla1 + VEC3(-(a_displacement), ropeLen - CSng(Math.Sqrt(ropeLen * ropeLen - a_displacement * a_displacement)), 0)

                    ' Punti per attaccare le funi: due corde per ogni palla
                    Dim r_i, r_d As Vector3
                    r_i = position_palla1 - VEC3(0, 0, 0.01)
                    r_d = position_palla1 + VEC3(0, 0, 0.01)

                    ' Corde e sfere
                    Dim ac_1, ac_2 As Integer
                    ' Single-segment ropes; scene 78 uses three segments with extra per-rope
                    ' solver tuning instead.
                    ac_1 = App_CreateRope(pt1, r_i, 1, 6, 0.002, Bullet.RopeSides.startSide, Tex.DefaultGrey, 30, 0.5, 0.01, 0.001, 0, False, False)
                    Bullet_SoftObj_TuneParams(ac_1, 1.0, 1.0, 0.0, 0.02, 0.5, 0.3, 0.3, 1.0)
                    ac_2 = App_CreateRope(pt2, r_d, 1, 6, 0.002, Bullet.RopeSides.startSide, Tex.DefaultGrey, 30, 0.5, 0.01, 0.001, 0, False, False)
                    Bullet_SoftObj_TuneParams(ac_2, 1.0, 1.0, 0.0, 0.02, 0.5, 0.3, 0.3, 1.0)
                    App_CreateSimpleObject(position_palla1 + VEC3(0, -0.05, 0), VEC3(sph_size, sph_size, sph_size), DrawTypes.CHROME, ObjTypes.SPHERE, Sounds.SoundTypes.VeryLittleSphere, 1.0, 0.04, True, 0.0, 0.5, 1.0, 0.0)
                    Bullet_SoftObj_LinkToRigid(ac_1, -1, LastBtIndex, False)
                    Bullet_SoftObj_LinkToRigid(ac_2, -1, LastBtIndex, False)
                Next

                ' Mass 0, which Bullet treats as static.
                App_CreateSimpleObject(VEC3(0.0, 0.4, 1.0), VEC3(1.6, 0.8, 0.9), DrawTypes.TERRAIN_CASTLE, ObjTypes.BOX, Sounds.SoundTypes.UseShape, 0, 0.05, True, 0.05, 0.1, 0.5, 0.8)

                ' Create a static building
                CreateStaticObject(LoadMesh("Cradle.x", False), Tex.DefaultGrey, DrawTypes.CHROME, 0, 1.275, 0.94, 0.1, 0.085, 0.1)
                DX_SetCamera(VEC3(0.0, 2.0, -1.0), VEC3(0, 1, +1.0))

                ' create terrain
                CreateTerrain_Hill()
                CreateTerrain_Flat()

                App_CreateCar(VEC3(4, 0.3, 3), MasterCar:=True)

            Case 78
                ' ---------------------------------------------------
                '   Culla da 5 palline leggere con corde da 3 segmenti 
                ' ---------------------------------------------------
                Dim distX As Single = 0.15 : Dim sph_size As Single = 0.135
                Dim ropeLen As Single = 0.6 : Dim a_displacement As Single = 0.45

                For i As Integer = 0 To 4

                    ' ---------
                    ' Corde e sfere
                    Dim pt1, pt2 As Vector3

                    ' 1.  Point for the rope top
                    pt1 = VEC3(-0.3 + i * distX, 1.75, 0.6)
                    pt2 = VEC3(-0.3 + i * distX, 1.75, 1.28)


                    ' 2.  Point for the sphere center
                    Dim position_palla1 As Vector3
                    position_palla1 = (pt1 + pt2) * 0.5 + VEC3(0, -ropeLen, 0)
                    ' Same geometry as scene 77.
                    If i = 0 Then position_palla1 = position_palla1 + VEC3(-(a_displacement), ropeLen - CSng(Math.Sqrt(ropeLen * ropeLen - a_displacement * a_displacement)), 0)

                    ' Punti per attaccare le funi: due corde per ogni palla
                    Dim r_i, r_d As Vector3
                    r_i = position_palla1 - VEC3(0, 0, 0.01)
                    r_d = position_palla1 + VEC3(0, 0, 0.01)

                    ' Corde e sfere
                    Dim ac_1, ac_2 As Integer
                    ac_1 = App_CreateRope(pt1, r_i, 3, 6, 0.002, Bullet.RopeSides.startSide, Tex.DefaultGrey, 30, 0.5, 0.2, 0.001, 1, False, False)
                    Bullet_SoftObj_TuneParams(ac_1, 1.0, 1.0, 0.0, 0.02, 0.5, 0.3, 0.3, 1.0)
                    ' Each rope gets its own solver tuning, with 12 as the third value against
                    ' 2 in most other scenes.
                    Bullet_SoftObj_TuneSolverParams(ac_1, 1.0, 0, 12, 0, 4, 1.0)

                    ac_2 = App_CreateRope(pt2, r_d, 3, 6, 0.002, Bullet.RopeSides.startSide, Tex.DefaultGrey, 30, 0.5, 0.2, 0.001, 1, False, False)
                    Bullet_SoftObj_TuneParams(ac_2, 1.0, 1.0, 0.0, 0.02, 0.5, 0.3, 0.3, 1.0)
                    Bullet_SoftObj_TuneSolverParams(ac_2, 1.0, 0, 12, 0, 4, 1.0)
                    App_CreateSimpleObject(position_palla1 + VEC3(0, -0.05, 0), VEC3(sph_size, sph_size, sph_size), DrawTypes.CHROME, ObjTypes.SPHERE, Sounds.SoundTypes.VeryLittleSphere, 1.0, 0.04, True, 0.06, 0.5, 1.09, 0.0)
                    Bullet_SoftObj_LinkToRigid(ac_1, -1, LastBtIndex, False)
                    Bullet_SoftObj_LinkToRigid(ac_2, -1, LastBtIndex, False)
                Next

                App_CreateSimpleObject(VEC3(0.0, 0.4, 1.0), VEC3(1.6, 0.8, 0.9), DrawTypes.TERRAIN_CASTLE, ObjTypes.BOX, Sounds.SoundTypes.UseShape, 0, 0.05, True, 0.05, 0.1, 0.5, 0.8)

                ' Create a static building
                CreateStaticObject(LoadMesh("Cradle.x", False), Tex.DefaultGrey, DrawTypes.CHROME, 0, 1.275, 0.94, 0.1, 0.085, 0.1)
                DX_SetCamera(VEC3(0.0, 2.0, -1.0), VEC3(0, 1, +1.0))

                ' create terrain
                CreateTerrain_Hill()
                CreateTerrain_Flat()

                App_CreateCar(VEC3(4, 0.3, 3), MasterCar:=True)
            Case 79

            Case 70

            Case 81
                ' ---------------------------------------------------
                '   Corde pendenti
                ' ---------------------------------------------------
                DX_SetCamera(VEC3(0, 2, -3), VEC3(0, 3, 0))

                ' Create a long rope hanging from the building
                Dim r_top1 As Vector3 = VEC3(-4.6, 13.65, 5.2)
                Dim r_end1 As Vector3 = r_top1 + VEC3(-2, -12, -2)
                ' The long rope hangs from (-4.6, 13.65, 5.2), the same top point used by the
                ' other building ropes, with its lower end 12 down and 2 off in X and Z.
                Dim acc_r1 As Integer = App_CreateRope(r_top1, r_end1, 31, 4, 0.2, Bullet.RopeSides.startSide, Tex.Panels_Wood_H, 30, 0.5, 10, 0.2)
                Bullet_SoftObj_TuneParams(acc_r1, 0.99, 0.5, 0.01, 0.0001, 0.5, 1.0, 0.3, 0.1)

                ' Create a short rope
                Dim r_top2 As Vector3 = VEC3(0.3, 5, 0)
                Dim r_end2 As Vector3 = r_top2 + VEC3(1, -2.5, 1)
                Dim acc_r2 As Integer = App_CreateRope(r_top2, r_end2, 5, 6, 0.2, Bullet.RopeSides.startSide, Tex.CastleTiles, 30, 0.5, 10, 0.2)
                Bullet_SoftObj_TuneParams(acc_r2, 0.99, 0.5, 0.01, 0.0001, 0.5, 1.0, 0.3, 0.1)

                ' Create a static building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, Bullet.DrawTypes.MILL, 0, -0.7, 0, BuildingSize, BuildingSize, BuildingSize)

                ' create terrain
                CreateTerrain_Hill()


            ' -----------------------------------------------------------------------
            '   Paracadute
            ' -----------------------------------------------------------------------

            Case 82

            Case 83

            Case 84

            Case 85

            Case 86

            Case 87

            Case 88

            Case 89
                ' ---------------------------------------------------
                '   Paracadute con ancore rigide
                ' ---------------------------------------------------

                ' Create the parachutes
                Dim appPar1 As Integer = App_CreateParachute(VEC3(0, 70, +5), False)

                ' I want always look at the first parachute
                LookAtObjectIndex = appPar1

                ' Second parachute; LookAtObjectIndex stays on the first one's box.
                App_CreateParachute(VEC3(-5, 70, -5), False)

                ' Create a building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, DrawTypes.MILL, 0, -0.7, 0, BuildingSize, BuildingSize, BuildingSize)

                ' create terrain
                CreateTerrain_Hill()

            Case 80
                ' ---------------------------------------------------
                '   Paracadute-corde-body  chain
                ' ---------------------------------------------------

                ' Create the parachute
                Dim appPar1 As Integer = App_CreateParachute(VEC3(0, 70, +5), True)

                ' I want always look at the first parachute
                LookAtObjectIndex = appPar1


                ' With True, the ropes join the cloth directly instead of going through rigid
                ' anchors.
                App_CreateParachute(VEC3(-5, 70, -5), True)


                ' Create a building
                CreateStaticObject(Meshes.Scene, Tex.Panels_Wood_H, DrawTypes.MILL, 0, -0.7, 0, BuildingSize, BuildingSize, BuildingSize)

                ' create terrain
                CreateTerrain_Hill()

            Case 91 ' Castello 
                ' --------------------------------------------------------------------
                '   Castello con torri, merlature e ponte a traliccio
                ' --------------------------------------------------------------------
                ' Camera position and orientation
                DX_SetCamera(VEC3(0.0, 7.0, -10.0), VEC3(0, 7, 0))

                ' Create a castle
                App_CreateCastle(Matrix.Scaling(1.0, 1.0, 1.0) * Matrix.RotationY(0.4) * Matrix.Translation(10, 0, +25))

                ' Create terrain (Hills land)
                ExMeshes.CastleTerrain.mtx = Matrix.RotationY(0.4) * Matrix.Translation(10, 0, +25)
                ' The terrain's mtx must be set before this call, because
                ' App_CreateTerrain_FromExtMesh builds the collision shape from exMesh.mtx. It
                ' uses the same 0.4 rotation and translation as the castle, so the two line
                ' up.
                App_CreateTerrain_FromExtMesh(ExMeshes.CastleTerrain, DrawTypes.TERRAIN_CASTLE, ObjTypes.GENERIC)

                ' create the vehicle 
                App_CreateCar(VEC3(4, 0.3, 4), MasterCar:=True)


            Case 92 ' Castello in alta definizione
                ' -----------------------------------------------------------------------------------------------
                '   Castello con torri, merlature e ponte a traliccio per il test della riflessione delle palle
                ' -----------------------------------------------------------------------------------------------
                ' Camera position and orientation
                DX_SetCamera(VEC3(0.0, 7.0, -10.0), VEC3(0, 7, 0))

                ' Create terrain
                ExMeshes.CastleTerrain.mtx = Matrix.RotationY(0.4) * Matrix.Translation(10, 0, +25)
                App_CreateTerrain_FromExtMesh(ExMeshes.CastleTerrain, DrawTypes.TERRAIN_CASTLE, ObjTypes.GENERIC)

                ' Create a static high definition castle
                Dim m As Matrix = Matrix.Scaling(1, 1, 1) * Matrix.RotationY(0.4) * Matrix.Translation(10, 0.05, +25)
                ' Each castle scene loads a different file (150, 250 or 500) with the same
                ' matrix, lifted 0.05 above the terrain.
                Dim fn As String : fn = MediaPath & "xFiles\Castle\Castle_150.x"
                LoadMultimeshFile(fn, m, True, DrawTypes.CASTLE, ObjTypes.GENERIC, Sounds.SoundTypes.Castle)
                Bullet_SetDeactivationSpeed(0.05)


            Case 93 ' Castello in alta definizione con veicolo
                ' -----------------------------------------------------------------------------------------------
                '   Castello con torri, merlature e ponte a traliccio per il test della riflessione delle palle
                ' -----------------------------------------------------------------------------------------------
                ' Camera position and orientation
                DX_SetCamera(VEC3(0.0, 7.0, -10.0), VEC3(0, 7, 0))

                ' Create terrain (Hills land)
                ExMeshes.CastleTerrain.mtx = Matrix.RotationY(0.4) * Matrix.Translation(10, 0, +25)
                App_CreateTerrain_FromExtMesh(ExMeshes.CastleTerrain, DrawTypes.TERRAIN_CASTLE, ObjTypes.GENERIC)

                ' Create an high definition castle
                Dim m As Matrix = Matrix.Scaling(1, 1, 1) * Matrix.RotationY(0.4) * Matrix.Translation(10, 0.05, +25)
                Dim fn As String : fn = MediaPath & "xFiles\Castle\Castle_250.x"
                LoadMultimeshFile(fn, m, True, DrawTypes.CASTLE, ObjTypes.GENERIC, Sounds.SoundTypes.Castle)
                ' Set the deactivation speed
                Bullet_SetDeactivationSpeed(0.05)

                App_CreateCar(VEC3(0.0, 2.0, 0.0), MasterCar:=True)

            Case 94 ' Castello in alta definizione
                ' -----------------------------------------------------------------------------------------------
                '   Castello con torri, merlature e ponte a traliccio per il test della riflessione delle palle
                ' -----------------------------------------------------------------------------------------------
                ' Camera position and orientation
                DX_SetCamera(VEC3(0.0, 7.0, -10.0), VEC3(0, 7, 0))

                ' Create terrain
                ExMeshes.CastleTerrain.mtx = Matrix.RotationY(0.4) * Matrix.Translation(10, 0, +25)
                App_CreateTerrain_FromExtMesh(ExMeshes.CastleTerrain, DrawTypes.TERRAIN_CASTLE, ObjTypes.GENERIC)

                ' Create a static high definition castle
                Dim m As Matrix = Matrix.Scaling(1, 1, 1) * Matrix.RotationY(0.4) * Matrix.Translation(10, 0.05, +25)
                Dim fn As String : fn = MediaPath & "xFiles\Castle\Castle_500.x"
                LoadMultimeshFile(fn, m, True, DrawTypes.CASTLE, ObjTypes.GENERIC, Sounds.SoundTypes.Castle)
                Bullet_SetDeactivationSpeed(0.05)

            Case 95 ' Ragno
                ' -----------------------------------------------------------------------------------------------
                '   Modello di ragno sul terreno del castello
                ' -----------------------------------------------------------------------------------------------
                ' Camera position and orientation
                DX_SetCamera(VEC3(0.0, 7.0, -10.0), VEC3(0, 7, 0))

                ' Create terrain
                ExMeshes.CastleTerrain.mtx = Matrix.RotationY(0.4) * Matrix.Translation(10, 0, +25)
                App_CreateTerrain_FromExtMesh(ExMeshes.CastleTerrain, DrawTypes.TERRAIN_CASTLE, ObjTypes.GENERIC)

                ' Create some objects composing a spider
                Dim multimeshFilePath As String = ExtraMediaPath & "anim_ragno OK.x"
                Dim m As Matrix = Matrix.Scaling(1, 1, 1) * Matrix.RotationY(0.4) * Matrix.Translation(0, 10, +10)
                LoadMultimeshFile(multimeshFilePath, m, False, DrawTypes.GENERIC, ObjTypes.GENERIC, Sounds.SoundTypes.LittleSphere)
            Case 96 ' Moto
                ' -----------------------------------------------------------------------
                '   Motocicletta sul terreno del castello
                ' -----------------------------------------------------------------------
                ' Camera position and orientation
                DX_SetCamera(VEC3(0.0, 7.0, -10.0), VEC3(0, 7, 0))

                ' Create terrain
                ExMeshes.CastleTerrain.mtx = Matrix.RotationY(0.4) * Matrix.Translation(10, 0, +25)
                App_CreateTerrain_FromExtMesh(ExMeshes.CastleTerrain, DrawTypes.TERRAIN_CASTLE, ObjTypes.GENERIC)

                ' Create a motor cycle
                Dim multimeshFilePath As String = ExtraMediaPath & "\moto2.x"
                ' Scale 3.5 and a RotationY of 1 radian.
                Dim mt As Matrix = Matrix.Scaling(3.5, 3.5, 3.5) * Matrix.RotationY(1) * Matrix.Translation(0, 6, -2)
                LoadMultimeshFile(multimeshFilePath, mt, False, DrawTypes.GENERIC, ObjTypes.GENERIC, Sounds.SoundTypes.LittleSphere)

            Case 97
                ' -----------------------------------------------------------------------------------------------
                '   Eiffel 
                ' -----------------------------------------------------------------------------------------------

                ' Camera position and orientation
                DX_SetCamera(VEC3(-250.0, 50.0, 450.0), VEC3(-20, 7, 0))

                ' Create an Eiffel
                App_CreateEiffel(Matrix.Scaling(1.0, 1.0, 1.0) * Matrix.RotationY(0.4) * Matrix.Translation(10, 150, +150))

                ' Create terrain (Island land)
                CreateTerrain_Island()


                ' create the vehicle 
                App_CreateCar(VEC3(4, 0.3, 4), MasterCar:=True)


            Case 98
                ' -----------------------------------------------------------------------------------------------
                '   Eiffel e Castello
                ' -----------------------------------------------------------------------------------------------

                ' Camera position and orientation
                DX_SetCamera(VEC3(-250.0, 50.0, 450.0), VEC3(-20, 7, 0))

                ' Create a castle
                App_CreateCastle(Matrix.Scaling(1.0, 1.0, 1.0) * Matrix.RotationY(3) * Matrix.Translation(-270, 26, +360))

                ' Create an Eiffel
                App_CreateEiffel(Matrix.Scaling(1.0, 1.0, 1.0) * Matrix.RotationY(0.4) * Matrix.Translation(10, 150, +150))

                ' Create terrain (Island land)
                CreateTerrain_Island()

            Case 99
                ' ---------------------------------------------------------------------------
                '   Stack of cilinders
                ' ---------------------------------------------------------------------------

                ' Create a chain of cilinders on an hill
                App_CreateObjectChain(VEC3(14.0, 13.0, 5.0), 7, ObjTypes.CYLINDER)

                ' Create terrain
                CreateTerrain_Hill()

        End Select


        ' Add a cilinder pyramid on a flat floor (only if no solid objects has been created)
        If LastBtIndex < 0 Then
            ' LastBtIndex is still -1 only when the chosen case created no physics body, as in
            ' the empty cases. Those scenes get this default cylinder pyramid and flat floor
            ' instead.
            App_CreatePyramid(VEC3(4, 0, -2), 2, CylinderSize, ObjTypes.CYLINDER)
            SphereSize.X *= 1.5

            ' Create terrain
            CreateTerrain_Flat()
        End If

        ' Create projectiles (except in pictures mode)
        If App_CurrentScene <> 99 Then
            ' Projectiles are created after every scene object, so their indices form one
            ' contiguous block at the end. The camera body follows them and overwrites
            ' LastBtIndex.
            App_CreateShootSpheres()
            App_CreateObjectCamera()
        Else
            ' Scene 99 still calls this so the projectile range is reset to an empty one for
            ' this scene; no camera body is created.
            App_CreateShootSpheres(0, False)
        End If

        ' Add scene description in the title
        If d <> "" Then
            ' Shows either the scene description in d or the help text.
            Form1.Label99.Text = d
        Else
            Form1.Label99.Text = " Press ""H"" for help, ""F"" to toggle and ""ESC"" to close full screen."
        End If

        ' Set shadow mesh (SAME FOR ALL OBJECTS)
        DX_SetMovingObjectsMeshIndex(DirectX.DEBUG_HiQuality)

        ' Calculate all bounding boxes
        DX_CalculateBoundingBoxForAllObjects()


    End Sub

    ' ======================================================================================
    '   Create a new 3D object. The parameters of this function should not be changed,
    '       because several other functions call this one and pass their params.
    ' ======================================================================================

    '  (Overload with BULLET params)
    Private Function App_Create3dObject(ByVal btIndex As Integer, _
                                        ByVal mtx As Matrix, _
                                        ByVal msh As Microsoft.DirectX.Direct3D.Mesh, _
                                        ByVal tex As Microsoft.DirectX.Direct3D.Texture, _
                                        ByVal drawType As DrawTypes, _
                                        ByVal objType As ObjTypes, _
                                        ByVal soundType As BraviMex.Sounds.SoundTypes, _
                                        ByVal IsMovingObject As Boolean, _
                                        ByVal ShadowCaster As Boolean, _
                                        ByVal ShadowReceiver As Boolean) As Integer

        ' Expand the array of Objects_3D()
        ' Init all params to 0 or nothing
        Dim newIndex As Integer = UBound(Objects_3D) + 1
        ' newIndex is UBound + 1, so indices follow creation order and start at 0 on the empty
        ' array. ReDim Preserve copies the whole array into a new one on every call. The index
        ' stays valid until InitObjects empties the array again.
        ReDim Preserve Objects_3D(newIndex)
        With Objects_3D(newIndex)
            .BulletIndex = btIndex

            ' Move or assign matrix and mesh
            .MeshX.mtx = mtx
            ' Mesh is a reference type, so objects built from a shared mesh such as
            ' Meshes.Scene or ExMeshes.CarBody.msh all hold the same instance.
            .MeshX.msh = msh
            .Texture = tex

            ' Shape Type coming from bullet (to redraws the object in the time callback)
            .DrawType = drawType
            .ObjType = objType

            ' Sound Type
            .SoundType = soundType

            .IsMovingObject = IsMovingObject

            ' Shadow Parameters 
            .ShadowCaster = ShadowCaster
            .ShadowReceiver = ShadowReceiver

        End With
        ' Return the new index
        Return newIndex

    End Function

    '  (Overload with extended Mesh)
    Private Function App_Create3dObject(ByVal btIndex As Integer, _
                                        ByVal exMesh As ExtendedMeshStruct, _
                                        ByVal drawType As DrawTypes, _
                                        ByVal objType As ObjTypes, _
                                        ByVal soundType As BraviMex.Sounds.SoundTypes, _
                                        ByVal IsMovingObject As Boolean, _
                                        ByVal ShadowCaster As Boolean, _
                                        ByVal ShadowReceiver As Boolean) As Integer

        ' Expand the array of Objects_3D()
        ' Init all params to 0 or nothing
        Dim newIndex As Integer = UBound(Objects_3D) + 1
        ReDim Preserve Objects_3D(newIndex)
        With Objects_3D(newIndex)
            .BulletIndex = btIndex

            ' Move or assign matrix and mesh
            .MeshX = exMesh

            ' Shape Type coming from bullet (to redraws the object in the time callback)
            .DrawType = drawType
            .ObjType = objType

            ' Sound Type
            .SoundType = soundType

            .IsMovingObject = IsMovingObject

            ' Shadow Parameters 
            .ShadowCaster = ShadowCaster
            .ShadowReceiver = ShadowReceiver

        End With
        ' Return the new index
        Return newIndex

    End Function

    Private Sub App_CreateObjectCamera()
        ' A unit box of mass 1 at the camera position. DISABLE_DEACTIVATION keeps it from
        ' being put to sleep while it is still; it has low friction and no bounce.
        LastBtIndex = Bullet_CreateSimpleObject(DirectX.Camera.Pos, VEC3(1, 1, 1), Bullet.ObjTypes.BOX, 1, 0.05, True)
        Bullet_Object_SetFriction(LastBtIndex, 0.001)
        Bullet_Object_SetRestitution(LastBtIndex, 0.0)
        Bullet_Object_SetActivationState(LastBtIndex, Bullet.ActivationState.DISABLE_DEACTIVATION)

        ' The camera entry has no mesh or texture and neither casts nor receives shadows;
        ' CameraIndex points at it.
        CameraIndex = App_Create3dObject(LastBtIndex, Matrix.Identity, Nothing, Nothing, Bullet.DrawTypes.CAMERA, Bullet.ObjTypes.GENERIC, Sounds.SoundTypes.NoSound, True, False, False)
    End Sub

    Private Function CreateTerrain_Flat() As Integer
        ' ----------------------------------------------
        '   Create a FlatPlane
        ' ----------------------------------------------

        ' Create matrix
        Dim mtx As Matrix
        ' Translation by zero times unit scaling is the identity matrix.
        mtx = Matrix.Translation(VEC3(0, 0, 0)) _
             * Matrix.Scaling(VEC3(1, 1, 1))

        ' Create bullet shape and 3D object
        LastBtIndex = Bullet_CreateFlatPlane(0)
        Bullet_Object_SetRestitution(LastBtIndex, 0.5)
        Bullet_Object_SetFriction(LastBtIndex, 1)
        CreateTerrain_Flat = App_Create3dObject(LastBtIndex, mtx, Meshes.TerrainFlat, Nothing, Bullet.DrawTypes.TERRAIN_FLAT, Bullet.ObjTypes.GENERIC, Sounds.SoundTypes.NoSound, False, False, True)
    End Function

    Private Function CreateTerrain_Island() As Integer
        ' ----------------------------------------------
        '   Create an Island
        ' ----------------------------------------------

        ' Create matrix
        Dim mtx As Matrix
        ' DirectX matrices apply left to right to row vectors. The translation here happens
        ' first, then it is rotated by -2 radians and scaled by (2, 1, 2), so the island does
        ' not end up at (-105, 33.65, 270). The hill below uses the usual scale, rotate,
        ' translate order.
        mtx = Matrix.Translation(VEC3(-105, 33.65F, 270)) _
            * Matrix.RotationY(-2)
        ' Because scaling comes last, it also doubles the translated offset in X and Z.
        mtx *= Matrix.Scaling(2, 1, 2)


        ' Create bullet shape and 3D object
        LastBtIndex = Bullet_CreateObjectFromMesh(Meshes.Terrain2, mtx, Bullet.CollisionShapeTypes.TRIANGLE_MESH_SHAPE, 0, 0.05, True)
        ' The collision mesh and the drawn mesh use the same matrix, so they coincide. Mass 0
        ' makes the terrain static.
        Bullet_Object_SetRestitution(LastBtIndex, 0.5)
        Bullet_Object_SetFriction(LastBtIndex, 1)
        CreateTerrain_Island = App_Create3dObject(LastBtIndex, mtx, Meshes.Terrain2, Nothing, Bullet.DrawTypes.TERRAIN_FLAT, Bullet.ObjTypes.GENERIC, Sounds.SoundTypes.NoSound, False, False, True)
    End Function

    Private Function CreateTerrain_Hill() As Integer
        ' ----------------------------------------------
        '   Create an Hill
        ' ----------------------------------------------

        ' Create matrix
        Dim sc, rt, tr As Matrix
        sc = Matrix.Scaling(0.5, 1, 0.5)
        rt = Matrix.RotationY(-1)
        tr = Matrix.Translation(0, -8, +230)
        ' Scale, rotate, translate: a half-size hill turned -1 radian and placed at (0, -8,
        ' 230). The matrix is written into the shared ExMeshes.TerrainHill, which
        ' App_CreateTerrain_FromExtMesh reads for both shape and drawing.
        ExMeshes.TerrainHill.mtx = sc * rt * tr

        ' Create bullet shape and 3D object (it is not a generic mesh)
        CreateTerrain_Hill = App_CreateTerrain_FromExtMesh(ExMeshes.TerrainHill, Bullet.DrawTypes.TERRAIN_MESH, Bullet.ObjTypes.GENERIC)
    End Function

    ''' <summary>
    ''' Applies scale, then rotation about Y, then translation.
    ''' </summary>
    Private Function CreateStaticObject(ByVal _Mesh As Microsoft.DirectX.Direct3D.Mesh, _
                                        ByVal Tex As Microsoft.DirectX.Direct3D.Texture, _
                                        ByVal drawType As Bullet.DrawTypes, _
                                        Optional PositionX As Single = 0, _
                                        Optional PositionY As Single = 0, _
                                        Optional PositionZ As Single = 0, _
                                        Optional SizeX As Single = 1, _
                                        Optional SizeY As Single = 1, _
                                        Optional SizeZ As Single = 1, _
                                        Optional RotationY As Single = 0 _
                                        ) As Integer
        ' ----------------------------------------------
        '   Create a static object
        ' ----------------------------------------------
        Dim mtx As Matrix = Matrix.Scaling(SizeX, SizeY, SizeZ) _
                          * Matrix.RotationY(RotationY) _
                          * Matrix.Translation(PositionX, PositionY, PositionZ)
        ' Mass 0, which Bullet treats as static. The drawn object gets the same mtx, so shape
        ' and image coincide.
        LastBtIndex = Bullet_CreateObjectFromMesh(_Mesh, mtx, Bullet.CollisionShapeTypes.TRIANGLE_MESH_SHAPE, 0, 0.05, True)
        Bullet_Object_SetRestitution(LastBtIndex, 0.5)
        Bullet_Object_SetFriction(LastBtIndex, 1)
        ' Static objects both cast and receive shadows, unlike the terrains.
        CreateStaticObject = App_Create3dObject(LastBtIndex, mtx, _Mesh, Tex, drawType, Bullet.ObjTypes.GENERIC, Sounds.SoundTypes.NoSound, False, True, True)
    End Function

    ''' <summary>
    ''' Creates one physics body and one Objects_3D entry. Returns the Objects_3D index and
    ''' leaves the physics index in LastBtIndex.
    ''' </summary>
    Friend Function App_CreateSimpleObject(ByVal Position As Vector3, ByVal ShapeSize As Vector3, _
                                            ByVal drawType As DrawTypes, _
                                            ByVal Shape As ObjTypes, _
                                            Optional ByVal SoundType As BraviMex.Sounds.SoundTypes = Sounds.SoundTypes.UseShape, _
                                            Optional ByVal Mass As Single = 1, _
                                            Optional ByVal Margin As Single = 0.05, _
                                            Optional ByVal Activated As Boolean = True, _
                                            Optional ByVal LinearDamping As Single = 0.05, _
                                            Optional ByVal AngularDamping As Single = 0.1, _
                                            Optional ByVal Restitution As Single = 0.5, _
                                            Optional ByVal Friction As Single = 0.8 _
                                            ) As Integer

        ' Inside this function ShapeSize is the Vector3 parameter, which hides the module
        ' constant of the same name. The same applies in App_CreateWall and App_CreatePyramid.
        LastBtIndex = Bullet_CreateSimpleObject(Position, ShapeSize, Shape, Mass, Margin, Activated)
        ' ----------------------------------------------
        Bullet_Object_SetDamping(LastBtIndex, LinearDamping, AngularDamping)
        Bullet_Object_SetRestitution(LastBtIndex, Restitution)
        Bullet_Object_SetFriction(LastBtIndex, Friction)

        ' UseShape is resolved from the physics shape; any shape other than box, sphere or
        ' cylinder keeps UseShape.
        If SoundType = Sounds.SoundTypes.UseShape Then
            Select Case Shape
                Case ObjTypes.BOX : SoundType = Sounds.SoundTypes.Box
                Case ObjTypes.SPHERE : SoundType = Sounds.SoundTypes.Sphere
                Case ObjTypes.CYLINDER : SoundType = Sounds.SoundTypes.Cylinder
            End Select
        End If
        ' The matrix is read back from the physics body at creation. Everything made here is
        ' registered as moving, including mass-0 bodies.
        App_CreateSimpleObject = App_Create3dObject(LastBtIndex, Bullet_Object_GetMatrixScaled(LastBtIndex), Nothing, Nothing, drawType, Shape, SoundType, True, True, True)
    End Function

    Private Sub App_CreateObjectChain(position As Vector3, nBox As Integer, shape As ObjTypes, Optional appended As Boolean = True)
        ' -------------------------------------------------------------------------
        '   Create a chain with a fixed cylinder or box on the first cube
        ' -------------------------------------------------------------------------

        Dim asize As Single
        Dim appDrw As Bullet.DrawTypes
        Dim appSize As Vector3

        ' Create the objects
        If shape = ObjTypes.CYLINDER Then
            appSize = CylinderSize
            appDrw = DrawTypes.BARREL
        Else
            appSize = CubeSize
            appDrw = DrawTypes.BOX
        End If
        ' The first element is always a CubeSize box, whatever shape is requested. When
        ' appended is True it is pinned to a fixed point and carries the rest of the chain.
        ' Its sleeping thresholds and pin are set on the next lines, while LastBtIndex still
        ' names it.
        App_CreateSimpleObject(position, CubeSize, DrawTypes.BOX, ObjTypes.BOX, Sounds.SoundTypes.UseShape, 10, 0.05, True, 0.05, 0.1, 0.5, 0.8)

        ' Set low sleeping thresholds
        Bullet_Object_SetSleepingThresholds(LastBtIndex, 0.01, 0.01)

        ' if appended add fix contraint on first Box
        If appended Then Bullet_Constraint_ObjectPoint(LastBtIndex, VEC3(0, 2, 0))

        ' Vertical spacing uses 85% of the link height plus 0.5 of slack. Example: box links
        ' (height 0.95) use a pivot offset of 0.8075, and each step moves 1.3075 down and 0.3
        ' along -X. Cylinder links (height 1.33) use 1.1305 and step 1.6305 down.
        asize = appSize.Y * 0.85F
        For i As Integer = 1 To nBox
            position += VEC3(-0.3, -(asize + 0.5F), 0)
            App_CreateSimpleObject(position, appSize, appDrw, shape, Sounds.SoundTypes.UseShape, 10, 0.05, True, 0.05, 0.1, 0.5, 0.8)
            ' LastBtIndex - 1 is the physics index of the link created in the previous pass,
            ' or of the anchor box on the first pass, so each new link is pinned to the one
            ' above it. This relies on every App_CreateSimpleObject call making exactly one
            ' physics body with consecutive indices.
            Bullet_Constraint_ObjectPointObject(LastBtIndex - 1, LastBtIndex, VEC3(0, -0.5, 0), VEC3(0, asize, 0))
        Next

    End Sub


    Private Sub App_CreateWall(Position As Vector3, StackSize As Integer, ShapeSize As Vector3, Shape As ObjTypes, Optional Activated As Boolean = True)
        ' -----------------------------------------------------------------
        '   Create a Wall of Boxes or Cylinders
        ' -----------------------------------------------------------------
        Dim ShapePos As Vector3
        Dim DrawType As Bullet.DrawTypes
        If Shape = ObjTypes.CYLINDER Then DrawType = DrawTypes.BARREL Else DrawType = DrawTypes.BOX
        ShapePos.Z = 0

        ' Level
        ShapePos.Y = ShapeSize.Y / 2
        ' Each level has one shape fewer, so a wall of N makes N(N+1)/2 shapes; N = 6 gives
        ' 21. The first level's centres are at half height, so the bottom rests on Position.Y.
        Do While StackSize > 0

            ' Crete all Shapes of this level
            ShapePos.X = -StackSize * ShapeSize.X / 2
            ' A row of n shapes starts at -n*w/2, so each level is shifted half a width
            ' against the one below. Example: with w = 0.95, 3 shapes sit at X -1.425, -0.475,
            ' 0.475, and the next row of 2 at -0.95 and 0.
            For s = 0 To StackSize - 1
                App_CreateSimpleObject(Position + ShapePos, ShapeSize, DrawType, Shape, Sounds.SoundTypes.UseShape, 10, 0.05, Activated, 0.05, 0.1, 0.5, 0.8)
                ' LastBtIndex is read immediately after creation, so it names the shape just
                ' made.
                Bullet_Object_SetAdditionalDamping(LastBtIndex, 0.8, 0.8, 0.02, 0.8)
                ShapePos.X += ShapeSize.X
            Next

            ' Continue with the next level 
            ShapePos.Y += ShapeSize.Y
            StackSize -= 1
        Loop
    End Sub

    Private Sub App_CreatePyramid(Position As Vector3, StackSize As Integer, ShapeSize As Vector3, Shape As ObjTypes, Optional Activated As Boolean = True)
        ' -----------------------------------------------------------------
        '   Create a Pyramid of Boxes or Cylinders
        ' -----------------------------------------------------------------
        Dim ShapePos As Vector3
        Dim DrawType As Bullet.DrawTypes
        If Shape = ObjTypes.CYLINDER Then DrawType = DrawTypes.BARREL Else DrawType = DrawTypes.BOX

        ' Level
        ShapePos.Y = ShapeSize.Y / 2
        ' Each level is an n x n square that shrinks by one per level, so N levels make the
        ' sum of squares; N = 3 gives 9 + 4 + 1 = 14 shapes.
        Do While StackSize > 0

            ' Crete all Shapes of this level
            ShapePos.Z = -StackSize * ShapeSize.Z / 2
            For k = 0 To StackSize - 1
                ' X restarts for every row of the level, while Z advances one depth per row.
                ShapePos.X = -StackSize * ShapeSize.X / 2
                For s = 0 To StackSize - 1
                    App_CreateSimpleObject(Position + ShapePos, ShapeSize, DrawType, Shape, Sounds.SoundTypes.UseShape, 10, 0.05, Activated, 0.05, 0.1, 0.5, 0.8)
                    Bullet_Object_SetAdditionalDamping(LastBtIndex, 0.8, 0.8, 0.02, 0.8)
                    ShapePos.X += ShapeSize.X
                Next
                ShapePos.Z += ShapeSize.Z
            Next

            ' Continue with the next level 
            ShapePos.Y += ShapeSize.Y
            StackSize -= 1
        Loop
    End Sub

    Private Sub App_CreateShootSpheres(Optional ByVal numSpheres As Integer = 20, Optional ByVal Activated As Boolean = False)
        ' --------------------------------------------------------------------------------------------------
        '   Create spheres to be shooted
        ' --------------------------------------------------------------------------------------------------
        ShootSpheres_First = UBound(Objects_3D) + 1
        ' ShootSpheres_First is the index the next App_Create3dObject call will return,
        ' because each App_CreateSimpleObject call below appends exactly one entry. The range
        ' is inclusive. Example: with 120 objects already created and the default 20 spheres,
        ' First is 120 and Last is 139. With numSpheres = 0, Last is First - 1 and the range
        ' is empty.
        ShootSpheres_Last = ShootSpheres_First + numSpheres - 1

        ' Create the spheres
        For i As Integer = 0 To numSpheres - 1
            ' The spheres are placed far away at (-200, -200, i * 5), 5 apart along Z, and are
            ' created inactive unless Activated is passed as True.
            App_CreateSimpleObject(Functions.VEC3(-200, -200, i * 5), SphereSize, DrawTypes.BALL, ObjTypes.SPHERE, Sounds.SoundTypes.UseShape, 10, 0.05, Activated, 0.1, 0.5, 0.5, 0.8)
            ' ShootSpheres_First + i is this sphere's own entry only as long as nothing
            ' between these two lines appends to Objects_3D.
            Objects_3D(ShootSpheres_First + i).Shooted = True
        Next
    End Sub

    Private Function App_CreateCar(ByVal Position As Vector3, Optional ByVal RotationX As Single = 0, Optional ByVal RotationY As Single = 0, Optional ByVal RotationZ As Single = 0, Optional ScaleX As Single = 1, Optional ScaleY As Single = 1, Optional ScaleZ As Single = 1, Optional ByVal MasterCar As Boolean = True) As Integer
        ' -------------------------------------------------------------------------------------
        '   Create the Car
        ' -------------------------------------------------------------------------------------

        ' Calculate the 3D object matrix
        Dim mtx As Matrix
        ' RotationYawPitchRoll takes yaw (about Y), then pitch (about X), then roll (about Z),
        ' which is why RotationY is passed first. Scaling comes after rotation, so it acts
        ' along world axes.
        mtx = Matrix.RotationYawPitchRoll(RotationY, RotationX, RotationZ) _
            * Matrix.Scaling(ScaleX, ScaleY, ScaleZ) _
            * Matrix.Translation(Position)

        ' Create the vehicle
        Const vehicleMass As Single = 500
        ' ddx is the half track of all four wheels. Front wheels sit at Z +2.1 (ddz) and rear
        ' wheels at Z -0.7 (-ddx).
        Const ddx As Single = 0.7 : Const ddz As Single = 2.1
        LastBtIndex = Bullet_CreateVehicle(ExMeshes.CarBody.msh, VEC3(0, 0.2, 0), VEC3(0, 0, 1), mtx, vehicleMass, 0.05)
        Bullet_Object_SetDamping(LastBtIndex, 0.05, 0.1)
        Bullet_Object_SetRestitution(LastBtIndex, 0.3)
        Bullet_Object_SetFriction(LastBtIndex, 0.8)

        ' Add wheels (front and rear)
        Bullet_Vehicle_AddWheel(LastBtIndex, -ddx, 0.5, ddz, 0.75, 1.1, True, 0, -0.5, 0, -0.5, 0, 0)
        ' The order of the AddWheel calls fixes wheel indices 0..3 used everywhere else.
        ' Wheels 0 and 1 are the only ones given steering values; all four get engine and
        ' braking force.
        Bullet_Vehicle_AddWheel(LastBtIndex, ddx, 0.5, ddz, 0.75, 1.1, True, 0, -0.5, 0, -0.5, 0, 0)
        Bullet_Vehicle_AddWheel(LastBtIndex, -ddx, 0.5, -ddx, 0.75, 1.1, False, 0, -0.5, 0, -0.5, 0, 0)
        Bullet_Vehicle_AddWheel(LastBtIndex, ddx, 0.5, -ddx, 0.75, 1.1, False, 0, -0.5, 0, -0.5, 0, 0)

        ' Tune wheels
        Bullet_Vehicle_SetWheelTuning(LastBtIndex, 0, 20, 1.5, 1.0, 6.0, 0.1, 999)
        Bullet_Vehicle_SetWheelTuning(LastBtIndex, 1, 20, 1.5, 1.0, 6.0, 0.1, 999)
        ' Wheels 2 and 3 differ from 0 and 1 only in the fifth tuning value, 4.5 instead of
        ' 6.0.
        Bullet_Vehicle_SetWheelTuning(LastBtIndex, 2, 20, 1.5, 1.0, 4.5, 0.1, 999)
        Bullet_Vehicle_SetWheelTuning(LastBtIndex, 3, 20, 1.5, 1.0, 4.5, 0.1, 999)


        ' Create the 3D object
        Dim acc As Integer
        acc = App_Create3dObject(LastBtIndex, Matrix.Identity, ExMeshes.CarBody.msh, Nothing, Bullet.DrawTypes.CAR, Bullet.ObjTypes.CAR, Sounds.SoundTypes.Car, True, True, True)

        ' assign other texture (if not master car)
        Dim appt As Texture
        appt = Tex.Car3_Body
        If Not MasterCar Then
            ' Rnd() returns a value in [0, 1), so Int(5 * Rnd()) is 0..4 and one of the five
            ' branches always matches.
            Dim a As Single = Int(5 * Rnd())
            If a = 0 Then
                appt = Tex.Cloth1
            ElseIf a = 1 Then
                appt = Tex.Rope2
            ElseIf a = 2 Then
                appt = Tex.grassdark
            ElseIf a = 3 Then
                appt = Tex.OldWood
            ElseIf a = 4 Then
                appt = Tex.CastleGold
            End If
        End If
        With Objects_3D(acc)
            ' Four wheel matrices, indices 0..3, one for each wheel added above.
            .Texture = appt
            ' Vehicle specific params
            ReDim .WheelMatrix(3)

        End With

        ' If master Car stores the index to manage it from application
        If MasterCar Then VehicleActive = acc

        Return acc
    End Function

    ''' <summary>
    ''' Objects_3D index of the car the player drives. The last car created with MasterCar True
    ''' wins, and -1 means there is none.
    ''' </summary>
    Friend VehicleActive As Integer = -1
    ''' <summary>
    ''' PageUp and PageDown change this by 0.1 per call, with no limit.
    ''' </summary>
    Friend VehicleCameraHeight As Single = 3.0

    Friend Sub App_Vehicle_StopMotors()
        ' -----------------------------------------------------------
        '   Stop the motors of all vehicles
        ' -----------------------------------------------------------
        If Objects_3D Is Nothing Then Exit Sub
        ' Only MotorRpm is cleared here; Gear and Steering keep their values.
        For i As Integer = 0 To Objects_3D.Length - 1
            Objects_3D(i).MotorRpm = 0
        Next

        ' Set motors to 0
        App_Vehicle_SetMotors(0)

    End Sub

    Friend Sub App_AnimateVehicles()
        ' -----------------------------------------------------------
        '   Called once per timer interval to drive the vehicles automatically
        ' -----------------------------------------------------------
        App_Vehicle_SetMotors(1100.0F)
        ' A zero delta lets cars within 30 of the origin decay their steering, while farther
        ' cars are steered automatically.
        App_Vehicle_SetSteering(0)
        App_Vehicle_UpdateGearAndSpeed()
    End Sub

    ''' <summary>
    ''' Nothing happens while Form1 lacks focus, not even the gear update.
    ''' </summary>
    Friend Sub App_MoveVehiclesWithKeys()
        ' -----------------------------------------------------------
        '   Uses the keys and the input slots to move the vehicles
        ' -----------------------------------------------------------

        If Not Form1.Focused Then Exit Sub

        ' Get motor controllers from keys or from slots
        If Key(Keys.Up) Then
            ' Forward and reverse forces differ: +1000 forward, -1500 backward.
            App_Vehicle_SetMotors(1000.0F)
        ElseIf Key(Keys.Down) Then
            App_Vehicle_SetMotors(-1500.0F)
        ElseIf SlotUp >= 0 Then
            Dim val As Single = Pribevel.Slots.ReadSlot_NoNan_0_1000(SlotUp)
            ' Slot values 0..1000 are centred on 500 and inverted: 0 gives +5000, 1000 gives
            ' -5000, and 500 gives 0, which triggers the brake. The arrow keys take priority
            ' over the slot.
            val = -10 * (val - 500)
            App_Vehicle_SetMotors(val)
        Else
            App_Vehicle_SetMotors(0)
        End If

        ' Get steering from keys or from slots
        ' (from slots the steering is absolute)
        If Key(Keys.Left) Then
            App_Vehicle_SetSteering(-0.03)
        ElseIf Key(Keys.Right) Then
            App_Vehicle_SetSteering(+0.03)
        ElseIf SlotDir >= 0 Then
            Dim val As Single = Pribevel.Slots.ReadSlot_NoNan_0_1000(SlotDir)
            ' The steering slot is absolute: 0..1000 maps to -1..+1 (900 gives 0.8), and
            ' App_Vehicle_SetSteeringAbsolute then clamps it to +/-0.8.
            val = 0.002 * (val - 500)
            App_Vehicle_SetSteeringAbsolute(val)
        Else
            App_Vehicle_SetSteering(0)
        End If
        ' ---------------------------------------------------------------------------


        ' Get camera height
        If Key(Keys.PageUp) Then VehicleCameraHeight += 0.1
        If Key(Keys.PageDown) Then VehicleCameraHeight -= 0.1


        ' Get active Gear and speed for ALL vehicles
        App_Vehicle_UpdateGearAndSpeed()
    End Sub

    Private Sub App_Vehicle_SetMotors(Motor As Single)
        ' -----------------------------------------------------------
        '   Motor:   -1500 to +1000
        '   Brake is set fixed when the motor is zero
        ' -----------------------------------------------------------
        Dim Brake As Single = 0
        ' A zero motor value also requests braking. Releasing both arrow keys, a slot reading
        ' of exactly 500, or StopMotors brakes all four wheels of every car with force 10.
        If Motor = 0 Then Brake = 10

        ' limite forzato per la velocità -------------------------------
        Dim limitforce As Single
        ' Every car in Objects_3D gets the same motor value, not only VehicleActive; only the
        ' speed limit below differs per car.
        For acc As Integer = 0 To Objects_3D.Length - 1
            ' Process only cars
            If Objects_3D(acc).ObjType = ObjTypes.CAR Then
                Dim carMotor As Single = Motor
                ' LocalSpeed.Z is the forward speed. Above 80 forward or below -20 backward,
                ' the force is divided by how far the limit is exceeded. Example: at 120 the
                ' divisor is 1.5, so 1000 becomes about 667; at -40 the divisor is 2, so -1500
                ' becomes -750.
                limitforce = Objects_3D(acc).LocalSpeed.Z
                ' if forward speed is greater than 80 then reduce proportionally the force
                If limitforce > 80 Then carMotor /= (limitforce / 80)
                ' if backward speed
                If limitforce < -20 Then carMotor /= (-limitforce / 20)

                ' ready to set the motor to the car 
                Bullet_Vehicle_SetEngineForce(Objects_3D(acc).BulletIndex, 0, carMotor)
                ' Every car gets the same engine force on all four wheels.
                Bullet_Vehicle_SetEngineForce(Objects_3D(acc).BulletIndex, 1, carMotor)
                Bullet_Vehicle_SetEngineForce(Objects_3D(acc).BulletIndex, 2, carMotor)
                Bullet_Vehicle_SetEngineForce(Objects_3D(acc).BulletIndex, 3, carMotor)

                ' Brake on 2 front wheels
                Bullet_Vehicle_SetBrakingForce(Objects_3D(acc).BulletIndex, 0, Brake)
                ' Front and rear pairs get the same braking value.
                Bullet_Vehicle_SetBrakingForce(Objects_3D(acc).BulletIndex, 1, Brake)

                ' Hand brake on 2 rear wheels
                Bullet_Vehicle_SetBrakingForce(Objects_3D(acc).BulletIndex, 2, Brake)
                Bullet_Vehicle_SetBrakingForce(Objects_3D(acc).BulletIndex, 3, Brake)

            End If
        Next
    End Sub

    Private Sub App_Vehicle_SetSteering(DeltaSteering As Single)
        ' -----------------------------------------------------------
        '   VehicleActive = index of the current Object_3D
        '   DeltaSteering: -0.03 to +0.03
        ' -----------------------------------------------------------

        ' Set the steering
        For acc As Integer = 0 To Objects_3D.Length - 1

            ' Process only cars
            If Objects_3D(acc).ObjType = ObjTypes.CAR Then
                ' A car is steered automatically only when it is farther than 30 units from
                ' the world origin and either it is not the active vehicle or the scene runs
                ' in AnimateVehicles mode. In that mode even the master car is steered this
                ' way. Within 30 units every car, active or not, takes the same keyboard
                ' steering below.
                If (acc <> VehicleActive Or _
                   ControlType = ControlTypes.AnimateVehicles) AndAlso _
                   Objects_3D(acc).Position.Length > 30 Then
                    ' -----------------------------------------------------------------
                    ' We have an AI Vehicle (steer it back to the center)
                    ' -----------------------------------------------------------------

                    Dim appm As Matrix = Objects_3D(acc).MeshX.mtx
                    ' relPosDir points from the car toward the world origin. Position cannot
                    ' be the zero vector here because the Length > 30 test has already passed.
                    Dim relPosDir As Vector3 = -Vector3.Normalize(Objects_3D(acc).Position)
                    Dim dir As Vector3 = Vector3.Normalize(Matrix_GetVectorRight(appm))
                    Dim frt As Vector3 = Vector3.Normalize(Matrix_GetVectorDir(appm))
                    Dim cosf As Single = Vector3.Dot(relPosDir, frt)
                    Dim cosd As Single = Vector3.Dot(relPosDir, dir)

                    ' if the center is behind then steer at maximum
                    If cosf < 0 And cosd < 0.01 Then cosd = Math.Sign(cosd)
                    ' cosd is the cosine between the car's right vector and the direction to
                    ' the world origin, so a positive value means the origin lies to the
                    ' right, which matches the positive steering of the Right key. When the
                    ' origin is behind (cosf < 0) and not clearly to the right (cosd < 0.01),
                    ' cosd is replaced by its sign. That gives full lock of -0.3, or +0.3 when
                    ' 0 < cosd < 0.01; an exact 0 stays 0. This branch never steers beyond 0.3
                    ' either way.
                    Objects_3D(acc).Steering = 0.3 * cosd
                    Bullet_Vehicle_SetSteeringValue(Objects_3D(acc).BulletIndex, 0, Objects_3D(acc).Steering)
                    Bullet_Vehicle_SetSteeringValue(Objects_3D(acc).BulletIndex, 1, Objects_3D(acc).Steering)
                Else
                    ' -----------------------------------------------------------------
                    ' DeltaSteering = 0 means to bring back the steering to zero gradually
                    ' -----------------------------------------------------------------
                    If DeltaSteering <> 0 Then
                        ' The steering step shrinks as forward speed grows. Example: at speed
                        ' 0 the divisor is 0.5, so one 0.03 step adds 0.06; at speed 30 the
                        ' divisor is 2.0 and the same step adds 0.015. The result is then
                        ' clamped to +/-0.6.
                        Dim divisor As Single = 0.5 + 0.05 * Math.Abs(Objects_3D(acc).LocalSpeed.Z)
                        Objects_3D(acc).Steering += DeltaSteering / divisor
                        If Objects_3D(acc).Steering > +0.6 Then Objects_3D(acc).Steering = +0.6
                        If Objects_3D(acc).Steering < -0.6 Then Objects_3D(acc).Steering = -0.6
                    ElseIf Objects_3D(acc).Steering <> 0 Then
                        ' With no steering input the value decays by 40% per call (0.6, 0.36,
                        ' 0.216, ...) instead of snapping to zero.
                        Objects_3D(acc).Steering *= 0.6
                    End If
                    ' Assign steering to the physics engine 
                    Bullet_Vehicle_SetSteeringValue(Objects_3D(acc).BulletIndex, 0, Objects_3D(acc).Steering)
                    Bullet_Vehicle_SetSteeringValue(Objects_3D(acc).BulletIndex, 1, Objects_3D(acc).Steering)


                End If
            End If
        Next

    End Sub

    Private Sub App_Vehicle_SetSteeringAbsolute(SteeringAbsolute As Single)
        ' -----------------------------------------------------------
        '   SteeringAbsolute:  - complete left to + complete right
        ' -----------------------------------------------------------
        ' Set the steering
        For acc As Integer = 0 To Objects_3D.Length - 1
            ' Process only cars
            If Objects_3D(acc).ObjType = ObjTypes.CAR Then
                Objects_3D(acc).Steering = SteeringAbsolute
                ' Cut the high steering values
                If Objects_3D(acc).Steering > +0.8 Then Objects_3D(acc).Steering = +0.8
                ' Absolute steering overwrites the stored Steering of every car, automatically
                ' steered ones included, with a wider +/-0.8 limit than the +/-0.6 used for
                ' key steering.
                If Objects_3D(acc).Steering < -0.8 Then Objects_3D(acc).Steering = -0.8
                ' Assign steering to the physics engine 
                Bullet_Vehicle_SetSteeringValue(Objects_3D(acc).BulletIndex, 0, Objects_3D(acc).Steering)
                Bullet_Vehicle_SetSteeringValue(Objects_3D(acc).BulletIndex, 1, Objects_3D(acc).Steering)

            End If
        Next

    End Sub


    Private Sub App_Vehicle_UpdateGearAndSpeed()
        ' -----------------------------------------------------------
        '   Update speed and gear
        '   (just for display purposes and/or sounds)
        ' -----------------------------------------------------------

        ' Process all vehicles
        For acc As Integer = 0 To Objects_3D.Length - 1

            ' Process only cars
            If Objects_3D(acc).ObjType = ObjTypes.CAR Then


                ' Reading local speed
                Dim motorRPS As Single

                If Objects_3D(acc).LocalSpeed.Z < 0 Then
                    ' ---------------------------------------------------
                    '   Going Back (reverse gear)
                    ' ---------------------------------------------------
                    motorRPS = 60
                    ' Reverse uses one fixed ratio, 4.0 / 60, about 0.0667, so MotorRpm
                    ' reaches 1 at a backward speed of 15. Entering reverse does not reset
                    ' Gear, which keeps shifting on the reverse rpm.
                    Objects_3D(acc).GearRapport = 4.0F                              ' higher then the max of gears
                    Objects_3D(acc).GearRapport /= motorRPS

                Else
                    ' ---------------------------------------------------
                    '   Going Forward (standard gears)
                    ' ---------------------------------------------------
                    motorRPS = 90
                    Select Case Objects_3D(acc).Gear
                        Case 0 : Objects_3D(acc).GearRapport = 3.64F
                        Case 1 : Objects_3D(acc).GearRapport = 2.38F
                        Case 2 : Objects_3D(acc).GearRapport = 1.76F
                        Case 3 : Objects_3D(acc).GearRapport = 1.35F
                        Case 4 : Objects_3D(acc).GearRapport = 0.971F
                        Case Else : Objects_3D(acc).GearRapport = 0.756F
                    End Select
                    ' Example: gear 0 gives 3.64 / 90, about 0.0404, so rpm reaches 1 near
                    ' speed 24.7; top gear gives 0.756 / 90 = 0.0084, so rpm reaches 1 near
                    ' speed 119.
                    Objects_3D(acc).GearRapport /= motorRPS
                End If


                ' Elaborate motor RPM
                Objects_3D(acc).MotorRpm = Math.Abs(Objects_3D(acc).LocalSpeed.Z) * Objects_3D(acc).GearRapport
                ' MotorRpm is a normalised 0..1 value: absolute forward speed times
                ' GearRapport, where GearRapport already holds ratio / motorRPS. It is capped
                ' at 1.
                If Objects_3D(acc).MotorRpm > 1 Then Objects_3D(acc).MotorRpm = 1

                ' Optimize Gear for speed
                If Objects_3D(acc).MotorRpm > 0.95 AndAlso Objects_3D(acc).Gear < 5 Then Objects_3D(acc).Gear += 1
                ' Shifting uses the rpm computed with the old gear; the new ratio takes effect
                ' on the next call. The 0.95 and 0.6 thresholds leave a gap so a shift does
                ' not reverse at once. Example: leaving gear 0 at rpm 0.95 means speed about
                ' 23.5, which in gear 1 gives 23.5 * 2.38 / 90, about 0.62, just above the 0.6
                ' downshift limit. Gear stays within 0..5.
                If Objects_3D(acc).MotorRpm < 0.6 AndAlso Objects_3D(acc).Gear > 0 Then Objects_3D(acc).Gear -= 1

            End If
        Next
    End Sub

    Private Function App_CreateSoftObject(ByVal _Mesh As Microsoft.DirectX.Direct3D.Mesh, _
                                          ByVal _Texture As Microsoft.DirectX.Direct3D.Texture, _
                                          ByVal Position As Vector3, _
                                          ByVal Scale As Vector3, _
                                          Optional ByVal Mass As Single = 1, _
                                          Optional ByVal Margin As Single = 0.1, _
                                          Optional ByVal BendingConstraintsDist As Integer = 2 _
                                          ) As Integer

        ' ------------------------------------------------------------------------------------
        '   Create a soft Body from mesh
        '   and create the correspondent 3D Graphics Object
        ' ------------------------------------------------------------------------------------

        Dim appmtx As Matrix = Matrix.Scaling(Scale) * Matrix.RotationY(4) * Matrix.Translation(Position)
        ' Every soft object is also turned 4 radians about Y, whatever Position and Scale are
        ' passed.

        ' Create the physics object
        ' Sets LastBtIndex, which the caller's tune calls read next.
        LastBtIndex = Bullet_CreateSoftObjectFromMesh(_Mesh, appmtx, Mass, Margin, BendingConstraintsDist)

        ' Create the 3D Graphics Object
        App_CreateSoftObject = App_Create3dObject(LastBtIndex, Bullet_Object_GetMatrixScaled(LastBtIndex), _Mesh, _Texture, DrawTypes.SOFT_OBJECT, ObjTypes.SOFT_OBJECT, Sounds.SoundTypes.Cloth, False, True, True)


        ' Create the array for storing the soft body Nodes
        '-------------------------------------------------------------
        ReDim Objects_3D(App_CreateSoftObject).SoftObjNodes(Bullet_SoftObj_GetNodesCount(LastBtIndex) - 1)

    End Function

    ''' <summary>
    ''' Returns the Objects_3D index and leaves the cloth's physics index in LastBtIndex. The
    ''' scenes tune the cloth through LastBtIndex straight after this call.
    ''' </summary>
    Private Function App_CreateCloth(Size_x As Single, Size_z As Single, _
                                     Optional NodeCount_x As Integer = 11, _
                                     Optional NodeCount_z As Integer = 11, _
                                     Optional Pos_x As Single = 0, _
                                     Optional Pos_y As Single = 0, _
                                     Optional Pos_z As Single = 0, _
                                     Optional Yaw As Single = 0, _
                                     Optional Pitch As Single = 0, _
                                     Optional Roll As Single = 0, _
                                     Optional FixedSides As Bullet.Sides = Bullet.Sides.none, _
                                     Optional Tex As Texture = Nothing, _
                                     Optional TotalMass As Single = 100, _
                                     Optional Margin As Single = 0.2, _
                                     Optional BendingConstraintsDist As Integer = 2 _
                                    ) As Integer
        ' -----------------------------------------------------------------
        '   Create both the cloth and the mesh to show it
        ' -----------------------------------------------------------------
        Dim mySoftObj As Integer = Bullet_SoftObj_CreateCloth(Size_x, Size_z, NodeCount_x, NodeCount_z, Pos_x, Pos_y, Pos_z, Yaw, Pitch, Roll, FixedSides, TotalMass, Margin, BendingConstraintsDist)
        LastBtIndex = mySoftObj
        ' Any scene containing a cloth caps projectile speed at 50; it is reset to 70 at every
        ' scene start.
        f_ShootSpeed = Math.Min(50.0F, f_ShootSpeed)
        ' The drawn grid has NodeCount_x * NodeCount_z vertices, one for each physics node.
        ' Soft bodies, cloths and ropes are all registered as not moving.
        Dim acc_mesh As Integer = App_Create3dObject(mySoftObj, Matrix.Identity, App_CreateFlatMesh(NodeCount_x, NodeCount_z), Tex, DrawTypes.CLOTH, ObjTypes.CLOTH, Sounds.SoundTypes.Cloth, False, True, True)
        ' The node array gets one slot per physics node; a node count of 0 gives an empty
        ' array.
        ReDim Objects_3D(acc_mesh).SoftObjNodes(Bullet_SoftObj_GetNodesCount(mySoftObj) - 1)

        Return acc_mesh

    End Function

    Private Function App_CreateRope(ByVal FromPoint As Vector3, _
                                    ByVal ToPoint As Vector3, _
                                    Optional ByVal SegmentCount As Integer = 30, _
                                    Optional ByVal RopeFaces As Integer = 4, _
                                    Optional ByVal RopeRadius As Single = 0.05, _
                                    Optional ByVal FixedSides As Bullet.RopeSides = Bullet.RopeSides.none, _
                                    Optional ByVal Tex As Texture = Nothing, _
                                    Optional ByVal Tex_ScaleV As Single = 30, _
                                    Optional ByVal Tex_ScaleU As Single = 0.5, _
                                    Optional ByVal TotalMass As Single = 1, _
                                    Optional ByVal Margin As Single = 0.2, _
                                    Optional ByVal BendingConstraintsDist As Integer = 2, _
                                    Optional ByVal ShadowCaster As Boolean = True, _
                                    Optional ByVal ShadowReceiver As Boolean = True _
                                    ) As Integer
        ' -----------------------------------------------------------------
        '   Create the rope 
        ' -----------------------------------------------------------------
        Dim mySoftObj As Integer = Bullet_SoftObj_CreateRope(FromPoint, ToPoint, SegmentCount, FixedSides, TotalMass, Margin, BendingConstraintsDist)
        ' LastBtIndex is left unchanged here, so callers reach the rope only through the
        ' returned Objects_3D index. In this module, 0 in the link calls names the FromPoint
        ' end and -1 the ToPoint end.
        Dim acc_mesh As Integer = App_Create3dObject(mySoftObj, Matrix.Identity, App_CreateRopeMesh(SegmentCount, RopeFaces, Tex_ScaleV, Tex_ScaleU), Tex, DrawTypes.ROPE, ObjTypes.ROPE, Sounds.SoundTypes.NoSound, False, ShadowCaster, ShadowReceiver)
        ReDim Objects_3D(acc_mesh).SoftObjNodes(Bullet_SoftObj_GetNodesCount(mySoftObj) - 1)
        ' The face count and radius are kept with the object because the mesh was built for
        ' exactly this many faces.
        Objects_3D(acc_mesh).RopeFaces = RopeFaces
        Objects_3D(acc_mesh).RopeRadius = RopeRadius
        Return acc_mesh

        ' ---- Restituisce L'indice dell'oggetto grafico che contiene il Corpo e la sua MESH . . .
        ' -----------------------------------------------------------------------------------------

    End Function

    Private Function App_CreateFlatMesh(nw As Integer, nh As Integer _
                                    , Optional ByVal DiagonalLeft As Boolean = True _
                                    , Optional ByVal InvertDiagonalEachQuad As Boolean = True _
                                    , Optional ByVal InvertDiagonalEachLine As Boolean = True _
                                    ) As Microsoft.DirectX.Direct3D.Mesh
        ' -----------------------------------------------------------------------------------------
        '   Create a flat grid mesh of nw x nh vertexes 
        '   Normals are all pointing up
        ' -----------------------------------------------------------------------------------------
        If nw < 2 Then nw = 2
        ' Fewer than two nodes on a side would leave no quad to build.
        If nh < 2 Then nh = 2
        ' Despite its name, NumIndices counts triangles: two per quad over (nw-1)*(nh-1)
        ' quads, which is the face count the Mesh constructor expects. Example: 15 x 15 nodes
        ' give 392 triangles, 225 vertices and 1176 indices.
        Dim NumIndices As Integer = 2 * (nw - 1) * (nh - 1)
        Dim NumVertices As Integer = nw * nh
        ' Indices are Int16, so the vertex count must stay at or below 32767.
        Dim msh As New Mesh(NumIndices, NumVertices, MeshFlags.Managed _
                            , VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, DX_Device)

        ' Setup vertex buffer
        Dim verts As GraphicsStream = msh.VertexBuffer.Lock(0, 0, 0)
        Dim x As Single
        Dim z As Single
        For i = 0 To nh - 1
            ' Vertices span 0..1 in X and Z, with row i at z = i/(nh-1). The texture V is
            ' flipped, so row 0 maps to v = 1.
            z = i / (nh - 1)
            For j = 0 To nw - 1
                x = j / (nw - 1)
                ' X, Y, Z, Nx, Ny, Nz, u, v
                verts.Write(New Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured(x, 0, z, 0, 1, 0, x, 1 - z))
            Next
        Next
        msh.VertexBuffer.Unlock()

        ' Setup index buffer
        Dim indices(3 * NumIndices - 1) As Int16

        Dim iIndex As Integer = 0
        Dim lineIn As Integer
        Dim lineOut As Integer
        Dim GD_In As Boolean
        For iLine = 0 To nh - 2
            lineIn = iLine * nw
            lineOut = (iLine + 1) * nw
            ' GD_In picks the diagonal of the next quad. With both invert options on,
            ' diagonals alternate per quad and per line in a checkerboard.
            GD_In = DiagonalLeft

            For iQuad = 0 To nw - 2
                ' Both branches use the same winding. This branch cuts the quad from
                ' lineOut+iQuad to lineIn+iQuad+1; the Else branch cuts from lineIn+iQuad to
                ' lineOut+iQuad+1. Its assignments are out of order but still form (in, out,
                ' out+1) and (in, out+1, in+1).
                If GD_In Then
                    indices(iIndex) = lineIn + iQuad
                    indices(iIndex + 1) = lineOut + iQuad
                    indices(iIndex + 2) = lineIn + iQuad + 1
                    indices(iIndex + 3) = lineOut + iQuad
                    indices(iIndex + 4) = lineOut + iQuad + 1
                    indices(iIndex + 5) = lineIn + iQuad + 1
                    iIndex += 6
                Else
                    indices(iIndex) = lineIn + iQuad
                    indices(iIndex + 2) = lineOut + iQuad + 1
                    indices(iIndex + 1) = lineOut + iQuad
                    indices(iIndex + 3) = lineIn + iQuad
                    indices(iIndex + 5) = lineIn + iQuad + 1
                    indices(iIndex + 4) = lineOut + iQuad + 1
                    iIndex += 6
                End If
                If InvertDiagonalEachQuad Then GD_In = Not GD_In
            Next
            ' DiagonalLeft is ByVal, so flipping it only affects the next line within this
            ' call.
            If InvertDiagonalEachLine Then DiagonalLeft = Not DiagonalLeft
        Next
        msh.IndexBuffer.SetData(indices, 0, 0)

        Return msh

    End Function
    Private Function App_CreateRopeMesh(nSegments As Integer, nSides As Integer, multiplierV As Single, multiplierU As Single) As Microsoft.DirectX.Direct3D.Mesh
        ' -----------------------------------------------------------------------------------------
        '   Create a grid mesh for the rope (nSegments x nSides quads)
        '   Normals are all pointing up
        ' -----------------------------------------------------------------------------------------
        If nSegments < 1 Then nSegments = 1
        ' At least one segment and one face are always built.
        If nSides < 1 Then nSides = 1
        Dim NumIndices As Integer = 2 * nSides * nSegments
        ' One extra column closes the seam with its own texture coordinates, and one extra row
        ' supplies the segment ends. Example: 30 segments and 4 faces give 31 * 5 = 155
        ' vertices and 240 triangles.
        Dim NumVertices As Integer = (nSides + 1) * (nSegments + 1)
        Dim MyMesh As New Mesh(NumIndices, NumVertices, MeshFlags.Managed _
                               , VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, DX_Device)

        ' Setup vertex buffer
        Dim verts As GraphicsStream = MyMesh.VertexBuffer.Lock(0, 0, 0)
        Dim x As Single
        Dim y As Single
        For i = 0 To nSegments
            y = i / nSegments
            For j = 0 To nSides
                ' U runs 0..multiplierU around the rope, and V repeats multiplierV times along
                ' it.
                x = j / nSides
                ' X, Y, Z, Nx, Ny, Nz, u, v
                verts.Write(New Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured(x, 0, y, 0, 1, 0, x * multiplierU, (1 - y) * multiplierV))
            Next
        Next
        MyMesh.VertexBuffer.Unlock()

        ' Setup index buffer
        Dim indices(3 * NumIndices - 1) As Int16

        Dim index As Integer = 0
        Dim lineIn As Integer
        Dim lineOut As Integer
        For iLine = 0 To nSegments - 1
            lineIn = iLine * (nSides + 1)
            lineOut = (iLine + 1) * (nSides + 1)

            For iQuad = 0 To nSides - 1
                ' Winding here is (in, in+1, out) and (out, in+1, out+1), the reverse of the
                ' order in App_CreateFlatMesh.
                indices(index) = lineIn + iQuad
                indices(index + 1) = lineIn + iQuad + 1
                indices(index + 2) = lineOut + iQuad
                indices(index + 3) = lineOut + iQuad
                indices(index + 4) = lineIn + iQuad + 1
                indices(index + 5) = lineOut + iQuad + 1
                index += 6
            Next
        Next

        MyMesh.IndexBuffer.SetData(indices, 0, 0)

        Return MyMesh

    End Function

    ''' <summary>
    ''' Builds a canopy cloth, four corner ropes and a hanging box. UseLinkTosoft chooses
    ''' between direct rope-to-cloth links and rigid corner anchors.
    ''' </summary>
    Private Function App_CreateParachute(position As Vector3, UseLinkTosoft As Boolean) As Integer
        ' Create the parachute with a box below it 
        ' ----------------------------------------------------------------------------
        Dim boxSize As Vector3 = VEC3(1, 1, 1)
        ' Rope tops end 0.1 below the cloth corner points.
        Dim DY4 As Vector3 = VEC3(0, 0.1, 0)
        Dim nRopeSegments As Integer = 30
        Dim nRopeFaces As Integer = 4
        Dim nRopeRadius As Single = 0.05
        Dim ropeTexScaleV As Single = 30
        Dim ropeTexScaleU As Single = 0.3

        Dim nFabricX, nFabricZ As Integer
        Dim Fabric_x, Fabric_z As Single
        nFabricX = 15 : nFabricZ = 15
        ' The cloth is Fabric_x * 2 by Fabric_z * 2, 8 x 8, and the corner points lie 4 from
        ' position in X and Z.
        Fabric_x = 4 : Fabric_z = 4

        ' Positions of the parachute
        Dim pos_chute, pos_btm, pos_lf, pos_rg, pos_lf1, pos_rg1 As Vector3
        pos_chute = position
        ' The ropes start 1 below the cloth position.
        pos_btm = pos_chute - VEC3(0, 1, 0)
        pos_lf = pos_chute + VEC3(-Fabric_x, 0, -Fabric_z)
        pos_rg = pos_chute + VEC3(+Fabric_x, 0, -Fabric_z)
        pos_lf1 = pos_chute + VEC3(-Fabric_x, 0, +Fabric_z)
        pos_rg1 = pos_chute + VEC3(+Fabric_x, 0, +Fabric_z)

        ' Create the cloth 
        Dim acc_cl As Integer = App_CreateCloth(Fabric_x * 2, Fabric_z * 2, nFabricX, nFabricZ, pos_chute.X, pos_chute.Y, pos_chute.Z, 0, 0, 0, Bullet.Sides.none, Tex.Cloth1, 10, 0.3)
        Bullet_SoftObj_TuneAeroParams(acc_cl, VEC3(0, 0, 0), 0.1, 0.01)

        ' Create the ropes
        Dim ac_r1, ac_r2, ac_r3, ac_r4 As Integer
        ac_r1 = App_CreateRope(pos_btm + VEC3(-0.2, 0, -0.2), pos_lf - DY4, nRopeSegments, nRopeFaces, nRopeRadius, RopeSides.none, Tex.Rope1, ropeTexScaleV, ropeTexScaleU, 1.0, 0.2)
        ac_r2 = App_CreateRope(pos_btm + VEC3(+0.2, 0, -0.2), pos_rg - DY4, nRopeSegments, nRopeFaces, nRopeRadius, RopeSides.none, Tex.Rope1, ropeTexScaleV, ropeTexScaleU, 1.0, 0.2)
        ac_r3 = App_CreateRope(pos_btm + VEC3(-0.2, 0, +0.2), pos_lf1 - DY4, nRopeSegments, nRopeFaces, nRopeRadius, RopeSides.none, Tex.Rope1, ropeTexScaleV, ropeTexScaleU, 1.0, 0.2)
        ac_r4 = App_CreateRope(pos_btm + VEC3(+0.2, 0, +0.2), pos_rg1 - DY4, nRopeSegments, nRopeFaces, nRopeRadius, RopeSides.none, Tex.Rope1, ropeTexScaleV, ropeTexScaleU, 1.0, 0.2)

        ' The box centre is 0.6 below the rope start points; its Objects_3D index is what this
        ' function returns.
        Dim acc As Integer = App_CreateSimpleObject(pos_btm - VEC3(0, 0.6, 0), boxSize, DrawTypes.BOX, ObjTypes.BOX, Sounds.SoundTypes.UseShape, 10, 0.05, True, 0.001, 0.001, 0.5, 0.8)


        ' Link the ropes to the box and to the cloth
        If UseLinkTosoft Then

            ' Link the ropes directly to the cloth
            '-----------------------------------------
            Bullet_SoftObj_LinkToRigid(ac_r1, 0, acc, False)
            ' Node 0 of each rope is its FromPoint end, at the box. The -1 below is the
            ' ToPoint end, at a cloth corner.
            Bullet_SoftObj_LinkToRigid(ac_r2, 0, acc, False)
            Bullet_SoftObj_LinkToRigid(ac_r3, 0, acc, False)
            Bullet_SoftObj_LinkToRigid(ac_r4, 0, acc, False)

            ' Corner node indices assume a row-major grid of nFabricX by nFabricZ: 0,
            ' nFabricX-1, nFabricX*nFabricZ-nFabricX and nFabricX*nFabricZ-1. For 15 x 15
            ' these are 0, 14, 210 and 224.
            Bullet_SoftObj_LinkToSoft(ac_r1, -1, acc_cl, 0, False)
            Bullet_SoftObj_LinkToSoft(ac_r2, -1, acc_cl, nFabricX - 1, False)
            Bullet_SoftObj_LinkToSoft(ac_r3, -1, acc_cl, nFabricX * nFabricZ - nFabricX, False)
            Bullet_SoftObj_LinkToSoft(ac_r4, -1, acc_cl, nFabricX * nFabricZ - 1, False)

        Else

            ' Link to rigid anchors (the plane is too stiff if too large)
            '-----------------------------------------------------------------------------------------
            Dim shapeTiny As Vector3 = VEC3(0.1, 0.1, 0.1)
            ' Four invisible 0.1 boxes of mass 1 sit at the corners. Each holds one cloth
            ' corner node and the top of one rope, so cloth and rope meet through a rigid
            ' body.
            Dim ac_f1, ac_f2, ac_f3, ac_f4 As Integer
            ac_f1 = App_CreateSimpleObject(pos_lf, shapeTiny, DrawTypes.INVISIBLE, ObjTypes.BOX, Sounds.SoundTypes.NoSound, 1, 0.05, True, 0.001, 0.001, 0.5, 0.8)
            ac_f2 = App_CreateSimpleObject(pos_rg, shapeTiny, DrawTypes.INVISIBLE, ObjTypes.BOX, Sounds.SoundTypes.NoSound, 1, 0.05, True, 0.001, 0.001, 0.5, 0.8)
            ac_f3 = App_CreateSimpleObject(pos_lf1, shapeTiny, DrawTypes.INVISIBLE, ObjTypes.BOX, Sounds.SoundTypes.NoSound, 1, 0.05, True, 0.001, 0.001, 0.5, 0.8)
            ac_f4 = App_CreateSimpleObject(pos_rg1, shapeTiny, DrawTypes.INVISIBLE, ObjTypes.BOX, Sounds.SoundTypes.NoSound, 1, 0.05, True, 0.001, 0.001, 0.5, 0.8)
            Bullet_SoftObj_LinkToRigid(acc_cl, 0, ac_f1, False)
            Bullet_SoftObj_LinkToRigid(acc_cl, nFabricX - 1, ac_f2, False)
            Bullet_SoftObj_LinkToRigid(acc_cl, nFabricX * nFabricZ - nFabricX, ac_f3, False)
            Bullet_SoftObj_LinkToRigid(acc_cl, nFabricX * nFabricZ - 1, ac_f4, False)
            Bullet_SoftObj_LinkToRigid(ac_r1, -1, ac_f1, False)
            Bullet_SoftObj_LinkToRigid(ac_r2, -1, ac_f2, False)
            Bullet_SoftObj_LinkToRigid(ac_r3, -1, ac_f3, False)
            Bullet_SoftObj_LinkToRigid(ac_r4, -1, ac_f4, False)
            Bullet_SoftObj_LinkToRigid(ac_r1, 0, acc, False)
            Bullet_SoftObj_LinkToRigid(ac_r2, 0, acc, False)
            Bullet_SoftObj_LinkToRigid(ac_r3, 0, acc, False)
            Bullet_SoftObj_LinkToRigid(ac_r4, 0, acc, False)

        End If


        ' Returns the box, which scenes 80 and 89 follow with the camera.
        Return acc

    End Function

    ' ----------------------------------------------------------------------------------------
    '  ADAPTER FUNCTIONS
    ' ----------------------------------------------------------------------------------------
    Private Function App_CreateTerrain_FromExtMesh(exMesh As ExtendedMeshStruct, drawType As Bullet.DrawTypes, objType As ObjTypes) As Integer
        ' Create bullet shape and 3D object
        LastBtIndex = Bullet_CreateObjectFromMesh(exMesh.msh, exMesh.mtx, Bullet.CollisionShapeTypes.TRIANGLE_MESH_SHAPE, 0, 0.05, True)
        Bullet_Object_SetRestitution(LastBtIndex, 0.5)
        Bullet_Object_SetFriction(LastBtIndex, 1)
        ' Terrains are static, receive shadows and cast none.
        App_CreateTerrain_FromExtMesh = App_Create3dObject(LastBtIndex, exMesh, drawType, objType, Sounds.SoundTypes.NoSound, False, False, True)
    End Function

    Private Function App_CreateCastle(m As Matrix) As Integer
        ' Only the first call loads the castle mesh; later calls reuse it. The collision shape
        ' and the drawing always use this call's m.
        If ExMeshes.Castle.msh Is Nothing Then LoadExtendedMesh(ExMeshes.Castle, "Castle\Castle_SingleMesh.x", m)
        ExMeshes.Castle.mtx = m
        LastBtIndex = Bullet_CreateObjectFromMesh(ExMeshes.Castle.msh, m, Bullet.CollisionShapeTypes.TRIANGLE_MESH_SHAPE, 0, 0.05, True)
        Bullet_Object_SetRestitution(LastBtIndex, 0.5)
        Bullet_Object_SetFriction(LastBtIndex, 1)
        App_CreateCastle = App_Create3dObject(LastBtIndex, ExMeshes.Castle, DrawTypes.CASTLE, ObjTypes.GENERIC, Sounds.SoundTypes.Castle, False, True, True)
    End Function

    Private Function App_CreateEiffel(m As Matrix) As Integer
        ' Unlike the castle, the Eiffel mesh is loaded again on every call.
        LoadExtendedMesh(ExMeshes.Eiffel, "Eiffel.x", m)
        LastBtIndex = Bullet_CreateObjectFromMesh(ExMeshes.Eiffel.msh, m, Bullet.CollisionShapeTypes.TRIANGLE_MESH_SHAPE, 0, 0.05, True)
        Bullet_Object_SetRestitution(LastBtIndex, 0.5)
        Bullet_Object_SetFriction(LastBtIndex, 1)
        App_CreateEiffel = App_Create3dObject(LastBtIndex, ExMeshes.Eiffel, DrawTypes.EIFFEL, ObjTypes.GENERIC, Sounds.SoundTypes.NoSound, False, True, True)
    End Function

    Friend Sub App_CreateGenericObject(extMesh As ExtendedMeshStruct, Mass As Single, Optional drawType As DrawTypes = DrawTypes.GENERIC, Optional objType As ObjTypes = ObjTypes.GENERIC, Optional soundType As BraviMex.Sounds.SoundTypes = Sounds.SoundTypes.NoSound, Optional activated As Boolean = True)
        ' ----------------------------------------------
        '   Create a box with proper mass and add generic mesh
        ' ----------------------------------------------
        LastBtIndex = Bullet_CreateObjectFromMesh(extMesh.msh, extMesh.mtx, _
                                                  Bullet.CollisionShapeTypes.BOX, _
                                                  Mass, _
                                                  0.01, _
                                                  activated)

        Bullet_Object_SetAdditionalDamping(LastBtIndex, 1.6, 0.7, 0.15, 0.7)
        Bullet_Object_SetSleepingThresholds(LastBtIndex, 0.5, 0.5)
        Bullet_Object_SetRestitution(LastBtIndex, 0.3)
        Bullet_Object_SetFriction(LastBtIndex, 0.9)
        Bullet_Object_SetDamping(LastBtIndex, 0.01, 0.2)

        ' Create the 3D Graphics Object (moving only if it has a mass)
        If Mass > 0 Then
            ' Mass > 0 also decides whether the entry is registered as moving; the collision
            ' shape is a box fitted to the mesh.
            App_Create3dObject(LastBtIndex, extMesh, drawType, objType, soundType, True, True, True)
        Else
            App_Create3dObject(LastBtIndex, extMesh, drawType, objType, soundType, False, True, True)
        End If

    End Sub
End Module
