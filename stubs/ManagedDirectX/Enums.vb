' Stand-in for Managed DirectX written for this project: the Direct3D enumerations, with only the
' members the program uses and Direct3D 9's / D3DX's numeric values.

Namespace Microsoft.DirectX.Direct3D

    Public Enum Format
        Unknown = 0
        A8R8G8B8 = 21
        X8R8G8B8 = 22
        R32F = 114
        Dxt1 = &H31545844
    End Enum

    <Flags> Public Enum Usage
        None = 0
        RenderTarget = 1
    End Enum

    Public Enum Pool
        [Default] = 0
        Managed = 1
    End Enum

    Public Enum DepthFormat
        D24S8 = 75
        D16 = 80
    End Enum

    Public Enum MultiSampleType
        None = 0
    End Enum

    Public Enum SwapEffect
        Discard = 1
    End Enum

    <Flags> Public Enum PresentInterval
        Immediate = &H80000000
    End Enum

    Public Enum DeviceType
        Hardware = 1
        Software = 3
    End Enum

    <Flags> Public Enum CreateFlags
        SoftwareVertexProcessing = &H20
        HardwareVertexProcessing = &H40
    End Enum

    <Flags> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum

    Public Enum LightType
        Point = 1
        Directional = 3
    End Enum

    Public Enum TextureOperation
        Disable = 1
        SelectArg1 = 2
        Modulate = 4
        Modulate2X = 5
        Add = 7
        AddSmooth = 11
    End Enum

    Public Enum TextureArgument
        Diffuse = 0
        Current = 1
        TextureColor = 2
    End Enum

    Public Enum BlendOperation
        Add = 1
    End Enum

    Public Enum Blend
        SourceAlpha = 5
        InvSourceAlpha = 6
    End Enum

    Public Enum TextureTransform
        Disable = 0
        Count2 = 2
    End Enum

    Public Enum TextureFilter
        None = 0
        Point = 1
        Linear = 2
        Anisotropic = 3
    End Enum

    ''' <summary>
    ''' Direct3D 9's Mirror (2) is not defined here, which is why the values jump from Wrap to
    ''' Clamp.
    ''' </summary>
    Public Enum TextureAddress
        Wrap = 1
        Clamp = 3
        Border = 4
    End Enum

    ''' <summary>
    ''' Direct3D 9's Clockwise (2) is not defined here, so only None and CounterClockwise can be
    ''' named.
    ''' </summary>
    Public Enum Cull
        None = 1
        CounterClockwise = 3
    End Enum

    <Flags> Public Enum VertexFormats
        Position = &H2
        Normal = &H10
        Texture1 = &H100
    End Enum

    Public Enum PrimitiveType
        TriangleStrip = 5
    End Enum

    Public Enum TransformType
        View = 2
        Projection = 3
        Texture0 = 16
        Texture1 = 17
        World = 256
    End Enum

    Public Enum Compare
        LessEqual = 4
        Always = 8
    End Enum

    Public Enum ShadeMode
        Gouraud = 2
    End Enum

    Public Enum FillMode
        WireFrame = 2
        Solid = 3
    End Enum

    <Flags> Public Enum Filter
        Linear = 3
    End Enum

    <Flags> Public Enum ShaderFlags
        PartialPrecision = &H20
    End Enum

    <Flags> Public Enum LockFlags
        None = 0
        [ReadOnly] = &H10
    End Enum

    <Flags> Public Enum MeshFlags
        Use32Bit = &H1
        Managed = &H220
    End Enum

End Namespace
