' A settings window that mirrors global light, sky and shadow parameters into its input controls
' and writes edits back into those globals. On load it fills the controls from the globals. Each
' text or selection change copies the values back at once, and some changes also reapply the light
' direction or rebuild the effects. Losing focus additionally saves to the INI. The shared
' EventsAreEnabled flag makes every handler return early, so code that fills controls itself
' clears it first to avoid feeding partial values back.
Option Strict Off
Option Explicit On

Partial Public Class Form2
	Inherits System.Windows.Forms.Form 'Form
#Region "Generated"
#End Region


    ''' <summary>
    ''' Fills the controls from the current globals before any user edit can fire the change
    ''' handlers.
    ''' </summary>
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DisplayMainParams()
        DisplayShadowParams()
        DisplayDeviceParams()
        DisplayDebugParams()
        DisplaySceneParams()
    End Sub

    ''' <summary>
    ''' Unless Application_Closing is set, closing only hides the window so it can be shown again.
    ''' On a Windows shutdown the close is not cancelled, so shutdown is not blocked.
    ''' </summary>
    Private Sub Form2_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not Application_Closing Then
            Me.Hide()
            If e.CloseReason = CloseReason.WindowsShutDown Then Exit Sub
            e.Cancel = True
        End If
    End Sub


    ''' <summary>
    ''' Key routing: F1 and H hide the window. Escape closes it when visible, which FormClosing
    ''' turns into a hide. Every other key, and Escape while hidden, goes to Form1's handler, so its
    ''' shortcuts still work while this window has focus.
    ''' </summary>
    Private Sub Form2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1, Keys.H
                If Me.Visible Then Me.Hide()

            Case Keys.Escape
                If Me.Visible Then
                    Me.Close()
                Else
                    Form1.Focus()
                    Form1.Form1_KeyDown(sender, e)
                End If

            Case Else
                Form1.Form1_KeyDown(sender, e)
        End Select
    End Sub


#Region "Main Params"
    '===============================================================================================

    Private Sub MainParams_ChangedValue(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_LightDirection.TextChanged, txt_LightHeigth.TextChanged
        If Not EventsAreEnabled Or Application_Closing Then Exit Sub

        ' Wraps the direction into -180..180 with one step per side; for example 200 becomes -160
        ' and -190 becomes 170.
        If txt_LightDirection.NumericValue > 180 Then txt_LightDirection.NumericValue -= 360
        If txt_LightDirection.NumericValue < -180 Then txt_LightDirection.NumericValue += 360
        SetMainParams()

        ' aggiorna la posizione della luce
        DX_SetLightDirection()

        ' aggiorna la visualizzazione
        ExecFromTimer()
    End Sub

    Private Sub SkyType_ChangedValue(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_SkyType.TextChanged
        If Not EventsAreEnabled Or Application_Closing Then Exit Sub
        ' The sky type change reloads the ambient map and then resets the light height for known
        ' types only (0 gives 20, 1 gives 60). Other values keep the current height.
        ' DisplayMainParams then pushes the new height into its text box.
        DX_SkyType = txt_SkyType.NumericValueInteger
        DX_LoadAmbientMap()
        ' 0 = DD    20.0 ' 1 = Cloud  60.0
        Select Case DX_SkyType
            Case 0 : DX_LightHeight = 20.0
            Case 1 : DX_LightHeight = 60.0
        End Select
        DisplayMainParams()
        DX_SetLightDirection()
    End Sub

    ''' <summary>
    ''' Keystroke changes only update the globals; the INI is written here, once the field is left.
    ''' </summary>
    Private Sub MainParams_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_LightDirection.LostFocus, txt_LightHeigth.LostFocus, txt_SkyType.LostFocus
        If Not EventsAreEnabled Or Application_Closing Then Exit Sub
        ' carica le proprietà
        SetMainParams()
        ' salva nell'INI
        Save_INI()
    End Sub

    ''' <summary>
    ''' Copies the controls into the globals; it is the inverse of DisplayMainParams.
    ''' </summary>
    Private Sub SetMainParams()
        DX_LightDirection = txt_LightDirection.NumericValue
        DX_LightHeight = txt_LightHeigth.NumericValue
        DX_SkyType = txt_SkyType.NumericValueInteger
    End Sub

    Private Sub DisplayMainParams()
        txt_LightDirection.NumericValue = DX_LightDirection
        txt_LightHeigth.NumericValue = DX_LightHeight
        txt_SkyType.NumericValue = DX_SkyType
    End Sub
    '===============================================================================================
#End Region

#Region "Shadow Params"
    '===============================================================================================

    Private Sub cmb_ShadowMapSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_Shadow_ShadowMapSize.SelectedIndexChanged
        ' Map size changes copy the values and then rebuild the effects with Effects_Init(True).
        ' Plain numeric shadow fields only update the globals.
        If Not EventsAreEnabled Or Application_Closing Then Exit Sub
        SetShadowParams()
        Effects_Init(True)
    End Sub

    Private Sub cmb_FinalMapSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_Shadow_FinalMapSize.SelectedIndexChanged
        If Not EventsAreEnabled Or Application_Closing Then Exit Sub
        SetShadowParams()
        Effects_Init(True)
    End Sub

    ''' <summary>
    ''' CheckedChanged on this box is also handled by ShadowParams_ChangedValue, so both run. This
    ''' handler adds the effects rebuild.
    ''' </summary>
    Private Sub chk_HiQualityFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HiQualityFilters.CheckedChanged
        If Not EventsAreEnabled Or Application_Closing Then Exit Sub
        SetShadowParams()
        Effects_Init(True)
    End Sub

    Private Sub ShadowParams_ChangedValue(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    txt_Shadow_Bias.TextChanged, txt_Shadow_Density.TextChanged, txt_Shadow_FilterGain.TextChanged, _
    txt_Shadow_BiasAutoRange.TextChanged, txt_Shadow_FilterType.TextChanged, txt_Shadow_Coef.TextChanged, _
    txt_Shadow_EpsilonW.TextChanged, txt_Shadow_MaxDistance.TextChanged, chk_HiQualityFilters.CheckedChanged, _
    chk_HiQualityObjects.CheckedChanged, chk_XpsmCorrectedRotation.CheckedChanged, _
    chk_ShadowAddSmooth.CheckedChanged
        ' Only refreshes the globals; no effects rebuild happens for these fields.
        If Not EventsAreEnabled Or Application_Closing Then Exit Sub
        SetShadowParams()
    End Sub

    Private Sub ShadowParams_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    txt_Shadow_Bias.LostFocus, txt_Shadow_Density.LostFocus, txt_Shadow_FilterGain.LostFocus, _
    txt_Shadow_BiasAutoRange.LostFocus, txt_Shadow_FilterType.LostFocus, txt_Shadow_Coef.LostFocus, _
    txt_Shadow_EpsilonW.LostFocus, txt_Shadow_MaxDistance.LostFocus, _
    cmb_Shadow_ShadowMapSize.LostFocus, cmb_Shadow_FinalMapSize.LostFocus, _
    chk_HiQualityFilters.LostFocus, chk_HiQualityObjects.LostFocus, _
    chk_XpsmCorrectedRotation.LostFocus, chk_ShadowAddSmooth.LostFocus
        ' Commits and saves the shadow values when any shadow control loses focus, including the
        ' combos and check boxes.
        If Not EventsAreEnabled Or Application_Closing Then Exit Sub
        SetShadowParams()
        Save_INI()
    End Sub

    Private Sub btn_ShadowDefaultsWarping_ClickButtonArea(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btn_ShadowDefaultsWarping.ClickButtonArea
        ' Events stay off while DisplayShadowParams fills the controls. Otherwise each control
        ' change would copy half-updated values back and trigger a rebuild. Saving and a single
        ' rebuild follow once events are on again.
        EventsAreEnabled = False
        SHAD_Bias = 0.01
        SHAD_BiasAutoRange = 0.0

        SHAD_Coefficent = 0.5
        SHAD_EpsilonW = 0.85
        SHAD_MaxDistance = 40.0

        SHAD_FilterGain = 2.0
        SHAD_FilterType = 6
        SHAD_ShadowDensity = 0.5

        SHAD_ShadowMapSize = 1024
        SHAD_FinalMapSize = 512
        SHAD_XpsmCorrectedRotation = True
        SHAD_ShadowAddSmooth = True
        SHAD_HiQualityFilters = True
        SHAD_HiQualityObjects = True
        DisplayShadowParams()
        EventsAreEnabled = True
        Save_INI()
        Effects_Init(True)
    End Sub

    Private Sub btn_ShadowDefaultsWarping2_ClickButtonArea(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btn_ShadowDefaultsWarping2.ClickButtonArea
        ' Same preset as the first button except FilterType is 5 instead of 6.
        EventsAreEnabled = False
        SHAD_Bias = 0.01
        SHAD_BiasAutoRange = 0.0

        SHAD_Coefficent = 0.5
        SHAD_EpsilonW = 0.85
        SHAD_MaxDistance = 40.0

        SHAD_FilterGain = 2.0
        SHAD_FilterType = 5
        SHAD_ShadowDensity = 0.5

        SHAD_ShadowMapSize = 1024
        SHAD_FinalMapSize = 512
        SHAD_XpsmCorrectedRotation = True
        SHAD_ShadowAddSmooth = True
        SHAD_HiQualityFilters = True
        SHAD_HiQualityObjects = True
        DisplayShadowParams()
        EventsAreEnabled = True
        Save_INI()
        Effects_Init(True)
    End Sub

    Private Sub btn_ShadowDefaultsWarping3_ClickButtonArea(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btn_ShadowDefaultsWarping3.ClickButtonArea
        ' Same preset as the first button except FilterGain is 1.0 and ShadowAddSmooth is False.
        EventsAreEnabled = False
        SHAD_Bias = 0.01
        SHAD_BiasAutoRange = 0.0

        SHAD_Coefficent = 0.5
        SHAD_EpsilonW = 0.85
        SHAD_MaxDistance = 40.0

        SHAD_FilterGain = 1.0
        SHAD_FilterType = 6
        SHAD_ShadowDensity = 0.5

        SHAD_ShadowMapSize = 1024
        SHAD_FinalMapSize = 512
        SHAD_XpsmCorrectedRotation = True
        SHAD_ShadowAddSmooth = False
        SHAD_HiQualityFilters = True
        SHAD_HiQualityObjects = True
        DisplayShadowParams()
        EventsAreEnabled = True
        ' The INI is written directly here, because filling the controls with events disabled does
        ' not go through the LostFocus save path.
        Save_INI()
        Effects_Init(True)
    End Sub

    '===============================================================================================
#End Region


End Class
