Option Explicit On
Option Strict On
Option Infer Off

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Loads the .x meshes. LoadMesh and LoadExtendedMesh take names relative to Media\xFiles\;
''' LoadMultimeshFile takes a full path and turns every piece of the file into its own body.
''' </summary>
Module DirectX_FileLoad

    ''' <summary>
    ''' The mass of every piece's body; App_CreateGenericObject also tests it against 0: above 0
    ''' the piece is a moving object, whose matrix follows its body.
    ''' </summary>
    Private Const PieceMass As Single = 30.0F

    ''' <summary>
    ''' With SphericalMapping the texture coordinates are computed from each vertex's direction
    ''' from the centre of the bounding box, for the *_spheric.jpg textures. The closed soft-body
    ''' meshes share their vertices (one node each), so they have no texture seam of their own.
    ''' </summary>
    Friend Function LoadMesh(ByVal FileName As String, ByVal SphericalMapping As Boolean) As Mesh
        Dim materials() As ExtendedMaterial = Nothing
        Dim msh As Mesh = Mesh.FromFile(MediaPath & "xFiles\" & FileName, MeshFlags.Managed, DX_Device, materials)
        If SphericalMapping Then SetSphericalTexCoords(msh)
        Return msh
    End Function

    ''' <summary>
    ''' Fills msh, mat (one material per subset, with its texture file name), mtx and the bounding
    ''' box.
    ''' </summary>
    Friend Sub LoadExtendedMesh(ByRef exMesh As ExtendedMeshStruct, ByVal FileName As String, ByVal m As Matrix)
        exMesh.msh = Mesh.FromFile(MediaPath & "xFiles\" & FileName, MeshFlags.Managed, DX_Device, exMesh.mat)
        exMesh.mtx = m
        DX_ComputeBoundingBoxFromMesh(exMesh.msh, exMesh.bbmin, exMesh.bbmax)
    End Sub

    ''' <summary>
    ''' Every subset of the file (one per Mesh block of a multi-mesh file) becomes a mesh of its
    ''' own, centred on its bounding box and placed by m, and a body with a box shape through
    ''' App_CreateGenericObject. StandUntilHit creates the bodies asleep, so a castle stands
    ''' until something hits it; otherwise the pieces fall at once.
    ''' </summary>
    Friend Sub LoadMultimeshFile(ByVal FullPath As String, ByVal m As Matrix, ByVal StandUntilHit As Boolean, _
                                 ByVal drawType As Bullet.DrawTypes, ByVal objType As Bullet.ObjTypes, _
                                 ByVal soundType As Sounds.SoundTypes)
        Dim materials() As ExtendedMaterial = Nothing
        Dim src As Mesh = Mesh.FromFile(FullPath, MeshFlags.Managed, DX_Device, materials)

        ' Read the whole mesh: vertices, indices and the subset of each face.
        Dim vertices() As CustomVertex.PositionNormalTextured = ReadVertices(src)
        Dim indices(src.NumberFaces * 3 - 1) As Integer
        Dim is16Bit As Boolean = src.IndexBuffer.Description.Is16BitIndices
        Dim gs As GraphicsStream = src.IndexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        For i As Integer = 0 To indices.Length - 1
            If is16Bit Then
                indices(i) = CType(gs.Read(GetType(Short)), Short)
            Else
                indices(i) = CType(gs.Read(GetType(Integer)), Integer)
            End If
        Next
        src.IndexBuffer.Unlock()
        Dim attributes() As Integer = src.LockAttributeBufferArray(LockFlags.ReadOnly)
        src.UnlockAttributeBuffer(attributes)

        For subset As Integer = 0 To materials.Length - 1
            ' Copy the faces of this subset and the vertices they use.
            Dim newIndex(vertices.Length - 1) As Integer     ' new index + 1, 0 = not copied yet
            Dim pieceVertices As New List(Of CustomVertex.PositionNormalTextured)
            Dim pieceIndices As New List(Of Short)
            For face As Integer = 0 To src.NumberFaces - 1
                If attributes(face) <> subset Then Continue For
                For k As Integer = 0 To 2
                    Dim v As Integer = indices(face * 3 + k)
                    If newIndex(v) = 0 Then
                        pieceVertices.Add(vertices(v))
                        newIndex(v) = pieceVertices.Count
                    End If
                    pieceIndices.Add(CShort(newIndex(v) - 1))
                Next
            Next
            If pieceIndices.Count = 0 Then Continue For

            ' Centre the piece on its bounding box, so that its box shape and its drawing
            ' coincide, and move the offset into the matrix.
            Dim pv() As CustomVertex.PositionNormalTextured = pieceVertices.ToArray()
            Dim box As BoundingBox
            box.Init(Array.ConvertAll(pv, Function(v) New Vector3(v.X, v.Y, v.Z)))
            Dim center As Vector3 = box.Centroid()
            For i As Integer = 0 To pv.Length - 1
                pv(i).X -= center.X
                pv(i).Y -= center.Y
                pv(i).Z -= center.Z
            Next

            Dim piece As ExtendedMeshStruct
            piece.msh = New Mesh(pieceIndices.Count \ 3, pv.Length, MeshFlags.Managed, _
                                 VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, DX_Device)
            WriteVertices(piece.msh, pv)
            piece.msh.IndexBuffer.SetData(pieceIndices.ToArray(), 0, LockFlags.None)
            Dim pieceAttributes() As Integer = piece.msh.LockAttributeBufferArray(LockFlags.None)
            Array.Clear(pieceAttributes, 0, pieceAttributes.Length)
            piece.msh.UnlockAttributeBuffer(pieceAttributes)

            piece.mat = New ExtendedMaterial() {materials(subset)}
            piece.mtx = Matrix.Translation(center) * m
            DX_ComputeBoundingBoxFromMesh(piece.msh, piece.bbmin, piece.bbmax)

            App_CreateGenericObject(piece, PieceMass, drawType, objType, soundType, Not StandUntilHit)
        Next
    End Sub

    Private Function ReadVertices(ByVal msh As Mesh) As CustomVertex.PositionNormalTextured()
        Dim vertices(msh.NumberVertices - 1) As CustomVertex.PositionNormalTextured
        Dim gs As GraphicsStream = msh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        For i As Integer = 0 To vertices.Length - 1
            vertices(i) = CType(gs.Read(GetType(CustomVertex.PositionNormalTextured)), CustomVertex.PositionNormalTextured)
        Next
        msh.VertexBuffer.Unlock()
        Return vertices
    End Function

    Private Sub WriteVertices(ByVal msh As Mesh, ByVal vertices() As CustomVertex.PositionNormalTextured)
        Dim gs As GraphicsStream = msh.VertexBuffer.Lock(0, 0, LockFlags.None)
        For i As Integer = 0 To vertices.Length - 1
            gs.Write(vertices(i))
        Next
        msh.VertexBuffer.Unlock()
    End Sub

    ''' <summary>
    ''' U goes once around the vertical axis, V from the top (0) to the bottom (1).
    ''' </summary>
    Private Sub SetSphericalTexCoords(ByVal msh As Mesh)
        Dim bbmin, bbmax As Vector3
        DX_ComputeBoundingBoxFromMesh(msh, bbmin, bbmax)
        Dim center As Vector3 = (bbmin + bbmax) * 0.5F

        Dim vertices() As CustomVertex.PositionNormalTextured = ReadVertices(msh)
        For i As Integer = 0 To vertices.Length - 1
            Dim d As Vector3 = New Vector3(vertices(i).X, vertices(i).Y, vertices(i).Z) - center
            If d.Length > 0 Then d.Normalize()
            vertices(i).Tu = CSng(0.5 + Math.Atan2(d.Z, d.X) / (2 * Math.PI))
            vertices(i).Tv = CSng(0.5 - Math.Asin(d.Y) / Math.PI)
        Next
        WriteVertices(msh, vertices)
    End Sub

End Module
