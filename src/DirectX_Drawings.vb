' Loads meshes, textures and six sky faces from the Media folder, sets up two scene lights and a
' fixed table of materials, and draws each frame with the fixed-function Direct3D pipeline.
' DX_LoadMeshAndTextures, DX_InitMaterials and DX_InitLights fill module-level state that the
' drawing routines read, and DX_Device must already exist when they run. Each frame, DX_DrawAll
' clears the target, may draw the sky box, then runs the object list through DrawAllObjects once,
' or three times around the shadow-map effect calls. SetDefaultRenderParams runs only at the start
' of a pass, so device state left by one object's draw routine carries over to later objects in
' the same pass.
Option Explicit On
Option Strict On
Option Infer Off

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module DirectX_Drawings

#Region "Meshes and Materials"

    ''' <summary>
    ''' Folder with a trailing backslash, set at load time; LoadTexture and DX_LoadAmbientTexture
    ''' prefix every file name with it, so it must be assigned before any texture is loaded.
    ''' </summary>
    Friend MediaPath As String
    Friend ExtraMediaPath As String

    ''' <summary>
    ''' Plain meshes filled by DX_LoadMeshAndTextures; DX_SetMovingObjectsMeshIndex swaps Box/Box2
    ''' and Cylinder/Barrel into moving objects depending on the quality flag.
    ''' </summary>
    Friend Structure MeshStruct
        Dim Scene As Mesh
        Dim Terrain As Mesh
        Dim Terrain2 As Mesh
        Dim TerrainFlat As Mesh
        Dim Box2 As Mesh
        Dim Barrel As Mesh
        Dim Box As Mesh
        Dim Cylinder As Mesh
        Dim Sphere As Mesh
    End Structure
    Friend Meshes As MeshStruct
    Friend msh_Array() As Mesh = {}
    ''' <summary>
    ''' A mesh together with its world matrix, its per-subset material records and the bounding-box
    ''' corners. Draw routines pair mat(i) with DrawSubset(i), so the array index must match the
    ''' mesh's subset index.
    ''' </summary>
    Friend Structure ExtendedMeshStruct
        Public mtx As Matrix
        Public msh As Mesh
        Public mat() As ExtendedMaterial
        Public bbmin As Vector3
        Public bbmax As Vector3
    End Structure
    Friend Structure ExtendedMeshes
        Dim TerrainHill As ExtendedMeshStruct
        Dim Castle As ExtendedMeshStruct
        Dim Eiffel As ExtendedMeshStruct
        Dim CastleTerrain As ExtendedMeshStruct
        Dim CarBody As ExtendedMeshStruct
        Dim CarWheel As ExtendedMeshStruct
        Dim FluidContainer As ExtendedMeshStruct
    End Structure
    ''' <summary>
    ''' Only TerrainHill, CarBody, CarWheel and CastleTerrain are loaded here; DrawCar reads the
    ''' material lists of CarBody and CarWheel and draws the wheel mesh directly.
    ''' </summary>
    Friend ExMeshes As ExtendedMeshes

    ''' <summary>
    ''' Any texture whose file fails to load stays Nothing, because LoadTexture returns Nothing on
    ''' error; DefaultGrey is built in code rather than read from disk.
    ''' </summary>
    Friend Structure TexturesStruct
        Dim DefaultGrey As Texture
        Dim OldWood As Texture
        Dim Island As Texture
        Dim Gold As Texture
        Dim grassdark As Texture
        Dim oldmetal As Texture
        Dim redrust2 As Texture
        Dim ground As Texture
        Dim plateox2 As Texture
        Dim Panels_Wood_H As Texture
        Dim iron_flo As Texture
        Dim Car3_Body As Texture
        Dim Cloth1 As Texture
        Dim Cloth2 As Texture
        Dim Cloth3 As Texture
        Dim Cloth4 As Texture
        Dim Rope1 As Texture
        Dim Rope2 As Texture
        Dim Rope3 As Texture
        Dim CastleTerracottaMud As Texture
        Dim CastleTerracotta As Texture
        Dim CastleTiles As Texture
        Dim CastleGold As Texture
        Dim CastleTerrain As Texture
        Dim Duck_spheric As Texture
        Dim Frog_spheric As Texture
    End Structure
    Friend Tex As TexturesStruct
    ''' <summary>
    ''' Resized to 13 entries by DX_InitMaterials; the draw routines index it directly with 0 to 12,
    ''' so it must be initialised before the first frame.
    ''' </summary>
    Friend Materials() As Material = {}

#End Region

#Region "Light setup"

    ''' <summary>
    ''' Compass angle of the lights in degrees; DX_SetLightDirection subtracts 45 before using it.
    ''' </summary>
    Friend DX_LightDirection As Single = 0
    ''' <summary>
    ''' Elevation of the main light in degrees, applied as a rotation about X; the second light sits
    ''' 10 degrees higher.
    ''' </summary>
    Friend DX_LightHeight As Single = 60

    Friend DX_SkyType As Integer = 1                    ' 0 = Sunset,  1 = Clouds
    ''' <summary>
    ''' Yaw of the sky box in degrees, written by DX_SetLightDirection and read by
    ''' DX_RenderAmbientMap.
    ''' </summary>
    Friend DX_BackMatRot As Single

    ''' <summary>
    ''' Half the edge length of each sky quad; the quads sit this far from the origin, well inside
    ''' the sky projection's far plane.
    ''' </summary>
    Const BackMatPos As Single = 9999
    ''' <summary>
    ''' Aspect ratio used only for the sky projection.
    ''' </summary>
    Const ScreenAspect As Single = 1
    ''' <summary>
    ''' Chooses point lights placed far from the origin instead of directional lights; DX_InitLights
    ''' and DX_SetLightDirection both branch on it, so they must agree.
    ''' </summary>
    Dim LightTypePoint As Boolean = False
    ''' <summary>
    ''' Fills the mesh, extended-mesh and texture slots from disk, then loads the sky faces for the
    ''' current DX_SkyType. The two media paths are set first because every loader builds its file
    ''' path from them. msh_Array is only resized to ten empty slots here.
    ''' </summary>
    Friend Sub DX_LoadMeshAndTextures()

        MediaPath = System.Windows.Forms.Application.StartupPath & "\Media\"
        ExtraMediaPath = System.Windows.Forms.Application.StartupPath & "\ExtraMedia\"

        ReDim msh_Array(9)

        Meshes.Scene = LoadMesh("Scene.x", False)
        Meshes.Terrain = LoadMesh("Terrain.x", False)
        Meshes.Terrain2 = LoadMesh("Island_L.x", False)
        Meshes.TerrainFlat = LoadMesh("TerrainFlat.x", False)
        Meshes.Box2 = LoadMesh("Box2.x", False)
        Meshes.Barrel = LoadMesh("Barrel.x", False)
        Meshes.Box = LoadMesh("Box.x", False)
        Meshes.Cylinder = LoadMesh("Cylinder.x", False)
        Meshes.Sphere = LoadMesh("Sphere.x", False)

        LoadExtendedMesh(ExMeshes.TerrainHill, "Terrain.x", Matrix.Identity)
        LoadExtendedMesh(ExMeshes.CarBody, "CarBody.x", Matrix.Identity)
        LoadExtendedMesh(ExMeshes.CarWheel, "CarWheel.x", Matrix.Identity)
        LoadExtendedMesh(ExMeshes.CastleTerrain, "Castle\CastleTerrain.x", Matrix.Identity)


        ' Created in code, so it is available even when image files are missing; draw routines
        ' bind it as a neutral texture.
        Tex.DefaultGrey = Functions.CreateDefaultTexture()

        Tex.OldWood = LoadTexture("Images\OldWood.jpg")
        Tex.Island = LoadTexture("Images\Isola.jpg")
        Tex.Gold = LoadTexture("Images\Gold.jpg")
        Tex.grassdark = LoadTexture("Images\grassdark.jpg")
        Tex.oldmetal = LoadTexture("Images\oldmetal.jpg")
        Tex.redrust2 = LoadTexture("Images\redrust2.jpg")
        Tex.ground = LoadTexture("Images\ground.jpg")
        Tex.plateox2 = LoadTexture("Images\plateox2.jpg")
        Tex.Panels_Wood_H = LoadTexture("Images\Panels_Wood_H.jpg")
        Tex.iron_flo = LoadTexture("Images\iron_flo.jpg")


        Tex.Car3_Body = LoadTexture("Images\Car3_Body.jpg")

        Tex.Cloth1 = LoadTexture("Images\Cloth1.jpg")
        Tex.Cloth2 = LoadTexture("Images\Cloth2.jpg")
        Tex.Cloth3 = LoadTexture("Images\Cloth3.jpg")
        Tex.Cloth4 = LoadTexture("Images\Cloth4.jpg")

        Tex.Rope1 = LoadTexture("Images\Rope1.jpg")
        Tex.Rope2 = LoadTexture("Images\Rope2.jpg")
        Tex.Rope3 = LoadTexture("Images\Rope3.jpg")

        Tex.Duck_spheric = LoadTexture("Xfiles\Duck_spheric.jpg")
        Tex.Frog_spheric = LoadTexture("Xfiles\Frog_spheric.jpg")

        Tex.CastleTerracottaMud = LoadTexture("Xfiles\Castle\castle_terracotta_mud_ramp.JPG")
        Tex.CastleTerracotta = LoadTexture("Xfiles\Castle\castle_terracotta.JPG")
        Tex.CastleTiles = LoadTexture("Xfiles\Castle\castle_tiles_1.JPG")
        Tex.CastleGold = LoadTexture("Xfiles\Castle\castle_gold.JPG")
        Tex.CastleTerrain = LoadTexture("Xfiles\Castle\castle_beige_blotchy.JPG")

        ' Loads the six sky textures last, after the other textures, into the tex_Ambient fields
        ' that DX_RenderAmbientMap binds.
        DX_LoadAmbientMap()
    End Sub

    ''' <summary>
    ''' Loads an image from under MediaPath into a DXT1-compressed managed texture. The zero width,
    ''' height and mip count let the loader take the size from the file and build the whole mip
    ''' chain. Any exception, such as a missing file, is swallowed and Nothing is returned, so
    ''' callers must be ready for a Nothing texture.
    ''' </summary>
    Friend Function LoadTexture(ByVal FileName As String) As Texture
        Try
            LoadTexture = TextureLoader.FromFile( _
                                DX_Device, _
                                MediaPath & FileName, _
                                0, 0, 0, _
                                Usage.None, _
                                Format.Dxt1, _
                                Pool.Managed, _
                                Filter.Linear, Filter.Linear, 0)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same as LoadTexture but reads from the AmbientMaps subfolder and keeps the file's own pixel
    ''' format instead of compressing it. Returns Nothing on any failure.
    ''' </summary>
    Friend Function DX_LoadAmbientTexture(ByVal FileName As String) As Texture
        Try
            DX_LoadAmbientTexture = TextureLoader.FromFile( _
                                        DX_Device, _
                                        MediaPath & "AmbientMaps\" & FileName, _
                                        0, 0, 0, _
                                        Usage.None, _
                                        Format.Unknown, _
                                        Pool.Managed, _
                                        Filter.Linear, Filter.Linear, 0)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Chooses the sky file prefix from DX_SkyType and reloads all six cube faces, named prefix
    ''' plus _PosX.JPG and so on. The old textures are disposed first, so calling this again after
    ''' changing DX_SkyType replaces the sky and does not leave the previous textures allocated.
    ''' </summary>
    Friend Sub DX_LoadAmbientMap()
        Dim FileRadix As String
        Select Case DX_SkyType
            Case 0 : FileRadix = "Sunset II"
            Case 1 : FileRadix = "DXClouds"
            Case Else : FileRadix = ""
        End Select
        If tex_AmbientPosX IsNot Nothing Then tex_AmbientPosX.Dispose()
        If tex_AmbientPosY IsNot Nothing Then tex_AmbientPosY.Dispose()
        If tex_AmbientPosZ IsNot Nothing Then tex_AmbientPosZ.Dispose()
        If tex_AmbientNegX IsNot Nothing Then tex_AmbientNegX.Dispose()
        If tex_AmbientNegY IsNot Nothing Then tex_AmbientNegY.Dispose()
        If tex_AmbientNegZ IsNot Nothing Then tex_AmbientNegZ.Dispose()
        tex_AmbientPosX = DX_LoadAmbientTexture(FileRadix & "_PosX.JPG")
        tex_AmbientPosY = DX_LoadAmbientTexture(FileRadix & "_PosY.JPG")
        tex_AmbientPosZ = DX_LoadAmbientTexture(FileRadix & "_PosZ.JPG")
        tex_AmbientNegX = DX_LoadAmbientTexture(FileRadix & "_NegX.JPG")
        tex_AmbientNegY = DX_LoadAmbientTexture(FileRadix & "_NegY.JPG")
        tex_AmbientNegZ = DX_LoadAmbientTexture(FileRadix & "_NegZ.JPG")
    End Sub

    ''' <summary>
    ''' Recomputes each object's bounding box from the mesh it currently holds; run it after
    ''' DX_SetMovingObjectsMeshIndex if boxes must match the swapped meshes.
    ''' </summary>
    Friend Sub DX_CalculateBoundingBoxForAllObjects()
        For i As Integer = 0 To UBound(Objects_3D)
            DX_ComputeBoundingBoxFromMesh(Objects_3D(i).MeshX.msh, _
                                          Objects_3D(i).MeshX.bbmin, _
                                          Objects_3D(i).MeshX.bbmax)
        Next
    End Sub
    ''' <summary>
    ''' Stores the quality flag, then gives every moving object the mesh that matches it. For
    ''' example, with quality True a BOX object gets Meshes.Box2 and a CYLINDER gets Meshes.Barrel,
    ''' which DrawObject draws as two subsets. Spheres get Meshes.Sphere in both modes, and objects
    ''' that are not moving keep their mesh.
    ''' </summary>
    Friend Sub DX_SetMovingObjectsMeshIndex(ByVal quality As Boolean)
        ' Set before the loop because DrawObject and DX_DrawAll read the same flag to choose
        ' materials, subsets and whether to draw the sky.
        DEBUG_HiQuality = quality
        For i As Integer = 0 To UBound(Objects_3D)
            If Objects_3D(i).IsMovingObject Then
                If DEBUG_HiQuality Then
                    If Objects_3D(i).ObjType = Bullet.ObjTypes.BOX Then Objects_3D(i).MeshX.msh = Meshes.Box2
                    If Objects_3D(i).ObjType = Bullet.ObjTypes.CYLINDER Then Objects_3D(i).MeshX.msh = Meshes.Barrel
                Else
                    If Objects_3D(i).ObjType = Bullet.ObjTypes.BOX Then Objects_3D(i).MeshX.msh = Meshes.Box
                    If Objects_3D(i).ObjType = Bullet.ObjTypes.CYLINDER Then Objects_3D(i).MeshX.msh = Meshes.Cylinder
                End If
                If Objects_3D(i).ObjType = Bullet.ObjTypes.SPHERE Then Objects_3D(i).MeshX.msh = Meshes.Sphere
            End If
        Next
    End Sub
    ''' <summary>
    ''' Flips the global quality flag by passing its inverse, which also re-assigns the moving
    ''' objects' meshes.
    ''' </summary>
    Friend Sub DX_ToggleQuality()
        DX_SetMovingObjectsMeshIndex(Not DEBUG_HiQuality)
    End Sub

    ''' <summary>
    ''' Configures device lights 0 and 1 as point or directional lights. Only light 0 adds ambient
    ''' colour, and light 1 has a bluer specular in the directional case. Ends by calling
    ''' DX_SetLightDirection, which sets the positions or directions and enables both lights, so the
    ''' lights are not usable until that call.
    ''' </summary>
    Friend Sub DX_InitLights()
        With DX_Device.Lights(0)
            If LightTypePoint Then
                .Type = LightType.Point
                ' With attenuation only in the constant term, the intensity is scaled by 1/0.7 at
                ' every distance, and the 30000 range keeps the whole scene lit.
                .Attenuation0 = 0.7
                .Attenuation1 = 0.0
                .Attenuation2 = 0.0
                .Falloff = 1.0
                .Range = 30000
                .AmbientColor = New ColorValue(0.7, 0.6, 0.5, 0)
                .DiffuseColor = New ColorValue(0.7, 0.7, 0.7, 0)
                .SpecularColor = New ColorValue(0.5, 0.5, 0.5, 0)
            Else
                .Type = LightType.Directional
                .AmbientColor = New ColorValue(0.75, 0.6, 0.45, 0)
                .DiffuseColor = New ColorValue(1.0, 1.0, 1.0, 0)
                .SpecularColor = New ColorValue(0.7, 0.7, 0.7, 0)
            End If
        End With

        With DX_Device.Lights(1)
            If LightTypePoint Then
                .Type = LightType.Point
                .Attenuation0 = 0.7
                .Attenuation1 = 0.0
                .Attenuation2 = 0.0
                .Falloff = 1.0

                .Range = 30000
                .AmbientColor = New ColorValue(0, 0, 0, 0)
                .DiffuseColor = New ColorValue(0.7, 0.7, 0.7, 0)
                .SpecularColor = New ColorValue(0.5, 0.5, 0.5, 0)
            Else
                .Type = LightType.Directional
                .AmbientColor = New ColorValue(0, 0, 0, 0)
                .DiffuseColor = New ColorValue(1.0, 1.0, 1.0, 0)
                .SpecularColor = New ColorValue(0.3, 0.3, 0.7, 0)
            End If
        End With

        DX_SetLightDirection()
    End Sub
    ''' <summary>
    ''' Builds two unit vectors pointing toward the lights: start from (0,0,-1), tilt about X by the
    ''' height, then turn about Y by the adjusted compass angle. The sky yaw is derived from the
    ''' same angle so the sky stays lined up with the light. Worked example: with DX_LightDirection
    ''' 0 and sky type 1, direction is -45 and DX_BackMatRot is 43 - (-45) = 88.
    ''' </summary>
    Friend Sub DX_SetLightDirection()
        Dim v1, v2 As Vector3
        Dim direction As Single = DX_LightDirection - 45

        Select Case DX_SkyType
            Case 0 : DX_BackMatRot = 97 - direction
            ' Other sky types leave DX_BackMatRot unchanged.
            Case 1 : DX_BackMatRot = 43 - direction
        End Select

        v1 = Vector3.Normalize(VEC3(0, 0, -1))
        v2 = v1
        v1 = Vector3.TransformNormal(v1, Matrix.RotationX(DX_LightHeight * Deg2Rad))
        v1 = Vector3.TransformNormal(v1, Matrix.RotationY(direction * Deg2Rad))
        ' The second light uses the same yaw but 10 degrees more elevation, for example 70 degrees
        ' when DX_LightHeight is 60.
        v2 = Vector3.TransformNormal(v2, Matrix.RotationX((DX_LightHeight + 10) * Deg2Rad))
        v2 = Vector3.TransformNormal(v2, Matrix.RotationY(direction * Deg2Rad))
        If LightTypePoint Then
            DX_Device.Lights(0).Position = v1 * 8500
            DX_Device.Lights(1).Position = v2 * 8500
        Else
            ' A directional light's Direction is the way the light travels, so it is the negated
            ' vector that points toward the light.
            DX_Device.Lights(0).Direction = -v1
            DX_Device.Lights(1).Direction = -v2
        End If

        DX_Device.Lights(0).Enabled = True
        DX_Device.Lights(1).Enabled = True
        ' The shadow code receives the vector toward the main light, not the negated travel
        ' direction.
        Shadow_LightDir = v1
    End Sub

#End Region

#Region "Initialize materials"

    ''' <summary>
    ''' Builds a fixed-function material from separate colour channels. The function name serves as
    ''' the return variable, so the With block fills the returned value. Ambient, emissive and
    ''' specular alpha are fixed at 1, and only the diffuse alpha (Da) can be set, which matters
    ''' because alpha-blended draws take alpha from the diffuse colour. Values above 1 are passed
    ''' through unchanged.
    ''' </summary>
    Friend Function Material(Optional ByVal Ar As Single = 0.5, _
                             Optional ByVal Ag As Single = 0.5, _
                             Optional ByVal Ab As Single = 0.5, _
                             Optional ByVal Dr As Single = 0.5, _
                             Optional ByVal Dg As Single = 0.5, _
                             Optional ByVal Db As Single = 0.5, _
                             Optional ByVal Da As Single = 1.0, _
                             Optional ByVal Er As Single = 0.0, _
                             Optional ByVal Eg As Single = 0.0, _
                             Optional ByVal Eb As Single = 0.0, _
                             Optional ByVal Sr As Single = 0.2, _
                             Optional ByVal Sg As Single = 0.2, _
                             Optional ByVal Sb As Single = 0.2, _
                             Optional ByVal Sharp As Single = 17.0 _
                             ) As Material
        With Material
            .AmbientColor = New ColorValue(Ar, Ag, Ab, 1.0)
            .DiffuseColor = New ColorValue(Dr, Dg, Db, Da)
            .EmissiveColor = New ColorValue(Er, Eg, Eb, 1.0)
            .SpecularColor = New ColorValue(Sr, Sg, Sb, 1.0)
            .SpecularSharpness = Sharp
        End With
    End Function
    ''' <summary>
    ''' Fills the 13 shared materials that draw routines pick by index: 0 to 6 for solid objects, 7
    ''' and 8 for terrain, soft bodies, cloth and ropes, 9 and 10 for the castle terrain, 11 for
    ''' wheels and 12 for the tower. Several colours exceed 1, which brightens the lighting result
    ''' beyond the light colour before it is clamped.
    ''' </summary>
    Friend Sub DX_InitMaterials()
        ReDim Materials(12)
