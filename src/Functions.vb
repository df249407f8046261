Option Explicit On

Imports System.Math
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports Microsoft.DirectX
Imports DX = Microsoft.DirectX
Imports DX3D = Microsoft.DirectX.Direct3D

Module Functions

    ''' <summary>
    ''' Degrees to radians: the name the drawing code uses for KRAD.
    ''' </summary>
    Friend Const Deg2Rad As Single = KRAD


    '----------------------------------------------------------------------------------------------
    ' GET ADDRESS OF AN OBJECT   (obj must be local variable AND pinned with GCHandleType.Pinned
    '----------------------------------------------------------------------------------------------
    'simple version
    Friend Function VarPtr(ByVal e As Object) As IntPtr
        Dim gc As System.Runtime.InteropServices.GCHandle
        gc = System.Runtime.InteropServices.GCHandle.Alloc(e, GCHandleType.Pinned)
        Dim gch As IntPtr = gc.AddrOfPinnedObject()
        gc.Free()
        Return gch
    End Function

    'version that returns an INTEGER.... 
    Friend Function VarPtr_Int(ByVal e As Object) As Integer
        Dim gc As System.Runtime.InteropServices.GCHandle
        gc = System.Runtime.InteropServices.GCHandle.Alloc(e, GCHandleType.Pinned)
        Dim gch As Integer = gc.AddrOfPinnedObject().ToInt32()
        gc.Free()
        Return gch
    End Function


    '----------------------------------------------------------------------------------------------
    ' GET STATUS OF KEYBOARD KEYS
    '----------------------------------------------------------------------------------------------

#Region "Keyboard"
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Short
    Private Const PRESSED_NOW As Integer = &H8000
    Private Const PRESSED_AFTER_PREVIOUS_CALL As Integer = 1

    Friend Function Key(ByVal k As Integer) As Boolean
        ' A negative Short is sign-extended when widened, so the high bit still lands on &H8000
        ' and a held key tests True.
        Key = (GetAsyncKeyState(k) And PRESSED_NOW) <> 0
    End Function
    Friend Function KeyPrevious(ByVal k As Integer) As Boolean
        ' Bit 0 reports a press since the previous GetAsyncKeyState call from any caller, Key
        ' included, so calling Key first can clear what this reads.
        KeyPrevious = (GetAsyncKeyState(k) And PRESSED_AFTER_PREVIOUS_CALL) <> 0
    End Function

#End Region


    '----------------------------------------------------------------------------------------------
    ' DIRECTX:   MATRIX, VECTOR, TEXTURE
    '----------------------------------------------------------------------------------------------

#Region "DirectX utility functions"

    ' Matrix_Build: build a matrix
    Friend Function Matrix_Build(ByVal m11 As Single, ByVal m12 As Single, ByVal m13 As Single, ByVal m14 As Single, ByVal m21 As Single, ByVal m22 As Single, ByVal m23 As Single, ByVal m24 As Single, ByVal m31 As Single, ByVal m32 As Single, ByVal m33 As Single, ByVal m34 As Single, ByVal m41 As Single, ByVal m42 As Single, ByVal m43 As Single, ByVal m44 As Single) As DX.Matrix
        Matrix_Build.M11 = m11 : Matrix_Build.M12 = m12 : Matrix_Build.M13 = m13 : Matrix_Build.M14 = m14
        Matrix_Build.M21 = m21 : Matrix_Build.M22 = m22 : Matrix_Build.M23 = m23 : Matrix_Build.M24 = m24
        Matrix_Build.M31 = m31 : Matrix_Build.M32 = m32 : Matrix_Build.M33 = m33 : Matrix_Build.M34 = m34
        Matrix_Build.M41 = m41 : Matrix_Build.M42 = m42 : Matrix_Build.M43 = m43 : Matrix_Build.M44 = m44
    End Function
    ' Matrix_GetVectorRight: get right vector from matrix
    Friend Function Matrix_GetVectorRight(ByRef m As DX.Matrix) As DX.Vector3
        ' Managed DirectX uses row vectors, so rows 1 to 3 are the transformed X, Y and Z axes.
        ' They carry any scale, so they are unit length only for unscaled matrices.
        Matrix_GetVectorRight = VEC3(m.M11, m.M12, m.M13)
    End Function
    ' Matrix_GetVectorUp: get 'up' vector from matrix
    Friend Function Matrix_GetVectorUp(ByRef m As DX.Matrix) As DX.Vector3
        Matrix_GetVectorUp = VEC3(m.M21, m.M22, m.M23)
    End Function
    ' Matrix_GetVectorDir: get view direction vector from matrix
    Friend Function Matrix_GetVectorDir(ByRef m As DX.Matrix) As DX.Vector3
        Matrix_GetVectorDir = VEC3(m.M31, m.M32, m.M33)
    End Function
    ' Matrix_GetVectorPos: get position vector from matrix
    Friend Function Matrix_GetVectorPos(ByRef m As DX.Matrix) As DX.Vector3
        ' Row 4 holds the translation.
        Matrix_GetVectorPos = VEC3(m.M41, m.M42, m.M43)
    End Function
    ' MatrixGetScale:   get scale vector from matrix
    Friend Function Matrix_GetScale(ByVal m As DX.Matrix) As DX.Vector3
        Dim v As DX.Vector3
        ' Each row length is the axis scale. Worked example: a row of (2,0,0) gives 2. Lengths are
        ' never negative, so a mirrored axis still reports a positive scale.
        v.X = VEC3(m.M11, m.M12, m.M13).Length
        v.Y = VEC3(m.M21, m.M22, m.M23).Length
        v.Z = VEC3(m.M31, m.M32, m.M33).Length
        Return v
    End Function

    ' ComputeBoundingBoxFromMesh:   get mesh bounding box
    Friend Sub DX_ComputeBoundingBoxFromMesh(ByVal mesh As DX3D.Mesh, ByRef bbmin As DX.Vector3, ByRef bbmax As DX.Vector3)
        ' A null mesh leaves bbmin and bbmax exactly as the caller passed them.
        If mesh Is Nothing Then Exit Sub
        ' Offset and size 0 lock the whole vertex buffer. It must be unlocked before the mesh is
        ' drawn again.
        Dim vbuff As GraphicsStream = mesh.VertexBuffer.Lock(0, 0, 0)
            DX3D.Geometry.ComputeBoundingBox(vbuff, mesh.NumberVertices, mesh.VertexFormat, bbmin, bbmax)
        mesh.VertexBuffer.Unlock()
    End Sub
    ' ComputeBoundingSphereFromMesh:    get mesh bounding sphere
    Friend Sub DX_ComputeBoundingSphereFromMesh(ByVal mesh As DX3D.Mesh, ByRef SphereRadius As Single, ByRef SphereCenter As DX.Vector3)
        ' mesh must not be Nothing here, since there is no null check.
        Dim vbuff As GraphicsStream = mesh.VertexBuffer.Lock(0, 0, 0)
            SphereRadius = DX3D.Geometry.ComputeBoundingSphere(vbuff, mesh.NumberVertices, mesh.VertexFormat, SphereCenter)
        mesh.VertexBuffer.Unlock()
    End Sub
    ' VEC3:   create a Vector3  from (x, y, z)
    Friend Function VEC3(ByVal x As Single, ByVal y As Single, ByVal z As Single) As DX.Vector3
        Return New DX.Vector3(x, y, z)
    End Function
    ' VEC4:   create a Vector4  from (x, y, z, w)
    Friend Function VEC4(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal w As Single) As DX.Vector4
        Return New DX.Vector4(x, y, z, w)
    End Function

    ' CreateDefaultTexture:  create texture for doodads (filled with plain gray)
    Friend Function CreateDefaultTexture() As DX3D.Texture
        ' Managed pool keeps the texture across device resets. Alpha FF with 80 on each channel is
        ' opaque mid gray, and X8R8G8B8 ignores alpha anyway.
        Dim t As New DX3D.Texture(DirectX.DX_Device, 32, 32, 1, 0, DX3D.Format.X8R8G8B8, DX3D.Pool.Managed)
        Dim dc As Graphics
        Dim s As DX3D.Surface = t.GetSurfaceLevel(0)
        dc = s.GetGraphics
        dc.Clear(Color.FromArgb(&HFF808080))
        s.ReleaseGraphics()
        s.Dispose()
        CreateDefaultTexture = t
    End Function
    Friend Function CreateTexture(ByVal w As Integer, ByVal h As Integer, ByVal FillColor As Color, _
     Optional ByVal _Usage As DX3D.Usage = 0, _
     Optional ByVal _Format As DX3D.Format = DX3D.Format.A8R8G8B8, _
     Optional ByVal _Pool As DX3D.Pool = DX3D.Pool.Managed _
    ) As DX3D.Texture
        Dim t As New DX3D.Texture(DX_Device, w, h, 1, _Usage, _Format, _Pool)
        Dim dc As Graphics
        Dim s As DX3D.Surface = t.GetSurfaceLevel(0)
        ' The surface is held for GDI+ drawing until ReleaseGraphics, which has to run before the
        ' texture is used.
        dc = s.GetGraphics
        dc.Clear(FillColor)
        s.ReleaseGraphics()
        s.Dispose()
        CreateTexture = t
    End Function


    ' If the D3DX command doesn't come, we have to dot manually
    'D3DXPlaneDotCoord: calculates the dot product of a 3D vector and a plane.
    Function Plane_DotCoordinate(ByVal p As DX.Plane, ByVal v As DX.Vector3) As Single
        ' This is the signed distance when (A,B,C) is unit length, positive on the side the normal
        ' faces. Worked example: plane (0,1,0,-2) against point (0,5,0) gives 3.
        Plane_DotCoordinate = p.A * v.X + p.B * v.Y + p.C * v.Z + p.D
    End Function
    'Calculates the min/max coordinates of a mesh after it has been transformed.
    Friend Function XFormBoundingBox(ByVal src As BoundingBox, ByVal mtx As DX.Matrix) As BoundingBox
        Dim temp As BoundingBox
        Dim vArray(7) As DX.Vector3
        'Get the vertices that underline the bounding box.
        For i As Integer = 0 To 7
            vArray(i) = src.Point_N(i)
        Next
        temp.Init()
        For i As Integer = 0 To 7
            'Transform each vertex in vArray, and keep track of      
            'the temp which stores the max min coordinates.
            temp.Merge(DX.Vector3.TransformCoordinate(vArray(i), mtx))
        Next
        Return temp
    End Function

    ''' <summary>
    ''' Each point through m as (x, y, z, 1), with w raised to at least epsW before the divide, so
    ''' points behind the light's near side stay finite. dst is resized to src.
    ''' </summary>
    Friend Sub TransformWithWClip_2(ByVal src() As DX.Vector3, ByRef dst() As DX.Vector3, ByVal m As DX.Matrix, ByVal epsW As Single)
        ReDim dst(src.Length - 1)
        For i As Integer = 0 To src.Length - 1
            Dim v As DX.Vector3 = src(i)
            Dim w As Single = v.X * m.M14 + v.Y * m.M24 + v.Z * m.M34 + m.M44
            If w < epsW Then w = epsW
            dst(i) = VEC3((v.X * m.M11 + v.Y * m.M21 + v.Z * m.M31 + m.M41) / w, _
                          (v.X * m.M12 + v.Y * m.M22 + v.Z * m.M32 + m.M42) / w, _
                          (v.X * m.M13 + v.Y * m.M23 + v.Z * m.M33 + m.M43) / w)
        Next
    End Sub

    Public Function SweptSpherePlaneIntersect(ByRef t0 As Single, ByRef t1 As Single, ByVal _plane As DX.Plane, ByVal sphere As BoundingSphere, ByVal sweepDir As DX.Vector3) As Boolean
        'Time of intersection with near and far side of the sphere
        'distance from each sphere vert to the plane. 
        Dim distToPlane As Single = Plane_DotCoordinate(_plane, sphere.centerVec)
        'speed of the sphere toward the plane. 
        Dim speed As Single = DX.Plane.DotNormal(_plane, sweepDir)
        'Sphere is traveling parallel to the plane. 
        If speed = 0.0F Then
            'Sphere is on side of plane. 
            If distToPlane <= sphere.radius Then
                'Both interval values are relatively the same so we pick zero 
                'for this calculation.
                t0 = 0.0F
                t1 = 3.3E+33F
                Return True
            Else
                'Sphere is traveling parallel to the plane 
                'but is not on the side of the plane. 
                'No possible way to intersect. 
                Return False
            End If
        Else
            ' Times are in units of sweepDir, and speed is how fast the signed distance changes
            ' per unit of t. Worked example: with distance 5, radius 1 and speed -2, tmin is 2 and
            ' tmax is 3, so the sphere touches the plane at t=2 and has crossed it at t=3.
            Dim tmin As Single = (sphere.radius - distToPlane) / speed
            Dim tmax As Single = (-sphere.radius - distToPlane) / speed
            t0 = System.Math.Min(tmin, tmax)
            t1 = System.Math.Max(tmin, tmax)
            Return True
        End If
    End Function

    Public Function PlaneIntersection(ByRef intersectPt As DX.Vector3, ByVal p0 As DX.Plane, ByVal p1 As DX.Plane, ByVal p2 As DX.Plane) As Boolean
        Dim n0 As New DX.Vector3(p0.A, p0.B, p0.C)
        Dim n1 As New DX.Vector3(p1.A, p1.B, p1.C)
        Dim n2 As New DX.Vector3(p2.A, p2.B, p2.C)

        Dim n1_n2 As DX.Vector3 = DX.Vector3.Cross(n1, n2)
        Dim n2_n0 As DX.Vector3 = DX.Vector3.Cross(n2, n0)
        Dim n0_n1 As DX.Vector3 = DX.Vector3.Cross(n0, n1)

        Dim cosTheta As Single = DX.Vector3.Dot(n0, n1_n2)

        ' A triple product near zero means two planes are parallel or all three share a line, so
        ' there is no single point. ALMOST_ZERO only rejects magnitudes below 1E-30, so nearly
        ' parallel planes still pass and can give very large coordinates.
        If Functions.ALMOST_ZERO(cosTheta) Or Functions.IS_SPECIAL(cosTheta) Then
            Return False
        End If

        Dim secTheta As Single = 1.0F / cosTheta

        n1_n2 = n1_n2 * p0.D
        n2_n0 = n2_n0 * p1.D
        n0_n1 = n0_n1 * p2.D

        ' Three-plane intersection: -(d0(n1×n2) + d1(n2×n0) + d2(n0×n1)) / (n0·(n1×n2)). Worked
        ' example: the planes x=1, y=2 and z=3, stored as D values -1, -2 and -3, give a triple
        ' product of 1 and the point (1,2,3).
        intersectPt = -(n1_n2 + n2_n0 + n0_n1) * secTheta
        Return True
    End Function
#End Region

    '----------------------------------------------------------------------------------------------
    '   RENDER TARGET
    '----------------------------------------------------------------------------------------------

#Region "Render Target"

    ''' <summary>
    ''' This is a value type. The saved surfaces live in the variable that SetRenderTargetToDevice
    ''' was called on, so RestoreOldRenderTarget must be called on that same variable and not on a
    ''' copy.
    ''' </summary>
    Friend Structure RenderTarget
        Public texture As DX3D.Texture               ' texture
        Public surface0 As DX3D.Surface         ' surface level 0
        Public stencil As DX3D.Surface       ' stencil surface
        Public bbuffer_Saved As DX3D.Surface        ' saved render target (back buffer)
        Public stencil_Saved As DX3D.Surface        ' saved render target (stencil buffer)

        Public Sub Init(ByVal w As Integer, ByVal h As Integer, ByVal fmt As DX3D.Format)
            ' RenderTarget usage requires Pool.Default. Such resources are lost on a device reset,
            ' so call Destroy and then Init again after one.
            texture = New DX3D.Texture(DX_Device, w, h, 1, DX3D.Usage.RenderTarget, fmt, DX3D.Pool.Default)
            surface0 = texture.GetSurfaceLevel(0)
            ' The depth surface is made the same size as the target, so it is never smaller than
            ' the color surface. It uses no multisampling, and with discard True its contents are
            ' not kept after another depth surface is set.
            stencil = DX_Device.CreateDepthStencilSurface(w, h, DX3D.DepthFormat.D16, 0, 0, True)
            bbuffer_Saved = Nothing
            stencil_Saved = Nothing
        End Sub

        Friend Sub Destroy()
            ' The level-0 surface is a reference obtained from the texture and is released first.
            ' The saved surfaces are not touched here, so restore before destroying.
            If surface0 IsNot Nothing Then
                surface0.Dispose()
                surface0 = Nothing
            End If
            If texture IsNot Nothing Then
                texture.Dispose()
                texture = Nothing
            End If
            If Not stencil Is Nothing Then
                stencil.Dispose()
                stencil = Nothing
            End If
        End Sub

        Friend Sub SetRenderTargetToDevice()
            ' GetRenderTarget and DepthStencilSurface hand back references that
            ' RestoreOldRenderTarget later disposes. Calls must be paired without nesting, since a
            ' second Set before a Restore overwrites the saved pair.
            bbuffer_Saved = DX_Device.GetRenderTarget(0)
            stencil_Saved = DX_Device.DepthStencilSurface
            DX_Device.SetRenderTarget(0, surface0)
            DX_Device.DepthStencilSurface = stencil
        End Sub

        Friend Sub RestoreOldRenderTarget()
            If bbuffer_Saved IsNot Nothing Then
                ' The device keeps its own reference once the target is set back. Disposing
                ' releases only the one taken in SetRenderTargetToDevice.
                DX_Device.SetRenderTarget(0, bbuffer_Saved)
                bbuffer_Saved.Dispose()
                bbuffer_Saved = Nothing
            End If
            If stencil_Saved IsNot Nothing Then
                DX_Device.DepthStencilSurface = stencil_Saved
                stencil_Saved.Dispose()
                stencil_Saved = Nothing
            End If
        End Sub
    End Structure

