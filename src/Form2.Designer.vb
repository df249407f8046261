<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents RichTextBox2 As System.Windows.Forms.RichTextBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_Shadow_Bias As BraviMex.MyTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txt_Shadow_Density As BraviMex.MyTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txt_Shadow_FilterGain As BraviMex.MyTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txt_Shadow_BiasAutoRange As BraviMex.MyTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txt_Shadow_FilterType As BraviMex.MyTextBox
    Friend WithEvents Label_Debug1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txt_Shadow_Coef As BraviMex.MyTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txt_Shadow_EpsilonW As BraviMex.MyTextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txt_Shadow_MaxDistance As BraviMex.MyTextBox
    Friend WithEvents cmb_Shadow_ShadowMapSize As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmb_Shadow_FinalMapSize As System.Windows.Forms.ComboBox
    Friend WithEvents chk_HiQualityFilters As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HiQualityObjects As System.Windows.Forms.CheckBox
    Friend WithEvents btn_ShadowDefaultsWarping As BraviMex.MyButton
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cmb_BackBufferSize As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cmb_Multisamples As System.Windows.Forms.ComboBox
    Friend WithEvents chk_DeviceHardwareVertexProcessing As System.Windows.Forms.CheckBox
    Friend WithEvents btn_ShadowDefaultsOrtho As BraviMex.MyButton
    Friend WithEvents btn_ShadowDefaultsFast As BraviMex.MyButton
    Friend WithEvents chk_ViewDebugParams As System.Windows.Forms.CheckBox
    Friend WithEvents chk_ViewShadowMap As System.Windows.Forms.CheckBox
    Friend WithEvents Label_Debug2 As System.Windows.Forms.Label
    Friend WithEvents chk_Test1 As System.Windows.Forms.CheckBox
    Friend WithEvents chk_ViewMainParams As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Test3 As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Test2 As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txt_LightDirection As BraviMex.MyTextBox
    Friend WithEvents chk_XpsmCorrectedRotation As System.Windows.Forms.CheckBox
    Friend WithEvents chk_ShadowAddSmooth As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents btn_ShadowDefaultsWarping3 As BraviMex.MyButton
    Friend WithEvents btn_ShadowDefaultsWarping2 As BraviMex.MyButton
    Friend WithEvents btn_ShadowDefaultsOrtho2 As BraviMex.MyButton
    Friend WithEvents btn_ShadowDefaultsOriginalXPSM As BraviMex.MyButton
    Friend WithEvents btn_ShadowDefaultsFast2 As BraviMex.MyButton
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txt_LightHeigth As BraviMex.MyTextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txt_SkyType As BraviMex.MyTextBox
    Friend WithEvents chk_ShowMovingObjects As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Wireframe As System.Windows.Forms.CheckBox
    Friend WithEvents chk_DisableSounds As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Multithreaded As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Windowed As System.Windows.Forms.CheckBox
    Friend WithEvents chk_DisableShadows As System.Windows.Forms.CheckBox
    Friend WithEvents chk_LowQuality As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cmb_SceneGroup As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents cmb_SceneNumber As System.Windows.Forms.ComboBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lbl_SceneNum As System.Windows.Forms.Label
    Friend WithEvents chk_ViewFinalMap As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents txt_SlotUp As BraviMex.MyTextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txt_SlotRbutton As BraviMex.MyTextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents txt_SlotLbutton As BraviMex.MyTextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txt_SlotDir As BraviMex.MyTextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txt_Slot8 As BraviMex.MyTextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txt_Slot7 As BraviMex.MyTextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txt_Slot6 As BraviMex.MyTextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txt_Slot5 As BraviMex.MyTextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
End Class
