' Moves settings between Form2's controls and the shared SHAD_, DEVICE_, DEBUG_, scene and slot
' variables, then applies and persists them. Each group has a Set routine that reads controls into
' the variables and a Display routine that writes the variables back into the controls. Change
' handlers apply a new value at once through Effects_Init, DX_ReinitDevice, App_StartScene or
' Form1.SetFullScreen, while the LostFocus handlers, the device handler and the shadow presets
' call Save_INI. Every handler returns early while EventsAreEnabled is False or
' Application_Closing is set, so code that fills controls must clear the flag first. The five
' shadow preset buttons overwrite all fourteen shadow variables, show them, save and reinitialise
' effects.
Partial Public Class Form2
    Inherits System.Windows.Forms.Form

    ' ==================================================================================================
    '   SHADOW BUTTONS
    ' ==================================================================================================
    Private Sub btn_ShadowDefaultsOriginalXPSM_ClickButtonArea(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btn_ShadowDefaultsOriginalXPSM.ClickButtonArea
        ' Events stay off while DisplayShadowParams below writes the controls, so any handler that
        ' checks EventsAreEnabled ignores those writes; the flag is turned back on before saving.
        EventsAreEnabled = False
        '
        SHAD_Bias = 0.01F
        ' This preset differs from Ortho only in BiasAutoRange -0.2, Coefficent 0.5 and
        ' XpsmCorrectedRotation False; the other eleven values match it.
        SHAD_BiasAutoRange = -0.2F
        SHAD_Coefficent = 0.5F
        SHAD_EpsilonW = 0.85F
        SHAD_MaxDistance = 40
        SHAD_FilterGain = 2
        SHAD_FilterType = 6
        '
        SHAD_ShadowDensity = 0.5
        ' Map sizes are held as numbers; DisplayShadowParams turns them into text such as "1024"
        ' to pick the combo entry, and SetShadowParams parses that text back.
        SHAD_ShadowMapSize = 1024
        SHAD_FinalMapSize = 512
        SHAD_XpsmCorrectedRotation = False
        SHAD_ShadowAddSmooth = True
        SHAD_HiQualityFilters = True
        SHAD_HiQualityObjects = True
        '
        DisplayShadowParams()
        EventsAreEnabled = True
        Save_INI()
        Effects_Init(True)
    End Sub
    ''' <summary>
    ''' Ortho preset: zero auto range and zero coefficient with corrected rotation on; the other
    ''' values match the XPSM preset.
    ''' </summary>
    Private Sub btn_ShadowDefaultsOrtho_ClickButtonArea(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btn_ShadowDefaultsOrtho.ClickButtonArea
        EventsAreEnabled = False
        '
        SHAD_Bias = 0.01F
        SHAD_BiasAutoRange = 0
        SHAD_Coefficent = 0.0
        SHAD_EpsilonW = 0.85F
        SHAD_MaxDistance = 40
        SHAD_FilterGain = 2
        SHAD_FilterType = 6
        '
        SHAD_ShadowDensity = 0.5
        SHAD_ShadowMapSize = 1024
        SHAD_FinalMapSize = 512
        SHAD_XpsmCorrectedRotation = True
        SHAD_ShadowAddSmooth = True
        SHAD_HiQualityFilters = True
        SHAD_HiQualityObjects = True
        '
        DisplayShadowParams()
        EventsAreEnabled = True
        Save_INI()
        Effects_Init(True)
    End Sub

    ''' <summary>
    ''' Ortho2 matches Ortho except FilterGain 1.5, FilterType 5, and ShadowAddSmooth and
    ''' HiQualityFilters turned off.
    ''' </summary>
    Private Sub btn_ShadowDefaultsOrtho2_ClickButtonArea(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btn_ShadowDefaultsOrtho2.ClickButtonArea
        EventsAreEnabled = False
        '
        SHAD_Bias = 0.01F
        SHAD_BiasAutoRange = 0
        SHAD_Coefficent = 0.0
        SHAD_EpsilonW = 0.85F
        SHAD_MaxDistance = 40
        SHAD_FilterGain = 1.5F
        SHAD_FilterType = 5
        '
        SHAD_ShadowDensity = 0.5
        SHAD_ShadowMapSize = 1024
        SHAD_FinalMapSize = 512
        SHAD_XpsmCorrectedRotation = True
        SHAD_ShadowAddSmooth = False
        SHAD_HiQualityFilters = False
        SHAD_HiQualityObjects = True
        '
        DisplayShadowParams()
        EventsAreEnabled = True
        Save_INI()
        Effects_Init(True)
    End Sub

    ''' <summary>
    ''' Fast preset halves both map sizes to 512 and 256, lowers density to 0.35, uses FilterType -1
    ''' with gain 2.5, sets Coefficent 0.08 and turns both high-quality flags off.
    ''' </summary>
    Private Sub btn_ShadowDefaultsFast_ClickButtonArea(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btn_ShadowDefaultsFast.ClickButtonArea
        EventsAreEnabled = False
        '
        SHAD_Bias = 0.01F
        SHAD_BiasAutoRange = 0
        SHAD_Coefficent = 0.08
        SHAD_EpsilonW = 0.85F
        SHAD_MaxDistance = 40
        SHAD_FilterGain = 2.5
        SHAD_FilterType = -1
        '
        SHAD_ShadowDensity = 0.35
        SHAD_ShadowMapSize = 512
        SHAD_FinalMapSize = 256
        SHAD_XpsmCorrectedRotation = True
        SHAD_ShadowAddSmooth = True
        SHAD_HiQualityFilters = False
        SHAD_HiQualityObjects = False
        '
        DisplayShadowParams()
        EventsAreEnabled = True
        Save_INI()
        Effects_Init(True)
    End Sub
    ''' <summary>
    ''' Fast2 matches Fast except FilterGain 1.5, FilterType -3 and ShadowAddSmooth off.
    ''' </summary>
    Private Sub btn_ShadowDefaultsFast2_ClickButtonArea(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btn_ShadowDefaultsFast2.ClickButtonArea
        EventsAreEnabled = False
        '
        SHAD_Bias = 0.01F
        SHAD_BiasAutoRange = 0
        SHAD_Coefficent = 0.08
        SHAD_EpsilonW = 0.85F
        SHAD_MaxDistance = 40
        SHAD_FilterGain = 1.5F
        SHAD_FilterType = -3
        '
        SHAD_ShadowDensity = 0.35
        SHAD_ShadowMapSize = 512
        SHAD_FinalMapSize = 256
        SHAD_XpsmCorrectedRotation = True
        SHAD_ShadowAddSmooth = False
        SHAD_HiQualityFilters = False
        SHAD_HiQualityObjects = False
        '
        DisplayShadowParams()
        EventsAreEnabled = True
        Save_INI()
        Effects_Init(True)
    End Sub
    ''' <summary>
    ''' Reads every shadow control into its SHAD_ variable, the inverse of DisplayShadowParams; it
    ''' does not save or reinitialise anything itself.
    ''' </summary>
    Private Sub SetShadowParams()
        SHAD_Bias = txt_Shadow_Bias.NumericValue
        SHAD_BiasAutoRange = txt_Shadow_BiasAutoRange.NumericValue
        SHAD_Coefficent = txt_Shadow_Coef.NumericValue
        SHAD_EpsilonW = txt_Shadow_EpsilonW.NumericValue
        SHAD_MaxDistance = txt_Shadow_MaxDistance.NumericValue
        SHAD_FilterGain = txt_Shadow_FilterGain.NumericValue
        SHAD_FilterType = txt_Shadow_FilterType.NumericValueInteger
        '
        SHAD_ShadowDensity = txt_Shadow_Density.NumericValue
        ' Val reads the leading number of the combo text, so "1024" gives 1024 and text with no
        ' leading digits gives 0.
        SHAD_ShadowMapSize = CInt(Val(cmb_Shadow_ShadowMapSize.Text))
        SHAD_FinalMapSize = CInt(Val(cmb_Shadow_FinalMapSize.Text))
        SHAD_XpsmCorrectedRotation = chk_XpsmCorrectedRotation.Checked
        SHAD_ShadowAddSmooth = chk_ShadowAddSmooth.Checked
        SHAD_HiQualityFilters = chk_HiQualityFilters.Checked
        SHAD_HiQualityObjects = chk_HiQualityObjects.Checked
    End Sub
    ''' <summary>
    ''' Writes the controls from the variables without touching EventsAreEnabled, so a caller that
    ''' doesn't want change handlers to react must clear the flag first, as the preset buttons do.
    ''' </summary>
    Private Sub DisplayShadowParams()
        txt_Shadow_Bias.NumericValue = SHAD_Bias
        txt_Shadow_BiasAutoRange.NumericValue = SHAD_BiasAutoRange
        txt_Shadow_Coef.NumericValue = SHAD_Coefficent
        txt_Shadow_EpsilonW.NumericValue = SHAD_EpsilonW
        txt_Shadow_MaxDistance.NumericValue = SHAD_MaxDistance
        txt_Shadow_FilterGain.NumericValue = SHAD_FilterGain
        txt_Shadow_FilterType.NumericValueInteger = SHAD_FilterType
        '
        txt_Shadow_Density.NumericValue = SHAD_ShadowDensity
        ' The size is passed as text, for example 512 becomes "512", for Combo_SetIndex_FromString
        ' to match against the combo entries.
        Combo_SetIndex_FromString(cmb_Shadow_ShadowMapSize, SHAD_ShadowMapSize.ToString)
        Combo_SetIndex_FromString(cmb_Shadow_FinalMapSize, SHAD_FinalMapSize.ToString)
        chk_XpsmCorrectedRotation.Checked = SHAD_XpsmCorrectedRotation
        chk_ShadowAddSmooth.Checked = SHAD_ShadowAddSmooth
        chk_HiQualityFilters.Checked = SHAD_HiQualityFilters
        chk_HiQualityObjects.Checked = SHAD_HiQualityObjects
    End Sub




    ' ==================================================================================================
    '   DEVICE PARAMS
    ' ==================================================================================================
    Private Sub DeviceParams_ChangedValue(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_BackBufferSize.SelectedIndexChanged, _
                                                                                                       cmb_Multisamples.SelectedIndexChanged, _
                                                                                                       chk_DeviceHardwareVertexProcessing.CheckedChanged
        ' --------------------------------------
        ' exit if events are disabled or closing
        ' --------------------------------------
        If EventsAreEnabled = False Or Application_Closing Then Return
        chk_DeviceHardwareVertexProcessing.Refresh()
        ' --------------------------
        ' set, reinit device, display
        ' --------------------------
        SetDeviceParams()
        ' SetDeviceParams must run before DX_ReinitDevice so the DEVICE_ variables already hold
        ' the new selection; afterwards the controls are refreshed from those variables and the
        ' settings are saved.
        DX_ReinitDevice()
        DisplayDeviceParams()
        Save_INI()
    End Sub
    Private Sub SetDeviceParams()
        ' Only the five listed sizes map to dimensions; any other text falls to Case Else.
        Select Case cmb_BackBufferSize.Text
            Case "512x384"
                DEVICE_BackBufferWidth = 512
                DEVICE_BackBufferHeight = 384
            Case "800x600"
                DEVICE_BackBufferWidth = 800
                DEVICE_BackBufferHeight = 600
            Case "1024x768"
                DEVICE_BackBufferWidth = 1024
                DEVICE_BackBufferHeight = 768
            Case "1280x1024"
                DEVICE_BackBufferWidth = 1280
                DEVICE_BackBufferHeight = 1024
            Case "1600x1200"
                DEVICE_BackBufferWidth = 1600
                DEVICE_BackBufferHeight = 1200
            ' Unlisted text, such as the "Screen size" entry that DisplayDeviceParams shows,
            ' stores 0 by 0, and DisplayDeviceParams maps width 0 back to "Screen size", so the
            ' choice round-trips.
            Case Else
                DEVICE_BackBufferWidth = 0
                DEVICE_BackBufferHeight = 0
        End Select
        ' Val gives the leading number of the text, for example "4" gives 4, and 0 for text
        ' without leading digits.
        DEVICE_Multisamples = CInt(Val(cmb_Multisamples.Text))
        DEVICE_HardwareVertexProcessing = chk_DeviceHardwareVertexProcessing.Checked
    End Sub
    Private Sub DisplayDeviceParams()
        'BackBufferSize
        Dim s as string
        ' Only the width is tested: width 0 shows "Screen size" whatever the height holds.
        If DEVICE_BackBufferWidth = 0 Then
            s = "Screen size"
        Else
            s = DEVICE_BackBufferWidth.ToString & "x" & DEVICE_BackBufferHeight.ToString
        End If
        Combo_SetIndex_FromString(cmb_BackBufferSize, s)
        'Multisamples
        Combo_SetIndex_FromString(cmb_Multisamples, DEVICE_Multisamples.ToString)
        'Hardware Vertex Processing
        chk_DeviceHardwareVertexProcessing.Checked = DEVICE_HardwareVertexProcessing
    End Sub

    ' ==================================================================================================
    '   WINDOWED / FULL SCREEN
    ' ==================================================================================================
    Private Sub Windowed_ChangedValue(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Windowed.CheckedChanged
        ' --------------------------------------
        ' exit if events are disabled or closing
        ' --------------------------------------
        If EventsAreEnabled = False Or Application_Closing Then Return
        ' chk_Windowed also appears in DebugParams_ChangedValue's Handles list, so a toggle runs
        ' both handlers; here the copy makes DEBUG_RunInWindow current before Form1.SetFullScreen
        ' is called.
        SetDebugParams()
        My.Forms.Form1.SetFullScreen()
    End Sub

    ' ==================================================================================================
    '   DEBUG PARAMS
    ' ==================================================================================================
    Private Sub DebugParams_ChangedValue(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_LowQuality.CheckedChanged, _
                                                                                               chk_ViewMainParams.CheckedChanged, _
                                                                                               chk_ViewShadowMap.CheckedChanged, _
                                                                                               chk_ViewFinalMap.CheckedChanged, _
                                                                                               chk_Wireframe.CheckedChanged, _
                                                                                               chk_DisableShadows.CheckedChanged, _
                                                                                               chk_DisableSounds.CheckedChanged, _
                                                                                               chk_Multithreaded.CheckedChanged, _
                                                                                               chk_ShowMovingObjects.CheckedChanged, _
                                                                                               chk_ViewDebugParams.CheckedChanged, _
                                                                                               chk_Windowed.CheckedChanged

        ' --------------------------------------
        ' exit if events are disabled or closing
        ' --------------------------------------
        If EventsAreEnabled = False Or Application_Closing Then Return
        ' Applies the change at once by reinitialising effects; saving waits for the LostFocus
        ' handler below.
        SetDebugParams()
        Effects_Init(True)
    End Sub
    ''' <summary>
    ''' Saving on LostFocus means the INI is written when the user leaves a checkbox rather than on
    ''' every toggle.
    ''' </summary>
    Private Sub DebugParams_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_LowQuality.LostFocus, _
                                                                                            chk_ViewMainParams.LostFocus, _
                                                                                            chk_ViewShadowMap.LostFocus, _
                                                                                            chk_ViewFinalMap.LostFocus, _
                                                                                            chk_Wireframe.LostFocus, _
                                                                                            chk_DisableShadows.LostFocus, _
                                                                                            chk_DisableSounds.LostFocus, _
                                                                                            chk_Multithreaded.LostFocus, _
                                                                                            chk_ShowMovingObjects.LostFocus, _
                                                                                            chk_ViewDebugParams.LostFocus, _
                                                                                            chk_Windowed.LostFocus

        ' --------------------------------------
        ' exit if events are disabled or closing
        ' --------------------------------------
        If EventsAreEnabled = False Or Application_Closing Then Return
        SetDebugParams()
        Save_INI()
    End Sub
    Private Sub SetDebugParams()
        DEBUG_ViewMainParams = chk_ViewMainParams.Checked
        DEBUG_ViewShadowMap = chk_ViewShadowMap.Checked
        DEBUG_ViewFinalMap = chk_ViewFinalMap.Checked
        DEBUG_DisableShadows = chk_DisableShadows.Checked
        DEBUG_DisableSounds = chk_DisableSounds.Checked
        ' Stored inverted: checking Low Quality sets DEBUG_HiQuality to False.
        DEBUG_HiQuality = Not chk_LowQuality.Checked
        DEBUG_DrawWireFrame = chk_Wireframe.Checked
        DEBUG_RunInWindow = chk_Windowed.Checked
        DEBUG_UseThreads = chk_Multithreaded.Checked
        DEBUG_ShowMovements = chk_ShowMovingObjects.Checked
        DEBUG_ViewDebugParams = chk_ViewDebugParams.Checked
        ' Turning the debug view off blanks both debug labels, so their last text doesn't stay on
        ' screen.
        If DEBUG_ViewDebugParams = False Then
            Label_Debug1.Text = ""
            Label_Debug2.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Inverse of SetDebugParams, including the Low Quality inversion. Setting Checked raises
    ''' CheckedChanged when the state changes, so with EventsAreEnabled True each changed box would
    ''' rerun SetDebugParams and Effects_Init; callers should clear the flag first.
    ''' </summary>
    Friend Sub DisplayDebugParams()
        chk_ViewMainParams.Checked = DEBUG_ViewMainParams
        chk_ViewShadowMap.Checked = DEBUG_ViewShadowMap
        chk_ViewFinalMap.Checked = DEBUG_ViewFinalMap
        chk_DisableShadows.Checked = DEBUG_DisableShadows
        chk_DisableSounds.Checked = DEBUG_DisableSounds
        chk_LowQuality.Checked = Not DEBUG_HiQuality
        chk_Wireframe.Checked = DEBUG_DrawWireFrame
        chk_Windowed.Checked = DEBUG_RunInWindow
        chk_Multithreaded.Checked = DEBUG_UseThreads
        chk_ShowMovingObjects.Checked = DEBUG_ShowMovements
        chk_ViewDebugParams.Checked = DEBUG_ViewDebugParams
    End Sub

    ' ==================================================================================================
    '   SCENES NUMBER AND GROUP
    ' ==================================================================================================
    Private Sub SceneParams_ChangedValue(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_SceneGroup.SelectedIndexChanged, _
                                                                                                      cmb_SceneNumber.SelectedIndexChanged

        ' --------------------------------------
        ' exit if events are disabled or closing
        ' --------------------------------------
        If EventsAreEnabled = False Or Application_Closing Then Return
        chk_DeviceHardwareVertexProcessing.Refresh()
        SetSceneParams()
        ' A new group or number restarts the scene immediately; the INI is written only on
        ' LostFocus.
        App_StartScene()
    End Sub
    Private Sub SceneParams_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_SceneGroup.LostFocus, _
                                                                                               cmb_SceneNumber.LostFocus

        ' --------------------------------------
        ' exit if events are disabled or closing
        ' --------------------------------------
        If EventsAreEnabled = False Or Application_Closing Then Return
        chk_DeviceHardwareVertexProcessing.Refresh()
        SetSceneParams()
        Save_INI()
    End Sub
    ''' <summary>
    ''' Encodes the pair as group index times ten plus number index, for example group 1 and number
    ''' 0 give 10; DisplaySceneParams decodes with \ 10 and Mod 10, which round-trips only while
    ''' number indices stay between 0 and 9.
    ''' </summary>
    Friend Sub SetSceneParams()
        App_CurrentScene = cmb_SceneGroup.SelectedIndex * 10 + _
                           cmb_SceneNumber.SelectedIndex
    End Sub
    Friend Sub DisplaySceneParams()
        ' SelectedIndex outside 0 to the item count minus one raises ArgumentOutOfRangeException.
        ' The scene number must therefore decode to a group and a number that both exist in the
        ' lists. For example, 23 gives group index 2 and number index 3.
        ' Filling the lists is not a choice of the user: with events on, the group alone would
        ' start another scene (group and the old number) before the number is set.
        Dim OldEventsAreEnabled As Boolean = EventsAreEnabled : EventsAreEnabled = False
        cmb_SceneGroup.SelectedIndex = App_CurrentScene \ 10
        cmb_SceneNumber.SelectedIndex = App_CurrentScene Mod 10
        ' Restores the previous value instead of forcing True, so a caller that had events off
        ' keeps them off.
        EventsAreEnabled = OldEventsAreEnabled
        ' The label shows the combined scene number, such as 23, not the two list indices.
        lbl_SceneNum.Text = App_CurrentScene.ToString
    End Sub


    ' ==================================================================================================
    '   SLOTS LETTERS
    ' ==================================================================================================
    Private Sub Slots_ChangedValue(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_SlotUp.TextChanged, _
                                                                                                txt_SlotLbutton.TextChanged, _
                                                                                                txt_SlotRbutton.TextChanged, _
                                                                                                txt_SlotDir.TextChanged
        ' --------------------------------------
        ' exit if events are disabled or closing
        ' --------------------------------------
        If EventsAreEnabled = False Or Application_Closing Then Return
        ' Runs on every TextChanged, so the slot variables follow each keystroke, while saving
        ' waits for LostFocus.
        SetSlots()
    End Sub
    Private Sub Slots_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_SlotUp.LostFocus, _
                                                                                            txt_SlotLbutton.LostFocus, _
                                                                                            txt_SlotRbutton.LostFocus, _
                                                                                            txt_SlotDir.LostFocus
        ' --------------------------------------
        ' exit if events are disabled or closing
        ' --------------------------------------
        If EventsAreEnabled = False Or Application_Closing Then Return
        SetSlots()
        Save_INI()
    End Sub
    ''' <summary>
    ''' Reads all four slot boxes as integers, whichever box raised the event, so every slot
    ''' variable is refreshed together.
    ''' </summary>
    Friend Sub SetSlots()
        SlotDir     = txt_SlotDir.NumericValueInteger
        SlotUp      = txt_SlotUp.NumericValueInteger
        SlotLbutton = txt_SlotLbutton.NumericValueInteger
        SlotRbutton = txt_SlotRbutton.NumericValueInteger
    End Sub

End Class