#End Region


    ' ------------------------------------------------------------------------------------
    '  FRUSTUM - CLASS ACCESS ONLY
    '
    ' ------------------------------------------------------------------------------------
#Region "Frustum"


    ''' <summary>
    ''' camPlanes and nVertexLUT must each hold six entries before any test, because the loops index
    ''' 0 to 5 without checking.
    ''' </summary>
    Friend Structure Frustum
        Public camPlanes() As DX.Plane ' Our 6 frustum planes. Stores plane ax+by+cz+d=0 as: X=(a,b,c,d)
        Public nVertexLUT() As Integer ' Lookup for index retrieval of Negative Vertex  
        Public pntList() As Vector3 ' Buffer for arbitrary reference point and testing radii

        Private Shared Function PlaneOf(ByVal a As Single, ByVal b As Single, ByVal c As Single, ByVal d As Single) As DX.Plane
            Dim l As Single = VEC3(a, b, c).Length
            PlaneOf.A = a / l : PlaneOf.B = b / l : PlaneOf.C = c / l : PlaneOf.D = d / l
        End Function

        ''' <summary>
        ''' The six planes of a view-projection (row vectors, clip Z in 0..1), normalized and facing
        ''' inward: left, right, bottom, top, near, far.
        ''' </summary>
        Public Sub Init(ByVal viewProj As DX.Matrix)
            Dim m As DX.Matrix = viewProj
            ReDim camPlanes(5)
            ReDim nVertexLUT(5)
            camPlanes(0) = PlaneOf(m.M14 + m.M11, m.M24 + m.M21, m.M34 + m.M31, m.M44 + m.M41)
            camPlanes(1) = PlaneOf(m.M14 - m.M11, m.M24 - m.M21, m.M34 - m.M31, m.M44 - m.M41)
            camPlanes(2) = PlaneOf(m.M14 + m.M12, m.M24 + m.M22, m.M34 + m.M32, m.M44 + m.M42)
            camPlanes(3) = PlaneOf(m.M14 - m.M12, m.M24 - m.M22, m.M34 - m.M32, m.M44 - m.M42)
            camPlanes(4) = PlaneOf(m.M13, m.M23, m.M33, m.M43)
            camPlanes(5) = PlaneOf(m.M14 - m.M13, m.M24 - m.M23, m.M34 - m.M33, m.M44 - m.M43)
            For i As Integer = 0 To 5
                ' Point_N(j) takes the minimum X, Y, Z for bits 1, 2, 4 of j, so these bits make it
                ' the corner farthest along the inward normal.
                nVertexLUT(i) = If(camPlanes(i).A < 0, 1, 0) Or If(camPlanes(i).B < 0, 2, 0) Or If(camPlanes(i).C < 0, 4, 0)
            Next
        End Sub

        ' Tests if a BoundingSphere is within our frustum
        '
        ' Returns:
        '   TRUE if the sphere is at least partially inside the view frustum.
        '   FALSE if it is not.
        Public Function TestSphere(ByVal sphere As BoundingSphere) As Boolean

            ' Planes must face inward, so that a positive value means inside. Worked example: a
            ' center 3 behind a plane with radius 2 gives -1, and the sphere is culled.
            For i As Integer = 0 To 5 Step 1
                'Check if the radius of the BSphere is lower than the distance from it
                'to the plane.
                If Plane_DotCoordinate(camPlanes(i), sphere.centerVec) + sphere.radius < 0 Then
                    'Culled so return false. 
                    Return False
                End If
            Next
            'otherwise return true.
            Return True
        End Function

        ' Tests if a BoundingBox3D is within our frustum
        '
        ' Returns:
        '   0 if the BoundingBox3D is fully excluded from the view frustum.
        '   1 if the BoundingBox3D is fully contained in the view frustum.
        '   2 if the BoundingBox3D intersects the view frum partially.
        Public Function TestBox(ByVal box As BoundingBox) As Integer
            'small optimization to whether or not we need contains and 
            'intersects state to be checked. Default = not modified. 
            Dim needCheckContainsAndIntersect As Boolean = False

            For i As Integer = 0 To 5 Step 1
                'get the negative vertex of the box corresponding to 
                Dim nVertexIndex As Integer = nVertexLUT(i)
                ' For any index j, Point_N(j) and Point_P(j) are diagonally opposite corners.
                ' Culling is only right if nVertexLUT(i) makes Point_N the corner farthest along
                ' plane i's inward normal, and Point_P the nearest.
                Dim tempNvert As Vector3 = box.Point_N(nVertexIndex)
                Dim tempPvert As Vector3 = box.Point_P(nVertexIndex)
                'Check if the negative vertex is outside, if it is we can 
                'cull the box. 
                If Plane_DotCoordinate(camPlanes(i), tempNvert) < 0 Then
                    Return 0
                End If

                'Dot the positive vertex to see if its inside.
                If Plane_DotCoordinate(camPlanes(i), tempPvert) < 0 Then
                    'Box isnt completely enclosed by this plane. 
                    '	Since it is not culled by this plane, it may be 
                    '	intersecting.
                    needCheckContainsAndIntersect = True
                End If
            Next
            'Test for containment or intersection by checking whether we 
            '	set the needCheckContainsAndIntersect to be true.
            '   No need to test if not.
            If needCheckContainsAndIntersect = True Then
                ' At least one plane cuts the box, but no plane excludes it.
                Return 2
            End If
            Return 1
        End Function

        Public Function TestSweptSphere(ByVal sphere As BoundingSphere, ByVal sweepDir As DX.Vector3) As Boolean
            'Finds the intersection of both side of the swept sphere with each plane of the frustum. 
            Dim t0, t1 As Single
            ' Six planes with up to two times each gives at most 12 entries.
            Dim timeArray(11) As Single
            'Counter for number of both interval values. 
            Dim timeArraySize As Integer = 0
            'Set to false so first test doesn't call TestSphere since it is relatively expensive. 
            Dim allInsideOrIntersect As Boolean = False
            'Loop through each plane of the frustum. 
            For i As Integer = 0 To 5
                'If there is an intercept go ahead and store them. 
                If Functions.SweptSpherePlaneIntersect(t0, t1, camPlanes(i), sphere, sweepDir) Then
                    'We only care about placing t0, the swept sphere intercept, if it is greater than 0. 
                    If t0 >= 0.0 Then
                        timeArray(timeArraySize) = t0
                        timeArraySize += 1
                    End If
                    'We only care about placing t1, the swept sphere intercept, if it is greater than 0. 
                    If t1 >= 0.0 Then
                        timeArray(timeArraySize) = t1
                        timeArraySize += 1
                    End If
                End If
            Next
            'Go through each time value that was calculated. 
            Dim sphereCopy As BoundingSphere
            ' Only sampled positions at t >= 0 are tested. If no plane yields such a time, the
            ' result is False without testing the sphere at its start.
            For i As Integer = 0 To timeArraySize - 1
                'Initialize sphere copy to be equal to the original sphere 
                sphereCopy.Init(sphere)
                'Move the sphere copy to the point on the swept direction in according to its calculated time of collision. 
                sphereCopy.centerVec = sphereCopy.centerVec + (sweepDir * timeArray(i))
                'Inflate the sphere by 1.1 so the boundary of our frustum is slightly expanded. It gives better visualization.  
                sphereCopy.radius *= 1.1F
                'Test the final sphere copy with the original frustum to 
                'determine if there is an intersection or contains..
                If TestSphere(sphereCopy) Then
                    allInsideOrIntersect = True
                End If
            Next
            Return allInsideOrIntersect
        End Function

    End Structure
