Option Strict Off
Option Explicit On

''' <summary>
''' The main window: the 3D area, the on-screen labels and the loop timer. Mouse, wheel, resize
''' and keys go to the DirectX module; Form2 sends its unused keys here too.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Settings first, so the device, the scene and the window mode come from the INI.
        Load_INI()
        f_NearPlane = 0.1F
        ' Beyond the sky quads at 9999 units.
        f_FarPlane = 20000.0F
        SetFullScreen()
        Application_Init()
        ' The main window takes the keys back when the settings window hides.
        AddHandler Form2.VisibleChanged, Sub() If Not Form2.Visible And Not Application_Closing Then Focus()
        ' Form2's handlers react to user edits only from here on.
        EventsAreEnabled = True
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Application_Closing = True
        Application_Close()
        Save_INI()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Restarted after the frame, so the 1 ms timer is not due again at once and the input
        ' waiting in the queue is handled between frames.
        Timer1.Stop()
        If Focused Then
            SlotMouseButton(SlotLbutton, MouseButtons.Left, 0)
            SlotMouseButton(SlotRbutton, MouseButtons.Right, 1)
        End If
        ExecFromTimer()
        If Not Application_Closing Then Timer1.Start()
    End Sub

    Private SlotButtonDown(1) As Boolean
    ''' <summary>
    ''' An input slot above 500 holds the mouse button down at the cursor: rising past 500 presses
    ''' it, while held it moves with the cursor, falling back releases it. -1 reads no slot.
    ''' </summary>
    Private Sub SlotMouseButton(ByVal slot As Integer, ByVal button As MouseButtons, ByVal n As Integer)
        If slot < 0 Then Return
        Dim p As Point = PointToClient(Cursor.Position)
        Dim e As New MouseEventArgs(button, 0, p.X, p.Y, 0)
        Dim down As Boolean = Pribevel.Slots.ReadSlot_NoNan_0_1000(slot) > 500
        If down And Not SlotButtonDown(n) Then
            DX_MouseDown(e)
        ElseIf down Then
            DX_MouseMove(e)
        ElseIf SlotButtonDown(n) Then
            DX_MouseUp()
        End If
        SlotButtonDown(n) = down
    End Sub

    Private Sub Form1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        DX_MouseDown(e)
    End Sub

    Private Sub Form1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        DX_MouseMove(e)
    End Sub

    Private Sub Form1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        DX_MouseUp()
    End Sub

    Private Sub Form1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        DX_MouseWheel(e.Delta)
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        DX_Resize(Me)
    End Sub

    ''' <summary>
    ''' The keys listed in Form2's help text. Arrows, Shift, Ctrl and PageUp/PageDown are polled by
    ''' the camera and vehicle code instead.
    ''' </summary>
    Friend Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.H, Keys.F1
                ' Filling the settings window is not a user edit.
                EventsAreEnabled = False
                Form2.Show()
                Form2.txt_SlotDir.NumericValueInteger = SlotDir
                Form2.txt_SlotUp.NumericValueInteger = SlotUp
                Form2.txt_SlotLbutton.NumericValueInteger = SlotLbutton
                Form2.txt_SlotRbutton.NumericValueInteger = SlotRbutton
                EventsAreEnabled = True
            Case Keys.F
                DEBUG_RunInWindow = Not DEBUG_RunInWindow
                SetFullScreen()
                Save_INI()
            Case Keys.Escape
                If Not DEBUG_RunInWindow Then
                    DEBUG_RunInWindow = True
                    SetFullScreen()
                    Save_INI()
                End If
            Case Keys.Q
                DX_ToggleQuality()
            Case Keys.S
                DX_ToggleShadows()
            Case Keys.M
                DX_ToggleViewFinalMap()
            Case Keys.C
                DX_ChangeControlType()
            Case Keys.L
                If e.Shift Then DX_ChangeLens(-100) Else DX_ChangeLens(100)
            Case Keys.P
                Bullet_Paused = Not Bullet_Paused
            Case Keys.D0 To Keys.D9
                ' Scene selection (Form2's second help box): a number picks the scene in the
                ' group, Ctrl+number the group. Digits typed in Form2's fields are not for this.
                If sender IsNot Me And Form2.Visible Then Exit Sub
                Dim n As Integer = e.KeyCode - Keys.D0
                If e.Control Then App_CurrentScene = n * 10 + App_CurrentScene Mod 10 Else App_CurrentScene = App_CurrentScene - App_CurrentScene Mod 10 + n
                App_StartScene()
                Save_INI()
        End Select
        ' The settings window shows the Debug flags as a key left them (H opens it with them), so
        ' its next click keeps them.
        If Form2.Visible Then
            EventsAreEnabled = False
            Form2.DisplayDebugParams()
            EventsAreEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Full screen or a window, as DEBUG_RunInWindow says.
    ''' </summary>
    Friend Sub SetFullScreen()
        If DEBUG_RunInWindow Then
            FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            WindowState = FormWindowState.Normal
        Else
            FormBorderStyle = Windows.Forms.FormBorderStyle.None
            WindowState = FormWindowState.Maximized
        End If
    End Sub

End Class
