' Builds and drives a shadow-map pipeline on Direct3D. It compiles SMAP.fx with the map size and
' filter mode patched into its source. Each frame it culls the objects into view-space caster and
' receiver boxes, fits a skewed light projection around them, and renders into a single-float
' depth target and then a colour target that is blended over the screen. The code needs this
' order: Effect_SMAP_PrepareForRenderShadow, draw, Effect_SMAP_EndRenderShadow,
' Effect_SMAP_PrepareForRenderScene, draw, Effect_SMAP_EndRenderScene, then
' Effect_SMAP_DisplayTraspMap. mtx_ViewProj, mtx_LightViewProj and the saved DEBUG_HiQuality flag
' are the state these calls hand to each other.
Option Explicit On
Option Compare Binary

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D


Module DirectX_Effects

'------------------------------------------------------------------------------------------------------------
'  Shadows
'------------------------------------------------------------------------------------------------------------

  Private mtx_LightViewProj As Matrix
  ''' <summary>
  ''' Holds the light's view-projection during the shadow pass and the camera's during the scene
  ''' pass, so Effect_SMAP_UpdateMatrices serves both passes unchanged.
  ''' </summary>
  Private mtx_ViewProj As Matrix
  ''' <summary>
  ''' DEBUG_HiQuality as it was when the shadow pass began; Effect_SMAP_EndRenderScene writes it
  ''' back, so both passes must run as a pair.
  ''' </summary>
  Private b_oldQuality As Boolean

  ''' <summary>
  ''' Colour target of SHAD_FinalMapSize pixels that receives the scene pass before it is blended
  ''' over the screen.
  ''' </summary>
  Private rt_ShadowTraspMap As RenderTarget
  ''' <summary>
  ''' R32F target of SHAD_ShadowMapSize pixels that holds one float depth per texel from the light's
  ''' side.
  ''' </summary>
  Private rt_ShadowMap      As RenderTarget

  ''' <summary>
  ''' 1 / (maxZ - minZ) of the light volume when the projection was skewed, else 0; scaled by
  ''' SHAD_BiasAutoRange into the bias.
  ''' </summary>
  Private f_ZetaRange As Single

  ' matrixes to send to shader
  Private mtx_TextureMatrix As Matrix
  ''' <summary>
  ''' Maps clip x,y in [-1,1] to texture u,v in [0,1], flips y, and adds a half-texel offset.
  ''' </summary>
  Private mtx_texScaleBias  As Matrix

  ' Store all compilation errors
  Private CompilationErrors As String

  ''' <summary>
  ''' Start of the caster depth span, as a fraction of the whole light depth range; only
  ''' Effect_SMAP_DisplayShadowMap sends it.
  ''' </summary>
  Private VSM_Zstart As Single
  ''' <summary>
  ''' Depth span of the casters as a fraction of the whole light depth range.
  ''' </summary>
  Private VSM_Zrange As Single

  ''' <summary>
  ''' World-space light direction; it is negated both for swept-sphere culling and for the light's
  ''' look-at target.
  ''' </summary>
  Friend Dim Shadow_LightDir    As Vector3

  ''' <summary>
  ''' Compiled effect; Nothing means shadows were never built or were closed, which Effects_Init and
  ''' Effect_SMAP_Close both test.
  ''' </summary>
  Private SMAP                  As Effect
  Private SMAP_WorldViewProj    As EffectHandle
  Private SMAP_TexTransform     As EffectHandle
  Private SMAP_ShadowMap        As EffectHandle
  Private SMAP_Bias             As EffectHandle
  Private SMAP_FilterGain       As EffectHandle
  Private SMAP_VSM_Zstart       As EffectHandle
  Private SMAP_VSM_Zrange       As EffectHandle
  Private SMAP_RenderScene_Test As EffectHandle
  Private SMAP_RenderScene_Fast5 As EffectHandle
  Private SMAP_RenderScene_Fast4 As EffectHandle
  Private SMAP_RenderScene_Fast3 As EffectHandle
  Private SMAP_RenderScene_Fast2 As EffectHandle
  Private SMAP_RenderScene_Fast1 As EffectHandle
  Private SMAP_RenderScene_Hard  As EffectHandle
  Private SMAP_RenderScene_Soft1 As EffectHandle
  Private SMAP_RenderScene_Soft2 As EffectHandle
  Private SMAP_RenderScene_Soft3 As EffectHandle
  Private SMAP_RenderScene_Soft4 As EffectHandle
  Private SMAP_RenderScene_Soft5 As EffectHandle
  Private SMAP_RenderScene_Soft6 As EffectHandle
  Private SMAP_RenderScene_Soft7 As EffectHandle
  Private SMAP_RenderScene_Soft8 As EffectHandle
  Private SMAP_RenderScene_Soft9 As EffectHandle
  ''' <summary>
  ''' Technique for the depth pass into rt_ShadowMap.
  ''' </summary>
  Private SMAP_RenderShadow     As EffectHandle
  ''' <summary>
  ''' Technique for the small debug view of the shadow map.
  ''' </summary>
  Private SMAP_DrawShadowQuad   As EffectHandle


  ' BOUNDING BOXES  (global)
  Private box_ShadowCasterPoints() As BoundingBox = {}
  ''' <summary>
  ''' View-space boxes filled by ComputeSceneParams and trimmed to the number actually used, so
  ''' Length is the receiver count.
  ''' </summary>
  Private box_ShadowReceiverPoints() As BoundingBox = {}

  ' USE_SHADOWS
  Friend SHAD_Bias               As Single   = 0.01
  ''' <summary>
  ''' Multiplied by f_ZetaRange and added to the fixed bias; 0 turns the depth-range term off.
  ''' </summary>
  Friend SHAD_BiasAutoRange      As Single   = 0
  Friend SHAD_Coefficent         As Single   = 0.5
  ''' <summary>
  ''' Lowest w allowed for any skewed point; it also bounds the skew in BuildXPSMProjectionMatrix.
  ''' </summary>
  Friend SHAD_EpsilonW           As Single   = 0.85
  Friend SHAD_MaxDistance        As Single   = 50.0
  Friend SHAD_FilterGain         As Single   = 2.0
  ''' <summary>
  ''' Picks the scene technique: -6 test, -5 to -1 Fast5..Fast1, 0 Hard, 1 to 9 Soft1..Soft9.
  ''' </summary>
  Friend SHAD_FilterType         As Integer = 5
  ''' <summary>
  ''' 0..1 darkness of the shadow overlay; the texture factor's alpha is 255 minus this times 255.
  ''' </summary>
  Friend SHAD_ShadowDensity      As Single   = 0.45
  Friend SHAD_ShadowMapSize      As Integer = 1024
  Friend SHAD_FinalMapSize       As Integer = 512
  Friend SHAD_XpsmCorrectedRotation As Boolean = True
  Friend SHAD_ShadowAddSmooth    As Boolean = True
  Friend SHAD_HiQualityFilters   As Boolean = True
  Friend SHAD_HiQualityObjects   As Boolean = True