#End Region


    ' BoundingVolume structs in Game Programing Gems 7, Chapter 4.1
    ' ------------------------------------------------------------------------------------
    '   BOUNDING BOX - Contains funtions for constructing and modifing  triangle meshes. 
    ' ------------------------------------------------------------------------------------
#Region "BoundingBox"
    <System.Runtime.InteropServices.StructLayout(LayoutKind.Sequential)> _
    Friend Structure BoundingBox
        ''' <summary>
        ''' Centroid, Size and the corner functions assume minPt is at most maxPt on every axis.
        ''' </summary>
        Public minPt, maxPt As DX.Vector3

        ''' <summary>
        ''' An empty box, inside out, so that the first Merge sets both corners.
        ''' </summary>
        Public Sub Init()
            minPt = VEC3(Single.MaxValue, Single.MaxValue, Single.MaxValue)
            maxPt = VEC3(-Single.MaxValue, -Single.MaxValue, -Single.MaxValue)
        End Sub

        ' The box around the points.
        Public Sub Init(ByVal points() As DX.Vector3)
            Init()
            For Each p As DX.Vector3 In points
                Merge(p)
            Next
        End Sub

        Public Sub Init(ByVal bbox As BoundingBox)
            minPt = bbox.minPt
            maxPt = bbox.maxPt
        End Sub

        'Initialize box through a max and min point. 
        Public Sub Init(ByVal _minPt As DX.Vector3, ByVal _maxPt As DX.Vector3)
            minPt = _minPt
            maxPt = _maxPt
        End Sub

        'Grabs the center point of the bounding box
        Public Function Centroid() As DX.Vector3
            Return 0.5F * (minPt + maxPt)
        End Function

        'Returns the diagonal length from the max and min point of the box. Used for computing radius size. 
        Public Function Size() As Single
            ' This is the full diagonal, not a radius. Worked example: min (0,0,0) and max (1,2,2)
            ' give 3.
            Return (maxPt - minPt).Length()
        End Function

        'Given that there are 8 points given an int i that represents each point, 
        '	return the positive i-th point on the box.
        Public Function Point_P(ByVal i As Integer) As DX.Vector3
            Dim result As New DX.Vector3

            ' An index outside 0 to 7 returns the zero vector.
            Select Case i
                Case 0
                    result = Functions.VEC3(minPt.X, minPt.Y, minPt.Z)
                Case 1
                    result = Functions.VEC3(maxPt.X, minPt.Y, minPt.Z)
                Case 2
                    result = Functions.VEC3(minPt.X, maxPt.Y, minPt.Z)
                Case 3
                    result = Functions.VEC3(maxPt.X, maxPt.Y, minPt.Z)
                Case 4
                    result = Functions.VEC3(minPt.X, minPt.Y, maxPt.Z)
                Case 5
                    result = Functions.VEC3(maxPt.X, minPt.Y, maxPt.Z)
                Case 6
                    result = Functions.VEC3(minPt.X, maxPt.Y, maxPt.Z)
                Case 7
                    result = Functions.VEC3(maxPt.X, maxPt.Y, maxPt.Z)
            End Select
            Return result
        End Function

        'Given that there are 8 points given an int i that represents each point, 
        '	return the negative i-th point on the box.
        Public Function Point_N(ByVal i As Integer) As DX.Vector3
            Dim result As New DX.Vector3
            Select Case i
                Case 0
                    result = Functions.VEC3(maxPt.X, maxPt.Y, maxPt.Z)
                Case 1
                    result = Functions.VEC3(minPt.X, maxPt.Y, maxPt.Z)
                Case 2
                    result = Functions.VEC3(maxPt.X, minPt.Y, maxPt.Z)
                Case 3
                    result = Functions.VEC3(minPt.X, minPt.Y, maxPt.Z)
                Case 4
                    result = Functions.VEC3(maxPt.X, maxPt.Y, minPt.Z)
                Case 5
                    result = Functions.VEC3(minPt.X, maxPt.Y, minPt.Z)
                Case 6
                    result = Functions.VEC3(maxPt.X, minPt.Y, minPt.Z)
                Case 7
                    result = Functions.VEC3(minPt.X, minPt.Y, minPt.Z)
            End Select
            Return result
        End Function

        'Used to expand the bounding box from the original with the new point. 
        Public Sub Merge(ByVal vec As DX.Vector3)
            minPt.X = Math.Min(minPt.X, vec.X)
            minPt.Y = Math.Min(minPt.Y, vec.Y)
            minPt.Z = Math.Min(minPt.Z, vec.Z)
            maxPt.X = Math.Max(maxPt.X, vec.X)
            maxPt.Y = Math.Max(maxPt.Y, vec.Y)
            maxPt.Z = Math.Max(maxPt.Z, vec.Z)
        End Sub
    End Structure
