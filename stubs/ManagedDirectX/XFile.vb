' Stand-in for Managed DirectX written for this project: Mesh.FromFile, a reader of text .x files
' ("xof 0303txt 0032") that does the real work. Frames apply their FrameTransformMatrix (nested
' frames compose), every Mesh block is merged into one mesh (vertex format
' Position | Normal | Texture1) and the materials of each block are appended, so each piece keeps
' attribute ids of its own; a block without a material list gets one default material.
' Faces of more than three corners are fanned into triangles; normals missing from the file are
' computed. Vertices keep the file's order; a position that the file pairs with several normals
' is repeated after the block's vertices, one copy per extra normal.

Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Mesh

        Public Shared Function FromFile(filename As String, options As MeshFlags, device As Device, ByRef materials() As ExtendedMaterial) As Mesh
            Dim text As String = File.ReadAllText(filename)
            If text.Length < 16 OrElse Not text.StartsWith("xof ", StringComparison.Ordinal) Then Throw New InvalidDataException("Not a .x file: " & filename)
            ' Binary and compressed .x files are refused here, while D3DX loads those formats as
            ' well as text.
            If text.Substring(8, 4) <> "txt " Then Throw New NotSupportedException("Only text .x files are read: " & filename)
            Dim reader As New XReader(text.Substring(16))
            reader.ReadBlocks(Nothing)
            If reader.Pieces.Count = 0 Then Throw New InvalidDataException("No mesh in " & filename)
            Return Build(reader.Pieces, options, device, materials)
        End Function

        Private Shared Function Build(pieces As List(Of XPiece), options As MeshFlags, device As Device, ByRef materials() As ExtendedMaterial) As Mesh
            Dim pos As New List(Of Vector3), nrm As New List(Of Vector3), uv As New List(Of Single)
            Dim tris As New List(Of Integer), attr As New List(Of Integer), mats As New List(Of ExtendedMaterial)
            For Each p As XPiece In pieces
                Dim world As Matrix = p.Frame.World()
                Dim normalMatrix As Matrix = Matrix.Invert(world)
                Dim firstVertex As Integer = pos.Count, firstFace As Integer = tris.Count \ 3
                Dim matBase As Integer = mats.Count
                If p.Materials.Count = 0 Then
                    Dim m As New Material With {.DiffuseColor = New ColorValue(0.5, 0.5, 0.5, 1), .SpecularColor = New ColorValue(0, 0, 0, 1), .EmissiveColor = New ColorValue(0, 0, 0, 1)}
                    mats.Add(New ExtendedMaterial With {.Material3D = m})
                Else
                    mats.AddRange(p.Materials)
                End If
                Dim matCount As Integer = mats.Count - matBase
                ' Vertex of each (position, normal) pair: a position keeps its own index for the
                ' first normal it meets, and gets a copy after the block for each other one.
                Dim slotNormal(p.Positions.Count - 1) As Integer
                For i As Integer = 0 To p.Positions.Count - 1
                    slotNormal(i) = -1
                    pos.Add(Vector3.TransformCoordinate(p.Positions(i), world))
                    nrm.Add(New Vector3())
                    uv.Add(If(i < p.TexCoords.Count \ 2, p.TexCoords(2 * i), 0))
                    uv.Add(If(i < p.TexCoords.Count \ 2, p.TexCoords(2 * i + 1), 0))
                Next
                Dim copies As New Dictionary(Of Long, Integer)
                Dim hasNormals As Boolean = p.Normals.Count > 0 AndAlso p.FaceNormals.Count = p.Faces.Count
                For f As Integer = 0 To p.Faces.Count - 1
                    Dim face() As Integer = p.Faces(f)
                    Dim corner(face.Length - 1) As Integer
                    For c As Integer = 0 To face.Length - 1
                        Dim v As Integer = face(c)
                        If v < 0 OrElse v >= p.Positions.Count Then Throw New InvalidDataException("Face index out of range.")
                        corner(c) = firstVertex + v
                        If hasNormals AndAlso c < p.FaceNormals(f).Length Then
                            Dim n As Integer = p.FaceNormals(f)(c)
                            If n < 0 OrElse n >= p.Normals.Count Then Throw New InvalidDataException("Normal index out of range.")
                            Dim worldNormal As Vector3 = Vector3.Normalize(New Vector3(
                                Vector3.Dot(p.Normals(n), New Vector3(normalMatrix.M11, normalMatrix.M12, normalMatrix.M13)),
                                Vector3.Dot(p.Normals(n), New Vector3(normalMatrix.M21, normalMatrix.M22, normalMatrix.M23)),
                                Vector3.Dot(p.Normals(n), New Vector3(normalMatrix.M31, normalMatrix.M32, normalMatrix.M33))))
                            If slotNormal(v) = -1 Then
                                slotNormal(v) = n : nrm(firstVertex + v) = worldNormal
                            ElseIf slotNormal(v) <> n Then
                                Dim key As Long = CLng(v) << 32 Or n
                                If Not copies.ContainsKey(key) Then
                                    copies(key) = pos.Count
                                    pos.Add(pos(firstVertex + v)) : nrm.Add(worldNormal)
                                    uv.Add(uv(2 * (firstVertex + v))) : uv.Add(uv(2 * (firstVertex + v) + 1))
                                End If
                                corner(c) = copies(key)
                            End If
                        End If
                    Next
                    Dim faceMat As Integer = 0
                    If p.FaceMaterials.Count > 0 Then faceMat = p.FaceMaterials(Math.Min(f, p.FaceMaterials.Count - 1))
                    faceMat = Math.Max(0, Math.Min(faceMat, matCount - 1))
                    For c As Integer = 1 To corner.Length - 2
                        tris.Add(corner(0)) : tris.Add(corner(c)) : tris.Add(corner(c + 1))
                        attr.Add(matBase + faceMat)
                    Next
                Next
                If Not hasNormals Then
                    Dim computed() As Vector3 = SmoothNormals(pos.ToArray(), tris.ToArray(), firstFace, tris.Count \ 3 - firstFace)
                    For i As Integer = firstVertex To pos.Count - 1
                        nrm(i) = computed(i)
                    Next
                End If
            Next

            If pos.Count > 65535 Then options = options Or MeshFlags.Use32Bit
            ' The vertex format here is always Position, Normal and Texture1. Normals and texture
            ' coordinates that the file lacks are filled in, whereas D3DX gives a loaded mesh only
            ' the components the file holds.
            Dim mesh As New Mesh(attr.Count, pos.Count, options, CustomVertex.PositionNormalTextured.Format, device)
            Dim data(pos.Count * 8 - 1) As Single
            For i As Integer = 0 To pos.Count - 1
                data(8 * i) = pos(i).X : data(8 * i + 1) = pos(i).Y : data(8 * i + 2) = pos(i).Z
                data(8 * i + 3) = nrm(i).X : data(8 * i + 4) = nrm(i).Y : data(8 * i + 5) = nrm(i).Z
                data(8 * i + 6) = uv(2 * i) : data(8 * i + 7) = uv(2 * i + 1)
            Next
            Marshal.Copy(data, 0, mesh.VertexBuffer.Memory.Data, data.Length)
            If mesh.IndexBuffer.Description.Is16BitIndices Then
                Dim s(tris.Count - 1) As Short
                For i As Integer = 0 To tris.Count - 1
                    s(i) = CShort(If(tris(i) > 32767, tris(i) - 65536, tris(i)))
                Next
                mesh.IndexBuffer.SetData(s, 0, LockFlags.None)
            Else
                mesh.IndexBuffer.SetData(tris.ToArray(), 0, LockFlags.None)
            End If
            mesh.UnlockAttributeBuffer(attr.ToArray())
            Dim used As New HashSet(Of Integer)(attr)
            mesh._attributeCount = used.Count
            materials = mats.ToArray()
            Return mesh
        End Function

        Private NotInheritable Class XFrame
            Public Parent As XFrame
            Public Local As Matrix = Matrix.Identity

            ' Row vectors: the frame's own matrix first, then its parents'.
            Public Function World() As Matrix
                Return If(Parent Is Nothing, Local, Local * Parent.World())
            End Function
        End Class

        Private NotInheritable Class XPiece
            Public Frame As XFrame
            Public Positions As New List(Of Vector3)
            Public Faces As New List(Of Integer())
            Public Normals As New List(Of Vector3)
            Public FaceNormals As New List(Of Integer())
            Public TexCoords As New List(Of Single)
            Public FaceMaterials As New List(Of Integer)
            Public Materials As New List(Of ExtendedMaterial)
        End Class

        ' Tokens of a text .x body: "{", "}", quoted strings (kept with their opening quote) and
        ' words; commas and semicolons only separate, and comments and <GUID>s are dropped.
        Private NotInheritable Class XReader
            Public ReadOnly Pieces As New List(Of XPiece)
            Private ReadOnly _tokens As New List(Of String)
            Private ReadOnly _namedMaterials As New Dictionary(Of String, ExtendedMaterial)
            Private _next As Integer

            Public Sub New(text As String)
                Dim i As Integer = 0
                While i < text.Length
                    Dim ch As Char = text(i)
                    If Char.IsWhiteSpace(ch) OrElse ch = ","c OrElse ch = ";"c Then
                        i += 1
                    ElseIf ch = "#"c OrElse (ch = "/"c AndAlso i + 1 < text.Length AndAlso text(i + 1) = "/"c) Then
                        While i < text.Length AndAlso text(i) <> vbLf
                            i += 1
                        End While
                    ElseIf ch = "{"c OrElse ch = "}"c Then
                        _tokens.Add(ch) : i += 1
                    ElseIf ch = "<"c Then
                        Dim e As Integer = text.IndexOf(">"c, i)
                        i = If(e < 0, text.Length, e + 1)
                    ElseIf ch = """"c Then
                        Dim e As Integer = text.IndexOf(""""c, i + 1)
                        If e < 0 Then Throw New InvalidDataException("Unterminated string in .x file.")
                        _tokens.Add(text.Substring(i, e - i)) : i = e + 1
                    Else
                        Dim start As Integer = i
                        While i < text.Length AndAlso Not Char.IsWhiteSpace(text(i)) AndAlso ",;{}""<".IndexOf(text(i)) < 0
                            i += 1
                        End While
                        _tokens.Add(text.Substring(start, i - start))
                    End If
                End While
            End Sub

            Private Function Take() As String
                If _next >= _tokens.Count Then Throw New InvalidDataException("Unexpected end of .x file.")
                _next += 1
                Return _tokens(_next - 1)
            End Function

            Private Function Int() As Integer
                Return Integer.Parse(Take(), NumberStyles.Integer, CultureInfo.InvariantCulture)
            End Function

            Private Function Float() As Single
                Return Single.Parse(Take(), NumberStyles.Float, CultureInfo.InvariantCulture)
            End Function

            Private Function Vec3() As Vector3
                Return New Vector3(Float(), Float(), Float())
            End Function

            ' After a block's "{": everything up to and including its matching "}".
            Private Sub SkipRest()
                Dim depth As Integer = 1
                While depth > 0
                    Dim t As String = Take()
                    If t = "{" Then depth += 1
                    If t = "}" Then depth -= 1
                End While
            End Sub

            ' Reads "Type [Name] {" and returns Type; Nothing at a "}" (consumed) or the end. A
            ' "{ Name }" reference comes back as "{" with the name in refName.
            Private Function OpenBlock(ByRef refName As String) As String
                refName = Nothing
                If _next >= _tokens.Count Then Return Nothing
                Dim type As String = Take()
                If type = "}" Then Return Nothing
                If type = "{" Then
                    If _tokens(_next) <> "}" Then refName = Take()
                    SkipRest()
                    Return "{"
                End If
                If Take() <> "{" Then
                    refName = _tokens(_next - 1)
                    If Take() <> "{" Then Throw New InvalidDataException("Expected { after " & type & ".")
                End If
                Return type
            End Function

            ' Blocks at the top level (frame Nothing) or inside a frame, up to its "}".
            Public Sub ReadBlocks(frame As XFrame)
                Do
                    Dim name As String = Nothing
                    Dim type As String = OpenBlock(name)
                    Select Case type
                        Case Nothing : Return
                        Case "{"
                        Case "Frame" : ReadBlocks(New XFrame With {.Parent = frame})
                        Case "FrameTransformMatrix"
                            If frame Is Nothing Then Throw New InvalidDataException("FrameTransformMatrix outside a Frame.")
                            Dim m(15) As Single
                            For k As Integer = 0 To 15
                                m(k) = Float()
                            Next
                            frame.Local = New Matrix With {.M11 = m(0), .M12 = m(1), .M13 = m(2), .M14 = m(3), .M21 = m(4), .M22 = m(5), .M23 = m(6), .M24 = m(7),
                                                           .M31 = m(8), .M32 = m(9), .M33 = m(10), .M34 = m(11), .M41 = m(12), .M42 = m(13), .M43 = m(14), .M44 = m(15)}
                            SkipRest()
                        Case "Mesh" : ReadMesh(If(frame, New XFrame()))
                        Case "Material" : ReadMaterial(name)
                        Case Else : SkipRest()
                    End Select
                Loop
            End Sub

            Private Sub ReadMesh(frame As XFrame)
                Dim p As New XPiece With {.Frame = frame}
                For i As Integer = 1 To Int()
                    p.Positions.Add(Vec3())
                Next
                ReadFaces(p.Faces)
                Do
                    Dim name As String = Nothing
                    Select Case OpenBlock(name)
                        Case Nothing : Exit Do
                        Case "{"
                        Case "MeshNormals"
                            For i As Integer = 1 To Int()
                                p.Normals.Add(Vec3())
                            Next
                            ReadFaces(p.FaceNormals)
                            SkipRest()
                        Case "MeshTextureCoords"
                            For i As Integer = 1 To 2 * Int()
                                p.TexCoords.Add(Float())
                            Next
                            SkipRest()
                        Case "MeshMaterialList"
                            Dim count As Integer = Int()
                            For i As Integer = 1 To Int()
                                p.FaceMaterials.Add(Int())
                            Next
                            Do
                                Dim matName As String = Nothing
                                Dim t As String = OpenBlock(matName)
                                If t Is Nothing Then Exit Do
                                If t = "{" Then
                                    If matName Is Nothing OrElse Not _namedMaterials.ContainsKey(matName) Then Throw New InvalidDataException("Unknown material " & matName & ".")
                                    p.Materials.Add(_namedMaterials(matName))
                                ElseIf t = "Material" Then
                                    p.Materials.Add(ReadMaterial(matName))
                                Else
                                    SkipRest()
                                End If
                            Loop
                            If p.Materials.Count < count Then Throw New InvalidDataException("MeshMaterialList names fewer materials than it counts.")
                        Case Else : SkipRest()
                    End Select
                Loop
                Pieces.Add(p)
            End Sub

            Private Sub ReadFaces(faces As List(Of Integer()))
                For i As Integer = 1 To Int()
                    Dim f(Int() - 1) As Integer
                    For c As Integer = 0 To f.Length - 1
                        f(c) = Int()
                    Next
                    faces.Add(f)
                Next
            End Sub

            ' faceColor RGBA; power; specular RGB; emissive RGB; then an optional TextureFilename.
            Private Function ReadMaterial(name As String) As ExtendedMaterial
                Dim m As New Material With {.DiffuseColor = New ColorValue(Float(), Float(), Float(), Float())}
                m.SpecularSharpness = Float()
                m.SpecularColor = New ColorValue(Float(), Float(), Float(), 1)
                m.EmissiveColor = New ColorValue(Float(), Float(), Float(), 1)
                Dim result As New ExtendedMaterial With {.Material3D = m}
                Do
                    Dim ignored As String = Nothing
                    Dim t As String = OpenBlock(ignored)
                    If t Is Nothing Then Exit Do
                    If t = "TextureFilename" OrElse t = "TextureFileName" Then
                        Dim s As String = Take()
                        If Not s.StartsWith("""", StringComparison.Ordinal) Then Throw New InvalidDataException("TextureFilename without a string.")
                        result.TextureFilename = s.Substring(1)
                        SkipRest()
                    ElseIf t <> "{" Then
                        SkipRest()
                    End If
                Loop
                If name IsNot Nothing Then _namedMaterials(name) = result
                Return result
            End Function
        End Class

    End Class

End Namespace