#Region "solid shadows"
        With Materials(0)               ' SOLID_SHADOW_MATERIAL0
            .AmbientColor = New ColorValue(0.5, 0.5, 0.5, 1)
            .DiffuseColor = New ColorValue(0.25, 0.2, 0.2, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.15, 0, 0, 1)
            .SpecularSharpness = 80
        End With
        With Materials(1)               ' SOLID_SHADOW_MATERIAL1
            .AmbientColor = New ColorValue(0.45, 0.25, 0.45, 1)
            .DiffuseColor = New ColorValue(0.35, 0.25, 0.35, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.3, 0.15, 0.05, 1)
            .SpecularSharpness = 6
        End With
        With Materials(2)               ' SOLID_SHADOW_MATERIAL2
            .AmbientColor = New ColorValue(0.45, 0.45, 0.45, 1)
            .DiffuseColor = New ColorValue(1.5, 1.5, 1.5, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(1.3, 0.5, 1, 1)
            .SpecularSharpness = 23
        End With
        With Materials(3)               ' SOLID_SHADOW_MATERIAL3
            .AmbientColor = New ColorValue(1, 1, 1, 1)
            .DiffuseColor = New ColorValue(0.45, 0.3, 0.3, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.22, 0.15, 0.15, 1)
            .SpecularSharpness = 12
        End With
        With Materials(4)               ' SOLID_SHADOW_MATERIAL4
            .AmbientColor = New ColorValue(0.45, 0.45, 0.6, 1)
            .DiffuseColor = New ColorValue(0.9, 0.9, 1.0, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.5, 0.35, 0.8, 1)
            .SpecularSharpness = 17
        End With
        With Materials(5)               ' SOLID_SHADOW_MATERIAL5
            .AmbientColor = New ColorValue(0.45, 0.45, 0.6, 1)
            .DiffuseColor = New ColorValue(0.9, 0.9, 1.0, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.45, 0.3, 0.75, 1)
            .SpecularSharpness = 17
        End With
        With Materials(6)               ' SOLID_SHADOW_MATERIAL6
            .AmbientColor = New ColorValue(1.3, 1.3, 1.3, 1)
            .DiffuseColor = New ColorValue(0.9, 0.9, 0.9, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.3, 0.15, 0.45, 1)
            .SpecularSharpness = 17
        End With

#End Region

#Region "soft objects"
        With Materials(7)               ' SOFT_OBJECT_MATERIAL1
            .AmbientColor = New ColorValue(0.5, 0.25, 0.4, 1)
            .DiffuseColor = New ColorValue(0.15, 0.12, 0.15, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.15, 0.08, 0.0, 1)
            .SpecularSharpness = 12
        End With
        ' DrawSoftObject, DrawCloth and DrawRope all use this entry; its diffuse of up to 2.8
        ' strongly amplifies directional lighting on their textures.
        With Materials(8)               ' Smoke
            .AmbientColor = New ColorValue(1.2, 1.2, 1.2, 1)
            .DiffuseColor = New ColorValue(2.8, 2.4, 1.0, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.2, 0.1, 0.08, 1)
            .SpecularSharpness = 17
        End With

#End Region

#Region "Terrain and castle"
        With Materials(9)               ' Castle Terrain
            .AmbientColor = New ColorValue(0.4, 0.4, 0.4, 1)
            .DiffuseColor = New ColorValue(0.5, 0.5, 0.5, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.2, 0.1, 0.0, 1)
            .SpecularSharpness = 17
        End With
        With Materials(10)               ' Castle Terrain
            .AmbientColor = New ColorValue(0.2, 0.2, 0.2, 1)
            .DiffuseColor = New ColorValue(0.3, 0.3, 0.3, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.2, 0.1, 0.0, 1)
            .SpecularSharpness = 17
        End With

        With Materials(11)              ' Wheels
            .AmbientColor = New ColorValue(0.1, 0.1, 0.1, 1)
            .DiffuseColor = New ColorValue(0.2, 0.2, 0.2, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.05, 0.05, 0.0, 1)
            .SpecularSharpness = 17
        End With
        With Materials(12)
            .AmbientColor = New ColorValue(0.2, 0.15, 0.1, 1)
            .DiffuseColor = New ColorValue(0.2, 0.15, 0.1, 1.0)
            .EmissiveColor = New ColorValue(0.0, 0.0, 0.0, 1)
            .SpecularColor = New ColorValue(0.2, 0.1, 0.05, 1)
            .SpecularSharpness = 30
        End With
#End Region

    End Sub

#End Region

#Region "Draw Ambient map"

    ''' <summary>
    ''' Draws a sky box of six textured quads around the viewer with lighting and depth writes off,
    ''' so later geometry always covers it. Only the camera's orientation is used, through a view
    ''' matrix that looks from the origin, so the sky never shifts as the camera moves. Replaces the
    ''' device's View and Projection, which SetDefaultRenderParams restores before the objects are
    ''' drawn.
    ''' </summary>
    Friend Sub DX_RenderAmbientMap()

        With DX_Device
            .RenderState.AlphaBlendEnable = False
            .RenderState.Lighting = False
            .TextureState(0).ColorOperation = TextureOperation.SelectArg1
            .TextureState(0).ColorArgument1 = TextureArgument.TextureColor
            .SamplerState(0).MagFilter = TextureFilter.Anisotropic
            .SamplerState(0).MinFilter = TextureFilter.Anisotropic
            .SamplerState(0).MipFilter = TextureFilter.None
            ' Clamping U and V keeps edge texels from wrapping onto the opposite side and showing
            ' seams where faces meet.
            .SamplerState(0).AddressU = TextureAddress.Clamp
            .SamplerState(0).AddressV = TextureAddress.Clamp
            .SamplerState(0).AddressW = TextureAddress.Wrap
        End With

        ' Only four vertices are read by the two-triangle strip: bottom-left, top-left,
        ' bottom-right, top-right at z = 9999, with V flipped so the image is upright.
        Dim quad(4) As CustomVertex.PositionNormalTextured
        With quad(0)
            Dim r As Single = BackMatPos
            .X = -r : .Y = -r : .Z = r
            .Tu = 0 : .Tv = 1
            .Nx = 0 : .Ny = 0 : .Nz = -1
        End With
        With quad(1)
            Dim r As Single = BackMatPos
            .X = -r : .Y = r : .Z = r
            .Tu = 0 : .Tv = 0
            .Nx = 0 : .Ny = 0 : .Nz = -1
        End With
        With quad(2)
            Dim r As Single = BackMatPos
            .X = r : .Y = -r : .Z = r
            .Tu = 1 : .Tv = 1
            .Nx = 0 : .Ny = 0 : .Nz = -1
        End With
        With quad(3)
            Dim r As Single = BackMatPos
            .X = r : .Y = r : .Z = r
            .Tu = 1 : .Tv = 0
            .Nx = 0 : .Ny = 0 : .Nz = -1
        End With

        ' The sky is turned by DX_BackMatRot about Y by rotating the camera's direction and up
        ' vectors, rather than the quads themselves.
        Dim mRot1 As Matrix = Matrix.RotationY(DX_BackMatRot * BraviMex.Deg2Rad)
        Dim mCamInv As Matrix = Matrix.Invert(mtx_CameraView)
        Dim vCyclDir As Vector3 = Vector3.TransformNormal(Matrix_GetVectorDir(mCamInv), mRot1)
        Dim vCyclUp As Vector3 = Vector3.TransformNormal(Matrix_GetVectorUp(mCamInv), mRot1)

        ' Looking from the origin removes the camera translation; only the rotated orientation is
        ' kept.
        Dim mViewCycl As Matrix = Matrix.LookAtLH(VEC3(0, 0, 0), vCyclDir, vCyclUp)
        DX_Device.Transform.View = mViewCycl

        ' projection matrix  
        Dim mProjCycl As Matrix = Matrix.PerspectiveFovLH(50 / Camera.Lens, ScreenAspect, 0.05F, 999999.0F)
        DX_Device.Transform.Projection = mProjCycl
        Dim World As Matrix = Matrix.Identity
        Dim rot As Matrix
        Dim rot2 As Matrix

        rot = Matrix.RotationAxis(VEC3(0, 1, 0), 90 * Deg2Rad)
        rot2 = Matrix.RotationAxis(VEC3(0, 0, 1), 90 * Deg2Rad)

        DX_Device.RenderState.CullMode = Cull.CounterClockwise
        DX_Device.RenderState.DepthBias = 0
        ' Without this, the sky would fill the depth buffer at its own distance and could hide
        ' parts of the scene beyond it.
        DX_Device.RenderState.ZBufferWriteEnable = False
        DX_Device.VertexFormat = (VertexFormats.Texture1 Or VertexFormats.Position Or VertexFormats.Normal)

        DX_Device.SetTexture(0, tex_AmbientPosZ)
        DX_Device.Transform.World = World
        DX_Device.DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, quad)

        DX_Device.SetTexture(0, tex_AmbientPosX)
        ' Each face's world matrix builds on the previous one, so the next three faces are
        ' successive 90-degree turns about Y. Reordering these blocks changes the orientation of
        ' every face drawn after them.
        World = Matrix.Multiply(World, rot)
        DX_Device.Transform.World = World
        DX_Device.DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, quad)

        DX_Device.SetTexture(0, tex_AmbientNegZ)
        World = Matrix.Multiply(World, rot)
        DX_Device.Transform.World = World
        DX_Device.DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, quad)

        DX_Device.SetTexture(0, tex_AmbientNegX)
        World = Matrix.Multiply(World, rot)
        DX_Device.Transform.World = World
        DX_Device.DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, quad)

        DX_Device.SetTexture(0, tex_AmbientNegY)
        ' The floor face adds a 90-degree turn about Z before the Y turn; the top face then
        ' continues from this matrix rather than starting again from identity.
        World = Matrix.Multiply(World, rot2)
        World = Matrix.Multiply(World, rot)
        DX_Device.Transform.World = World
        DX_Device.DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, quad)

        DX_Device.SetTexture(0, tex_AmbientPosY)
        World = Matrix.Multiply(World, rot)
        World = Matrix.Multiply(World, rot)
        World = Matrix.Multiply(World, rot2)
        World = Matrix.Multiply(World, rot2)
        DX_Device.Transform.World = World
        DX_Device.DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, quad)

    End Sub

    ''' <summary>
    ''' Draws a texture as a screen-aligned rectangle given in 0-to-1 screen units, on top of
    ''' everything because the depth test is set to Always. Returns at once when the texture is
    ''' Nothing, leaving all device state untouched. It leaves the view, projection, depth function
    ''' and filters changed.
    ''' </summary>
    Public Sub DX8_RenderFrontQuad(ByVal tex As Texture, Optional ByVal x As Single = 0.0, Optional ByVal y As Single = 0.0, Optional ByVal w As Single = 1.0, Optional ByVal h As Single = 1.0)
        If tex Is Nothing Then Exit Sub

        ' Convert the coordinates from 0...1 to -1...+1
        x = x * 2 - 1
        ' Worked example: the defaults x=0, y=0, w=1, h=1 become x=-1, y=-1, w=2, h=2, which
        ' covers the whole -1 to +1 orthographic view.
        y = y * 2 - 1
        w = w * 2
        h = h * 2

        Dim quad(4) As CustomVertex.PositionNormalTextured

        Dim z As Single = 1.0

        quad(0).X = x : quad(0).Y = y : quad(0).Z = z
        quad(0).Tu = 0 : quad(0).Tv = 1

        quad(1).X = x : quad(1).Y = y + h : quad(1).Z = z
        quad(1).Tu = 0 : quad(1).Tv = 0

        quad(2).X = x + w : quad(2).Y = y : quad(2).Z = z
        quad(2).Tu = 1 : quad(2).Tv = 1

        quad(3).X = x + w : quad(3).Y = y + h : quad(3).Z = z
        quad(3).Tu = 1 : quad(3).Tv = 0

        Dim mProj, mView As Matrix
        ' The check box chooses between two slightly different orthographic sizes and view
        ' directions; the second branch tilts the view by 0.002 in X and Y.
        If Form2.chk_Test2.Checked Then
            mProj = Matrix.OrthoLH(2 - 0.005, 2 - 0.005, 0.01, 999)
            mView = Matrix.LookAtLH(VEC3(0, 0, 0), _
                                    VEC3(0, 0, 1), _
                                    VEC3(0, 1, 0))
        Else
            mProj = Matrix.OrthoLH(2 + 0.001, 2 + 0.002, 0.01, 999)
            mView = Matrix.LookAtLH(VEC3(0, 0, 0), _
                                    VEC3(0.002, -0.002, 1), _
                                    VEC3(0, 1, 0))
        End If

        DX_Device.SetTransform(TransformType.View, mView)
        DX_Device.SetTransform(TransformType.Projection, mProj)
        DX_Device.SetTransform(TransformType.World, Matrix.Identity)

        With DX_Device
            .RenderState.Lighting = False
            .RenderState.DepthBias = 0
            .RenderState.ZBufferWriteEnable = False
            ' Always passing the depth test makes the quad overwrite the scene regardless of depth
            ' content; the next SetDefaultRenderParams puts LessEqual back.
            .RenderState.ZBufferFunction = Compare.Always
            .RenderState.CullMode = Cull.CounterClockwise

            ' Point filtering shows individual texels of the displayed texture; linear filtering
            ' blends them.
            If SHAD_HiQualityFilters Then
                .SamplerState(0).MagFilter = TextureFilter.Linear
                .SamplerState(0).MinFilter = TextureFilter.Linear
            Else
                .SamplerState(0).MagFilter = TextureFilter.Point
                .SamplerState(0).MinFilter = TextureFilter.Point
            End If

            .SetTexture(0, tex)
            .VertexFormat = (VertexFormats.Texture1 Or VertexFormats.Position Or VertexFormats.Normal)


            .DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, quad)
        End With
    End Sub


#End Region

#Region "Draw All Objects"

    ''' <summary>
    ''' Renders and presents one frame. In the shadow path, casters are drawn into the shadow map,
    ''' then casters and receivers into the final map, and then, unless only the final map is being
    ''' viewed, the visible objects go to the screen. Each pass starts with SetDefaultRenderParams
    ''' because the effect calls and draw routines change view, projection and render states. When
    ''' CheckCooperativeLevel reports the device as unusable, the frame is not presented and
    ''' DX_ResetDevice is called instead.
    ''' </summary>
    Friend Sub DX_DrawAll()

        With DX_Device
            .Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.FromArgb(50, 40, 160), 1.0F, 0)
            .BeginScene()

            ' The sky is drawn first and only in high quality mode; in low quality the clear
            ' colour remains as the background.
            If DEBUG_HiQuality Then DX_RenderAmbientMap()

            If DEBUG_DisableShadows Then

                SetDefaultRenderParams()
                DrawAllObjects(DrawOptions.All)

            Else

                SetDefaultRenderParams()                                ' RESET RENDER PARAMETERS
                Effect_SMAP_PrepareForRenderShadow()                    ' RENDER SHADOW MAP RANGES AND PROJECTIONS
                ' Passing ShadowCasters applies no filter in DrawAllObjects, so every object is
                ' drawn into the shadow map.
                DrawAllObjects(DrawOptions.ShadowCasters)               ' DRAW ALL MESHES into SHADOW MAP
                Effect_SMAP_EndRenderShadow()

                SetDefaultRenderParams()                                ' RESET RENDER PARAMETERS
                Effect_SMAP_PrepareForRenderScene()                     ' RENDER FINAL MAP - PREPARE 
                DrawAllObjects(DrawOptions.ShadowCastersAndReceivers)   ' DRAW ALL MESHES into FINAL MAP
                Effect_SMAP_EndRenderScene()                            ' RENDER FINAL MAP - CLOSE

                ' DISPLAY THE FINAL MAP
                If DEBUG_ViewFinalMap = False Then
                    SetDefaultRenderParams()                            ' RESET RENDER PARAMETERS
                    DrawAllObjects(DrawOptions.VisibleObjects)          ' DRAW ALL MESHES into THE SCREEN
                    Effect_SMAP_DisplayTraspMap()                       ' OPTIONAL
                End If
                If DEBUG_ViewShadowMap Then Effect_SMAP_DisplayShadowMap()

            End If

            .EndScene()
        End With

        If DX_Device.CheckCooperativeLevel() Then
            DX_Device.Present()
        Else
            DX_ResetDevice()
        End If

    End Sub

    ''' <summary>
    ''' Puts the device back into the baseline state that every draw routine assumes: the camera
    ''' view and projection, depth test LessEqual with writes on, lighting with specular, Gouraud
    ''' shading, anisotropic filtering with a maximum of 3 on samplers 0 and 1, wrap addressing, and
    ''' stage 0 modulating the texture with the lit colour. Stage 1 is disabled. Routines that
    ''' change these values during a pass rely on this call to undo them at the start of the next
    ''' pass.
    ''' </summary>
    Private Sub SetDefaultRenderParams()

        With DX_Device
            .Transform.View = mtx_CameraView
            .Transform.Projection = mtx_CameraProj
            ' Zero ambient render state means the global ambient term adds nothing; ambient colour
            ' comes only from the lights' ambient components.
            .RenderState.AmbientColor = 0
            .RenderState.ZBufferEnable = True
            .RenderState.ZBufferWriteEnable = True
            .RenderState.ZBufferFunction = Compare.LessEqual
            .RenderState.DepthBias = 0.0
            .RenderState.SlopeScaleDepthBias = 0.0
            .RenderState.Lighting = True
            .RenderState.SpecularEnable = True
            .RenderState.LocalViewer = True
            .RenderState.ShadeMode = ShadeMode.Gouraud
            If DEBUG_DrawWireFrame Then
                .RenderState.FillMode = FillMode.WireFrame
            Else
                .RenderState.FillMode = FillMode.Solid
            End If
            .RenderState.CullMode = Cull.CounterClockwise
            .RenderState.ZBufferWriteEnable = True
            .RenderState.NormalizeNormals = True
            .RenderState.DitherEnable = False
            .RenderState.AlphaBlendEnable = False

            .SamplerState(0).MagFilter = TextureFilter.Anisotropic
            .SamplerState(0).MinFilter = TextureFilter.Anisotropic
            .SamplerState(0).MipFilter = TextureFilter.Linear
            .SamplerState(0).MipMapLevelOfDetailBias = 0
            .SamplerState(0).MaxMipLevel = 0
            .SamplerState(0).MaxAnisotropy = 3

            .SamplerState(1).MagFilter = TextureFilter.Anisotropic
            .SamplerState(1).MinFilter = TextureFilter.Anisotropic
            .SamplerState(1).MipFilter = TextureFilter.Linear
            .SamplerState(1).MipMapLevelOfDetailBias = 0
            .SamplerState(1).MaxMipLevel = 0
            .SamplerState(1).MaxAnisotropy = 3

            ' Modulate multiplies the texture colour by the lit vertex colour, while alpha is
            ' taken from the texture alone.
            .TextureState(0).ColorOperation = TextureOperation.Modulate
            .TextureState(0).ColorArgument1 = TextureArgument.TextureColor
            .TextureState(0).ColorArgument2 = TextureArgument.Current
            .TextureState(0).AlphaOperation = TextureOperation.SelectArg1
            .TextureState(0).AlphaArgument1 = TextureArgument.TextureColor
            .TextureState(0).ResultArgument = TextureArgument.Current
            .TextureState(0).TextureCoordinateIndex = 0
            .TextureState(0).TextureTransform = TextureTransform.Disable

            .SamplerState(0).AddressU = TextureAddress.Wrap
            .SamplerState(0).AddressV = TextureAddress.Wrap
            .SamplerState(0).AddressW = TextureAddress.Wrap

            .SamplerState(1).AddressU = TextureAddress.Wrap
            .SamplerState(1).AddressV = TextureAddress.Wrap
            .SamplerState(1).AddressW = TextureAddress.Wrap

            .TextureState(1).ColorOperation = TextureOperation.Disable

        End With

    End Sub
    ''' <summary>
    ''' Draws terrain with the island texture on stage 0 doubled in brightness by Modulate2X. In
    ''' high quality it adds grassdark on stage 1, whose texture coordinates are multiplied by 500
    ''' so the detail repeats many times across the same UVs under wrap addressing; a coordinate of
    ''' 0.01 becomes 5. Stage 1 and the stage 0 operation are reset at the end so later objects are
    ''' not affected.
    ''' </summary>
    Private Sub DrawTerrains(ByVal Obj As Object_3D)
        Dim mtx As Matrix = Matrix.Identity

        With DX_Device

            .SetTexture(0, Tex.Island)
            .TextureState(0).ColorOperation = TextureOperation.Modulate2X
            .TextureState(0).ColorArgument1 = TextureArgument.TextureColor
            .TextureState(0).ColorArgument2 = TextureArgument.Current
            .TextureState(0).TextureCoordinateIndex = 0
            If DEBUG_HiQuality Then
                mtx.M11 = 500
                mtx.M22 = 500

                .SetTransform(TransformType.Texture1, mtx)
                .TextureState(1).TextureTransform = TextureTransform.Count2

                .SetTexture(1, Tex.grassdark)
                .TextureState(1).ColorOperation = TextureOperation.Modulate2X
                .TextureState(1).ColorArgument1 = TextureArgument.TextureColor
                .TextureState(1).ColorArgument2 = TextureArgument.Current
                .TextureState(1).ResultArgument = TextureArgument.Current
                .TextureState(1).TextureCoordinateIndex = 0
                .TextureState(2).ColorOperation = TextureOperation.Disable

            End If
            ' Flat terrain draws subsets 0, 2 and 3 and skips subset 1.
            If Obj.DrawType = Bullet.DrawTypes.TERRAIN_FLAT Then
                .Material = Materials(1)
                Obj.MeshX.msh.DrawSubset(0)
                Obj.MeshX.msh.DrawSubset(2)
                Obj.MeshX.msh.DrawSubset(3)
            End If
            ' Mesh terrain swaps stage 0 to grassdark. The scale of 60 goes into the stage 1
            ' matrix, which is used only when high quality has enabled that stage's texture
            ' transform.
            If Obj.DrawType = Bullet.DrawTypes.TERRAIN_MESH Then
                .Material = Materials(7)
                .SetTexture(0, Tex.grassdark)
                mtx.M11 = 60
                mtx.M22 = 60
                .SetTransform(TransformType.Texture1, mtx)
                Obj.MeshX.msh.DrawSubset(0)

            End If

            .TextureState(1).TextureTransform = TextureTransform.Disable
            .TextureState(1).ColorOperation = TextureOperation.Disable
            .TextureState(0).ColorOperation = TextureOperation.Modulate

        End With
    End Sub

    ''' <summary>
    ''' Draws the car body subset by subset, then the four wheels with their own world matrices. The
    ''' body loop runs over the number of CarBody materials but draws subsets of the object's own
    ''' mesh, so both must have the same subset count. Subsets 0, 3 and 13 get special handling; the
    ''' others use their material from the loaded file. Each iteration starts by resetting culling,
    ''' texture and blending, so settings made for one subset do not carry into the next.
    ''' </summary>
    Private Sub DrawCar(ByVal obj As Object_3D)

        Dim msh As Mesh
        Dim bm As Matrix
        Dim stt As Integer
        Dim mWO As Matrix
        Dim i, j As Integer

        With DX_Device

            ' MESH

            msh = obj.MeshX.msh

            For i = 0 To ExMeshes.CarBody.mat.Length - 1

                ' DEFAULT SETTINGS
                .RenderState.CullMode = Cull.CounterClockwise
                .SetTexture(0, Tex.DefaultGrey)
                .RenderState.AlphaBlendEnable = False


                Select Case i
                    Case 0
                        ' The body subset takes the object's own texture, with its coordinates
                        ' scaled by 0.05 so the image repeats 20 times more slowly than the raw
                        ' coordinates.
                        DX_Device.Material = Material(0.4, 0.4, 0.4, _
                                                      0.4, 0.4, 0.4, _
                                                      1.0, 0.0, 0.0, 0.0, _
                                                      0.2, 0.2, 0.2, 17)

                        .SetTexture(0, obj.Texture)
                        mWO = Matrix.Identity
                        mWO.M11 = 0.05
                        mWO.M22 = 0.05
                        .SetTransform(TransformType.Texture0, mWO)
                        .TextureState(0).TextureTransform = TextureTransform.Count2
                        .TextureState(0).TextureCoordinateIndex = 196608

                    Case 3
                        ' window
                        DX_Device.Material = Material(0.1, 0.1, 0.1, _
                                                        0.2, 0.2, 0.2, 1.0, 0.0, 0.0, 0.0, _
                                                        0.05, 0.05, 0.0, 17)

                        ' No culling draws both faces of the window geometry.
                        .RenderState.CullMode = Cull.None

                    ' The lenses are blended using the diffuse alpha of 0.6 from this material
                    ' (stage 0 alpha is set to Diffuse), giving 60 percent lens colour and 40
                    ' percent background. The specular of 10 to 15 saturates the highlights.
                    Case 13
                        ' LIGHTS LENSES
                        DX_Device.Material = Material(0.2, 0.2, 0.2, _
                                                        0.3, 0.3, 0.3, 0.6, 0.0, 0.0, 0.0, _
                                                        10, 10, 15, 30)

                        .RenderState.Lighting = True
                        .RenderState.SpecularEnable = True
                        .RenderState.LocalViewer = True
                        .RenderState.NormalizeNormals = True

                        .RenderState.AlphaBlendEnable = True
                        .RenderState.BlendOperation = BlendOperation.Add
                        .RenderState.SourceBlend = Blend.SourceAlpha
                        .RenderState.DestinationBlend = Blend.InvSourceAlpha
                        .SetTexture(0, Tex.DefaultGrey)
                        .TextureState(0).AlphaOperation = TextureOperation.SelectArg1
                        .TextureState(0).AlphaArgument1 = TextureArgument.Diffuse
                        .TextureState(1).ColorOperation = TextureOperation.Disable
                        .TextureState(1).AlphaOperation = TextureOperation.Disable

                    Case Else
                        .Material = ExMeshes.CarBody.mat(i).Material3D
                End Select

                msh.DrawSubset(i)

                ' Restored after every subset because subset 0 enabled a texture transform and a
                ' special coordinate index that would otherwise apply to the subsets drawn after
                ' it.
                .TextureState(0).TextureTransform = TextureTransform.Disable
                .TextureState(0).TextureCoordinateIndex = 0

            Next

            .RenderState.CullMode = Cull.CounterClockwise
            ' WHEELS

            For stt = 0 To 3
                ' Each wheel is scaled 2 in X and Z before its own matrix. Wheels 1 and 3 are also
                ' turned 180 degrees about Y so their outer side faces the other way.
                bm = (Matrix.Scaling(2, 1, 2) * obj.WheelMatrix(stt))
                If stt = 1 Or stt = 3 Then bm = Matrix.RotationY(180 * Deg2Rad) * bm

                mtx_World = bm
                .Transform.World = mtx_World
                ' Called after every world change, as DrawAllObjects does, so the effect matrices
                ' follow the new wheel transform.
                Effects_UpdateMatrices()

                For j = 0 To ExMeshes.CarWheel.mat.Length - 1
                    ' Wheel subsets are chosen by exact, case-sensitive file name; a subset whose
                    ' name matches none of these strings is not drawn.
                    Select Case ExMeshes.CarWheel.mat(j).TextureFilename
                        Case "CAR3_RAD.JPG"
                            .SetTexture(0, Tex.ground)
                            .Material = Materials(11)
                            ExMeshes.CarWheel.msh.DrawSubset(j)
                        Case "CAR3_CHROME1", "CAR3_SIDE.JP"
                            .RenderState.CullMode = Cull.None
                            .SetTexture(0, Tex.DefaultGrey)
                            .Material = ExMeshes.CarWheel.mat(j).Material3D
                            ExMeshes.CarWheel.msh.DrawSubset(j)
                    End Select
                Next
            Next

            .Material = Materials(11)

        End With

    End Sub
    ''' <summary>
    ''' Draws a soft body's single subset with no culling so both sides show, using the object's own
    ''' matrix as world and the shared Materials(8); culling is restored afterwards.
    ''' </summary>
    Private Sub DrawSoftObject(ByVal obj As Object_3D)
        With DX_Device

            .RenderState.CullMode = Cull.None
            mtx_World = obj.MeshX.mtx
            .Transform.World = mtx_World
            DX_Device.Material = Materials(8)
            DX_Device.SetTexture(0, obj.Texture)
            obj.MeshX.msh.DrawSubset(0)
            .RenderState.CullMode = Cull.CounterClockwise

        End With

    End Sub
    ''' <summary>
    ''' Uses an identity world matrix, so the cloth mesh's vertex positions are taken as world
    ''' coordinates directly. Both sides are drawn and culling is restored at the end.
    ''' </summary>
    Private Sub DrawCloth(ByVal obj As Object_3D)
        With DX_Device

            .RenderState.CullMode = Cull.None
            mtx_World = Matrix.Identity
            .Transform.World = mtx_World
            DX_Device.Material = Materials(8)
            DX_Device.SetTexture(0, obj.Texture)
            obj.MeshX.msh.DrawSubset(0)
            .RenderState.CullMode = Cull.CounterClockwise

        End With

    End Sub
    ''' <summary>
    ''' Same handling as DrawCloth: identity world, both faces drawn, Materials(8) with the rope's
    ''' texture.
    ''' </summary>
    Private Sub DrawRope(ByVal obj As Object_3D)
        With DX_Device

            .RenderState.CullMode = Cull.None
            mtx_World = Matrix.Identity
            .Transform.World = mtx_World
            DX_Device.Material = Materials(8)
            DX_Device.SetTexture(0, obj.Texture)
            obj.MeshX.msh.DrawSubset(0)
            .RenderState.CullMode = Cull.CounterClockwise

        End With

    End Sub
    ''' <summary>
    ''' Draws each castle subset with a texture chosen from its material's file name and the
    ''' material loaded with the mesh. Any name not listed, including different letter case, falls
    ''' to the mud-ramp texture.
    ''' </summary>
    Private Sub DrawCastle(ByVal Obj As Object_3D)
        With DX_Device

            Dim i As Integer
            For i = 0 To Obj.MeshX.mat.Length - 1
                Select Case Obj.MeshX.mat(i).TextureFilename
                    Case "castle_gold.jpg"
                        .SetTexture(0, Tex.CastleGold)
                    Case "castle_tiles_1.jpg", _
                        "castle_tiles_2.jpg", _
                        "castle_tiles_3.jpg", _
                        "castle_tiles_4.jpg", _
                        "castle_tiles_5.jpg"
                        .SetTexture(0, Tex.CastleTiles)
                    Case Else ' "castle_terracotta_mud_ramp.jpg"
                        .SetTexture(0, Tex.CastleTerracottaMud)
                End Select
                .Material = Obj.MeshX.mat(i).Material3D
                ' The device Material property is passed ByRef, so Visual Basic copies it in and
                ' writes the tinted value back to the device before the draw.
                If DEBUG_ShowMovements AndAlso Obj.IsActive Then ShowMovementsWithDifferentColor(.Material)
                Obj.MeshX.msh.DrawSubset(i)
            Next
        End With
    End Sub
    ''' <summary>
    ''' Draws every subset of the tower with one grey texture and Materials(12), with no culling so
    ''' inner faces show; culling is restored at the end.
    ''' </summary>
    Private Sub DrawEiffel(ByVal Obj As Object_3D)
        With DX_Device

            Dim i As Integer
            .SetTexture(0, Tex.DefaultGrey)
            .Material = Materials(12)
            .RenderState.CullMode = Cull.None
            For i = 0 To Obj.MeshX.mat.Length - 1
                Obj.MeshX.msh.DrawSubset(i)
            Next
            .RenderState.CullMode = Cull.CounterClockwise
        End With
    End Sub
    ''' <summary>
    ''' Draws the castle terrain in two groups: subsets 3 to 8 with Materials(9) and terracotta,
    ''' then 9, 10, 0, 1 and 2 with Materials(10) and the beige texture. Anisotropy is lowered to 1
    ''' and is not restored here, so later objects in the same pass use it until
    ''' SetDefaultRenderParams sets 3 again.
    ''' </summary>
    Private Sub DrawCastleTerrain(ByVal obj As Object_3D)
        With DX_Device
            .SamplerState(0).MaxAnisotropy = 1
            .Material = Materials(9)
            .SetTexture(0, Tex.CastleTerracotta)
            obj.MeshX.msh.DrawSubset(3) ' Road
            obj.MeshX.msh.DrawSubset(4) ' WestNorth
            obj.MeshX.msh.DrawSubset(5) ' NorthEast
            obj.MeshX.msh.DrawSubset(6) ' EastSouth
            obj.MeshX.msh.DrawSubset(7) ' SouthWest
            obj.MeshX.msh.DrawSubset(8) ' MidPlatform
            .Material = Materials(10)
            .SetTexture(0, Tex.CastleTerrain)
            obj.MeshX.msh.DrawSubset(9)  ' Hills
            obj.MeshX.msh.DrawSubset(10) ' More Hills
            obj.MeshX.msh.DrawSubset(0)     ' Green
            obj.MeshX.msh.DrawSubset(1)     ' Lower1&2
            obj.MeshX.msh.DrawSubset(2)     ' Lower3

        End With
    End Sub

    ''' <summary>
    ''' Draws one translucent particle with a material built on each call. Stage 0 takes alpha from
    ''' the diffuse colour, whose alpha is 0.2, so the blend gives 0.2 times the lit particle plus
    ''' 0.8 times what is already on screen. Alpha blending is switched off again before returning.
    ''' </summary>
    Private Sub DrawFluidParticle(ByVal obj As Object_3D)
        With DX_Device

            Dim msh As Mesh = obj.MeshX.msh
            Dim mat As Material
            .RenderState.CullMode = Cull.CounterClockwise
            .SetTexture(0, Tex.DefaultGrey)
            .RenderState.AlphaBlendEnable = False
            mat = New Material
            With mat
                .AmbientColor = New ColorValue(0, 0, 0.5, 0)
                .DiffuseColor = New ColorValue(0, 0, 0, 0.2)
                .SpecularColor = New ColorValue(0.3, 0.3, 0.3, 0)
                .EmissiveColor = New ColorValue(0, 0, 0, 0)
                .SpecularSharpness = 8
            End With
            DX_Device.Material = mat

            .RenderState.Lighting = True
            .RenderState.SpecularEnable = True
            .RenderState.LocalViewer = True
            .RenderState.NormalizeNormals = True

            .RenderState.AlphaBlendEnable = True
            .RenderState.BlendOperation = BlendOperation.Add
            .RenderState.SourceBlend = Blend.SourceAlpha
            .RenderState.DestinationBlend = Blend.InvSourceAlpha

            .TextureState(0).AlphaOperation = TextureOperation.SelectArg1
            .TextureState(0).AlphaArgument1 = TextureArgument.Diffuse

            .TextureState(1).ColorOperation = TextureOperation.Disable
            .TextureState(1).AlphaOperation = TextureOperation.Disable

            msh.DrawSubset(0)

            .TextureState(0).TextureTransform = TextureTransform.Disable
            .TextureState(0).TextureCoordinateIndex = 0
            .RenderState.AlphaBlendEnable = False
        End With
    End Sub
    ''' <summary>
    ''' Same blending set-up as DrawFluidParticle but with diffuse alpha 0.4, which gives 40 percent
    ''' container and 60 percent background, and a very strong specular highlight.
    ''' </summary>
    Private Sub DrawFluidContainer(ByVal obj As Object_3D)
        With DX_Device

            Dim msh As Mesh = obj.MeshX.msh
            Dim mat As Material
            .RenderState.CullMode = Cull.CounterClockwise
            .SetTexture(0, Tex.DefaultGrey)
            .RenderState.AlphaBlendEnable = False
            mat = New Material
            With mat
                .AmbientColor = New ColorValue(0.2, 0.2, 0.2, 0)
                .DiffuseColor = New ColorValue(0.3, 0.3, 0.3, 0.4)
                .SpecularColor = New ColorValue(10, 10, 15, 0)
                .EmissiveColor = New ColorValue(0, 0, 0, 0)
                .SpecularSharpness = 30
            End With
            DX_Device.Material = mat

            .RenderState.Lighting = True
            .RenderState.SpecularEnable = True
            .RenderState.LocalViewer = True
            .RenderState.NormalizeNormals = True

            .RenderState.AlphaBlendEnable = True
            .RenderState.BlendOperation = BlendOperation.Add
            .RenderState.SourceBlend = Blend.SourceAlpha
            .RenderState.DestinationBlend = Blend.InvSourceAlpha

            .TextureState(0).AlphaOperation = TextureOperation.SelectArg1
            .TextureState(0).AlphaArgument1 = TextureArgument.Diffuse

            .TextureState(1).ColorOperation = TextureOperation.Disable
            .TextureState(1).AlphaOperation = TextureOperation.Disable

            msh.DrawSubset(0)

            .TextureState(0).TextureTransform = TextureTransform.Disable
            .TextureState(0).TextureCoordinateIndex = 0
            .RenderState.AlphaBlendEnable = False
        End With
    End Sub
    ''' <summary>
    ''' Draws only subset 0 with Materials(0) and the object's texture; any further subsets of the
    ''' mesh are not drawn.
    ''' </summary>
    Private Sub DrawStaticObject(ByVal Obj As Object_3D)
        With DX_Device

            .Material = Materials(0)
            .SetTexture(0, Obj.Texture)
            Obj.MeshX.msh.DrawSubset(0)

        End With
    End Sub

    ''' <summary>
    ''' Draws a gold reflective look: Tex.Gold with specially generated, transformed texture
    ''' coordinates scaled by 0.4 and 0.2 and shifted by -0.5 and 0.05. U is clamped and V uses a
    ''' border colour outside the 0-to-1 range. Addressing, transform and coordinate index are set
    ''' back to the defaults from SetDefaultRenderParams afterwards.
    ''' </summary>
    Private Sub DrawChrome(ByVal Obj As Object_3D)
        With DX_Device

            .Material = Material(1, 1, 1, 1, 1, 1, 1, 0, 0, 0, 1.3, 1, 2, 15)
            DX_Device.SetTexture(0, Tex.Gold)
            .TextureState(0).TextureCoordinateIndex = 196608
            Dim mW As Matrix = Matrix.Identity
            mW.M11 = 0.4
            mW.M22 = 0.2
            mW.M41 = -0.5
            mW.M42 = 0.05
            .SetTransform(TransformType.Texture0, mW)
            .TextureState(0).TextureTransform = TextureTransform.Count2
            .SamplerState(0).BorderColorValue = -12566512
            .SamplerState(0).AddressU = TextureAddress.Clamp
            .SamplerState(0).AddressV = TextureAddress.Border
            Obj.MeshX.msh.DrawSubset(0)
            .SamplerState(0).AddressU = TextureAddress.Wrap
            .SamplerState(0).AddressV = TextureAddress.Wrap
            .TextureState(0).TextureTransform = TextureTransform.Disable
            .TextureState(0).TextureCoordinateIndex = 0
        End With
    End Sub
    ''' <summary>
    ''' Uses one texture, the object's, for every subset and pairs subset i with material i of the
    ''' mesh. An empty material list draws nothing.
    ''' </summary>
    Private Sub DrawGenericObject(ByVal obj As Object_3D)
        With DX_Device

            Dim i As Integer
            For i = 0 To obj.MeshX.mat.Length - 1
                .SetTexture(0, obj.Texture)
                .Material = obj.MeshX.mat(i).Material3D
                If DEBUG_ShowMovements AndAlso obj.IsActive Then ShowMovementsWithDifferentColor(.Material)
                obj.MeshX.msh.DrawSubset(i)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Draws subsets 0 up to the attribute count minus one; with no attributes the loop does not
    ''' run.
    ''' </summary>
    Private Sub DrawAllSubsets(ByVal m As Mesh)
        Dim i As Integer
        For i = 0 To (m.NumberAttributes - 1)
            m.DrawSubset(i)
        Next
    End Sub

    ''' <summary>
    ''' Tints a material red in place for objects flagged as active. Emissive and ambient become
    ''' pure red, and the diffuse keeps its red while green and blue are halved; for example a
    ''' diffuse of (0.45, 0.3, 0.3) becomes (0.45, 0.15, 0.15).
    ''' </summary>
    Private Sub ShowMovementsWithDifferentColor(ByRef mat As Material)
        With mat
            .EmissiveColor = New ColorValue(1, 0, 0)
            .AmbientColor = New ColorValue(1, 0, 0)
            .SpecularColor = New ColorValue(0.5, 0, 0)
            .DiffuseColor = New ColorValue(.DiffuseColor.Red, .DiffuseColor.Green * 0.5F, .DiffuseColor.Blue * 0.5F)
        End With
    End Sub

    ''' <summary>
    ''' DrawAllObjects filters only on VisibleObjects and ShadowCastersAndReceivers; the other
    ''' values draw every object.
    ''' </summary>
    Friend Enum DrawOptions
        All                         ' Draw all objects
        VisibleObjects              ' Draw only the visible ones
        ShadowCasters               ' Draw the shadow casters
        ShadowReceivers             ' Draw the shadow receivers
        ShadowCastersAndReceivers   ' Draw the shadow casters & receivers
    End Enum

    ''' <summary>
    ''' Sets each object's world matrix and updates the effect matrices before dispatching it, so
    ''' draw routines may assume the world transform is already in place. The last check skips an
    ''' object only when it is neither caster nor receiver.
    ''' </summary>
    Private Sub DrawAllObjects(ByVal options As DrawOptions)
        Dim i As Integer

        For i = 0 To UBound(Objects_3D)
            If (options = DrawOptions.VisibleObjects) And (Not Objects_3D(i).DrawAsVisible) Then Continue For
            If (options = DrawOptions.ShadowCastersAndReceivers) And (Not Objects_3D(i).DrawAsShadowCaster) And (Not Objects_3D(i).DrawAsShadowReceiver) Then Continue For

            mtx_World = Objects_3D(i).MeshX.mtx
            DX_Device.Transform.World = mtx_World
            Effects_UpdateMatrices()
            DrawObject(Objects_3D(i))
        Next
    End Sub

    ''' <summary>
    ''' Selects the drawing routine by draw type; a type not listed draws nothing. In high quality,
    ''' BOX uses two subsets of the object's mesh, wood and iron. In low quality it draws Meshes.Box
    ''' instead of the object's mesh. BARREL uses Materials(4) in both modes and adds a second
    ''' subset only in high quality.
    ''' </summary>
    Private Sub DrawObject(ByVal obj As Object_3D)
        With DX_Device

            Select Case obj.DrawType
                Case Bullet.DrawTypes.BOX
                    If DEBUG_HiQuality Then
                        DX_Device.Material = Materials(2)
                        DX_Device.SetTexture(0, Tex.iron_flo)
                        obj.MeshX.msh.DrawSubset(0)
                        DX_Device.Material = Materials(3)
                        ' In the high-quality box, only the wood subset is tinted, because the
                        ' tint is applied after the iron subset has been drawn.
                        If DEBUG_ShowMovements AndAlso obj.IsActive Then ShowMovementsWithDifferentColor(.Material)
                        DX_Device.SetTexture(0, Tex.OldWood)
                        obj.MeshX.msh.DrawSubset(1)
                    Else
                        DX_Device.Material = Materials(6)
                        If DEBUG_ShowMovements AndAlso obj.IsActive Then ShowMovementsWithDifferentColor(.Material)
                        DX_Device.SetTexture(0, Tex.iron_flo)
                        Meshes.Box.DrawSubset(0)
                    End If
                Case Bullet.DrawTypes.BARREL
                    If DEBUG_HiQuality Then
                        DX_Device.Material = Materials(4)
                        If DEBUG_ShowMovements AndAlso obj.IsActive Then ShowMovementsWithDifferentColor(.Material)
                        DX_Device.SetTexture(0, Tex.plateox2)
                        obj.MeshX.msh.DrawSubset(0)
                        DX_Device.SetTexture(0, Tex.oldmetal)
                        obj.MeshX.msh.DrawSubset(1)
                    Else
                        DX_Device.Material = Materials(4)
                        If DEBUG_ShowMovements AndAlso obj.IsActive Then ShowMovementsWithDifferentColor(.Material)
                        DX_Device.SetTexture(0, Tex.plateox2)
                        obj.MeshX.msh.DrawSubset(0)
                    End If
                Case Bullet.DrawTypes.BALL
                    DX_Device.Material = Materials(6)
                    If DEBUG_ShowMovements AndAlso obj.IsActive Then ShowMovementsWithDifferentColor(.Material)
                    DX_Device.SetTexture(0, Tex.iron_flo)
                    obj.MeshX.msh.DrawSubset(0)

                Case Bullet.DrawTypes.CAR
                    DrawCar(obj)

                Case Bullet.DrawTypes.TERRAIN_FLAT, Bullet.DrawTypes.TERRAIN_MESH
                    DrawTerrains(obj)

                Case Bullet.DrawTypes.TERRAIN_CASTLE
                    DrawCastleTerrain(obj)

                Case Bullet.DrawTypes.CASTLE
                    DrawCastle(obj)

                Case Bullet.DrawTypes.EIFFEL
                    DrawEiffel(obj)

                Case Bullet.DrawTypes.MILL
                    DrawStaticObject(obj)
                Case Bullet.DrawTypes.SOFT_OBJECT
                    DrawSoftObject(obj)
                Case Bullet.DrawTypes.CLOTH
                    DrawCloth(obj)

                Case Bullet.DrawTypes.ROPE
                    DrawRope(obj)

                Case Bullet.DrawTypes.CHROME
                    DrawChrome(obj)

                Case Bullet.DrawTypes.GENERIC
                    DrawGenericObject(obj)

            End Select
        End With
    End Sub

#End Region

End Module
