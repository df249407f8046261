Namespace Global.BraviMex.Tests

    ''' <summary>
    ''' The rules the program rests on: culling, the light projection, the settings file, the slots.
    ''' </summary>
    <TestFixture>
    Public Class RulesTests

        <Test>
        Public Sub Frustum_SortsBoxesInsideCutAndOutside()
            ' The camera sits at the origin looking along +Z, so view space equals world space;
            ' the projection has a 1 radian field of view, aspect 1, near plane 1 and far plane
            ' 100. TestBox is expected to give 1 for inside, 2 for cut by a plane and 0 for
            ' outside.
            Dim view As Matrix = Matrix.LookAtLH(New Vector3(0, 0, 0), New Vector3(0, 0, 1), New Vector3(0, 1, 0))
            Dim fr As Functions.Frustum
            fr.Init(view * Matrix.PerspectiveFovLH(1, 1, 1, 100))
            Dim box As Functions.BoundingBox
            box.Init(New Vector3(-1, -1, 10), New Vector3(1, 1, 12))
            Assert.That(fr.TestBox(box), [Is].EqualTo(1), "inside")
            box.Init(New Vector3(-1, -1, 99), New Vector3(1, 1, 101))
            Assert.That(fr.TestBox(box), [Is].EqualTo(2), "across the far plane")
            box.Init(New Vector3(-1, -1, -12), New Vector3(1, 1, -10))
            Assert.That(fr.TestBox(box), [Is].EqualTo(0), "behind")
            ' At z = 12 the half-width in view is about 12 × tan(0.5) ≈ 6.6, so a box at x 30 to
            ' 32 lies wholly outside.
            box.Init(New Vector3(30, -1, 10), New Vector3(32, 1, 12))
            Assert.That(fr.TestBox(box), [Is].EqualTo(0), "right of the view")
        End Sub

        <Test>
        Public Sub LightProjection_ClipsWAndBoxesThePoints()
            Dim m As Matrix = Matrix.Identity
            ' With M34 = 1 and M44 = 0, the output w equals the input z.
            m.M34 = 1 : m.M44 = 0
            Dim dst() As Vector3 = {}
            ' Point (2,4,2) has w = 2 and maps to (1,2,1). Point (1,1,-5) has w = -5, which is
            ' raised to epsW 0.5, so it maps to (2,2,-10).
            Functions.TransformWithWClip_2({New Vector3(2, 4, 2), New Vector3(1, 1, -5)}, dst, m, 0.5)
            Assert.That(dst.Length, [Is].EqualTo(2))
            Assert.That(dst(0).X, [Is].EqualTo(1).Within(0.0001), "w = z")
            Assert.That(dst(1).X, [Is].EqualTo(2).Within(0.0001), "w raised to epsW")
            Dim box As Functions.BoundingBox
            box.Init(dst)
            Assert.That(box.minPt.Y, [Is].EqualTo(2).Within(0.0001))
            Assert.That(box.maxPt.Z, [Is].EqualTo(1).Within(0.0001))
            Assert.That(box.minPt.Z, [Is].EqualTo(-10).Within(0.0001))
        End Sub

        <Test>
        Public Sub SettingsFile_DamagedLinesKeepTheDefaults()
            Dim light As Single = DirectX_Drawings.DX_LightHeight
            Dim scene As Integer = App.App_CurrentScene
            Try
                ' The text of the file holds a value that is not a number and a line with no '='.
                ' Both are expected to be skipped while the valid lines still load.
                IO.File.WriteAllText(Module_SaveLoad.INI_FileName, "[BraviMex]" & vbLf & "DX_LightHeight=abc" & vbLf & "garbage" & vbLf & "App_CurrentScene=21" & vbLf & "SHAD_Bias=0.5")
                Module_SaveLoad.Load_INI()
                Assert.That(DirectX_Drawings.DX_LightHeight, [Is].EqualTo(light))
                Assert.That(App.App_CurrentScene, [Is].EqualTo(21))
                Assert.That(DirectX_Effects.SHAD_Bias, [Is].EqualTo(0.5F))
            Finally
                App.App_CurrentScene = scene
                DirectX_Effects.SHAD_Bias = 0.01F
                IO.File.Delete(Module_SaveLoad.INI_FileName)
            End Try
        End Sub

        <Test>
        Public Sub Slots_ClampToTheRangeAndReadNaNAsZero()
            ' Reading is expected to turn NaN into 0, cut 2500 down to 1000 and pass 640 through
            ' unchanged.
            WriteSlot(3, Single.NaN)
            WriteSlot(4, 2500)
            WriteSlot(5, 640)
            Assert.That(Pribevel.Slots.ReadSlot_NoNan_0_1000(3), [Is].EqualTo(0))
            Assert.That(Pribevel.Slots.ReadSlot_NoNan_0_1000(4), [Is].EqualTo(1000))
            Assert.That(Pribevel.Slots.ReadSlot_NoNan_0_1000(5), [Is].EqualTo(640))
        End Sub

    End Class

End Namespace
