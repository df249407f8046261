' Stand-in for Managed DirectX written for this project: the vector, matrix and plane maths, with
' D3DX's conventions (row vectors transformed as v * M, translation in M41..M43, left-handed views
' and projections). These do the real work; only the renderer is a plain stand-in.

Imports System.Runtime.InteropServices

Namespace Microsoft.DirectX

    <StructLayout(LayoutKind.Sequential)>
    Public Structure Vector2
        Public X As Single
        Public Y As Single

        Public Sub New(x As Single, y As Single)
            Me.X = x : Me.Y = y
        End Sub

        Public Function Length() As Single
            Return CSng(Math.Sqrt(X * X + Y * Y))
        End Function

        Public Shared Operator *(v As Vector2, s As Single) As Vector2
            Return New Vector2(v.X * s, v.Y * s)
        End Operator
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(x As Single, y As Single, z As Single)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Function Length() As Single
            Return CSng(Math.Sqrt(X * X + Y * Y + Z * Z))
        End Function

        ' A zero vector stays zero, as in D3DX.
        Public Sub Normalize()
            Dim v As Vector3 = Normalize(Me)
            X = v.X : Y = v.Y : Z = v.Z
        End Sub

        Public Sub Scale(s As Single)
            X *= s : Y *= s : Z *= s
        End Sub

        Public Sub TransformNormal(m As Matrix)
            Dim v As Vector3 = TransformNormal(Me, m)
            X = v.X : Y = v.Y : Z = v.Z
        End Sub

        Public Shared Function Normalize(v As Vector3) As Vector3
            Dim l As Single = v.Length()
            If l = 0 Then Return New Vector3(0, 0, 0)
            Return New Vector3(v.X / l, v.Y / l, v.Z / l)
        End Function

        Public Shared Function Cross(a As Vector3, b As Vector3) As Vector3
            Return New Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function

        Public Shared Function Dot(a As Vector3, b As Vector3) As Single
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Function

        Public Shared Function Subtract(a As Vector3, b As Vector3) As Vector3
            Return a - b
        End Function

        ' Rotation and scale only: the translation row is ignored.
        Public Shared Function TransformNormal(v As Vector3, m As Matrix) As Vector3
            Return New Vector3(v.X * m.M11 + v.Y * m.M21 + v.Z * m.M31,
                               v.X * m.M12 + v.Y * m.M22 + v.Z * m.M32,
                               v.X * m.M13 + v.Y * m.M23 + v.Z * m.M33)
        End Function

        ' (x, y, z, 1) * M, divided by the resulting w.
        Public Shared Function TransformCoordinate(v As Vector3, m As Matrix) As Vector3
            Dim w As Single = v.X * m.M14 + v.Y * m.M24 + v.Z * m.M34 + m.M44
            Return New Vector3((v.X * m.M11 + v.Y * m.M21 + v.Z * m.M31 + m.M41) / w,
                               (v.X * m.M12 + v.Y * m.M22 + v.Z * m.M32 + m.M42) / w,
                               (v.X * m.M13 + v.Y * m.M23 + v.Z * m.M33 + m.M43) / w)
        End Function

        Public Shared Function TransformCoordinate(v() As Vector3, m As Matrix) As Vector3()
            Dim r(v.Length - 1) As Vector3
            For i As Integer = 0 To v.Length - 1
                r(i) = TransformCoordinate(v(i), m)
            Next
            Return r
        End Function

        ' Object space to screen: x and y in viewport pixels (y down), z in MinZ..MaxZ.
        Public Shared Function Project(v As Vector3, viewport As Direct3D.Viewport, projection As Matrix, view As Matrix, world As Matrix) As Vector3
            Dim c As Vector3 = TransformCoordinate(v, world * view * projection)
            Return New Vector3(viewport.X + (1 + c.X) * viewport.Width / 2.0F,
                               viewport.Y + (1 - c.Y) * viewport.Height / 2.0F,
                               viewport.MinZ + c.Z * (viewport.MaxZ - viewport.MinZ))
        End Function

        ' Screen to object space, the inverse of Project.
        Public Shared Function Unproject(v As Vector3, viewport As Direct3D.Viewport, projection As Matrix, view As Matrix, world As Matrix) As Vector3
            Dim c As New Vector3(2.0F * (v.X - viewport.X) / viewport.Width - 1,
                                 1 - 2.0F * (v.Y - viewport.Y) / viewport.Height,
                                 (v.Z - viewport.MinZ) / (viewport.MaxZ - viewport.MinZ))
            Return TransformCoordinate(c, Matrix.Invert(world * view * projection))
        End Function

        Public Shared Operator +(a As Vector3, b As Vector3) As Vector3
            Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Shared Operator -(a As Vector3, b As Vector3) As Vector3
            Return New Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Shared Operator -(a As Vector3) As Vector3
            Return New Vector3(-a.X, -a.Y, -a.Z)
        End Operator

        Public Shared Operator *(a As Vector3, s As Single) As Vector3
            Return New Vector3(a.X * s, a.Y * s, a.Z * s)
        End Operator

        Public Shared Operator *(s As Single, a As Vector3) As Vector3
            Return New Vector3(a.X * s, a.Y * s, a.Z * s)
        End Operator
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure Vector4
        Public X As Single
        Public Y As Single
        Public Z As Single
        Public W As Single

        Public Sub New(x As Single, y As Single, z As Single, w As Single)
            Me.X = x : Me.Y = y : Me.Z = z : Me.W = w
        End Sub
    End Structure

    ' Plane a*x + b*y + c*z + d = 0.
    <StructLayout(LayoutKind.Sequential)>
    Public Structure Plane
        Public A As Single
        Public B As Single
        Public C As Single
        Public D As Single

        Public Shared Function DotNormal(p As Plane, v As Vector3) As Single
            Return p.A * v.X + p.B * v.Y + p.C * v.Z
        End Function
    End Structure

    ' Sixteen Singles in row order, so it marshals as a D3DMATRIX (and a btScalar[16] row array).
    <StructLayout(LayoutKind.Sequential)>
    Public Structure Matrix
        Public M11, M12, M13, M14 As Single
        Public M21, M22, M23, M24 As Single
        Public M31, M32, M33, M34 As Single
        Public M41, M42, M43, M44 As Single

        Public Shared ReadOnly Property Identity As Matrix
            Get
                Dim m As Matrix
                m.M11 = 1 : m.M22 = 1 : m.M33 = 1 : m.M44 = 1
                Return m
            End Get
        End Property

        Public Sub Invert()
            Dim r As Matrix = Invert(Me)
            M11 = r.M11 : M12 = r.M12 : M13 = r.M13 : M14 = r.M14
            M21 = r.M21 : M22 = r.M22 : M23 = r.M23 : M24 = r.M24
            M31 = r.M31 : M32 = r.M32 : M33 = r.M33 : M34 = r.M34
            M41 = r.M41 : M42 = r.M42 : M43 = r.M43 : M44 = r.M44
        End Sub

        ' Gauss-Jordan elimination with partial pivoting, in Double. A singular matrix gives
        ' non-finite values.
        Public Shared Function Invert(m As Matrix) As Matrix
            Dim a(,) As Double = ToArray(m)
            Dim r(,) As Double = ToArray(Identity)
            For c As Integer = 0 To 3
                Dim p As Integer = c
                For i As Integer = c + 1 To 3
                    If Math.Abs(a(i, c)) > Math.Abs(a(p, c)) Then p = i
                Next
                For j As Integer = 0 To 3
                    Dim t As Double = a(c, j) : a(c, j) = a(p, j) : a(p, j) = t
                    t = r(c, j) : r(c, j) = r(p, j) : r(p, j) = t
                Next
                Dim d As Double = a(c, c)
                For j As Integer = 0 To 3
                    a(c, j) /= d : r(c, j) /= d
                Next
                For i As Integer = 0 To 3
                    If i <> c Then
                        Dim f As Double = a(i, c)
                        If f <> 0 Then
                            For j As Integer = 0 To 3
                                a(i, j) -= f * a(c, j) : r(i, j) -= f * r(c, j)
                            Next
                        End If
                    End If
                Next
            Next
            Return FromArray(r)
        End Function

        Public Shared Function Multiply(a As Matrix, b As Matrix) As Matrix
            Dim m As Matrix
            m.M11 = a.M11 * b.M11 + a.M12 * b.M21 + a.M13 * b.M31 + a.M14 * b.M41
            m.M12 = a.M11 * b.M12 + a.M12 * b.M22 + a.M13 * b.M32 + a.M14 * b.M42
            m.M13 = a.M11 * b.M13 + a.M12 * b.M23 + a.M13 * b.M33 + a.M14 * b.M43
            m.M14 = a.M11 * b.M14 + a.M12 * b.M24 + a.M13 * b.M34 + a.M14 * b.M44
            m.M21 = a.M21 * b.M11 + a.M22 * b.M21 + a.M23 * b.M31 + a.M24 * b.M41
            m.M22 = a.M21 * b.M12 + a.M22 * b.M22 + a.M23 * b.M32 + a.M24 * b.M42
            m.M23 = a.M21 * b.M13 + a.M22 * b.M23 + a.M23 * b.M33 + a.M24 * b.M43
            m.M24 = a.M21 * b.M14 + a.M22 * b.M24 + a.M23 * b.M34 + a.M24 * b.M44
            m.M31 = a.M31 * b.M11 + a.M32 * b.M21 + a.M33 * b.M31 + a.M34 * b.M41
            m.M32 = a.M31 * b.M12 + a.M32 * b.M22 + a.M33 * b.M32 + a.M34 * b.M42
            m.M33 = a.M31 * b.M13 + a.M32 * b.M23 + a.M33 * b.M33 + a.M34 * b.M43
            m.M34 = a.M31 * b.M14 + a.M32 * b.M24 + a.M33 * b.M34 + a.M34 * b.M44
            m.M41 = a.M41 * b.M11 + a.M42 * b.M21 + a.M43 * b.M31 + a.M44 * b.M41
            m.M42 = a.M41 * b.M12 + a.M42 * b.M22 + a.M43 * b.M32 + a.M44 * b.M42
            m.M43 = a.M41 * b.M13 + a.M42 * b.M23 + a.M43 * b.M33 + a.M44 * b.M43
            m.M44 = a.M41 * b.M14 + a.M42 * b.M24 + a.M43 * b.M34 + a.M44 * b.M44
            Return m
        End Function

        Public Shared Operator *(a As Matrix, b As Matrix) As Matrix
            Return Multiply(a, b)
        End Operator

        Public Shared Function Translation(v As Vector3) As Matrix
            Return Translation(v.X, v.Y, v.Z)
        End Function

        Public Shared Function Translation(x As Single, y As Single, z As Single) As Matrix
            Dim m As Matrix = Identity
            m.M41 = x : m.M42 = y : m.M43 = z
            Return m
        End Function

        Public Shared Function Scaling(v As Vector3) As Matrix
            Return Scaling(v.X, v.Y, v.Z)
        End Function

        Public Shared Function Scaling(x As Single, y As Single, z As Single) As Matrix
            Dim m As Matrix
            m.M11 = x : m.M22 = y : m.M33 = z : m.M44 = 1
            Return m
        End Function

        Public Shared Function RotationX(angle As Single) As Matrix
            Dim m As Matrix = Identity, c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            m.M22 = c : m.M23 = s : m.M32 = -s : m.M33 = c
            Return m
        End Function

        Public Shared Function RotationY(angle As Single) As Matrix
            Dim m As Matrix = Identity, c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            m.M11 = c : m.M13 = -s : m.M31 = s : m.M33 = c
            Return m
        End Function

        ' Rotation about an axis through the origin (the axis is normalized first).
        Public Shared Function RotationAxis(axis As Vector3, angle As Single) As Matrix
            Dim v As Vector3 = Vector3.Normalize(axis)
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle)), t As Single = 1 - c
            Dim m As Matrix = Identity
            m.M11 = t * v.X * v.X + c : m.M12 = t * v.X * v.Y + s * v.Z : m.M13 = t * v.X * v.Z - s * v.Y
            m.M21 = t * v.X * v.Y - s * v.Z : m.M22 = t * v.Y * v.Y + c : m.M23 = t * v.Y * v.Z + s * v.X
            m.M31 = t * v.X * v.Z + s * v.Y : m.M32 = t * v.Y * v.Z - s * v.X : m.M33 = t * v.Z * v.Z + c
            Return m
        End Function

        ' Roll about Z first, then pitch about X, then yaw about Y.
        Public Shared Function RotationYawPitchRoll(yaw As Single, pitch As Single, roll As Single) As Matrix
            Dim c As Single = CSng(Math.Cos(roll)), s As Single = CSng(Math.Sin(roll))
            Dim rz As Matrix = Identity
            rz.M11 = c : rz.M12 = s : rz.M21 = -s : rz.M22 = c
            Return rz * RotationX(pitch) * RotationY(yaw)
        End Function

        Public Shared Function LookAtLH(eye As Vector3, at As Vector3, up As Vector3) As Matrix
            Dim z As Vector3 = Vector3.Normalize(at - eye)
            Dim x As Vector3 = Vector3.Normalize(Vector3.Cross(up, z))
            Dim y As Vector3 = Vector3.Cross(z, x)
            Dim m As Matrix
            m.M11 = x.X : m.M12 = y.X : m.M13 = z.X
            m.M21 = x.Y : m.M22 = y.Y : m.M23 = z.Y
            m.M31 = x.Z : m.M32 = y.Z : m.M33 = z.Z
            m.M41 = -Vector3.Dot(x, eye) : m.M42 = -Vector3.Dot(y, eye) : m.M43 = -Vector3.Dot(z, eye) : m.M44 = 1
            Return m
        End Function

        ' Depth 0 at the near plane and 1 at the far plane; w takes view-space z.
        Public Shared Function PerspectiveFovLH(fieldOfViewY As Single, aspectRatio As Single, znear As Single, zfar As Single) As Matrix
            Dim ys As Single = CSng(1 / Math.Tan(fieldOfViewY / 2))
            Dim m As Matrix
            m.M11 = ys / aspectRatio : m.M22 = ys
            m.M33 = zfar / (zfar - znear) : m.M34 = 1
            m.M43 = -znear * zfar / (zfar - znear)
            Return m
        End Function

        Public Shared Function OrthoLH(width As Single, height As Single, znear As Single, zfar As Single) As Matrix
            Dim m As Matrix = Identity
            m.M11 = 2 / width : m.M22 = 2 / height
            m.M33 = 1 / (zfar - znear) : m.M43 = znear / (znear - zfar)
            Return m
        End Function

        Private Shared Function ToArray(m As Matrix) As Double(,)
            Return New Double(,) {{m.M11, m.M12, m.M13, m.M14}, {m.M21, m.M22, m.M23, m.M24},
                                  {m.M31, m.M32, m.M33, m.M34}, {m.M41, m.M42, m.M43, m.M44}}
        End Function

        Private Shared Function FromArray(a(,) As Double) As Matrix
            Dim m As Matrix
            m.M11 = CSng(a(0, 0)) : m.M12 = CSng(a(0, 1)) : m.M13 = CSng(a(0, 2)) : m.M14 = CSng(a(0, 3))
            m.M21 = CSng(a(1, 0)) : m.M22 = CSng(a(1, 1)) : m.M23 = CSng(a(1, 2)) : m.M24 = CSng(a(1, 3))
            m.M31 = CSng(a(2, 0)) : m.M32 = CSng(a(2, 1)) : m.M33 = CSng(a(2, 2)) : m.M34 = CSng(a(2, 3))
            m.M41 = CSng(a(3, 0)) : m.M42 = CSng(a(3, 1)) : m.M43 = CSng(a(3, 2)) : m.M44 = CSng(a(3, 3))
            Return m
        End Function
    End Structure

End Namespace
