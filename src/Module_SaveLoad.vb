Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Reflection

''' <summary>
''' The settings file: every value the program keeps in its module variables, one "Name=Value"
''' line each, in BraviMex.ini beside the exe. Lines that are missing or unreadable keep the
''' defaults that the modules declare.
''' </summary>
Module Module_SaveLoad

    ''' <summary>
    ''' False while code fills Form2's controls, so its handlers do not take those writes for user
    ''' edits. Form1 turns it on once the program has started.
    ''' </summary>
    Friend EventsAreEnabled As Boolean = False

    Private ReadOnly SettingNames() As String = { _
        "DirectX_Drawings.DX_LightDirection", "DirectX_Drawings.DX_LightHeight", "DirectX_Drawings.DX_SkyType", _
        "DirectX_Effects.SHAD_Bias", "DirectX_Effects.SHAD_BiasAutoRange", "DirectX_Effects.SHAD_Coefficent", _
        "DirectX_Effects.SHAD_EpsilonW", "DirectX_Effects.SHAD_MaxDistance", "DirectX_Effects.SHAD_FilterGain", _
        "DirectX_Effects.SHAD_FilterType", "DirectX_Effects.SHAD_ShadowDensity", "DirectX_Effects.SHAD_ShadowMapSize", _
        "DirectX_Effects.SHAD_FinalMapSize", "DirectX_Effects.SHAD_XpsmCorrectedRotation", "DirectX_Effects.SHAD_ShadowAddSmooth", _
        "DirectX_Effects.SHAD_HiQualityFilters", "DirectX_Effects.SHAD_HiQualityObjects", _
        "DirectX.DEVICE_BackBufferWidth", "DirectX.DEVICE_BackBufferHeight", "DirectX.DEVICE_Multisamples", _
        "DirectX.DEVICE_HardwareVertexProcessing", _
        "DirectX.DEBUG_ViewMainParams", "DirectX.DEBUG_ViewShadowMap", "DirectX.DEBUG_ViewFinalMap", _
        "DirectX.DEBUG_DisableShadows", "DirectX.DEBUG_DisableSounds", "DirectX.DEBUG_HiQuality", _
        "DirectX.DEBUG_DrawWireFrame", "DirectX.DEBUG_RunInWindow", "DirectX.DEBUG_UseThreads", _
        "DirectX.DEBUG_ShowMovements", "DirectX.DEBUG_ViewDebugParams", _
        "App.App_CurrentScene", "App.SlotDir", "App.SlotUp", "App.SlotLbutton", "App.SlotRbutton"}

    Friend Function INI_FileName() As String
        Return System.IO.Path.Combine(Application.StartupPath, "BraviMex.ini")
    End Function

    ' The module variable behind "Module.Name".
    Private Function SettingField(ByVal name As String) As FieldInfo
        Dim parts() As String = name.Split("."c)
        Return GetType(Module_SaveLoad).Assembly.GetType("BraviMex." & parts(0)).GetField(parts(1), BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
    End Function

    Friend Sub Save_INI()
        Dim sb As New System.Text.StringBuilder("[BraviMex]" & vbCrLf)
        For Each name As String In SettingNames
            sb.Append(name.Split("."c)(1) & "=" & Convert.ToString(SettingField(name).GetValue(Nothing), CultureInfo.InvariantCulture) & vbCrLf)
        Next
        Try
            System.IO.File.WriteAllText(INI_FileName, sb.ToString)
        Catch ex As Exception
            ' A read-only folder only loses the settings.
            Debug.WriteLine("Save_INI: " & ex.Message)
        End Try
    End Sub

    Friend Sub Load_INI()
        If Not System.IO.File.Exists(INI_FileName) Then Exit Sub
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each line As String In System.IO.File.ReadAllLines(INI_FileName)
            Dim eq As Integer = line.IndexOf("="c)
            If eq > 0 Then values(line.Substring(0, eq).Trim) = line.Substring(eq + 1).Trim
        Next
        For Each name As String In SettingNames
            Dim value As String = Nothing
            If Not values.TryGetValue(name.Split("."c)(1), value) Then Continue For
            Dim field As FieldInfo = SettingField(name)
            Try
                field.SetValue(Nothing, Convert.ChangeType(value, field.FieldType, CultureInfo.InvariantCulture))
            Catch ex As Exception
                ' An unreadable value keeps its default.
            End Try
        Next
    End Sub

End Module