#End Region

    ' ------------------------------------------------------------------------------------
    '   BOUNDING SPHERE - Contains funtions for constructing and modifing  triangle meshes. 
    ' ------------------------------------------------------------------------------------
#Region "BoundingSphere"
    <System.Runtime.InteropServices.StructLayout(LayoutKind.Sequential)> _
    Friend Structure BoundingSphere
        Public centerVec As DX.Vector3
        Public radius As Single

        'Initializes given a center vector and radius.
        Public Sub Init(ByVal _centerVec As DX.Vector3, ByVal _radius As Single)
            centerVec = _centerVec
            radius = _radius
        End Sub

        'Initializes given another other bounding sphere. 
        Public Sub Init(ByVal bs As BoundingSphere)
            centerVec = bs.centerVec
            radius = bs.radius
        End Sub

        'Initializes using a vector array. Used for incremental algorithm.
        'To see implementation detail, see Chapter 4.1. 
        Public Sub Init(ByVal points() As DX.Vector3)
            ' Incremental sphere over the points. The result depends on point order and is not the
            ' minimal sphere. The array needs at least one element, or points(0) raises
            ' IndexOutOfRangeException.
            Dim diff As DX.Vector3
            Dim distSquared As Single

            radius = 0
            centerVec = points(0)

            For i As Integer = 1 To points.Length - 1
                diff = points(i) - centerVec
                distSquared = DX.Vector3.Dot(diff, diff)

                If distSquared > radius * radius Then
                    Dim d As Single = CSng(System.Math.Sqrt(distSquared))
                    Dim newRadius As Single = 0.5F * (d + radius)
                    ' d is never zero here, because distSquared has to exceed radius squared,
                    ' which is at least zero. Worked example: with center 0, radius 1 and a point
                    ' at distance 3, newRadius is 2 and k is 1/3, so the center moves 1 toward the
                    ' point. The new sphere spans -1 to 3, touching both the old far side and the
                    ' new point.
                    Dim k As Single = (newRadius - radius) / d
                    centerVec += k * diff
                    radius = newRadius
                End If
            Next
        End Sub

        'The Init function used to initialize the non-ritter all points 
        '	bounding sphere function. 
        Public Sub Init(ByVal box As BoundingBox)
            ' Worked example: a box from (0,0,0) to (2,2,2) gives center (1,1,1) and radius about
            ' 1.732.
            centerVec = 0.5F * (box.maxPt + box.minPt)
            radius = (box.maxPt - centerVec).Length()
        End Sub


    End Structure