'-------------------------------------------------------------------------------------
'  Global Shadows on/off
'-------------------------------------------------------------------------------------

  Friend Sub DX_ToggleShadows()
    ' Passing False keeps an already built effect, so a rebuild happens only when none exists yet.
    DEBUG_DisableShadows = Not DEBUG_DisableShadows
    Effects_Init(False)
    Save_INI()
  End Sub

  ''' <summary>
  ''' Only flips the flag and saves it; Effect_SMAP_PrepareForRenderScene reads it each frame.
  ''' </summary>
  Friend Sub DX_ToggleViewFinalMap()
    DEBUG_ViewFinalMap = Not DEBUG_ViewFinalMap
    Save_INI()
  End Sub


'------------------------------------------------------------------------------------------------------------
'  Manage Effects
'------------------------------------------------------------------------------------------------------------

  Friend Sub Effects_Init(Optional ByVal ForceReinit As Boolean = True)

    ' NOTE: this function is called very often to initialize all effects
    ' and their container of effect params.

    ' If this isn't the first time and ForceReload==False there
    ' is no need to reload the effect. Thus, return immediately.

    If (SMAP IsNot Nothing) And Not ForceReinit Then Exit Sub

    ' Timers are stopped so no frame renders while the effect and render targets are being
    ' destroyed and rebuilt.
    StopTimers()

    Try ' Protect effects Init from errors
      ' Closing first frees the old effect and targets before any new ones are made.
      Effects_Close()
      ' Any exception from file reading, compiling or target creation lands in the Catch below.
      If Not DEBUG_DisableShadows Then Effect_SMAP_Init()
    Catch
      ' An empty compiler log means the failure came from elsewhere, so a generic Pixel Shader 2.0
      ' message is shown instead.
      If Trim(CompilationErrors) = "" Then
        MsgBox("Unable to create shadows with Pixel Shader 2.0", MsgBoxStyle.Information)
      Else
        MsgBox(CompilationErrors, MsgBoxStyle.Information)
      End If
      ' Failure switches shadows off and saves that, so later calls to Effects_Init skip building
      ' the effect.
      DEBUG_DisableShadows = True
      Save_INI()
    End Try

    ' Timers restart on both the success and the failure path.
    StartTimers()

  End Sub

  Friend Sub Effects_Close()
    Effect_SMAP_Close()
  End Sub

  ''' <summary>
  ''' Nothing is sent when shadows are disabled, since SMAP and its handles may not exist.
  ''' </summary>
  Friend Sub Effects_UpdateMatrices()
    ' For current effect update matrices
    If Not DEBUG_DisableShadows Then Effect_SMAP_UpdateMatrices()
  End Sub


