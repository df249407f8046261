Imports Microsoft.DirectX		' Do not delete, is needed for UnProject
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Holds the result of the last pick in module fields, so the ViewportPick_Get and Pick_Get readers
''' return whatever the most recent Pick_FromViewport or RayPick call left.
''' </summary>
Module Pick

    Private hit As Boolean
    Private triFaceid As Integer
    Private a As Single
    Private b As Single
    Private dist As Single
    Private vIn As Vector3
    Private vNear As Vector3
    Private vFar As Vector3
    Private vDir As Vector3

    Private PickedPoint_Global As Vector3                   ' One for each pick
    Private PickedPoint_Local As Vector3                   ' One for each pick
    Private PickedObjIndex As Integer                    ' One for each pick

    ' ==============================================================================
    '   VIEWPORT PICKING
    '
    '                                              Fpic = 20220212-201900 
    ' ==============================================================================

    ' note: uses mtxView but mtxProj can be fixed and have no GUI because does not show total FOV
    ' PLEASE VERIFY WHEN YOU MUST CHANGE SOMETHING IN PICKING
    Friend Sub Pick_FromViewport(ByVal X As Integer, ByVal Y As Integer, _
                                 Optional ByVal ExcludedObjectIndex As Integer = -1)

        Dim vp As Viewport = DX_Device.Viewport
        Dim mtxView As Matrix = mtx_CameraView
        Dim mtxProj As Matrix = mtx_CameraProj

        ' -1 means nothing was hit, so ViewportPick_GetVertexId must only be called after a pick
        ' that left this at 0 or above.
        PickedObjIndex = -1
        ' Starts far beyond any real hit so the first intersection always replaces it.
        dist = 1000000000000000000000.0    ' 1e+21f; +inf

        For i As Integer = 0 To UBound(Objects_3D)
            If i = ExcludedObjectIndex Then Continue For
            With Objects_3D(i)

                If .MeshX.msh Is Nothing Then Continue For

                ' 2,3: obtain ray from mouse
                vIn = New Vector3(X, Y, 0)
                ' Unprojecting through each object's own matrix gives the ray in that mesh's local
                ' space, where Intersect tests its vertices; this is why the ray is rebuilt for
                ' every object. Z = 0 is the near plane and Z = 1 the far plane.
                vNear = Vector3.Unproject(vIn, vp, mtxProj, mtxView, Objects_3D(i).MeshX.mtx)
                vIn.Z = 1
                vFar = Vector3.Unproject(vIn, vp, mtxProj, mtxView, Objects_3D(i).MeshX.mtx)

                ' 4: define direction
                vDir = Vector3.Subtract(vFar, vNear)

                ' 5: now intersect
                Dim infoInter As IntersectInformation
                ' Dist is measured along vDir, and the ray parameter is unchanged by the
                ' per-object transform, so hits on different objects can be compared.
                If .MeshX.msh.Intersect(vNear, vDir, infoInter) Then
                    ' With <= an equally distant later object replaces an earlier one; RayPick
                    ' uses < and keeps the earlier one.
                    If infoInter.Dist <= dist Then
                        PickedObjIndex = i
                        triFaceid = infoInter.FaceIndex
                        ' U and V are the barycentric weights of the face's second and third
                        ' vertex, kept for ViewportPick_GetVertexId.
                        a = infoInter.U : b = infoInter.V
                        dist = infoInter.Dist

                        ' CALCULATED HERE FOR BETTER PERFORMANCE AT LOWER FPS
                        PickedPoint_Local = vNear + vDir * dist
                        PickedPoint_Global = Vector3.TransformCoordinate(PickedPoint_Local, Objects_3D(i).MeshX.mtx)

                    End If
                End If
            End With
        Next i
    End Sub


    ' ==================================================================================================
    '   (1) RAY PICKING
    '   I think that this is better than ViewportPick,
    '   because the ray is not dependent by the mouse position
    ' ==================================================================================================
    Friend Sub RayPick(ByRef vOrig As Vector3, ByRef vDir As Vector3, _
                                 Optional ByVal ExcludedObjectIndex As Integer = -1)

        PickedObjIndex = -1
        dist = 1000000000000000000000.0    ' 1e+21f; +inf
        ' The ray is taken into each mesh's local space through the inverse of that object's
        ' matrix; Dist, the ray parameter, is the same in both spaces.
        vNear = vOrig

        For i As Integer = 0 To UBound(Objects_3D)
            If i = ExcludedObjectIndex Then Continue For
            With Objects_3D(i)

                If .MeshX.msh Is Nothing Then Continue For

                ' 5: now intersect
                Dim infoInter As IntersectInformation
                Dim mtxInv As Matrix = Matrix.Invert(.MeshX.mtx)
                If .MeshX.msh.Intersect(Vector3.TransformCoordinate(vNear, mtxInv), Vector3.TransformNormal(vDir, mtxInv), infoInter) Then
                    If infoInter.Dist < dist Then
                        PickedObjIndex = i
                        triFaceid = infoInter.FaceIndex
                        a = infoInter.U : b = infoInter.V
                        dist = infoInter.Dist

                        ' CALCULATED HERE FOR BETTER PERFORMANCE AT LOWER FPS
                        PickedPoint_Global = vOrig + vDir * dist
                        PickedPoint_Local = Vector3.TransformCoordinate(PickedPoint_Global, mtxInv)

                    End If
                End If
            End With
        Next i
    End Sub

    ' ==================================================================================================
    '   (2) PERSONAL PROJECTION FUNCTION, get mouse position, using only near and far plane
    ' 
    '           X=0; Y=0  -> mouse positioned in the upper left corner
    '           X=width, Y=height-> mouse positioned in the lower right corner
    ' ==================================================================================================
    Friend Function ViewportPick_GetRayTo(ByVal x As Integer, ByVal y As Integer) As Vector3
        ' Want to find the near plane position given the mouse position (X, Y)
        Dim dir As Vector3 = Camera.Dir
        ' Returns a point under pixel (x, y) on the plane at f_FarPlane in front of the camera,
        ' not a direction.
        Dim org As Vector3 = Camera.Pos
        Dim Vx, Vy, Vd, Vn As Vector3
        Dim angle As Single

        ' Direction and lengths
        dir.Normalize()
        dir.Scale(f_FarPlane)

        ' Up-Left rotation
        Dim vUpOfCamera As Vector3 = VEC3(0.0F, 1.0F, 0.0F) ' Always scene on the horizon

        ' The horizontal vector (left-right vector in this case) is perpedicular to dir and vUpOfCamera
        Vx = Vector3.Cross(dir, VEC3(vUpOfCamera.X * -1, vUpOfCamera.Y * -1, vUpOfCamera.Z * -1))
        ' If Camera.Dir is vertical, the cross product with the fixed world up is zero and the
        ' normalized vector is undefined.
        Vx.Normalize()
        ' The vertical (up-down) vector is perpedicular to dir and horiz
        Vy = Vector3.Cross(Vx, VEC3(dir.X * -1, dir.Y * -1, dir.Z * -1))
        Vy.Normalize()

        ' First find the "center" of the screen
        angle = 50 / Camera.Lens

        ' Vx and Vy become the full plane size 2 * far * tan(angle / 2); for angle 0.5 and
        ' f_FarPlane 1000 that is about 510.7.
        Dim tmp As Single = Math.Tan(0.5 * angle)
        Vx *= 2 * f_FarPlane * tmp
        Vy *= 2 * f_FarPlane * tmp

        ' Only the longer side is stretched, so the angle always spans the shorter side; aspect
        ' 1.6 makes Vx 1.6 times Vy.
        If f_ViewAspect >= 1 Then
            Vx.Scale(f_ViewAspect)
        Else
            Vy.Scale(1 / f_ViewAspect)
        End If

        ' This is the viewport center
        Vd = org + dir
        ' Moving half of Vx back and half of Vy up from the centre gives the corner that matches
        ' pixel (0, 0).
        Vn = Vd - (Vx * 0.5) + (Vy * 0.5)

        ' Pan per pixel
        Dim dXpixel As Vector3 = Vx * (1 / DX_Wnd.Width)
        ' One step per window pixel, so x = Width and y = Height reach the opposite corner.
        Dim dYpixel As Vector3 = Vy * (1 / DX_Wnd.Height)

        ' Position the viewport on Left-Up corner
        Vn += dXpixel * x
        ' Screen Y grows downward, hence the subtraction.
        Vn -= dYpixel * y

        Return Vn
    End Function

    ' ==================================================================================================
    '   PICKING AUXILIARY MODULE
    ' ==================================================================================================
    Private Structure FaceIndexInt16
        ''' <summary>
        ''' Field order matches the three consecutive indices of one triangle in the index buffer,
        ''' which gs.Read depends on.
        ''' </summary>
        Public v1 As Int16
        Public v2 As Int16
        Public v3 As Int16
    End Structure

    Private Structure FaceIndexInt32
        Public v1 As Int32
        Public v2 As Int32
        Public v3 As Int32
    End Structure

    ''' <summary>
    ''' Masks the sign-extended value to 0..65535, so indices above 32767 read as unsigned: Int16 -1
    ''' becomes 65535.
    ''' </summary>
    Private Function IntegerToLong(ByRef n As Short) As Int32
        Return n And 65535
    End Function

    Private Sub GetVertsIndexesFromFace(ByVal m As Microsoft.DirectX.Direct3D.Mesh, ByVal FaceIndex As Integer, ByRef iv0 As Integer, ByRef iv1 As Integer, ByRef iv2 As Integer)
        Dim gs As GraphicsStream
        If m.IndexBuffer.Description.Is16BitIndices Then
            ' Each face is 3 indices of 2 bytes, so face 10 starts at byte 60.
            gs = m.IndexBuffer.Lock(FaceIndex * (3 * 2), 3 * 2, Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)
            Dim i As FaceIndexInt16

            i = gs.Read(GetType(FaceIndexInt16))
            m.IndexBuffer.Unlock()

            iv0 = IntegerToLong(i.v1)
            iv1 = IntegerToLong(i.v2)
            iv2 = IntegerToLong(i.v3)

        Else

            ' 32-bit indices take 12 bytes per face.
            gs = m.IndexBuffer.Lock(FaceIndex * (3 * 4), 3 * 4, Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)
            Dim i As FaceIndexInt32

            i = gs.Read(GetType(FaceIndexInt32))
            m.IndexBuffer.Unlock()

            iv0 = i.v1
            iv1 = i.v2
            iv2 = i.v3
        End If
    End Sub

    ' ==================================================================================================
    '   PUB SUBs AND FUNCTIONs TO READ LAST VIEWPORT_PICK RESULTS
    ' ==================================================================================================
    Friend Function ViewportPick_GetPickedPoint_Global() As Vector3
        Return PickedPoint_Global
    End Function
    Friend Function ViewportPick_GetPickedPoint_Local() As Vector3
        Return PickedPoint_Local
    End Function
    Friend Function Pick_GetPickedObjIndex() As Integer
        Return PickedObjIndex
    End Function
    Friend Function ViewportPick_GetTriFaceId() As Integer
        Return triFaceid
    End Function
    ''' <summary>
    ''' Returns the face vertex with the largest barycentric weight (w for the first, a for the
    ''' second, b for the third); on a tie such as a = b = 0.4, the third vertex wins.
    ''' </summary>
    Friend Function ViewportPick_GetVertexId() As Integer
        Dim iv0, iv1, iv2 As Integer

        GetVertsIndexesFromFace(Objects_3D(PickedObjIndex).MeshX.msh, triFaceid, iv0, iv1, iv2)
        Dim w As Single = (1 - a - b)
        If a > w And a > b Then Return iv1
        If w >= a And w > b Then Return iv0
        Return iv2
    End Function

End Module
