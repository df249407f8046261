' Stand-in for Managed DirectX written for this project: meshes and their buffers. These do the real
' work: vertex and index data live in unmanaged memory (the native physics reads it through
' GraphicsStream.InternalData while a buffer is locked), with smooth normals, ray intersection and
' bounds as D3DX computes them. Only DrawSubset is a plain stand-in that draws nothing.

Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.DirectX.Direct3D

Namespace Microsoft.DirectX

    ' A window on a locked buffer: InternalData is the first locked byte, Position counts from it.
    Public Class GraphicsStream
        Inherits Stream

        Private ReadOnly _owner As Object
        Private ReadOnly _data As IntPtr
        Private ReadOnly _length As Long
        Private ReadOnly _canWrite As Boolean
        Private _position As Long

        ' The owner (the buffer's memory) is held so that it is not freed while the stream lives.
        Friend Sub New(owner As Object, data As IntPtr, length As Long, canWrite As Boolean)
            _owner = owner : _data = data : _length = length : _canWrite = canWrite
        End Sub

        Public ReadOnly Property InternalData As IntPtr
            Get
                Return _data
            End Get
        End Property

        ' Writes a structure (or each structure of an array) at Position and moves past it.
        Public Overloads Sub Write(value As Object)
            If TypeOf value Is Array Then
                For Each item As Object In DirectCast(value, Array)
                    Write(item)
                Next
                Return
            End If
            Dim size As Integer = Marshal.SizeOf(value.GetType())
            Marshal.StructureToPtr(value, Claim(size, True), False)
        End Sub

        ' Reads a structure of the given type at Position and moves past it.
        Public Overloads Function Read(returnType As Type) As Object
            Return Marshal.PtrToStructure(Claim(Marshal.SizeOf(returnType), False), returnType)
        End Function

        Private Function Claim(size As Integer, writing As Boolean) As IntPtr
            If writing AndAlso Not _canWrite Then Throw New NotSupportedException("The buffer was locked read-only.")
            If _position < 0 OrElse _position + size > _length Then Throw New EndOfStreamException("Past the end of the locked region.")
            Dim p As New IntPtr(_data.ToInt64() + _position)
            _position += size
            Return p
        End Function

        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return _canWrite
            End Get
        End Property

        Public Overrides ReadOnly Property Length As Long
            Get
                Return _length
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                Return _position
            End Get
            Set(value As Long)
                _position = value
            End Set
        End Property

        Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
            Select Case origin
                Case SeekOrigin.Begin : _position = offset
                Case SeekOrigin.Current : _position += offset
                Case Else : _position = _length + offset
            End Select
            Return _position
        End Function

        Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
            count = CInt(Math.Max(0, Math.Min(count, _length - _position)))
            Marshal.Copy(Claim(count, False), buffer, offset, count)
            Return count
        End Function

        Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
            Marshal.Copy(buffer, offset, Claim(count, True), count)
        End Sub

        Public Overrides Sub Flush()
        End Sub

        Public Overrides Sub SetLength(value As Long)
            Throw New NotSupportedException()
        End Sub
    End Class

End Namespace