'------------------------------------------------------------------------------------------------------------
'  SMAP Shadmow Map
'------------------------------------------------------------------------------------------------------------

  Private Sub Effect_SMAP_Init()
    ' For SHAD_ShadowMapSize 1024 this is 0.5 + 0.00048828 = 0.50048828, so clip x of -1 gives u =
    ' 0.00048828, the centre of the first texel.
    Dim delta1 As Single = 0.5F + 0.5F / SHAD_ShadowMapSize
    Dim delta2 As Single = 0.5F + 0.5F / SHAD_ShadowMapSize
    mtx_texScaleBias = Matrix_Build( _
       0.5, 0, 0, 0, 0, -0.5, 0, 0, 0, 0, 1, 0, delta1, delta2, 0, 1)

    '////////////////////////
    '  compile effect
    '////////////////////////

    Dim sSource As String = System.IO.File.ReadAllText(MediaPath & "Effects\SMAP.fx")

    ' Set shadowmap size
    sSource = Replace(sSource, _
  "#define SMAP_SIZE 1024", _
  "#define SMAP_SIZE " & SHAD_ShadowMapSize.ToString)


    ' Check if filters must be set as linear. When it fails nothing gets drawn.
    If SHAD_HiQualityFilters Then
      sSource = Replace(sSource, "MinFilter = Point;", "MinFilter = Linear;")
      sSource = Replace(sSource, "MagFilter = Point;", "MagFilter = Linear;")
    End If

    ' CompilationErrors receives the compiler's messages by reference, so Effects_Init can show
    ' them if this call throws.
    SMAP = Effect.FromString( _
      DX_Device, _
      sSource, _
      Nothing, _
      ShaderFlags.PartialPrecision, _
      Nothing, _
      CompilationErrors)

    ' Save compiled effect to file; a folder that can't be written to only loses the dump
    Try
      ' Only UnauthorizedAccessException and IOException are swallowed here; any other error still
      ' reaches Effects_Init.
      System.IO.File.WriteAllText(Application.StartupPath & "\SmapFx.htm", SMAP.Disassemble(True))
    Catch ex As UnauthorizedAccessException
    Catch ex As System.IO.IOException
    End Try

    '///////////////////////////////////
    '  initialize effect variables
    '///////////////////////////////////
    rt_ShadowMap.Init( _
        SHAD_ShadowMapSize, _
        SHAD_ShadowMapSize, _
        Format.R32F)

    ' Its size is independent of the shadow map size.
    rt_ShadowTraspMap.Init(SHAD_FinalMapSize, SHAD_FinalMapSize, Format.A8R8G8B8)

    With SMAP
      ' get param handles
      SMAP_WorldViewProj = .GetParameter(Nothing, "WorldViewProj")
      ' Handles are fetched by name; a name missing from SMAP.fx leaves a handle that later
      ' SetValue or Technique calls will use.
      SMAP_TexTransform = .GetParameter(Nothing, "TexTransform")
      SMAP_ShadowMap = .GetParameter(Nothing, "ShadowMap")
      SMAP_Bias = .GetParameter(Nothing, "Bias")
      SMAP_FilterGain = .GetParameter(Nothing, "FilterGain")
      SMAP_VSM_Zstart = .GetParameter(Nothing, "VSM_Zstart")
      SMAP_VSM_Zrange = .GetParameter(Nothing, "VSM_Zrange")

      ' get technique handles
      SMAP_RenderScene_Test = .GetTechnique("RenderScene_Test")
      SMAP_RenderScene_Fast5 = .GetTechnique("RenderScene_Fast5")
      SMAP_RenderScene_Fast4 = .GetTechnique("RenderScene_Fast4")
      SMAP_RenderScene_Fast3 = .GetTechnique("RenderScene_Fast3")
      SMAP_RenderScene_Fast2 = .GetTechnique("RenderScene_Fast2")
      SMAP_RenderScene_Fast1 = .GetTechnique("RenderScene_Fast1")
      SMAP_RenderScene_Hard = .GetTechnique("RenderScene_Hard")
      SMAP_RenderScene_Soft1 = .GetTechnique("RenderScene_Soft1")
      SMAP_RenderScene_Soft2 = .GetTechnique("RenderScene_Soft2")
      SMAP_RenderScene_Soft3 = .GetTechnique("RenderScene_Soft3")
      SMAP_RenderScene_Soft4 = .GetTechnique("RenderScene_Soft4")
      SMAP_RenderScene_Soft5 = .GetTechnique("RenderScene_Soft5")
      SMAP_RenderScene_Soft6 = .GetTechnique("RenderScene_Soft6")
      SMAP_RenderScene_Soft7 = .GetTechnique("RenderScene_Soft7")
      SMAP_RenderScene_Soft8 = .GetTechnique("RenderScene_Soft8")
      SMAP_RenderScene_Soft9 = .GetTechnique("RenderScene_Soft9")
      ' The Select in Effect_SMAP_PrepareForRenderScene chooses among the RenderScene techniques
      ' at draw time.
      SMAP_RenderShadow = .GetTechnique("RenderShadow")
      SMAP_DrawShadowQuad = .GetTechnique("DrawShadowQuad")

      ' initialize constant effect parameters
      .SetValue(SMAP_ShadowMap, rt_ShadowMap.texture)

    End With
  End Sub

  Private Sub Effect_SMAP_Close()
    ' Render targets are destroyed only when the effect exists, so an Init that failed after
    ' compiling leaves them to the next successful Close.
    If SMAP Is Nothing Then Exit Sub
    rt_ShadowMap.Destroy()
    rt_ShadowTraspMap.Destroy()
    ' The texture bound to ShadowMap belongs to rt_ShadowMap, so effect and targets are released
    ' together and rebuilt together by Effect_SMAP_Init.
    SMAP.Dispose()
    SMAP = Nothing
  End Sub


  ''' <summary>
  ''' Needs to run while a pass is open: CommitChanges pushes the new values into that pass.
  ''' </summary>
  Friend Sub Effect_SMAP_UpdateMatrices()

    With SMAP
      ' mtx_World is the object's world matrix; mtx_ViewProj is the light's or the camera's,
      ' depending on which Prepare call ran last.
      .SetValue(SMAP_WorldViewProj, mtx_World * mtx_ViewProj)
      ' Always uses the light matrix, so the scene pass can look up each vertex's texel in the
      ' shadow map.
      .SetValue(SMAP_TexTransform, mtx_World * mtx_LightViewProj * mtx_texScaleBias)
      ' CommitChanges is needed because values changed between BeginPass and EndPass are not
      ' applied otherwise.
      .CommitChanges()
    End With

  End Sub


  ''' <summary>
  ''' Builds the light projection, aims the shared view-projection at it, clears the depth target
  ''' and opens the single shadow pass.
  ''' </summary>
  Friend Sub Effect_SMAP_PrepareForRenderShadow()

    With SMAP
      ' compute XPSM
      BuildXPSMProjectionMatrix()
      ' From here until the scene pass, Effect_SMAP_UpdateMatrices renders from the light.
      mtx_ViewProj = mtx_LightViewProj

      ' disable hi quality outline and toon for shadow maps
      b_oldQuality = DEBUG_HiQuality

      If Not SHAD_HiQualityObjects Then
        ' Turned off for casters; Effect_SMAP_EndRenderScene restores the saved value, not
        ' Effect_SMAP_EndRenderShadow.
        DEBUG_HiQuality = False
      End If

      ' Redirects drawing into rt_ShadowMap until Effect_SMAP_EndRenderShadow restores the
      ' previous target.
      rt_ShadowMap.SetRenderTargetToDevice()
      ' Clears colour and z to their maximum; in R32F the red channel becomes 1.0, the largest
      ' depth.
      DX_Device.Clear( _
         ClearFlags.Target Or ClearFlags.ZBuffer, _
         System.Drawing.Color.FromArgb(255, 255, 255, 255), _
         1.0, 0)

      ' Begin(0) returns a pass count, but only pass 0 is used.
      .Technique = SMAP_RenderShadow
      .Begin(0)
      .BeginPass(0)
    End With
  End Sub

  Friend Sub Effect_SMAP_EndRenderShadow()

    ' Closes what Effect_SMAP_PrepareForRenderShadow opened, in reverse order, before the render
    ' target is switched back.
    SMAP.EndPass()
    SMAP.End()
    rt_ShadowMap.RestoreOldRenderTarget()

  End Sub

  ''' <summary>
  ''' Switches to the camera, sets bias and filter gain, picks the filter technique and, unless the
  ''' final map is being viewed, redirects drawing into rt_ShadowTraspMap.
  ''' </summary>
  Friend Sub Effect_SMAP_PrepareForRenderScene()
    ' Kept across calls so it alternates 0, 1, 0, 1 between frames.
    Static jitter As Single

    With SMAP
      ' set ViewProj matrix
      mtx_ViewProj = mtx_CameraView * mtx_CameraProj

      ' sotto_voce per vincere Zfighting

      If Form2.chk_Test1.Checked Then
        ' Shifts clip y by 0.002 times w on every other frame.
        jitter = (jitter + 1) Mod 2
        mtx_ViewProj = mtx_ViewProj * Matrix.Translation(0, jitter * 0.002F, 0)
      End If

      ' With the defaults, 0.01 * 0.0001 + f_ZetaRange * 0 = 0.000001; the second term grows with
      ' SHAD_BiasAutoRange.
      .SetValue(SMAP_Bias, SHAD_Bias * 0.0001F + f_ZetaRange * SHAD_BiasAutoRange)
      .SetValue(SMAP_FilterGain, SHAD_FilterGain)

      ' set technique
      Select Case SHAD_FilterType
        ' A value outside -6..9 matches no case and leaves the technique set last, RenderShadow
        ' from the shadow pass.
        Case -6 : .Technique = SMAP_RenderScene_Test
        Case -5 : .Technique = SMAP_RenderScene_Fast5
        Case -4 : .Technique = SMAP_RenderScene_Fast4
        Case -3 : .Technique = SMAP_RenderScene_Fast3
        Case -2 : .Technique = SMAP_RenderScene_Fast2
        Case -1 : .Technique = SMAP_RenderScene_Fast1
        Case 0 : .Technique = SMAP_RenderScene_Hard
        Case 1 : .Technique = SMAP_RenderScene_Soft1
        Case 2 : .Technique = SMAP_RenderScene_Soft2
        Case 3 : .Technique = SMAP_RenderScene_Soft3
        Case 4 : .Technique = SMAP_RenderScene_Soft4
        Case 5 : .Technique = SMAP_RenderScene_Soft5
        Case 6 : .Technique = SMAP_RenderScene_Soft6
        Case 7 : .Technique = SMAP_RenderScene_Soft7
        Case 8 : .Technique = SMAP_RenderScene_Soft8
        Case 9 : .Technique = SMAP_RenderScene_Soft9
      End Select

      ' When DEBUG_ViewFinalMap is set, the scene pass draws straight into the current target,
      ' showing the raw shadow output.
      If DEBUG_ViewFinalMap = False Then
        rt_ShadowTraspMap.SetRenderTargetToDevice()
        ' This clears only the colour target; the screen keeps its contents until
        ' Effect_SMAP_DisplayTraspMap blends over it.
        DX_Device.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.FromArgb(255, 255, 255, 0), 1, 0)
        If Not SHAD_HiQualityObjects Then DEBUG_HiQuality = False
      End If

      .Begin(0)
      .BeginPass(0)

    End With
  End Sub

  ''' <summary>
  ''' DEBUG_HiQuality goes back to the value saved when the shadow pass began.
  ''' </summary>
  Friend Sub Effect_SMAP_EndRenderScene()

    DEBUG_HiQuality = b_oldQuality
    SMAP.EndPass()
    SMAP.End()

    ' Called even when Effect_SMAP_PrepareForRenderScene did not switch targets because
    ' DEBUG_ViewFinalMap was set.
    rt_ShadowTraspMap.RestoreOldRenderTarget()

  End Sub

  ''' <summary>
  ''' Draws rt_ShadowTraspMap as a quad with fixed-function stages and alpha blending, so the shadow
  ''' colour is mixed over the screen by SHAD_ShadowDensity.
  ''' </summary>
  Friend Sub Effect_SMAP_DisplayTraspMap()
    With DX_Device

      ' multiply texture color with vertex color
      .TextureState(0).ColorOperation = TextureOperation.Modulate
      .TextureState(0).ColorArgument1 = TextureArgument.Diffuse ' diffuse = texture factor

      ' add texture alpha
      If SHAD_ShadowAddSmooth Then
        ' AddSmooth gives a + b - a*b, which stays within 0..1; plain Add sums the alphas and
        ' saturates.
        .TextureState(0).AlphaOperation = TextureOperation.AddSmooth
      Else
        .TextureState(0).AlphaOperation = TextureOperation.Add
      End If
      .TextureState(0).AlphaArgument1 = TextureArgument.TextureColor
      .TextureState(0).AlphaArgument2 = TextureArgument.Diffuse ' diffuse = texture factor
      .TextureState(0).ResultArgument = TextureArgument.Current

      .RenderState.AlphaBlendEnable = True
      .RenderState.BlendOperation = BlendOperation.Add
      ' SourceAlpha with InvSourceAlpha blends the quad over the frame by its alpha.
      .RenderState.SourceBlend = Blend.SourceAlpha
      .RenderState.DestinationBlend = Blend.InvSourceAlpha

      .TextureState(0).TextureCoordinateIndex = 0
      .TextureState(0).TextureTransform = TextureTransform.Disable

      '  stage 1
      .TextureState(1).ColorOperation = TextureOperation.Disable
      .TextureState(1).AlphaOperation = TextureOperation.Disable

      If Form2.chk_Test3.Checked Then
        ' The test checkbox adds a red tint of 0.2 to the factor (CInt(51) = 51).
        SetTextureFactor(SHAD_ShadowDensity, 0.2, 0, 0)
      Else
        SetTextureFactor(SHAD_ShadowDensity, 0, 0, 0)
      End If

      DX8_RenderFrontQuad(rt_ShadowTraspMap.texture, 0, 0, 1, 1)

      ' Alpha blending is switched off again so later draws are not blended.
      .RenderState.AlphaBlendEnable = False

    End With
  End Sub

  ''' <summary>
  ''' Arguments need to stay in 0..1; for example a = 0.45 gives alpha 255 - CInt(114.75) = 140.
  ''' Values that produce components outside 0..255 make Color.FromArgb throw.
  ''' </summary>
  Private Sub SetTextureFactor(ByVal a As Single, ByVal r As Single, ByVal g As Single, ByVal b As Single)
    DX_Device.RenderState.TextureFactor = Color.FromArgb( _
       255 - CInt(a * 255), _
       CInt(r * 255), _
       CInt(g * 255), _
       CInt(b * 255)).ToArgb
  End Sub


  ''' <summary>
  ''' Debug view: draws the depth map into a small quad with the caster depth span sent for the
  ''' shader's linear depth display.
  ''' </summary>
  Friend Sub Effect_SMAP_DisplayShadowMap()

    With SMAP
      ' These come from the last BuildXPSMProjectionMatrix, so this should run after a shadow pass
      ' in the same frame.
      .SetValue(SMAP_VSM_Zstart, VSM_Zstart)
      .SetValue(SMAP_VSM_Zrange, VSM_Zrange)

      .Technique = SMAP_DrawShadowQuad
      .Begin(0)
      .BeginPass(0)

      DX8_RenderFrontQuad(rt_ShadowMap.texture, 0.8, 0.8, 0.19, 0.19)

      .EndPass()
      .End()

    End With

  End Sub


  ''' <summary>
  ''' Sets each object's visibility, caster and receiver flags and fills the two box arrays with
  ''' view-space boxes for BuildXPSMProjectionMatrix.
  ''' </summary>
  Private Sub ComputeSceneParams()
    ' given a frustumNdc and a frustum,
    ' Cull all the objects out of the frustum and out of the frustum parallel to light direction
    ' to do this, for each object O creates a point clouds and then take the bounding box

    Dim shadowCasterBoxCount As Integer = 0
    Dim shadowReceiverBoxCount As Integer = 0
    Dim boxCount As Integer = 0

    Dim DrawHasCaster As Boolean = False

    ' Negated light direction, used to sweep bounding spheres toward the view.
    Dim LightDir As Vector3 = -Shadow_LightDir

    ' frustum from camera view
    Dim Frustum As New Frustum
    Frustum.Init(mtx_CameraView * mtx_CameraProj)

    ' Sized for the worst case of one box per object, then trimmed after the loop.
    ReDim box_ShadowCasterPoints(App.Objects_3D.Length - 1)
    ReDim box_ShadowReceiverPoints(App.Objects_3D.Length - 1)

    For i As Integer = 0 To App.Objects_3D.Length - 1

      If App.Objects_3D(i).MeshX.msh Is Nothing Then
        ' Objects without a mesh are only marked visible; their caster and receiver flags are not
        ' reset here.
        App.Objects_3D(i).DrawAsVisible = True
      Else

        With App.Objects_3D(i)
          ' per ora disegna tutti e carica le possibili ombre in box_caster e box_receiver

          .DrawAsVisible = False
          .DrawAsShadowCaster = False
          .DrawAsShadowReceiver = False

          Dim met_min As Vector3
          Dim met_max As Vector3

          ' soft objects are handled a bit different
          If (.ObjType = Bullet.ObjTypes.SOFT_OBJECT) Or _
             (.ObjType = Bullet.ObjTypes.CLOTH) Or _
             (.ObjType = Bullet.ObjTypes.ROPE) Then

            ' Soft bodies, cloth and ropes get bounds computed from their mesh on every call;
            ' other objects use the mesh's stored bbmin/bbmax.
            DX_ComputeBoundingBoxFromMesh(.MeshX.msh, met_min, met_max)

          Else

            ' hard objects
            met_min = App.Objects_3D(i).MeshX.bbmin
            met_max = App.Objects_3D(i).MeshX.bbmax

          End If

          Dim boxB As BoundingBox
          boxB.Init(met_min, met_max)
          ' Moves the object-space box into world space with the mesh's matrix.
          boxB = XFormBoundingBox(boxB, App.Objects_3D(i).MeshX.mtx)

          Dim DrawOK As Boolean
          If SHAD_MaxDistance > 0 Then

            ' get camera position
            Dim mx As Matrix = Matrix.Invert(mtx_CameraView)
            Dim CPos As Vector3 = Matrix_GetVectorPos(mx)

            ' get box centroid
            Dim BPos As Vector3 = boxB.Centroid
            Dim BDist As Single = (CPos - BPos).Length
            ' Distance is scaled by the box size: a box of size 2 with a value of 50 passes only
            ' when its centroid is nearer than 100 units.
            DrawOK = (BDist < boxB.Size * Form2.txt_Shadow_MaxDistance.NumericValue)

          Else
            DrawOK = True
          End If

          ' 0 means outside; 1 and 2 are handled alike as at least partly inside.
          Select Case Frustum.TestBox(boxB)

            Case 0 ' outside

              ' test if this object is a shadow caster, even if its outside the view space box
              If DrawOK Then

                If .ShadowCaster Then

                  Dim BoundingSphere As New BoundingSphere
                  BoundingSphere.Init(boxB)

                  ' An out-of-view caster is kept only if its sphere, swept along the light,
                  ' crosses the frustum, so its shadow may fall into view.
                  If Frustum.TestSweptSphere(BoundingSphere, LightDir) Then
                    DrawHasCaster = True

                    ' transform to view space
                    boxB = XFormBoundingBox(boxB, mtx_CameraView)
                    box_ShadowCasterPoints(shadowCasterBoxCount) = boxB
                    shadowCasterBoxCount += 1

                    .DrawAsShadowCaster = True

                  End If
                End If
              End If

            Case 1, 2

              ' partially in
              If DrawOK Then

                DrawHasCaster = True

                boxB = XFormBoundingBox(boxB, mtx_CameraView)
                If .ShadowCaster Then
                  box_ShadowCasterPoints(shadowCasterBoxCount) = boxB
                  shadowCasterBoxCount += 1
                  .DrawAsShadowCaster = True
                End If

                If .ShadowReceiver Then
                  box_ShadowReceiverPoints(shadowReceiverBoxCount) = boxB
                  shadowReceiverBoxCount += 1
                  .DrawAsShadowReceiver = True
                End If
              End If

              ' Visible count and flag are set even when the distance test fails; only the caster
              ' and receiver roles depend on it.
              boxCount += 1
              .DrawAsVisible = True

          End Select

        End With

      End If


    Next

    ' With a count of 0 this gives an empty array, which BuildXPSMProjectionMatrix checks through
    ' Length.
    ReDim Preserve box_ShadowCasterPoints(shadowCasterBoxCount - 1)
    ReDim Preserve box_ShadowReceiverPoints(shadowReceiverBoxCount - 1)

    If Form2.Visible And (DEBUG_ViewDebugParams = True) Then
      Form2.Label_Debug1.Text = " Visible objects: " & boxCount.ToString & vbCrLf & _
                                "  Shadow casters: " & shadowCasterBoxCount.ToString & vbCrLf & _
                                "Shadow receivers: " & shadowReceiverBoxCount.ToString
    End If

  End Sub


  ''' <summary>
  ''' Fits the light view-projection around casters and receivers: corners are moved into a light
  ''' look-at space, skewed along the camera's view direction, boxed, and scaled to clip space.
  ''' </summary>
  Private Sub BuildXPSMProjectionMatrix()

    ' Default 0.5 * 0.05 = 0.025; zero turns the skew off.
    Dim coeff As Single = SHAD_Coefficent * 0.05F

    ComputeSceneParams()

    ' Eight corners per box; zero boxes give empty arrays, and the fill loops below are skipped.
    Dim point_ShadowCasterList((box_ShadowCasterPoints.Length * 8) - 1) As Vector3
    Dim point_ShadowReceiverList((box_ShadowReceiverPoints.Length * 8) - 1) As Vector3
    Dim pointIndex As Integer

    ' group all the shadow caster points together
    If box_ShadowCasterPoints.Length > 0 Then
      pointIndex = 0
      For boxIndex As Integer = 0 To box_ShadowCasterPoints.Length - 1
        Dim box As New BoundingBox
        box.Init(box_ShadowCasterPoints(boxIndex))
        For corner As Integer = 0 To 7
          point_ShadowCasterList(pointIndex) = box.Point_N(corner)
          pointIndex += 1
        Next corner
      Next boxIndex
    End If

    ' group all the shadow receiver points together also
    If box_ShadowReceiverPoints.Length > 0 Then
      pointIndex = 0
      For boxIndex As Integer = 0 To box_ShadowReceiverPoints.Length - 1
        Dim box As New BoundingBox
        box.Init(box_ShadowReceiverPoints(boxIndex))
        For corner As Integer = 0 To 7
          point_ShadowReceiverList(pointIndex) = box.Point_N(corner)
          pointIndex += 1
        Next corner
      Next boxIndex
    End If

    ' light direction in view space
    Dim lightDirViewSpace As Vector3 = Vector3.TransformNormal(Shadow_LightDir, mtx_CameraView)
    lightDirViewSpace = -lightDirViewSpace

    Dim lightLookAtViewSpace As Matrix = Matrix.LookAtLH( _
                                            New Vector3(0, 0, 0), _
                                            lightDirViewSpace, _
                                            New Vector3(0, 1, 0))

    ' Column 3 of a LookAtLH matrix holds each axis's z component, so zi is the camera's view
    ' direction expressed in light space.
    Dim zi As Vector3 = _
        New Vector3( _
            lightLookAtViewSpace.M31, _
            lightLookAtViewSpace.M32, _
            lightLookAtViewSpace.M33)

    ' Its x,y part is the view direction as seen in the light's image plane, the direction the
    ' skew follows.
    Dim zi2d As New Vector2(zi.X, zi.Y)
    Dim zi2dLength As Single = zi2d.Length

    Dim skewMatrix As Matrix
    Dim skewed As Boolean = Not (coeff = 0.0)

    If skewed Then

      ' compute skewing matrix, no Z buffer error version
      zi2d *= (1.0F / zi2dLength)

      Dim lightCasterPoints() As Vector3 = Vector3.TransformCoordinate(point_ShadowCasterList, lightLookAtViewSpace)
      Dim lightReceiverPoints() As Vector3 = Vector3.TransformCoordinate(point_ShadowReceiverList, lightLookAtViewSpace)

      ' the nearest point along the skew direction
      Dim minCaster As Single = 1
      For k As Integer = 0 To point_ShadowCasterList.Length - 1
        minCaster = Math.Min(minCaster, lightCasterPoints(k).X * zi2d.X + lightCasterPoints(k).Y * zi2d.Y)
      Next k

      Dim minReceiver As Single = 1
      For k As Integer = 0 To point_ShadowReceiverList.Length - 1
        minReceiver = Math.Min(minReceiver, lightReceiverPoints(k).X * zi2d.X + lightReceiverPoints(k).Y * zi2d.Y)
      Next k

      ' Projection of the nearest relevant point onto the skew direction.
      Dim nearest As Single = Math.Max(minCaster, minReceiver)
      ' The skew adds skew times that projection to w, so 1 + skew * nearest >= SHAD_EpsilonW
      ' gives skew <= (eps - 1) / nearest. With eps 0.85 and nearest -3, maxSkew is 0.05.
      Dim maxSkew As Single = (SHAD_EpsilonW - 1) / nearest
      Dim ziDot As Single = zi.X * zi2d.X + zi.Y * zi2d.Y
      ' With coeff 0.025 and zi2dLength 0.5 the skew is 0.05.
      Dim skew As Single = coeff / ziDot
      ' The cap applies only when maxSkew is positive, that is when nearest is negative.
      If maxSkew > 0 And skew > maxSkew Then
        skew = maxSkew
      End If

      ' Column 4 makes w = 1 + skew * (x * zi2d.X + y * zi2d.Y) for row vectors.
      Dim Nad As Matrix = _
          Matrix_Build(1, 0, 0, zi2d.X * skew, _
                       0, 1, 0, zi2d.Y * skew, _
                       0, 0, 1, 0, _
                       0, 0, 0, 1)

      Dim Rot2d As Matrix

      If SHAD_XpsmCorrectedRotation Then ' turn it on to get a more correct shadow map but with "temporal" flickering
        ' with flickering
        Rot2d = Matrix_Build( _
                  zi2d.X, -zi2d.Y, 0, 0, _
                  zi2d.Y, zi2d.X, 0, 0, _
                  0, 0, 1, 0, _
                  0, 0, 0, 1)
      Else ' turn it off to get a less correct shadow map but without "temporal" flickering
        ' without flickering
        Rot2d = Matrix_Build( _
                  zi2d.X, zi2d.Y, 0, 0, _
                  zi2d.Y, -zi2d.X, 0, 0, _
                  0, 0, 1, 0, _
                  0, 0, 0, 1)
      End If

      skewMatrix = Nad * Rot2d
      skewed = True
    Else

      skewMatrix = Matrix.Identity
      skewed = False
    End If

    ' end of skewing matrix computation no Z buffer error version

    Dim light_ProjectionMatrix As Matrix = lightLookAtViewSpace * skewMatrix

    Dim clipCasterPoints() As Vector3 = {}
    Dim clipReceiverPoints() As Vector3 = {}
    ' Points and the w floor SHAD_EpsilonW go through TransformWithWClip_2, which fills the clip
    ' arrays used below.
    TransformWithWClip_2(point_ShadowCasterList, clipCasterPoints, light_ProjectionMatrix, SHAD_EpsilonW)
    TransformWithWClip_2(point_ShadowReceiverList, clipReceiverPoints, light_ProjectionMatrix, SHAD_EpsilonW)

    ' compute shadow caster bb
    Dim BBX As New BoundingBox
    BBX.Init(clipCasterPoints)

    ' compute shadow receiver bb
    Dim BBY As New BoundingBox
    BBY.Init(clipReceiverPoints)

    ' intersection of shadow caster bb and shadow receiver bb
    Dim BBZ As BoundingBox
    ' X and Y come from the overlap of caster and receiver boxes; depth uses both boxes' full span
    ' below.
    IntersectAABB2D(BBZ, BBX, BBY)

    Dim boxMin As Vector3 = BBZ.minPt
    Dim boxMax As Vector3 = BBZ.maxPt

    Dim minZ As Single = Math.Min(BBX.minPt.Z, BBY.minPt.Z)
    Dim maxZ As Single = Math.Max(BBX.maxPt.Z, BBY.maxPt.Z)

    ' Maps the box to the unit cube: with minX -2 and maxX 6, x = 2 becomes (2 + 2) / 8 = 0.5.
    Dim inversion As Matrix = Matrix_Build( _
                              1 / (boxMax.X - boxMin.X), 0, 0, 0, _
                              0, 1 / (boxMax.Y - boxMin.Y), 0, 0, _
                              0, 0, 1 / (maxZ - minZ), 0, _
                              -boxMin.X / (boxMax.X - boxMin.X), -boxMin.Y / (boxMax.Y - boxMin.Y), -minZ / (maxZ - minZ), 1)

    ' Maps 0..1 to -1..1 on x and y and leaves z in 0..1, so 0.5 becomes 0.
    Dim unitToClip As Matrix = Matrix_Build( _
                                     2, 0, 0, 0, _
                                     0, 2, 0, 0, _
                                     0, 0, 1, 0, _
                                     -1, -1, 0, 1)

    ' The camera view comes first because all points were gathered in view space, making the
    ' result world to light clip.
    mtx_LightViewProj = mtx_CameraView * light_ProjectionMatrix * inversion * unitToClip

    If skewed Then ' se non ho fatto la matrice di skew non posso estrarre la coppia di piani più vicini
      ' Set only for the skewed projection; without the skew the range stays 0 and adds no bias.
      f_ZetaRange = 1.0F / (maxZ - minZ)
    Else
      f_ZetaRange = 0.0
    End If

    Dim zRange As Single = (maxZ - minZ)
    ' With minZ 0, maxZ 10 and casters at 2..6, Zstart is 0.2 and Zrange is 0.4.
    VSM_Zstart = (BBX.minPt.Z - minZ) / zRange             ' VSM_Zstart gives Zmin for linear depth computations
    VSM_Zrange = (BBX.maxPt.Z - BBX.minPt.Z) / zRange     ' VSM_Zrange gives Zmax - Zmin for linear depth computations

    If Form2.Visible And DEBUG_ViewDebugParams Then
      Form2.Label_Debug2.Text = vbCr & "f_ZetaRange: " & f_ZetaRange.ToString
      Form2.Label_Debug2.Text &= vbCr & vbCr & "maxZ: " & maxZ.ToString _
                              & vbCr & "minZ: " & minZ.ToString
    End If

  End Sub


  ''' <summary>
  ''' On overlap, c gets the larger of the minimums and the smaller of the maximums on X and Y, with
  ''' Z forced to 0.
  ''' </summary>
  Private Function IntersectAABB2D(ByRef c As BoundingBox, a As BoundingBox, b As BoundingBox) As Boolean
    ' A and B boxes MUST be euclidean, otherwise will return black garbage...
    c.Init()
    c.minPt.Z = 0
    c.maxPt.Z = 0

    ' do intersect?
    If a.maxPt.X < b.minPt.X Or a.minPt.X > b.maxPt.X Then Return False
    If a.maxPt.Y < b.minPt.Y Or a.minPt.Y > b.maxPt.Y Then Return False

    ' find punti esterni a-b( inf   est    )  i intervalli sono discordanti, quindi o x.min(a) o x.max(a) è > di un uguale valore di b
    ' find maxPt(b)(sup-est intern)
    If a.maxPt.X <= b.maxPt.X Then
      c.maxPt.X = a.maxPt.X
    Else
      c.maxPt.X = b.maxPt.X
    End If

    ' find minPt(b)(inf-int)
    If a.minPt.X <= b.minPt.X Then
      ' The intersection starts at whichever minimum is larger.
      c.minPt.X = b.minPt.X
    Else
      c.minPt.X = a.minPt.X
    End If

    ' find maxPt(b)(sup-est intern)
    If a.maxPt.Y <= b.maxPt.Y Then
      c.maxPt.Y = a.maxPt.Y
    Else
      c.maxPt.Y = b.maxPt.Y
    End If

    ' find minPt(b)(inf-int)
    If a.minPt.Y <= b.minPt.Y Then
      c.minPt.Y = b.minPt.Y
    Else
      c.minPt.Y = a.minPt.Y
    End If
  End Function


End Module
