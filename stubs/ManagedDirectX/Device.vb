' Stand-in for Managed DirectX written for this project: the Direct3D device, its states, textures
' and surfaces. This renderer is a plain stand-in: it accepts every call, keeps the state the
' program reads back (viewport, render target, depth surface, transforms, lights, material, the
' pixels drawn into a surface through GDI+) and draws nothing.

Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO

Namespace Microsoft.DirectX.Direct3D

    ''' <summary>
    ''' Mimics the Managed Direct3D device and its state objects. Device's constructor and Reset
    ''' rebuild every state object from the first PresentParameters, along with a back buffer and,
    ''' when asked for, a depth surface of the same size, and make the back buffer the render
    ''' target, whose size sets the viewport. The indexed TextureState, SamplerState and Lights
    ''' properties create an entry on first read and keep it until the next Reset. Drawing,
    ''' clearing, presenting and texture binding do nothing, so no image is produced.
    ''' </summary>
    Public Class PresentParameters
        Public Property Windowed As Boolean
        Public Property BackBufferWidth As Integer
        Public Property BackBufferHeight As Integer
        Public Property BackBufferCount As Integer
        Public Property DeviceWindowHandle As IntPtr
        Public Property AutoDepthStencilFormat As DepthFormat
        Public Property EnableAutoDepthStencil As Boolean
        Public Property MultiSample As MultiSampleType
        Public Property SwapEffect As SwapEffect
        Public Property PresentationInterval As PresentInterval
    End Class

    Public Structure Viewport
        Public X As Integer
        Public Y As Integer
        Public Width As Integer
        Public Height As Integer
        Public MinZ As Single
        Public MaxZ As Single
    End Structure

    Public Structure ColorValue
        Public Red As Single
        Public Green As Single
        Public Blue As Single
        Public Alpha As Single

        Public Sub New(red As Single, green As Single, blue As Single, alpha As Single)
            Me.Red = red : Me.Green = green : Me.Blue = blue : Me.Alpha = alpha
        End Sub

        Public Sub New(red As Single, green As Single, blue As Single)
            Me.New(red, green, blue, 1)
        End Sub
    End Structure

    Public Structure Material
        Public Property AmbientColor As ColorValue
        Public Property DiffuseColor As ColorValue
        Public Property EmissiveColor As ColorValue
        Public Property SpecularColor As ColorValue
        Public Property SpecularSharpness As Single
    End Structure

    Public Class Light
        Public Property Type As LightType = LightType.Directional
        Public Property Position As Vector3
        Public Property Direction As Vector3 = New Vector3(0, 0, 1)
        Public Property AmbientColor As ColorValue
        Public Property DiffuseColor As ColorValue = New ColorValue(1, 1, 1, 0)
        Public Property SpecularColor As ColorValue
        Public Property Attenuation0 As Single
        Public Property Attenuation1 As Single
        Public Property Attenuation2 As Single
        Public Property Falloff As Single
        Public Property Range As Single
        Public Property Enabled As Boolean

        Friend Sub New()
        End Sub
    End Class

    Public Class RenderStateManager
        Public Property AlphaBlendEnable As Boolean
        Public Property AmbientColor As Integer
        Public Property BlendOperation As BlendOperation = BlendOperation.Add
        Public Property CullMode As Cull = Cull.CounterClockwise
        Public Property DepthBias As Single
        Public Property SlopeScaleDepthBias As Single
        Public Property SourceBlend As Blend
        Public Property DestinationBlend As Blend
        Public Property DitherEnable As Boolean
        Public Property FillMode As FillMode = FillMode.Solid
        Public Property ShadeMode As ShadeMode = ShadeMode.Gouraud
        Public Property Lighting As Boolean = True
        Public Property LocalViewer As Boolean = True
        Public Property NormalizeNormals As Boolean
        Public Property SpecularEnable As Boolean
        Public Property TextureFactor As Integer = -1
        Public Property ZBufferEnable As Boolean
        Public Property ZBufferFunction As Compare = Compare.LessEqual
        Public Property ZBufferWriteEnable As Boolean = True

        Friend Sub New()
        End Sub
    End Class

    Public Class TextureState
        Public Property ColorOperation As TextureOperation
        Public Property ColorArgument1 As TextureArgument = TextureArgument.TextureColor
        Public Property ColorArgument2 As TextureArgument = TextureArgument.Current
        Public Property AlphaOperation As TextureOperation
        Public Property AlphaArgument1 As TextureArgument = TextureArgument.TextureColor
        Public Property AlphaArgument2 As TextureArgument = TextureArgument.Current
        Public Property ResultArgument As TextureArgument = TextureArgument.Current
        Public Property TextureCoordinateIndex As Integer
        Public Property TextureTransform As TextureTransform = TextureTransform.Disable

        Friend Sub New(stage As Integer)
            ColorOperation = If(stage = 0, TextureOperation.Modulate, TextureOperation.Disable)
            AlphaOperation = If(stage = 0, TextureOperation.SelectArg1, TextureOperation.Disable)
            TextureCoordinateIndex = stage
        End Sub
    End Class

    Public Class SamplerState
        Public Property AddressU As TextureAddress = TextureAddress.Wrap
        Public Property AddressV As TextureAddress = TextureAddress.Wrap
        Public Property AddressW As TextureAddress = TextureAddress.Wrap
        Public Property BorderColorValue As Integer
        Public Property MagFilter As TextureFilter = TextureFilter.Point
        Public Property MinFilter As TextureFilter = TextureFilter.Point
        Public Property MipFilter As TextureFilter = TextureFilter.None
        Public Property MaxAnisotropy As Integer = 1
        Public Property MaxMipLevel As Integer
        Public Property MipMapLevelOfDetailBias As Single

        Friend Sub New()
        End Sub
    End Class

    Public Class Transforms
        Public Property World As Matrix = Matrix.Identity
        Public Property View As Matrix = Matrix.Identity
        Public Property Projection As Matrix = Matrix.Identity

        Friend Sub New()
        End Sub
    End Class

    Public Class Device
        Implements IDisposable

        Private _renderState As RenderStateManager
        Private _transform As Transforms
        Private _textureStates As Dictionary(Of Integer, TextureState)
        Private _samplerStates As Dictionary(Of Integer, SamplerState)
        Private _lights As Dictionary(Of Integer, Light)
        Private _viewport As Viewport
        Private _backBuffer As Surface
        Private _renderTarget As Surface

        Public Sub New(adapter As Integer, deviceType As DeviceType, renderWindowHandle As IntPtr, behaviorFlags As CreateFlags, ParamArray presentationParameters() As PresentParameters)
            Reset(presentationParameters)
        End Sub

        Public ReadOnly Property RenderState As RenderStateManager
            Get
                Return _renderState
            End Get
        End Property

        Public ReadOnly Property Transform As Transforms
            Get
                Return _transform
            End Get
        End Property

        Public ReadOnly Property TextureState(stage As Integer) As TextureState
            Get
                If Not _textureStates.ContainsKey(stage) Then _textureStates(stage) = New TextureState(stage)
                Return _textureStates(stage)
            End Get
        End Property

        Public ReadOnly Property SamplerState(sampler As Integer) As SamplerState
            Get
                If Not _samplerStates.ContainsKey(sampler) Then _samplerStates(sampler) = New SamplerState()
                Return _samplerStates(sampler)
            End Get
        End Property

        Public ReadOnly Property Lights(index As Integer) As Light
            Get
                If Not _lights.ContainsKey(index) Then _lights(index) = New Light()
                Return _lights(index)
            End Get
        End Property

        Public Property Material As Material
        Public Property VertexFormat As VertexFormats
        Public Property DepthStencilSurface As Surface

        ' Full size of the current render target, as Direct3D sets it when the target changes.
        Public ReadOnly Property Viewport As Viewport
            Get
                Return _viewport
            End Get
        End Property

        ' Direct3D's Reset returns every state to its default, so this also builds the state anew.
        Public Sub Reset(ParamArray presentationParameters() As PresentParameters)
            Dim p As PresentParameters = presentationParameters(0)
            _renderState = New RenderStateManager() With {.ZBufferEnable = p.EnableAutoDepthStencil}
            _transform = New Transforms()
            _textureStates = New Dictionary(Of Integer, TextureState)
            _samplerStates = New Dictionary(Of Integer, SamplerState)
            _lights = New Dictionary(Of Integer, Light)
            Material = Nothing
            VertexFormat = Nothing
            _backBuffer = New Surface(p.BackBufferWidth, p.BackBufferHeight)
            DepthStencilSurface = If(p.EnableAutoDepthStencil, New Surface(p.BackBufferWidth, p.BackBufferHeight), Nothing)
            SetRenderTarget(0, _backBuffer)
        End Sub

        ''' <summary>
        ''' Ignores the index and returns the one target last set, while Direct3D keeps a separate
        ''' target for each index.
        ''' </summary>
        Public Function GetRenderTarget(renderTargetIndex As Integer) As Surface
            Return _renderTarget
        End Function

        ''' <summary>
        ''' Any index replaces the single target and resets the viewport to its full size; Direct3D
        ''' resets the viewport only when index 0 is set.
        ''' </summary>
        Public Sub SetRenderTarget(renderTargetIndex As Integer, renderTarget As Surface)
            _renderTarget = renderTarget
            _viewport = New Viewport With {.Width = renderTarget.Width, .Height = renderTarget.Height, .MinZ = 0, .MaxZ = 1}
        End Sub

        Public Function CreateDepthStencilSurface(width As Integer, height As Integer, format As DepthFormat, multiSample As MultiSampleType, multiSampleQuality As Integer, discard As Boolean) As Surface
            Return New Surface(width, height)
        End Function

        ''' <summary>
        ''' Binds nothing, unlike Direct3D, which sets the texture that the stage samples.
        ''' </summary>
        Public Sub SetTexture(stage As Integer, texture As Texture)
        End Sub

        Public Sub SetTransform(state As TransformType, matrix As Matrix)
            Select Case state
                Case TransformType.World : _transform.World = matrix
                Case TransformType.View : _transform.View = matrix
                Case TransformType.Projection : _transform.Projection = matrix
            End Select
        End Sub

        ''' <summary>
        ''' Draws nothing, unlike Direct3D, which rasterizes the primitives into the current render
        ''' target.
        ''' </summary>
        Public Sub DrawUserPrimitives(primitiveType As PrimitiveType, primitiveCount As Integer, vertexStreamZeroData As Object)
        End Sub

        ''' <summary>
        ''' Leaves the render target and depth surface unchanged, including any pixels drawn through
        ''' GetGraphics, while Direct3D fills them with the given color, depth and stencil.
        ''' </summary>
        Public Sub Clear(flags As ClearFlags, color As Color, zdepth As Single, stencil As Integer)
        End Sub

        Public Sub BeginScene()
        End Sub

        Public Sub EndScene()
        End Sub

        Public Sub Present()
        End Sub

        ''' <summary>
        ''' Always True here, so a lost device is never reported; Direct3D reports False when the
        ''' device has been lost.
        ''' </summary>
        Public Function CheckCooperativeLevel() As Boolean
            Return True
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' A surface of a texture, a render target or a depth buffer. Its pixels exist only once the
    ' program draws into it with GetGraphics.
    Public Class Surface
        Implements IDisposable

        Friend ReadOnly Width As Integer
        Friend ReadOnly Height As Integer
        Private _bitmap As Bitmap
        Private _graphics As Graphics

        Friend Sub New(width As Integer, height As Integer)
            Me.Width = Math.Max(width, 1) : Me.Height = Math.Max(height, 1)
        End Sub

        Public Function GetGraphics() As Graphics
            If _bitmap Is Nothing Then _bitmap = New Bitmap(Width, Height, Imaging.PixelFormat.Format32bppArgb)
            If _graphics Is Nothing Then _graphics = Graphics.FromImage(_bitmap)
            Return _graphics
        End Function

        Public Sub ReleaseGraphics()
            If _graphics IsNot Nothing Then _graphics.Dispose()
            _graphics = Nothing
        End Sub

        ' The surface of a texture keeps its pixels until the texture is disposed, as in Direct3D,
        ' where disposing a surface only drops a reference.
        Public Sub Dispose() Implements IDisposable.Dispose
            ReleaseGraphics()
        End Sub

        Friend Sub Free()
            ReleaseGraphics()
            If _bitmap IsNot Nothing Then _bitmap.Dispose()
            _bitmap = Nothing
        End Sub
    End Class

    Public Class Texture
        Implements IDisposable

        Private ReadOnly _levels() As Surface

        ' A levels count of 0 makes the whole chain down to 1 x 1.
        Public Sub New(device As Device, width As Integer, height As Integer, numLevels As Integer, usage As Usage, format As Format, pool As Pool)
            width = Math.Max(width, 1) : height = Math.Max(height, 1)
            If numLevels <= 0 Then
                numLevels = 1
                While (width >> numLevels) > 0 OrElse (height >> numLevels) > 0
                    numLevels += 1
                End While
            End If
            ReDim _levels(numLevels - 1)
            For i As Integer = 0 To numLevels - 1
                _levels(i) = New Surface(width >> i, height >> i)
            Next
        End Sub

        Public Function GetSurfaceLevel(level As Integer) As Surface
            Return _levels(level)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each s As Surface In _levels
                s.Free()
            Next
        End Sub
    End Class

    Public NotInheritable Class TextureLoader
        Private Sub New()
        End Sub

        ' Reads the file (a missing one throws FileNotFoundException). A width or height of 0 takes
        ' the image's own size when System.Drawing can read it; the pixels are not kept.
        Public Shared Function FromFile(device As Device, srcFile As String, width As Integer, height As Integer, mipLevels As Integer, usage As Usage, format As Format, pool As Pool, filter As Filter, mipFilter As Filter, colorKey As Integer) As Texture
            Dim data() As Byte = File.ReadAllBytes(srcFile)
            If width <= 0 OrElse height <= 0 Then
                Try
                    Using ms As New MemoryStream(data), img As Image = Image.FromStream(ms, False, False)
                        If width <= 0 Then width = img.Width
                        If height <= 0 Then height = img.Height
                    End Using
                Catch ex As Exception
                    ' Not an image System.Drawing reads: the texture keeps the size asked for.
                End Try
            End If
            Return New Texture(device, width, height, mipLevels, usage, format, pool)
        End Function
    End Class

End Namespace