Namespace Microsoft.DirectX.Direct3D

    ' Zeroed unmanaged memory owned by a vertex or index buffer, freed with it.
    Friend NotInheritable Class NativeMemory
        Friend ReadOnly Data As IntPtr
        Friend ReadOnly Size As Integer

        Friend Sub New(size As Integer)
            Me.Size = size
            Data = Marshal.AllocHGlobal(Math.Max(size, 1))
            Marshal.Copy(New Byte(Math.Max(size, 1) - 1) {}, 0, Data, Math.Max(size, 1))
        End Sub

        ' Offset and size 0 lock the whole buffer.
        Friend Function Lock(offset As Integer, size As Integer, flags As LockFlags) As GraphicsStream
            If size = 0 Then size = Me.Size - offset
            If offset < 0 OrElse size < 0 OrElse offset + size > Me.Size Then Throw New ArgumentOutOfRangeException(NameOf(offset), "The locked region is outside the buffer.")
            Return New GraphicsStream(Me, New IntPtr(Data.ToInt64() + offset), size, (flags And LockFlags.ReadOnly) = 0)
        End Function

        Friend Function Target(offset As Integer, bytes As Integer) As IntPtr
            If offset < 0 OrElse offset + bytes > Size Then Throw New ArgumentOutOfRangeException(NameOf(offset), "The data does not fit in the buffer.")
            Return New IntPtr(Data.ToInt64() + offset)
        End Function

        Protected Overrides Sub Finalize()
            Marshal.FreeHGlobal(Data)
        End Sub
    End Class

    Public Class VertexBuffer
        Friend ReadOnly Memory As NativeMemory

        Friend Sub New(sizeInBytes As Integer)
            Memory = New NativeMemory(sizeInBytes)
        End Sub

        Public Function Lock(offsetToLock As Integer, sizeToLock As Integer, flags As LockFlags) As GraphicsStream
            Return Memory.Lock(offsetToLock, sizeToLock, flags)
        End Function

        ''' <summary>
        ''' Unlock does nothing in this stub, so a GraphicsStream from Lock stays usable afterwards;
        ''' in Direct3D the locked pointer must not be used after Unlock.
        ''' </summary>
        Public Sub Unlock()
        End Sub
    End Class

    Public Structure IndexBufferDescription
        Public ReadOnly Property Is16BitIndices As Boolean

        Friend Sub New(is16BitIndices As Boolean)
            Me.Is16BitIndices = is16BitIndices
        End Sub
    End Structure

    Public Class IndexBuffer
        Friend ReadOnly Memory As NativeMemory
        Private ReadOnly _is16 As Boolean

        Friend Sub New(indexCount As Integer, is16BitIndices As Boolean)
            _is16 = is16BitIndices
            Memory = New NativeMemory(indexCount * If(is16BitIndices, 2, 4))
        End Sub

        Public ReadOnly Property Description As IndexBufferDescription
            Get
                Return New IndexBufferDescription(_is16)
            End Get
        End Property

        Public Function Lock(offsetToLock As Integer, sizeToLock As Integer, flags As LockFlags) As GraphicsStream
            Return Memory.Lock(offsetToLock, sizeToLock, flags)
        End Function

        ''' <summary>
        ''' As with VertexBuffer.Unlock, nothing is released here, unlike Direct3D, where the lock
        ''' ends and the stream's pointer is no longer valid.
        ''' </summary>
        Public Sub Unlock()
        End Sub

        ' Copies the array's bytes as they are, starting lockAtOffset bytes into the buffer.
        Public Sub SetData(data() As Short, lockAtOffset As Integer, flags As LockFlags)
            Marshal.Copy(data, 0, Memory.Target(lockAtOffset, data.Length * 2), data.Length)
        End Sub

        Public Sub SetData(data() As Integer, lockAtOffset As Integer, flags As LockFlags)
            Marshal.Copy(data, 0, Memory.Target(lockAtOffset, data.Length * 4), data.Length)
        End Sub

        ' Every index widened to Integer (16-bit ones read unsigned).
        Friend Function ReadAll() As Integer()
            Dim n As Integer = Memory.Size \ If(_is16, 2, 4)
            Dim r(n - 1) As Integer
            If _is16 Then
                Dim s(n - 1) As Short
                Marshal.Copy(Memory.Data, s, 0, n)
                For i As Integer = 0 To n - 1
                    r(i) = s(i) And &HFFFF
                Next
            Else
                Marshal.Copy(Memory.Data, r, 0, n)
            End If
            Return r
        End Function
    End Class

    Public Structure IntersectInformation
        Public FaceIndex As Integer
        Public U As Single
        Public V As Single
        Public Dist As Single
    End Structure

    Public Structure ExtendedMaterial
        Public Property Material3D As Material
        Public Property TextureFilename As String
    End Structure

    Public NotInheritable Class CustomVertex
        Private Sub New()
        End Sub

        <StructLayout(LayoutKind.Sequential)>
        Public Structure PositionNormalTextured
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1
            Public Const StrideSize As Integer = 32
            Public X, Y, Z As Single
            Public Nx, Ny, Nz As Single
            Public Tu, Tv As Single

            Public Sub New(xvalue As Single, yvalue As Single, zvalue As Single, nxvalue As Single, nyvalue As Single, nzvalue As Single, u As Single, v As Single)
                X = xvalue : Y = yvalue : Z = zvalue
                Nx = nxvalue : Ny = nyvalue : Nz = nzvalue
                Tu = u : Tv = v
            End Sub
        End Structure
    End Class

    Public NotInheritable Class VertexInformation
        Private Sub New()
        End Sub

        ' Bytes per vertex of a flexible vertex format: position, normal, diffuse and specular
        ' colours, and two Singles per texture coordinate set.
        Public Shared Function GetFormatSize(vertexFormat As VertexFormats) As Integer
            ' Only untransformed positions and texture sets of two Singles are counted here.
            ' Direct3D also sizes transformed or blended positions, point size and other texture
            ' coordinate sizes, so such formats get a smaller stride here than in Direct3D.
            Dim f As Integer = CInt(vertexFormat)
            Dim size As Integer = 0
            If (f And &HE) = &H2 Then size += 12
            If (f And &H10) <> 0 Then size += 12
            If (f And &H40) <> 0 Then size += 4
            If (f And &H80) <> 0 Then size += 4
            Return size + ((f >> 8) And &HF) * 8
        End Function
    End Class

    Public NotInheritable Class Geometry
        Private Sub New()
        End Sub

        Public Shared Sub ComputeBoundingBox(pointsFvf As GraphicsStream, numVertices As Integer, vertexFormat As VertexFormats, ByRef min As Vector3, ByRef max As Vector3)
            Dim p() As Vector3 = Positions(pointsFvf, numVertices, vertexFormat)
            min = New Vector3() : max = New Vector3()
            If p.Length = 0 Then Return
            min = p(0) : max = p(0)
            For Each v As Vector3 In p
                min = New Vector3(Math.Min(min.X, v.X), Math.Min(min.Y, v.Y), Math.Min(min.Z, v.Z))
                max = New Vector3(Math.Max(max.X, v.X), Math.Max(max.Y, v.Y), Math.Max(max.Z, v.Z))
            Next
        End Sub

        ' The centre is the mean of the points and the radius the farthest point from it.
        Public Shared Function ComputeBoundingSphere(pointsFvf As GraphicsStream, numVertices As Integer, vertexFormat As VertexFormats, ByRef center As Vector3) As Single
            Dim p() As Vector3 = Positions(pointsFvf, numVertices, vertexFormat)
            center = New Vector3()
            If p.Length = 0 Then Return 0
            Dim sx, sy, sz As Double
            For Each v As Vector3 In p
                sx += v.X : sy += v.Y : sz += v.Z
            Next
            center = New Vector3(CSng(sx / p.Length), CSng(sy / p.Length), CSng(sz / p.Length))
            Dim radius As Single = 0
            For Each v As Vector3 In p
                radius = Math.Max(radius, (v - center).Length())
            Next
            Return radius
        End Function

        Private Shared Function Positions(s As GraphicsStream, n As Integer, fmt As VertexFormats) As Vector3()
            Dim stride As Integer = VertexInformation.GetFormatSize(fmt)
            If n < 0 OrElse (n > 0 AndAlso CLng(n - 1) * stride + 12 > s.Length) Then Throw New ArgumentOutOfRangeException(NameOf(n), "More vertices than the stream holds.")
            Dim r(n - 1) As Vector3
            For i As Integer = 0 To n - 1
                r(i) = DirectCast(Marshal.PtrToStructure(New IntPtr(s.InternalData.ToInt64() + CLng(i) * stride), GetType(Vector3)), Vector3)
            Next
            Return r
        End Function
    End Class

    Partial Public Class Mesh
        Private ReadOnly _numFaces As Integer
        Private ReadOnly _numVertices As Integer
        Private ReadOnly _format As VertexFormats
        Private ReadOnly _stride As Integer
        Private ReadOnly _vertexBuffer As VertexBuffer
        Private ReadOnly _indexBuffer As IndexBuffer
        Private ReadOnly _attributes() As Integer
        ' Entries of the attribute table: none for a new mesh, the subsets of a loaded one.
        Private _attributeCount As Integer

        ''' <summary>
        ''' The device is not used in this stub, and of options only Use32Bit has an effect. In
        ''' Managed DirectX the buffers are created on that device, in the memory pool the other
        ''' MeshFlags choose.
        ''' </summary>
        Public Sub New(numFaces As Integer, numVertices As Integer, options As MeshFlags, vertexFormat As VertexFormats, device As Device)
            If numVertices > 65536 AndAlso (options And MeshFlags.Use32Bit) = 0 Then Throw New ArgumentOutOfRangeException(NameOf(numVertices), "16-bit indices reach 65536 vertices at most.")
            _numFaces = numFaces : _numVertices = numVertices : _format = vertexFormat
            _stride = VertexInformation.GetFormatSize(vertexFormat)
            _vertexBuffer = New VertexBuffer(numVertices * _stride)
            _indexBuffer = New IndexBuffer(numFaces * 3, (options And MeshFlags.Use32Bit) = 0)
            ReDim _attributes(Math.Max(numFaces, 1) - 1)
        End Sub

        Public ReadOnly Property VertexBuffer As VertexBuffer
            Get
                Return _vertexBuffer
            End Get
        End Property

        Public ReadOnly Property IndexBuffer As IndexBuffer
            Get
                Return _indexBuffer
            End Get
        End Property

        Public ReadOnly Property NumberVertices As Integer
            Get
                Return _numVertices
            End Get
        End Property

        Public ReadOnly Property NumberFaces As Integer
            Get
                Return _numFaces
            End Get
        End Property

        Public ReadOnly Property NumberBytesPerVertex As Integer
            Get
                Return _stride
            End Get
        End Property

        Public ReadOnly Property NumberAttributes As Integer
            Get
                Return _attributeCount
            End Get
        End Property

        Public ReadOnly Property VertexFormat As VertexFormats
            Get
                Return _format
            End Get
        End Property

        ''' <summary>
        ''' Draws nothing in this stub, unlike Managed DirectX, where DrawSubset renders the faces
        ''' with this attribute id through the mesh's device.
        ''' </summary>
        Public Sub DrawSubset(attributeID As Integer)
        End Sub

        ' A copy of the per-face attribute ids; UnlockAttributeBuffer writes it back.
        Public Function LockAttributeBufferArray(flags As LockFlags) As Integer()
            Dim r(_numFaces - 1) As Integer
            Array.Copy(_attributes, r, _numFaces)
            Return r
        End Function

        Public Sub UnlockAttributeBuffer(dataAttribute() As Integer)
            If dataAttribute IsNot Nothing Then Array.Copy(dataAttribute, _attributes, Math.Min(_numFaces, dataAttribute.Length))
        End Sub

        ' Smooth vertex normals: each face's unit normal, weighted by the corner angle, summed on
        ' the vertices it indexes. Front faces are clockwise, so the normal is (v1-v0) x (v2-v0).
        Public Sub ComputeNormals()
            If (_format And VertexFormats.Normal) = 0 Then Throw New InvalidOperationException("The vertex format has no normal.")
            Dim f() As Single = ReadVertexFloats()
            Dim pos(_numVertices - 1) As Vector3
            Dim w As Integer = _stride \ 4
            For i As Integer = 0 To _numVertices - 1
                pos(i) = New Vector3(f(i * w), f(i * w + 1), f(i * w + 2))
            Next
            Dim nrm() As Vector3 = SmoothNormals(pos, _indexBuffer.ReadAll(), 0, _numFaces)
            Dim o As Integer = If((_format And VertexFormats.Position) <> 0, 3, 0)
            For i As Integer = 0 To _numVertices - 1
                f(i * w + o) = nrm(i).X : f(i * w + o + 1) = nrm(i).Y : f(i * w + o + 2) = nrm(i).Z
            Next
            Marshal.Copy(f, 0, _vertexBuffer.Memory.Data, f.Length)
        End Sub

        Friend Shared Function SmoothNormals(pos() As Vector3, idx() As Integer, firstFace As Integer, faceCount As Integer) As Vector3()
            Dim sum(pos.Length - 1) As Vector3
            For t As Integer = firstFace To firstFace + faceCount - 1
                Dim k() As Integer = {idx(3 * t), idx(3 * t + 1), idx(3 * t + 2)}
                Dim n As Vector3 = Vector3.Normalize(Vector3.Cross(pos(k(1)) - pos(k(0)), pos(k(2)) - pos(k(0))))
                For c As Integer = 0 To 2
                    Dim e1 As Vector3 = Vector3.Normalize(pos(k((c + 1) Mod 3)) - pos(k(c)))
                    Dim e2 As Vector3 = Vector3.Normalize(pos(k((c + 2) Mod 3)) - pos(k(c)))
                    Dim angle As Single = CSng(Math.Acos(Math.Max(-1.0F, Math.Min(1.0F, Vector3.Dot(e1, e2)))))
                    sum(k(c)) += n * angle
                Next
            Next
            For i As Integer = 0 To sum.Length - 1
                sum(i) = Vector3.Normalize(sum(i))
            Next
            Return sum
        End Function

        ' The closest face the ray (pos + t * dir, t >= 0) crosses, from either side. U and V weight
        ' the face's second and third vertex; Dist is t, in units of dir's length.
        Public Function Intersect(rayPos As Vector3, rayDir As Vector3, ByRef closestHit As IntersectInformation) As Boolean
            closestHit = New IntersectInformation()
            Dim f() As Single = ReadVertexFloats()
            Dim idx() As Integer = _indexBuffer.ReadAll()
            Dim w As Integer = _stride \ 4
            Dim hit As Boolean = False
            For face As Integer = 0 To _numFaces - 1
                Dim a As Integer = idx(3 * face) * w, b As Integer = idx(3 * face + 1) * w, c As Integer = idx(3 * face + 2) * w
                Dim v0 As New Vector3(f(a), f(a + 1), f(a + 2))
                Dim e1 As Vector3 = New Vector3(f(b), f(b + 1), f(b + 2)) - v0
                Dim e2 As Vector3 = New Vector3(f(c), f(c + 1), f(c + 2)) - v0
                Dim p As Vector3 = Vector3.Cross(rayDir, e2)
                Dim det As Single = Vector3.Dot(e1, p)
                If det = 0 Then Continue For
                Dim s As Vector3 = rayPos - v0
                Dim u As Single = Vector3.Dot(s, p) / det
                If u < 0 OrElse u > 1 Then Continue For
                Dim q As Vector3 = Vector3.Cross(s, e1)
                Dim v As Single = Vector3.Dot(rayDir, q) / det
                If v < 0 OrElse u + v > 1 Then Continue For
                Dim t As Single = Vector3.Dot(e2, q) / det
                If t < 0 OrElse (hit AndAlso t >= closestHit.Dist) Then Continue For
                hit = True
                closestHit.FaceIndex = face : closestHit.U = u : closestHit.V = v : closestHit.Dist = t
            Next
            Return hit
        End Function

        Private Function ReadVertexFloats() As Single()
            Dim f(_numVertices * _stride \ 4 - 1) As Single
            Marshal.Copy(_vertexBuffer.Memory.Data, f, 0, f.Length)
            Return f
        End Function
    End Class

End Namespace