#End Region


    ' -------------------------------------------------------------------------------------------------------------
    '   ALMOST_ZERO, IS_SPECIAL, VECTORS UTILITES
    '
    '    For vector normalization we avoid checks for zero length. A small epsilon value is added to 
    '    avoid dividing by zero. To speed this operation up, inline functions are used rather than functors:
    ' -------------------------------------------------------------------------------------------------------------

    ' Copied from Physics In Motion - Math Quick Reference. 
    Friend Function ALMOST_ZERO(ByVal n As Single) As Boolean
        If Math.Abs(n) < 1.0E-30 Then
            Return True
        End If
        Return False
    End Function

    Friend Function IS_SPECIAL(ByVal n As Single) As Boolean
        ' Set false just for testing
        Return False
    End Function

#Region "String Mgmt Utlities"
#Region "COMBO BOX"
    Friend Sub Combo_Init(ByVal combo As ComboBox, ByVal str As String)
        ' The old flag is restored instead of forcing True, so a caller that already disabled
        ' events keeps them disabled.
        Dim OldEventsAreEnabled As Boolean = Module_SaveLoad.EventsAreEnabled : Module_SaveLoad.EventsAreEnabled = False        ' Disable  events management
        ' In VB a String compared to Nothing also matches "", so both end up as one empty item.
        If str = Nothing Then str = ""
        With combo
            .Items.Clear()
            .Items.Add(str)
            .SelectedIndex = 0
        End With
        Module_SaveLoad.EventsAreEnabled = OldEventsAreEnabled                                                                ' Restore events
    End Sub

    Friend Sub Combo_SetIndex_FromString(ByVal combo As ComboBox, ByVal str As String)
        Dim OldEventsAreEnabled As Boolean = Module_SaveLoad.EventsAreEnabled : Module_SaveLoad.EventsAreEnabled = False        ' Disable  events management
        Dim i As Integer
        If str = Nothing Then str = ""
        With combo
            ' The first matching item wins. With no match, the current selection is left
            ' unchanged.
            For i = 0 To .Items.Count - 1
                If .Items(i).ToString = str Then
                    .SelectedIndex = i : Exit For
                End If
            Next
        End With
        Module_SaveLoad.EventsAreEnabled = OldEventsAreEnabled                                                                ' Restore events
    End Sub

    Friend Function Combo_GetValue(ByVal combo As ComboBox) As String
        ' SelectedIndex is -1 when nothing is selected.
        If combo.SelectedIndex < 0 Then Return ""
        Return combo.Items(combo.SelectedIndex).ToString
    End Function

    ''' <summary>
    ''' Unlike the setters above, this leaves EventsAreEnabled as it is. Worked example: index 9
    ''' with 3 items is clamped to 2.
    ''' </summary>
    Friend Sub Combo_SetIndex(ByVal combo As ComboBox, ByVal index As Integer)
        If combo.Items.Count < 1 Then Exit Sub     ' exit if nothing to set
        If index < 0 Then index = 0                                          ' check limits
        If index > combo.Items.Count - 1 Then index = combo.Items.Count - 1
        combo.SelectedIndex = index                          ' set new value 
    End Sub
#End Region
#End Region

End Module
