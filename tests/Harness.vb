Imports System.Reflection
Imports System.Threading

<Assembly: Apartment(ApartmentState.STA)>

Namespace Global.BraviMex.Tests

    ''' <summary>
    ''' Starts the program once, as its start does (the main form's Load runs Application_Init),
    ''' and runs frames of its loop.
    ''' </summary>
    Friend Module Harness

        Friend Function MainForm() As Form1
            Dim f As Form1 = Global.BraviMex.My.MyProject.Forms.Form1
            If Not f.Visible Then f.Show()
            ' The tests turn the loop themselves, so no tick runs extra frames inside DoEvents.
            f.Timer1.Stop()
            Return f
        End Function

        ''' <summary>
        ''' n turns of the loop, each what one Timer1 tick runs.
        ''' </summary>
        Friend Sub RunFrames(ByVal n As Integer)
            For i As Integer = 1 To n
                MainForm()
                Timers.ExecFromTimer()
                Application.DoEvents()
            Next
        End Sub

        Friend Sub StartScene(ByVal scene As Integer)
            MainForm()
            App.App_CurrentScene = scene
            App.App_StartScene()
        End Sub

        Friend Function BodyPosition(ByVal objIndex As Integer) As Vector3
            Return Bullet.Bullet_Object_GetPosition(App.Objects_3D(objIndex).BulletIndex)
        End Function

        ''' <summary>
        ''' A private field of one of the program's modules.
        ''' </summary>
        Friend Function PrivateField(ByVal moduleType As Type, ByVal name As String) As Object
            Return moduleType.GetField(name, BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        End Function

        ''' <summary>
        ''' Plays the other program: writes a value into an input slot.
        ''' </summary>
        Friend Sub WriteSlot(ByVal slot As Integer, ByVal value As Single)
            Using writer As New IO.FileStream(Pribevel.Slots.SlotsFileName(), IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
                writer.SetLength(Pribevel.Slots.SlotCount * 4)
                writer.Position = slot * 4
                writer.Write(BitConverter.GetBytes(value), 0, 4)
            End Using
        End Sub

        ''' <summary>
        ''' Holds a key down in the X server (the window has the focus), runs the loop, releases it.
        ''' </summary>
        Friend Sub HoldKey(ByVal xKey As String, ByVal frames As Integer)
            Process.Start("xdotool", "keydown " & xKey).WaitForExit()
            Try
                RunFrames(frames)
            Finally
                Process.Start("xdotool", "keyup " & xKey).WaitForExit()
            End Try
        End Sub

    End Module

End Namespace
