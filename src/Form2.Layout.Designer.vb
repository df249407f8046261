Partial Class Form2
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata mediante l'utilizzo di Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form2))
        Dim DesignerRectTracker1 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim cBlendItems1 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim cBlendItems2 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim DesignerRectTracker2 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim DesignerRectTracker3 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim cBlendItems3 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim cBlendItems4 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim DesignerRectTracker4 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim DesignerRectTracker5 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim cBlendItems5 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim cBlendItems6 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim DesignerRectTracker6 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim DesignerRectTracker7 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim cBlendItems7 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim cBlendItems8 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim DesignerRectTracker8 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim DesignerRectTracker9 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim cBlendItems9 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim cBlendItems10 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim DesignerRectTracker10 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim DesignerRectTracker11 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim cBlendItems11 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim cBlendItems12 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim DesignerRectTracker12 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim DesignerRectTracker13 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim cBlendItems13 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim cBlendItems14 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim DesignerRectTracker14 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim DesignerRectTracker15 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Dim cBlendItems15 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim cBlendItems16 As BraviMex.cBlendItems = New BraviMex.cBlendItems
        Dim DesignerRectTracker16 As BraviMex.DesignerRectTracker = New BraviMex.DesignerRectTracker
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.RichTextBox2 = New System.Windows.Forms.RichTextBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.btn_ShadowDefaultsFast2 = New BraviMex.MyButton
        Me.btn_ShadowDefaultsOrtho2 = New BraviMex.MyButton
        Me.btn_ShadowDefaultsOriginalXPSM = New BraviMex.MyButton
        Me.btn_ShadowDefaultsWarping3 = New BraviMex.MyButton
        Me.btn_ShadowDefaultsWarping2 = New BraviMex.MyButton
        Me.chk_XpsmCorrectedRotation = New System.Windows.Forms.CheckBox
        Me.chk_ShadowAddSmooth = New System.Windows.Forms.CheckBox
        Me.btn_ShadowDefaultsFast = New BraviMex.MyButton
        Me.btn_ShadowDefaultsOrtho = New BraviMex.MyButton
        Me.btn_ShadowDefaultsWarping = New BraviMex.MyButton
        Me.chk_HiQualityObjects = New System.Windows.Forms.CheckBox
        Me.chk_HiQualityFilters = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.cmb_Shadow_FinalMapSize = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.cmb_Shadow_ShadowMapSize = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txt_Shadow_MaxDistance = New BraviMex.MyTextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txt_Shadow_EpsilonW = New BraviMex.MyTextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txt_Shadow_Coef = New BraviMex.MyTextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txt_Shadow_FilterType = New BraviMex.MyTextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txt_Shadow_BiasAutoRange = New BraviMex.MyTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txt_Shadow_FilterGain = New BraviMex.MyTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txt_Shadow_Density = New BraviMex.MyTextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txt_Shadow_Bias = New BraviMex.MyTextBox
        Me.Label_Debug1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chk_ViewFinalMap = New System.Windows.Forms.CheckBox
        Me.chk_LowQuality = New System.Windows.Forms.CheckBox
        Me.chk_Multithreaded = New System.Windows.Forms.CheckBox
        Me.chk_Windowed = New System.Windows.Forms.CheckBox
        Me.chk_DisableShadows = New System.Windows.Forms.CheckBox
        Me.chk_ShowMovingObjects = New System.Windows.Forms.CheckBox
        Me.chk_Wireframe = New System.Windows.Forms.CheckBox
        Me.chk_DisableSounds = New System.Windows.Forms.CheckBox
        Me.chk_Test3 = New System.Windows.Forms.CheckBox
        Me.chk_Test2 = New System.Windows.Forms.CheckBox
        Me.chk_ViewMainParams = New System.Windows.Forms.CheckBox
        Me.chk_Test1 = New System.Windows.Forms.CheckBox
        Me.Label_Debug2 = New System.Windows.Forms.Label
        Me.chk_ViewDebugParams = New System.Windows.Forms.CheckBox
        Me.chk_ViewShadowMap = New System.Windows.Forms.CheckBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.txt_LightDirection = New BraviMex.MyTextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.chk_DeviceHardwareVertexProcessing = New System.Windows.Forms.CheckBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.cmb_Multisamples = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.cmb_BackBufferSize = New System.Windows.Forms.ComboBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.txt_SkyType = New BraviMex.MyTextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.txt_LightHeigth = New BraviMex.MyTextBox
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.lbl_SceneNum = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.cmb_SceneNumber = New System.Windows.Forms.ComboBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.cmb_SceneGroup = New System.Windows.Forms.ComboBox
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.txt_SlotUp = New BraviMex.MyTextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.txt_Slot8 = New BraviMex.MyTextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.txt_Slot7 = New BraviMex.MyTextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.txt_Slot6 = New BraviMex.MyTextBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.txt_Slot5 = New BraviMex.MyTextBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.txt_SlotRbutton = New BraviMex.MyTextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.txt_SlotLbutton = New BraviMex.MyTextBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.txt_SlotDir = New BraviMex.MyTextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.SuspendLayout()
        '
        'RichTextBox1
        '
        Me.RichTextBox1.AcceptsTab = True
        Me.RichTextBox1.BackColor = System.Drawing.Color.White
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox1.Location = New System.Drawing.Point(11, 24)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(340, 352)
        Me.RichTextBox1.TabIndex = 42
        Me.RichTextBox1.TabStop = False
        Me.RichTextBox1.Text = resources.GetString("RichTextBox1.Text")
        '
        'RichTextBox2
        '
        Me.RichTextBox2.BackColor = System.Drawing.Color.White
        Me.RichTextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox2.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox2.Location = New System.Drawing.Point(10, 122)
        Me.RichTextBox2.Name = "RichTextBox2"
        Me.RichTextBox2.ReadOnly = True
        Me.RichTextBox2.Size = New System.Drawing.Size(208, 67)
        Me.RichTextBox2.TabIndex = 41
        Me.RichTextBox2.TabStop = False
        Me.RichTextBox2.Text = "  Selection with keys" & Global.Microsoft.VisualBasic.ChrW(10) & " --------------------------" & Global.Microsoft.VisualBasic.ChrW(10) & "  groups: numbers + CTRL" & Global.Microsoft.VisualBasic.ChrW(10) & "  scenes:" & _
            " numbers"
        '
        'GroupBox5
        '
        Me.GroupBox5.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.GroupBox5.Controls.Add(Me.btn_ShadowDefaultsFast2)
        Me.GroupBox5.Controls.Add(Me.btn_ShadowDefaultsOrtho2)
        Me.GroupBox5.Controls.Add(Me.btn_ShadowDefaultsOriginalXPSM)
        Me.GroupBox5.Controls.Add(Me.btn_ShadowDefaultsWarping3)
        Me.GroupBox5.Controls.Add(Me.btn_ShadowDefaultsWarping2)
        Me.GroupBox5.Controls.Add(Me.chk_XpsmCorrectedRotation)
        Me.GroupBox5.Controls.Add(Me.chk_ShadowAddSmooth)
        Me.GroupBox5.Controls.Add(Me.btn_ShadowDefaultsFast)
        Me.GroupBox5.Controls.Add(Me.btn_ShadowDefaultsOrtho)
        Me.GroupBox5.Controls.Add(Me.btn_ShadowDefaultsWarping)
        Me.GroupBox5.Controls.Add(Me.chk_HiQualityObjects)
        Me.GroupBox5.Controls.Add(Me.chk_HiQualityFilters)
        Me.GroupBox5.Controls.Add(Me.Label10)
        Me.GroupBox5.Controls.Add(Me.cmb_Shadow_FinalMapSize)
        Me.GroupBox5.Controls.Add(Me.Label9)
        Me.GroupBox5.Controls.Add(Me.cmb_Shadow_ShadowMapSize)
        Me.GroupBox5.Controls.Add(Me.Label8)
        Me.GroupBox5.Controls.Add(Me.txt_Shadow_MaxDistance)
        Me.GroupBox5.Controls.Add(Me.Label7)
        Me.GroupBox5.Controls.Add(Me.txt_Shadow_EpsilonW)
        Me.GroupBox5.Controls.Add(Me.Label6)
        Me.GroupBox5.Controls.Add(Me.txt_Shadow_Coef)
        Me.GroupBox5.Controls.Add(Me.Label5)
        Me.GroupBox5.Controls.Add(Me.txt_Shadow_FilterType)
        Me.GroupBox5.Controls.Add(Me.Label4)
        Me.GroupBox5.Controls.Add(Me.txt_Shadow_BiasAutoRange)
        Me.GroupBox5.Controls.Add(Me.Label3)
        Me.GroupBox5.Controls.Add(Me.txt_Shadow_FilterGain)
        Me.GroupBox5.Controls.Add(Me.Label2)
        Me.GroupBox5.Controls.Add(Me.txt_Shadow_Density)
        Me.GroupBox5.Controls.Add(Me.Label1)
        Me.GroupBox5.Controls.Add(Me.txt_Shadow_Bias)
        Me.GroupBox5.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.GroupBox5.Location = New System.Drawing.Point(10, 112)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(233, 487)
        Me.GroupBox5.TabIndex = 102
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Shadow controls"
        '
        'btn_ShadowDefaultsFast2
        '
        Me.btn_ShadowDefaultsFast2.BorderColor = System.Drawing.Color.DimGray
        DesignerRectTracker1.IsActive = False
        DesignerRectTracker1.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker1.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsFast2.CenterPtTracker = DesignerRectTracker1
        cBlendItems1.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(140, Byte), Integer))}
        cBlendItems1.iPoint = New Single() {0.0!, 0.5017921!, 1.0!}
        Me.btn_ShadowDefaultsFast2.ColorFillBlend = cBlendItems1
        cBlendItems2.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))}
        cBlendItems2.iPoint = New Single() {0.0!, 0.3309608!, 1.0!}
        Me.btn_ShadowDefaultsFast2.ColorFillBlendChecked = cBlendItems2
        Me.btn_ShadowDefaultsFast2.ColorFillSolid = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsFast2.ColorFillSolidChecked = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsFast2.Corners.All = CType(6, Short)
        Me.btn_ShadowDefaultsFast2.Corners.LowerLeft = CType(6, Short)
        Me.btn_ShadowDefaultsFast2.Corners.LowerRight = CType(6, Short)
        Me.btn_ShadowDefaultsFast2.Corners.UpperLeft = CType(6, Short)
        Me.btn_ShadowDefaultsFast2.Corners.UpperRight = CType(6, Short)
        Me.btn_ShadowDefaultsFast2.DimFactorOver = 30
        Me.btn_ShadowDefaultsFast2.FillType = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsFast2.FillTypeChecked = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsFast2.FocalPoints.CenterPtX = 0.2916667!
        Me.btn_ShadowDefaultsFast2.FocalPoints.CenterPtY = 0.6666667!
        Me.btn_ShadowDefaultsFast2.FocalPoints.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsFast2.FocalPoints.FocusPtY = 0.0!
        Me.btn_ShadowDefaultsFast2.FocalPointsChecked.CenterPtX = 0.5!
        Me.btn_ShadowDefaultsFast2.FocalPointsChecked.CenterPtY = 0.5!
        Me.btn_ShadowDefaultsFast2.FocalPointsChecked.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsFast2.FocalPointsChecked.FocusPtY = 0.0!
        DesignerRectTracker2.IsActive = False
        DesignerRectTracker2.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker2.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsFast2.FocusPtTracker = DesignerRectTracker2
        Me.btn_ShadowDefaultsFast2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_ShadowDefaultsFast2.Image = Nothing
        Me.btn_ShadowDefaultsFast2.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsFast2.ImageIndex = 0
        Me.btn_ShadowDefaultsFast2.ImageSize = New System.Drawing.Size(16, 16)
        Me.btn_ShadowDefaultsFast2.Location = New System.Drawing.Point(119, 449)
        Me.btn_ShadowDefaultsFast2.Name = "btn_ShadowDefaultsFast2"
        Me.btn_ShadowDefaultsFast2.Shape = BraviMex.MyButton.eShape.Rectangle
        Me.btn_ShadowDefaultsFast2.SideImage = Nothing
        Me.btn_ShadowDefaultsFast2.SideImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsFast2.SideImageSize = New System.Drawing.Size(32, 32)
        Me.btn_ShadowDefaultsFast2.Size = New System.Drawing.Size(96, 21)
        Me.btn_ShadowDefaultsFast2.TabIndex = 189
        Me.btn_ShadowDefaultsFast2.Text = "Fast 2"
        Me.btn_ShadowDefaultsFast2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsFast2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btn_ShadowDefaultsFast2.TextMargin = New System.Windows.Forms.Padding(0)
        Me.btn_ShadowDefaultsFast2.TextShadow = System.Drawing.Color.Transparent
        '
        'btn_ShadowDefaultsOrtho2
        '
        Me.btn_ShadowDefaultsOrtho2.BorderColor = System.Drawing.Color.DimGray
        DesignerRectTracker3.IsActive = False
        DesignerRectTracker3.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker3.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsOrtho2.CenterPtTracker = DesignerRectTracker3
        cBlendItems3.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(140, Byte), Integer))}
        cBlendItems3.iPoint = New Single() {0.0!, 0.5017921!, 1.0!}
        Me.btn_ShadowDefaultsOrtho2.ColorFillBlend = cBlendItems3
        cBlendItems4.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))}
        cBlendItems4.iPoint = New Single() {0.0!, 0.3309608!, 1.0!}
        Me.btn_ShadowDefaultsOrtho2.ColorFillBlendChecked = cBlendItems4
        Me.btn_ShadowDefaultsOrtho2.ColorFillSolid = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsOrtho2.ColorFillSolidChecked = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsOrtho2.Corners.All = CType(6, Short)
        Me.btn_ShadowDefaultsOrtho2.Corners.LowerLeft = CType(6, Short)
        Me.btn_ShadowDefaultsOrtho2.Corners.LowerRight = CType(6, Short)
        Me.btn_ShadowDefaultsOrtho2.Corners.UpperLeft = CType(6, Short)
        Me.btn_ShadowDefaultsOrtho2.Corners.UpperRight = CType(6, Short)
        Me.btn_ShadowDefaultsOrtho2.DimFactorOver = 30
        Me.btn_ShadowDefaultsOrtho2.FillType = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsOrtho2.FillTypeChecked = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsOrtho2.FocalPoints.CenterPtX = 0.3020833!
        Me.btn_ShadowDefaultsOrtho2.FocalPoints.CenterPtY = 0.3333333!
        Me.btn_ShadowDefaultsOrtho2.FocalPoints.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsOrtho2.FocalPoints.FocusPtY = 0.0!
        Me.btn_ShadowDefaultsOrtho2.FocalPointsChecked.CenterPtX = 0.5!
        Me.btn_ShadowDefaultsOrtho2.FocalPointsChecked.CenterPtY = 0.5!
        Me.btn_ShadowDefaultsOrtho2.FocalPointsChecked.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsOrtho2.FocalPointsChecked.FocusPtY = 0.0!
        DesignerRectTracker4.IsActive = False
        DesignerRectTracker4.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker4.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsOrtho2.FocusPtTracker = DesignerRectTracker4
        Me.btn_ShadowDefaultsOrtho2.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btn_ShadowDefaultsOrtho2.Image = Nothing
        Me.btn_ShadowDefaultsOrtho2.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsOrtho2.ImageIndex = 0
        Me.btn_ShadowDefaultsOrtho2.ImageSize = New System.Drawing.Size(16, 16)
        Me.btn_ShadowDefaultsOrtho2.Location = New System.Drawing.Point(119, 399)
        Me.btn_ShadowDefaultsOrtho2.Name = "btn_ShadowDefaultsOrtho2"
        Me.btn_ShadowDefaultsOrtho2.Shape = BraviMex.MyButton.eShape.Rectangle
        Me.btn_ShadowDefaultsOrtho2.SideImage = Nothing
        Me.btn_ShadowDefaultsOrtho2.SideImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsOrtho2.SideImageSize = New System.Drawing.Size(32, 32)
        Me.btn_ShadowDefaultsOrtho2.Size = New System.Drawing.Size(96, 21)
        Me.btn_ShadowDefaultsOrtho2.TabIndex = 188
        Me.btn_ShadowDefaultsOrtho2.Text = "Ortho 2"
        Me.btn_ShadowDefaultsOrtho2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsOrtho2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btn_ShadowDefaultsOrtho2.TextMargin = New System.Windows.Forms.Padding(0)
        Me.btn_ShadowDefaultsOrtho2.TextShadow = System.Drawing.Color.Transparent
        '
        'btn_ShadowDefaultsOriginalXPSM
        '
        Me.btn_ShadowDefaultsOriginalXPSM.BorderColor = System.Drawing.Color.DimGray
        DesignerRectTracker5.IsActive = False
        DesignerRectTracker5.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker5.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsOriginalXPSM.CenterPtTracker = DesignerRectTracker5
        cBlendItems5.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(140, Byte), Integer))}
        cBlendItems5.iPoint = New Single() {0.0!, 0.5017921!, 1.0!}
        Me.btn_ShadowDefaultsOriginalXPSM.ColorFillBlend = cBlendItems5
        cBlendItems6.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))}
        cBlendItems6.iPoint = New Single() {0.0!, 0.3309608!, 1.0!}
        Me.btn_ShadowDefaultsOriginalXPSM.ColorFillBlendChecked = cBlendItems6
        Me.btn_ShadowDefaultsOriginalXPSM.ColorFillSolid = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsOriginalXPSM.ColorFillSolidChecked = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsOriginalXPSM.Corners.All = CType(6, Short)
        Me.btn_ShadowDefaultsOriginalXPSM.Corners.LowerLeft = CType(6, Short)
        Me.btn_ShadowDefaultsOriginalXPSM.Corners.LowerRight = CType(6, Short)
        Me.btn_ShadowDefaultsOriginalXPSM.Corners.UpperLeft = CType(6, Short)
        Me.btn_ShadowDefaultsOriginalXPSM.Corners.UpperRight = CType(6, Short)
        Me.btn_ShadowDefaultsOriginalXPSM.DimFactorOver = 30
        Me.btn_ShadowDefaultsOriginalXPSM.FillType = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsOriginalXPSM.FillTypeChecked = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsOriginalXPSM.FocalPoints.CenterPtX = 0.2871287!
        Me.btn_ShadowDefaultsOriginalXPSM.FocalPoints.CenterPtY = 0.5416667!
        Me.btn_ShadowDefaultsOriginalXPSM.FocalPoints.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsOriginalXPSM.FocalPoints.FocusPtY = 0.0!
        Me.btn_ShadowDefaultsOriginalXPSM.FocalPointsChecked.CenterPtX = 0.5!
        Me.btn_ShadowDefaultsOriginalXPSM.FocalPointsChecked.CenterPtY = 0.5!
        Me.btn_ShadowDefaultsOriginalXPSM.FocalPointsChecked.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsOriginalXPSM.FocalPointsChecked.FocusPtY = 0.0!
        DesignerRectTracker6.IsActive = False
        DesignerRectTracker6.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker6.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsOriginalXPSM.FocusPtTracker = DesignerRectTracker6
        Me.btn_ShadowDefaultsOriginalXPSM.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_ShadowDefaultsOriginalXPSM.Image = Nothing
        Me.btn_ShadowDefaultsOriginalXPSM.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsOriginalXPSM.ImageIndex = 0
        Me.btn_ShadowDefaultsOriginalXPSM.ImageSize = New System.Drawing.Size(16, 16)
        Me.btn_ShadowDefaultsOriginalXPSM.Location = New System.Drawing.Point(15, 449)
        Me.btn_ShadowDefaultsOriginalXPSM.Name = "btn_ShadowDefaultsOriginalXPSM"
        Me.btn_ShadowDefaultsOriginalXPSM.Shape = BraviMex.MyButton.eShape.Rectangle
        Me.btn_ShadowDefaultsOriginalXPSM.SideImage = Nothing
        Me.btn_ShadowDefaultsOriginalXPSM.SideImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsOriginalXPSM.SideImageSize = New System.Drawing.Size(32, 32)
        Me.btn_ShadowDefaultsOriginalXPSM.Size = New System.Drawing.Size(96, 21)
        Me.btn_ShadowDefaultsOriginalXPSM.TabIndex = 187
        Me.btn_ShadowDefaultsOriginalXPSM.Text = "Original XPSM"
        Me.btn_ShadowDefaultsOriginalXPSM.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsOriginalXPSM.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btn_ShadowDefaultsOriginalXPSM.TextMargin = New System.Windows.Forms.Padding(0)
        Me.btn_ShadowDefaultsOriginalXPSM.TextShadow = System.Drawing.Color.Transparent
        '
        'btn_ShadowDefaultsWarping3
        '
        Me.btn_ShadowDefaultsWarping3.BorderColor = System.Drawing.Color.DimGray
        DesignerRectTracker7.IsActive = False
        DesignerRectTracker7.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker7.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsWarping3.CenterPtTracker = DesignerRectTracker7
        cBlendItems7.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(140, Byte), Integer))}
        cBlendItems7.iPoint = New Single() {0.0!, 0.5017921!, 1.0!}
        Me.btn_ShadowDefaultsWarping3.ColorFillBlend = cBlendItems7
        cBlendItems8.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))}
        cBlendItems8.iPoint = New Single() {0.0!, 0.3309608!, 1.0!}
        Me.btn_ShadowDefaultsWarping3.ColorFillBlendChecked = cBlendItems8
        Me.btn_ShadowDefaultsWarping3.ColorFillSolid = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsWarping3.ColorFillSolidChecked = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsWarping3.Corners.All = CType(6, Short)
        Me.btn_ShadowDefaultsWarping3.Corners.LowerLeft = CType(6, Short)
        Me.btn_ShadowDefaultsWarping3.Corners.LowerRight = CType(6, Short)
        Me.btn_ShadowDefaultsWarping3.Corners.UpperLeft = CType(6, Short)
        Me.btn_ShadowDefaultsWarping3.Corners.UpperRight = CType(6, Short)
        Me.btn_ShadowDefaultsWarping3.DimFactorOver = 30
        Me.btn_ShadowDefaultsWarping3.FillType = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsWarping3.FillTypeChecked = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsWarping3.FocalPoints.CenterPtX = 0.2871287!
        Me.btn_ShadowDefaultsWarping3.FocalPoints.CenterPtY = 0.5416667!
        Me.btn_ShadowDefaultsWarping3.FocalPoints.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsWarping3.FocalPoints.FocusPtY = 0.0!
        Me.btn_ShadowDefaultsWarping3.FocalPointsChecked.CenterPtX = 0.5!
        Me.btn_ShadowDefaultsWarping3.FocalPointsChecked.CenterPtY = 0.5!
        Me.btn_ShadowDefaultsWarping3.FocalPointsChecked.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsWarping3.FocalPointsChecked.FocusPtY = 0.0!
        DesignerRectTracker8.IsActive = False
        DesignerRectTracker8.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker8.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsWarping3.FocusPtTracker = DesignerRectTracker8
        Me.btn_ShadowDefaultsWarping3.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btn_ShadowDefaultsWarping3.Image = Nothing
        Me.btn_ShadowDefaultsWarping3.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsWarping3.ImageIndex = 0
        Me.btn_ShadowDefaultsWarping3.ImageSize = New System.Drawing.Size(16, 16)
        Me.btn_ShadowDefaultsWarping3.Location = New System.Drawing.Point(15, 424)
        Me.btn_ShadowDefaultsWarping3.Name = "btn_ShadowDefaultsWarping3"
        Me.btn_ShadowDefaultsWarping3.Shape = BraviMex.MyButton.eShape.Rectangle
        Me.btn_ShadowDefaultsWarping3.SideImage = Nothing
        Me.btn_ShadowDefaultsWarping3.SideImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsWarping3.SideImageSize = New System.Drawing.Size(32, 32)
        Me.btn_ShadowDefaultsWarping3.Size = New System.Drawing.Size(96, 21)
        Me.btn_ShadowDefaultsWarping3.TabIndex = 185
        Me.btn_ShadowDefaultsWarping3.Text = "Warping 3"
        Me.btn_ShadowDefaultsWarping3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsWarping3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btn_ShadowDefaultsWarping3.TextMargin = New System.Windows.Forms.Padding(0)
        Me.btn_ShadowDefaultsWarping3.TextShadow = System.Drawing.Color.Transparent
        '
        'btn_ShadowDefaultsWarping2
        '
        Me.btn_ShadowDefaultsWarping2.BorderColor = System.Drawing.Color.DimGray
        DesignerRectTracker9.IsActive = False
        DesignerRectTracker9.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker9.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsWarping2.CenterPtTracker = DesignerRectTracker9
        cBlendItems9.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(140, Byte), Integer))}
        cBlendItems9.iPoint = New Single() {0.0!, 0.5017921!, 1.0!}
        Me.btn_ShadowDefaultsWarping2.ColorFillBlend = cBlendItems9
        cBlendItems10.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))}
        cBlendItems10.iPoint = New Single() {0.0!, 0.3309608!, 1.0!}
        Me.btn_ShadowDefaultsWarping2.ColorFillBlendChecked = cBlendItems10
        Me.btn_ShadowDefaultsWarping2.ColorFillSolid = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsWarping2.ColorFillSolidChecked = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsWarping2.Corners.All = CType(6, Short)
        Me.btn_ShadowDefaultsWarping2.Corners.LowerLeft = CType(6, Short)
        Me.btn_ShadowDefaultsWarping2.Corners.LowerRight = CType(6, Short)
        Me.btn_ShadowDefaultsWarping2.Corners.UpperLeft = CType(6, Short)
        Me.btn_ShadowDefaultsWarping2.Corners.UpperRight = CType(6, Short)
        Me.btn_ShadowDefaultsWarping2.DimFactorOver = 30
        Me.btn_ShadowDefaultsWarping2.FillType = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsWarping2.FillTypeChecked = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsWarping2.FocalPoints.CenterPtX = 0.2871287!
        Me.btn_ShadowDefaultsWarping2.FocalPoints.CenterPtY = 0.5416667!
        Me.btn_ShadowDefaultsWarping2.FocalPoints.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsWarping2.FocalPoints.FocusPtY = 0.0!
        Me.btn_ShadowDefaultsWarping2.FocalPointsChecked.CenterPtX = 0.5!
        Me.btn_ShadowDefaultsWarping2.FocalPointsChecked.CenterPtY = 0.5!
        Me.btn_ShadowDefaultsWarping2.FocalPointsChecked.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsWarping2.FocalPointsChecked.FocusPtY = 0.0!
        DesignerRectTracker10.IsActive = False
        DesignerRectTracker10.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker10.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsWarping2.FocusPtTracker = DesignerRectTracker10
        Me.btn_ShadowDefaultsWarping2.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btn_ShadowDefaultsWarping2.Image = Nothing
        Me.btn_ShadowDefaultsWarping2.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsWarping2.ImageIndex = 0
        Me.btn_ShadowDefaultsWarping2.ImageSize = New System.Drawing.Size(16, 16)
        Me.btn_ShadowDefaultsWarping2.Location = New System.Drawing.Point(15, 399)
        Me.btn_ShadowDefaultsWarping2.Name = "btn_ShadowDefaultsWarping2"
        Me.btn_ShadowDefaultsWarping2.Shape = BraviMex.MyButton.eShape.Rectangle
        Me.btn_ShadowDefaultsWarping2.SideImage = Nothing
        Me.btn_ShadowDefaultsWarping2.SideImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsWarping2.SideImageSize = New System.Drawing.Size(32, 32)
        Me.btn_ShadowDefaultsWarping2.Size = New System.Drawing.Size(96, 21)
        Me.btn_ShadowDefaultsWarping2.TabIndex = 184
        Me.btn_ShadowDefaultsWarping2.Text = "Warping 2"
        Me.btn_ShadowDefaultsWarping2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsWarping2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btn_ShadowDefaultsWarping2.TextMargin = New System.Windows.Forms.Padding(0)
        Me.btn_ShadowDefaultsWarping2.TextShadow = System.Drawing.Color.Transparent
        '
        'chk_XpsmCorrectedRotation
        '
        Me.chk_XpsmCorrectedRotation.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_XpsmCorrectedRotation.Checked = True
        Me.chk_XpsmCorrectedRotation.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_XpsmCorrectedRotation.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_XpsmCorrectedRotation.Location = New System.Drawing.Point(22, 281)
        Me.chk_XpsmCorrectedRotation.Name = "chk_XpsmCorrectedRotation"
        Me.chk_XpsmCorrectedRotation.Size = New System.Drawing.Size(184, 18)
        Me.chk_XpsmCorrectedRotation.TabIndex = 183
        Me.chk_XpsmCorrectedRotation.Text = "Use corrected XPSM-rotation"
        Me.chk_XpsmCorrectedRotation.UseVisualStyleBackColor = True
        '
        'chk_ShadowAddSmooth
        '
        Me.chk_ShadowAddSmooth.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_ShadowAddSmooth.Checked = True
        Me.chk_ShadowAddSmooth.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_ShadowAddSmooth.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_ShadowAddSmooth.Location = New System.Drawing.Point(22, 299)
        Me.chk_ShadowAddSmooth.Name = "chk_ShadowAddSmooth"
        Me.chk_ShadowAddSmooth.Size = New System.Drawing.Size(184, 18)
        Me.chk_ShadowAddSmooth.TabIndex = 182
        Me.chk_ShadowAddSmooth.Text = "Use ""Add smooth"""
        Me.chk_ShadowAddSmooth.UseVisualStyleBackColor = True
        '
        'btn_ShadowDefaultsFast
        '
        Me.btn_ShadowDefaultsFast.BorderColor = System.Drawing.Color.DimGray
        DesignerRectTracker11.IsActive = False
        DesignerRectTracker11.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker11.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsFast.CenterPtTracker = DesignerRectTracker11
        cBlendItems11.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(140, Byte), Integer))}
        cBlendItems11.iPoint = New Single() {0.0!, 0.5017921!, 1.0!}
        Me.btn_ShadowDefaultsFast.ColorFillBlend = cBlendItems11
        cBlendItems12.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))}
        cBlendItems12.iPoint = New Single() {0.0!, 0.3309608!, 1.0!}
        Me.btn_ShadowDefaultsFast.ColorFillBlendChecked = cBlendItems12
        Me.btn_ShadowDefaultsFast.ColorFillSolid = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsFast.ColorFillSolidChecked = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsFast.Corners.All = CType(6, Short)
        Me.btn_ShadowDefaultsFast.Corners.LowerLeft = CType(6, Short)
        Me.btn_ShadowDefaultsFast.Corners.LowerRight = CType(6, Short)
        Me.btn_ShadowDefaultsFast.Corners.UpperLeft = CType(6, Short)
        Me.btn_ShadowDefaultsFast.Corners.UpperRight = CType(6, Short)
        Me.btn_ShadowDefaultsFast.DimFactorOver = 30
        Me.btn_ShadowDefaultsFast.FillType = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsFast.FillTypeChecked = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsFast.FocalPoints.CenterPtX = 0.2871287!
        Me.btn_ShadowDefaultsFast.FocalPoints.CenterPtY = 0.5416667!
        Me.btn_ShadowDefaultsFast.FocalPoints.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsFast.FocalPoints.FocusPtY = 0.0!
        Me.btn_ShadowDefaultsFast.FocalPointsChecked.CenterPtX = 0.5!
        Me.btn_ShadowDefaultsFast.FocalPointsChecked.CenterPtY = 0.5!
        Me.btn_ShadowDefaultsFast.FocalPointsChecked.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsFast.FocalPointsChecked.FocusPtY = 0.0!
        DesignerRectTracker12.IsActive = False
        DesignerRectTracker12.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker12.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsFast.FocusPtTracker = DesignerRectTracker12
        Me.btn_ShadowDefaultsFast.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btn_ShadowDefaultsFast.Image = Nothing
        Me.btn_ShadowDefaultsFast.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsFast.ImageIndex = 0
        Me.btn_ShadowDefaultsFast.ImageSize = New System.Drawing.Size(16, 16)
        Me.btn_ShadowDefaultsFast.Location = New System.Drawing.Point(119, 424)
        Me.btn_ShadowDefaultsFast.Name = "btn_ShadowDefaultsFast"
        Me.btn_ShadowDefaultsFast.Shape = BraviMex.MyButton.eShape.Rectangle
        Me.btn_ShadowDefaultsFast.SideImage = Nothing
        Me.btn_ShadowDefaultsFast.SideImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsFast.SideImageSize = New System.Drawing.Size(32, 32)
        Me.btn_ShadowDefaultsFast.Size = New System.Drawing.Size(96, 21)
        Me.btn_ShadowDefaultsFast.TabIndex = 181
        Me.btn_ShadowDefaultsFast.Text = "Fast"
        Me.btn_ShadowDefaultsFast.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsFast.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btn_ShadowDefaultsFast.TextMargin = New System.Windows.Forms.Padding(0)
        Me.btn_ShadowDefaultsFast.TextShadow = System.Drawing.Color.Transparent
        '
        'btn_ShadowDefaultsOrtho
        '
        Me.btn_ShadowDefaultsOrtho.BorderColor = System.Drawing.Color.DimGray
        DesignerRectTracker13.IsActive = False
        DesignerRectTracker13.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker13.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsOrtho.CenterPtTracker = DesignerRectTracker13
        cBlendItems13.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(140, Byte), Integer))}
        cBlendItems13.iPoint = New Single() {0.0!, 0.5017921!, 1.0!}
        Me.btn_ShadowDefaultsOrtho.ColorFillBlend = cBlendItems13
        cBlendItems14.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))}
        cBlendItems14.iPoint = New Single() {0.0!, 0.3309608!, 1.0!}
        Me.btn_ShadowDefaultsOrtho.ColorFillBlendChecked = cBlendItems14
        Me.btn_ShadowDefaultsOrtho.ColorFillSolid = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsOrtho.ColorFillSolidChecked = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsOrtho.Corners.All = CType(6, Short)
        Me.btn_ShadowDefaultsOrtho.Corners.LowerLeft = CType(6, Short)
        Me.btn_ShadowDefaultsOrtho.Corners.LowerRight = CType(6, Short)
        Me.btn_ShadowDefaultsOrtho.Corners.UpperLeft = CType(6, Short)
        Me.btn_ShadowDefaultsOrtho.Corners.UpperRight = CType(6, Short)
        Me.btn_ShadowDefaultsOrtho.DimFactorOver = 30
        Me.btn_ShadowDefaultsOrtho.FillType = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsOrtho.FillTypeChecked = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsOrtho.FocalPoints.CenterPtX = 0.2871287!
        Me.btn_ShadowDefaultsOrtho.FocalPoints.CenterPtY = 0.5416667!
        Me.btn_ShadowDefaultsOrtho.FocalPoints.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsOrtho.FocalPoints.FocusPtY = 0.0!
        Me.btn_ShadowDefaultsOrtho.FocalPointsChecked.CenterPtX = 0.5!
        Me.btn_ShadowDefaultsOrtho.FocalPointsChecked.CenterPtY = 0.5!
        Me.btn_ShadowDefaultsOrtho.FocalPointsChecked.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsOrtho.FocalPointsChecked.FocusPtY = 0.0!
        DesignerRectTracker14.IsActive = False
        DesignerRectTracker14.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker14.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsOrtho.FocusPtTracker = DesignerRectTracker14
        Me.btn_ShadowDefaultsOrtho.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btn_ShadowDefaultsOrtho.Image = Nothing
        Me.btn_ShadowDefaultsOrtho.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsOrtho.ImageIndex = 0
        Me.btn_ShadowDefaultsOrtho.ImageSize = New System.Drawing.Size(16, 16)
        Me.btn_ShadowDefaultsOrtho.Location = New System.Drawing.Point(119, 374)
        Me.btn_ShadowDefaultsOrtho.Name = "btn_ShadowDefaultsOrtho"
        Me.btn_ShadowDefaultsOrtho.Shape = BraviMex.MyButton.eShape.Rectangle
        Me.btn_ShadowDefaultsOrtho.SideImage = Nothing
        Me.btn_ShadowDefaultsOrtho.SideImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsOrtho.SideImageSize = New System.Drawing.Size(32, 32)
        Me.btn_ShadowDefaultsOrtho.Size = New System.Drawing.Size(96, 21)
        Me.btn_ShadowDefaultsOrtho.TabIndex = 180
        Me.btn_ShadowDefaultsOrtho.Text = "Ortho"
        Me.btn_ShadowDefaultsOrtho.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsOrtho.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btn_ShadowDefaultsOrtho.TextMargin = New System.Windows.Forms.Padding(0)
        Me.btn_ShadowDefaultsOrtho.TextShadow = System.Drawing.Color.Transparent
        '
        'btn_ShadowDefaultsWarping
        '
        Me.btn_ShadowDefaultsWarping.BorderColor = System.Drawing.Color.DimGray
        DesignerRectTracker15.IsActive = False
        DesignerRectTracker15.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker15.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsWarping.CenterPtTracker = DesignerRectTracker15
        cBlendItems15.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(192, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(140, Byte), Integer))}
        cBlendItems15.iPoint = New Single() {0.0!, 0.5017921!, 1.0!}
        Me.btn_ShadowDefaultsWarping.ColorFillBlend = cBlendItems15
        cBlendItems16.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))}
        cBlendItems16.iPoint = New Single() {0.0!, 0.3309608!, 1.0!}
        Me.btn_ShadowDefaultsWarping.ColorFillBlendChecked = cBlendItems16
        Me.btn_ShadowDefaultsWarping.ColorFillSolid = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsWarping.ColorFillSolidChecked = System.Drawing.SystemColors.Control
        Me.btn_ShadowDefaultsWarping.Corners.All = CType(6, Short)
        Me.btn_ShadowDefaultsWarping.Corners.LowerLeft = CType(6, Short)
        Me.btn_ShadowDefaultsWarping.Corners.LowerRight = CType(6, Short)
        Me.btn_ShadowDefaultsWarping.Corners.UpperLeft = CType(6, Short)
        Me.btn_ShadowDefaultsWarping.Corners.UpperRight = CType(6, Short)
        Me.btn_ShadowDefaultsWarping.DimFactorOver = 30
        Me.btn_ShadowDefaultsWarping.FillType = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsWarping.FillTypeChecked = BraviMex.MyButton.eFillType.LinearVertical
        Me.btn_ShadowDefaultsWarping.FocalPoints.CenterPtX = 0.2871287!
        Me.btn_ShadowDefaultsWarping.FocalPoints.CenterPtY = 0.5416667!
        Me.btn_ShadowDefaultsWarping.FocalPoints.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsWarping.FocalPoints.FocusPtY = 0.0!
        Me.btn_ShadowDefaultsWarping.FocalPointsChecked.CenterPtX = 0.5!
        Me.btn_ShadowDefaultsWarping.FocalPointsChecked.CenterPtY = 0.5!
        Me.btn_ShadowDefaultsWarping.FocalPointsChecked.FocusPtX = 0.0!
        Me.btn_ShadowDefaultsWarping.FocalPointsChecked.FocusPtY = 0.0!
        DesignerRectTracker16.IsActive = False
        DesignerRectTracker16.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker16.TrackerRectangle"), System.Drawing.RectangleF)
        Me.btn_ShadowDefaultsWarping.FocusPtTracker = DesignerRectTracker16
        Me.btn_ShadowDefaultsWarping.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.btn_ShadowDefaultsWarping.Image = Nothing
        Me.btn_ShadowDefaultsWarping.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsWarping.ImageIndex = 0
        Me.btn_ShadowDefaultsWarping.ImageSize = New System.Drawing.Size(16, 16)
        Me.btn_ShadowDefaultsWarping.Location = New System.Drawing.Point(15, 374)
        Me.btn_ShadowDefaultsWarping.Name = "btn_ShadowDefaultsWarping"
        Me.btn_ShadowDefaultsWarping.Shape = BraviMex.MyButton.eShape.Rectangle
        Me.btn_ShadowDefaultsWarping.SideImage = Nothing
        Me.btn_ShadowDefaultsWarping.SideImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsWarping.SideImageSize = New System.Drawing.Size(32, 32)
        Me.btn_ShadowDefaultsWarping.Size = New System.Drawing.Size(96, 21)
        Me.btn_ShadowDefaultsWarping.TabIndex = 34
        Me.btn_ShadowDefaultsWarping.Text = "Warping"
        Me.btn_ShadowDefaultsWarping.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn_ShadowDefaultsWarping.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btn_ShadowDefaultsWarping.TextMargin = New System.Windows.Forms.Padding(0)
        Me.btn_ShadowDefaultsWarping.TextShadow = System.Drawing.Color.Transparent
        '
        'chk_HiQualityObjects
        '
        Me.chk_HiQualityObjects.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_HiQualityObjects.Checked = True
        Me.chk_HiQualityObjects.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HiQualityObjects.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_HiQualityObjects.Location = New System.Drawing.Point(22, 335)
        Me.chk_HiQualityObjects.Name = "chk_HiQualityObjects"
        Me.chk_HiQualityObjects.Size = New System.Drawing.Size(184, 18)
        Me.chk_HiQualityObjects.TabIndex = 33
        Me.chk_HiQualityObjects.Text = "Hi quality objects"
        Me.chk_HiQualityObjects.UseVisualStyleBackColor = True
        '
        'chk_HiQualityFilters
        '
        Me.chk_HiQualityFilters.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_HiQualityFilters.Checked = True
        Me.chk_HiQualityFilters.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HiQualityFilters.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_HiQualityFilters.Location = New System.Drawing.Point(22, 317)
        Me.chk_HiQualityFilters.Name = "chk_HiQualityFilters"
        Me.chk_HiQualityFilters.Size = New System.Drawing.Size(184, 18)
        Me.chk_HiQualityFilters.TabIndex = 32
        Me.chk_HiQualityFilters.Text = "Hi quality filters"
        Me.chk_HiQualityFilters.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label10.Location = New System.Drawing.Point(17, 240)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(130, 17)
        Me.Label10.TabIndex = 179
        Me.Label10.Text = "Final map size"
        '
        'cmb_Shadow_FinalMapSize
        '
        Me.cmb_Shadow_FinalMapSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Shadow_FinalMapSize.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.cmb_Shadow_FinalMapSize.Items.AddRange(New Object() {"128", "192", "256", "384", "512", "768", "1024", "1536", "2048"})
        Me.cmb_Shadow_FinalMapSize.Location = New System.Drawing.Point(154, 236)
        Me.cmb_Shadow_FinalMapSize.MaxDropDownItems = 9
        Me.cmb_Shadow_FinalMapSize.Name = "cmb_Shadow_FinalMapSize"
        Me.cmb_Shadow_FinalMapSize.Size = New System.Drawing.Size(61, 22)
        Me.cmb_Shadow_FinalMapSize.TabIndex = 31
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label9.Location = New System.Drawing.Point(17, 214)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(130, 17)
        Me.Label9.TabIndex = 177
        Me.Label9.Text = "Shadow map size"
        '
        'cmb_Shadow_ShadowMapSize
        '
        Me.cmb_Shadow_ShadowMapSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Shadow_ShadowMapSize.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.cmb_Shadow_ShadowMapSize.Items.AddRange(New Object() {"256", "384", "512", "768", "1024", "1536", "2048", "3072", "4096"})
        Me.cmb_Shadow_ShadowMapSize.Location = New System.Drawing.Point(154, 211)
        Me.cmb_Shadow_ShadowMapSize.MaxDropDownItems = 9
        Me.cmb_Shadow_ShadowMapSize.Name = "cmb_Shadow_ShadowMapSize"
        Me.cmb_Shadow_ShadowMapSize.Size = New System.Drawing.Size(61, 22)
        Me.cmb_Shadow_ShadowMapSize.TabIndex = 30
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label8.Location = New System.Drawing.Point(17, 110)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(130, 17)
        Me.Label8.TabIndex = 175
        Me.Label8.Text = "Max distance"
        '
        'txt_Shadow_MaxDistance
        '
        Me.txt_Shadow_MaxDistance.ArrowsIncrement = 1
        Me.txt_Shadow_MaxDistance.BackColor_Over = System.Drawing.SystemColors.Window
        Me.txt_Shadow_MaxDistance.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Shadow_MaxDistance.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Shadow_MaxDistance.Increment = 0.1
        Me.txt_Shadow_MaxDistance.Location = New System.Drawing.Point(154, 110)
        Me.txt_Shadow_MaxDistance.MaxValue = 99999
        Me.txt_Shadow_MaxDistance.MinValue = 0
        Me.txt_Shadow_MaxDistance.Name = "txt_Shadow_MaxDistance"
        Me.txt_Shadow_MaxDistance.NumericValue = 50
        Me.txt_Shadow_MaxDistance.NumericValueInteger = 50
        Me.txt_Shadow_MaxDistance.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Shadow_MaxDistance.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.txt_Shadow_MaxDistance.RoundingStep = 0
        Me.txt_Shadow_MaxDistance.ShadowColor = System.Drawing.Color.Transparent
        Me.txt_Shadow_MaxDistance.Size = New System.Drawing.Size(61, 15)
        Me.txt_Shadow_MaxDistance.TabIndex = 23
        Me.txt_Shadow_MaxDistance.Text = "50"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label7.Location = New System.Drawing.Point(17, 83)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(130, 17)
        Me.Label7.TabIndex = 173
        Me.Label7.Text = "XPSM_EpsilonW"
        '
        'txt_Shadow_EpsilonW
        '
        Me.txt_Shadow_EpsilonW.ArrowsIncrement = 0.01
        Me.txt_Shadow_EpsilonW.BackColor_Over = System.Drawing.SystemColors.Window
        Me.txt_Shadow_EpsilonW.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Shadow_EpsilonW.Decimals = 2
        Me.txt_Shadow_EpsilonW.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Shadow_EpsilonW.Increment = 0.001
        Me.txt_Shadow_EpsilonW.Location = New System.Drawing.Point(154, 84)
        Me.txt_Shadow_EpsilonW.MaxValue = 0.99
        Me.txt_Shadow_EpsilonW.MinValue = 0
        Me.txt_Shadow_EpsilonW.Name = "txt_Shadow_EpsilonW"
        Me.txt_Shadow_EpsilonW.NumericValue = 0.85
        Me.txt_Shadow_EpsilonW.NumericValueInteger = 1
        Me.txt_Shadow_EpsilonW.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Shadow_EpsilonW.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.txt_Shadow_EpsilonW.RoundingStep = 0
        Me.txt_Shadow_EpsilonW.ShadowColor = System.Drawing.Color.Transparent
        Me.txt_Shadow_EpsilonW.Size = New System.Drawing.Size(61, 15)
        Me.txt_Shadow_EpsilonW.TabIndex = 25
        Me.txt_Shadow_EpsilonW.Text = "0.85"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label6.Location = New System.Drawing.Point(17, 65)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(130, 17)
        Me.Label6.TabIndex = 171
        Me.Label6.Text = "XPSM_Coef"
        '
        'txt_Shadow_Coef
        '
        Me.txt_Shadow_Coef.ArrowsIncrement = 0.01
        Me.txt_Shadow_Coef.BackColor_Over = System.Drawing.SystemColors.Window
        Me.txt_Shadow_Coef.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Shadow_Coef.Decimals = 2
        Me.txt_Shadow_Coef.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Shadow_Coef.Increment = 0.001
        Me.txt_Shadow_Coef.Location = New System.Drawing.Point(154, 65)
        Me.txt_Shadow_Coef.MaxValue = 0.99
        Me.txt_Shadow_Coef.MinValue = 0
        Me.txt_Shadow_Coef.Name = "txt_Shadow_Coef"
        Me.txt_Shadow_Coef.NumericValue = 0.8
        Me.txt_Shadow_Coef.NumericValueInteger = 1
        Me.txt_Shadow_Coef.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Shadow_Coef.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.txt_Shadow_Coef.RoundingStep = 0
        Me.txt_Shadow_Coef.ShadowColor = System.Drawing.Color.Transparent
        Me.txt_Shadow_Coef.Size = New System.Drawing.Size(61, 15)
        Me.txt_Shadow_Coef.TabIndex = 24
        Me.txt_Shadow_Coef.Text = "0.8"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label5.Location = New System.Drawing.Point(17, 158)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(130, 17)
        Me.Label5.TabIndex = 168
        Me.Label5.Text = "Filter type"
        '
        'txt_Shadow_FilterType
        '
        Me.txt_Shadow_FilterType.ArrowsIncrement = 1
        Me.txt_Shadow_FilterType.BackColor_Over = System.Drawing.SystemColors.Window
        Me.txt_Shadow_FilterType.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Shadow_FilterType.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Shadow_FilterType.Increment = 0.1
        Me.txt_Shadow_FilterType.Location = New System.Drawing.Point(154, 159)
        Me.txt_Shadow_FilterType.MaxValue = 9
        Me.txt_Shadow_FilterType.MinValue = -6
        Me.txt_Shadow_FilterType.Name = "txt_Shadow_FilterType"
        Me.txt_Shadow_FilterType.NumericValue = 5
        Me.txt_Shadow_FilterType.NumericValueInteger = 5
        Me.txt_Shadow_FilterType.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Shadow_FilterType.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.txt_Shadow_FilterType.RoundingStep = 0
        Me.txt_Shadow_FilterType.ShadowColor = System.Drawing.Color.Transparent
        Me.txt_Shadow_FilterType.Size = New System.Drawing.Size(61, 15)
        Me.txt_Shadow_FilterType.TabIndex = 27
        Me.txt_Shadow_FilterType.Text = "5"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label4.Location = New System.Drawing.Point(17, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(130, 17)
        Me.Label4.TabIndex = 166
        Me.Label4.Text = "Bias auto ( range )"
        '
        'txt_Shadow_BiasAutoRange
        '
        Me.txt_Shadow_BiasAutoRange.ArrowsIncrement = 0.01
        Me.txt_Shadow_BiasAutoRange.BackColor_Over = System.Drawing.SystemColors.Window
        Me.txt_Shadow_BiasAutoRange.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Shadow_BiasAutoRange.Decimals = 2
        Me.txt_Shadow_BiasAutoRange.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Shadow_BiasAutoRange.Increment = 0.001
        Me.txt_Shadow_BiasAutoRange.Location = New System.Drawing.Point(154, 45)
        Me.txt_Shadow_BiasAutoRange.MaxValue = 1
        Me.txt_Shadow_BiasAutoRange.MinValue = -1
        Me.txt_Shadow_BiasAutoRange.Name = "txt_Shadow_BiasAutoRange"
        Me.txt_Shadow_BiasAutoRange.NumericValue = 0
        Me.txt_Shadow_BiasAutoRange.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Shadow_BiasAutoRange.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.txt_Shadow_BiasAutoRange.RoundingStep = 0
        Me.txt_Shadow_BiasAutoRange.ShadowColor = System.Drawing.Color.Transparent
        Me.txt_Shadow_BiasAutoRange.Size = New System.Drawing.Size(61, 15)
        Me.txt_Shadow_BiasAutoRange.TabIndex = 22
        Me.txt_Shadow_BiasAutoRange.Text = "0.00"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label3.Location = New System.Drawing.Point(17, 136)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(130, 17)
        Me.Label3.TabIndex = 164
        Me.Label3.Text = "Filter gain"
        '
        'txt_Shadow_FilterGain
        '
        Me.txt_Shadow_FilterGain.ArrowsIncrement = 0.1
        Me.txt_Shadow_FilterGain.BackColor_Over = System.Drawing.SystemColors.Window
        Me.txt_Shadow_FilterGain.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Shadow_FilterGain.Decimals = 1
        Me.txt_Shadow_FilterGain.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Shadow_FilterGain.Increment = 0.01
        Me.txt_Shadow_FilterGain.Location = New System.Drawing.Point(154, 137)
        Me.txt_Shadow_FilterGain.MaxValue = 10
        Me.txt_Shadow_FilterGain.MinValue = 1
        Me.txt_Shadow_FilterGain.Name = "txt_Shadow_FilterGain"
        Me.txt_Shadow_FilterGain.NumericValue = 2
        Me.txt_Shadow_FilterGain.NumericValueInteger = 2
        Me.txt_Shadow_FilterGain.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Shadow_FilterGain.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.txt_Shadow_FilterGain.RoundingStep = 0
        Me.txt_Shadow_FilterGain.ShadowColor = System.Drawing.Color.Transparent
        Me.txt_Shadow_FilterGain.Size = New System.Drawing.Size(61, 15)
        Me.txt_Shadow_FilterGain.TabIndex = 26
        Me.txt_Shadow_FilterGain.Text = "2.00"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label2.Location = New System.Drawing.Point(17, 182)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(130, 17)
        Me.Label2.TabIndex = 162
        Me.Label2.Text = "Shadow density"
        '
        'txt_Shadow_Density
        '
        Me.txt_Shadow_Density.ArrowsIncrement = 0.01
        Me.txt_Shadow_Density.BackColor_Over = System.Drawing.SystemColors.Window
        Me.txt_Shadow_Density.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Shadow_Density.Decimals = 2
        Me.txt_Shadow_Density.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Shadow_Density.Increment = 0.001
        Me.txt_Shadow_Density.Location = New System.Drawing.Point(154, 182)
        Me.txt_Shadow_Density.MaxValue = 1
        Me.txt_Shadow_Density.MinValue = 0
        Me.txt_Shadow_Density.Name = "txt_Shadow_Density"
        Me.txt_Shadow_Density.NumericValue = 0.45
        Me.txt_Shadow_Density.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Shadow_Density.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.txt_Shadow_Density.RoundingStep = 0
        Me.txt_Shadow_Density.ShadowColor = System.Drawing.Color.Transparent
        Me.txt_Shadow_Density.Size = New System.Drawing.Size(61, 15)
        Me.txt_Shadow_Density.TabIndex = 28
        Me.txt_Shadow_Density.Text = "0.45"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label1.Location = New System.Drawing.Point(17, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(130, 17)
        Me.Label1.TabIndex = 160
        Me.Label1.Text = "Bias"
        '
        'txt_Shadow_Bias
        '
        Me.txt_Shadow_Bias.ArrowsIncrement = 0.01
        Me.txt_Shadow_Bias.BackColor_Over = System.Drawing.SystemColors.Window
        Me.txt_Shadow_Bias.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Shadow_Bias.Decimals = 2
        Me.txt_Shadow_Bias.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Shadow_Bias.Increment = 0.001
        Me.txt_Shadow_Bias.Location = New System.Drawing.Point(154, 26)
        Me.txt_Shadow_Bias.MaxValue = 10
        Me.txt_Shadow_Bias.MinValue = -1
        Me.txt_Shadow_Bias.Name = "txt_Shadow_Bias"
        Me.txt_Shadow_Bias.NumericValue = 0.01
        Me.txt_Shadow_Bias.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Shadow_Bias.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.txt_Shadow_Bias.RoundingStep = 0
        Me.txt_Shadow_Bias.ShadowColor = System.Drawing.Color.Transparent
        Me.txt_Shadow_Bias.Size = New System.Drawing.Size(61, 15)
        Me.txt_Shadow_Bias.TabIndex = 21
        Me.txt_Shadow_Bias.Text = "0.01"
        '
        'Label_Debug1
        '
        Me.Label_Debug1.BackColor = System.Drawing.Color.Cornsilk
        Me.Label_Debug1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label_Debug1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Debug1.Location = New System.Drawing.Point(15, 210)
        Me.Label_Debug1.Name = "Label_Debug1"
        Me.Label_Debug1.Size = New System.Drawing.Size(200, 72)
        Me.Label_Debug1.TabIndex = 169
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.GroupBox1.Controls.Add(Me.RichTextBox1)
        Me.GroupBox1.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.GroupBox1.Location = New System.Drawing.Point(492, 213)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(362, 386)
        Me.GroupBox1.TabIndex = 104
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Commands"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.GroupBox2.Controls.Add(Me.chk_ViewFinalMap)
        Me.GroupBox2.Controls.Add(Me.chk_LowQuality)
        Me.GroupBox2.Controls.Add(Me.chk_Multithreaded)
        Me.GroupBox2.Controls.Add(Me.chk_Windowed)
        Me.GroupBox2.Controls.Add(Me.chk_DisableShadows)
        Me.GroupBox2.Controls.Add(Me.chk_ShowMovingObjects)
        Me.GroupBox2.Controls.Add(Me.chk_Wireframe)
        Me.GroupBox2.Controls.Add(Me.chk_DisableSounds)
        Me.GroupBox2.Controls.Add(Me.chk_Test3)
        Me.GroupBox2.Controls.Add(Me.chk_Test2)
        Me.GroupBox2.Controls.Add(Me.chk_ViewMainParams)
        Me.GroupBox2.Controls.Add(Me.chk_Test1)
        Me.GroupBox2.Controls.Add(Me.Label_Debug2)
        Me.GroupBox2.Controls.Add(Me.chk_ViewDebugParams)
        Me.GroupBox2.Controls.Add(Me.chk_ViewShadowMap)
        Me.GroupBox2.Controls.Add(Me.Label_Debug1)
        Me.GroupBox2.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.GroupBox2.Location = New System.Drawing.Point(251, 113)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(233, 486)
        Me.GroupBox2.TabIndex = 103
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Debug"
        '
        'chk_ViewFinalMap
        '
        Me.chk_ViewFinalMap.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_ViewFinalMap.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_ViewFinalMap.Location = New System.Drawing.Point(17, 54)
        Me.chk_ViewFinalMap.Name = "chk_ViewFinalMap"
        Me.chk_ViewFinalMap.Size = New System.Drawing.Size(200, 18)
        Me.chk_ViewFinalMap.TabIndex = 197
        Me.chk_ViewFinalMap.Text = "View final map"
        Me.chk_ViewFinalMap.UseVisualStyleBackColor = True
        '
        'chk_LowQuality
        '
        Me.chk_LowQuality.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_LowQuality.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_LowQuality.Location = New System.Drawing.Point(17, 102)
        Me.chk_LowQuality.Name = "chk_LowQuality"
        Me.chk_LowQuality.Size = New System.Drawing.Size(200, 18)
        Me.chk_LowQuality.TabIndex = 196
        Me.chk_LowQuality.Text = "Low quality textures"
        Me.chk_LowQuality.UseVisualStyleBackColor = True
        '
        'chk_Multithreaded
        '
        Me.chk_Multithreaded.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_Multithreaded.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_Multithreaded.Location = New System.Drawing.Point(17, 150)
        Me.chk_Multithreaded.Name = "chk_Multithreaded"
        Me.chk_Multithreaded.Size = New System.Drawing.Size(200, 18)
        Me.chk_Multithreaded.TabIndex = 195
        Me.chk_Multithreaded.Text = "Multithreaded"
        Me.chk_Multithreaded.UseVisualStyleBackColor = True
        '
        'chk_Windowed
        '
        Me.chk_Windowed.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_Windowed.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_Windowed.Location = New System.Drawing.Point(17, 134)
        Me.chk_Windowed.Name = "chk_Windowed"
        Me.chk_Windowed.Size = New System.Drawing.Size(200, 18)
        Me.chk_Windowed.TabIndex = 194
        Me.chk_Windowed.Text = "Windowed"
        Me.chk_Windowed.UseVisualStyleBackColor = True
        '
        'chk_DisableShadows
        '
        Me.chk_DisableShadows.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_DisableShadows.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_DisableShadows.Location = New System.Drawing.Point(17, 70)
        Me.chk_DisableShadows.Name = "chk_DisableShadows"
        Me.chk_DisableShadows.Size = New System.Drawing.Size(200, 18)
        Me.chk_DisableShadows.TabIndex = 193
        Me.chk_DisableShadows.Text = "Disable shadows"
        Me.chk_DisableShadows.UseVisualStyleBackColor = True
        '
        'chk_ShowMovingObjects
        '
        Me.chk_ShowMovingObjects.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_ShowMovingObjects.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_ShowMovingObjects.Location = New System.Drawing.Point(17, 166)
        Me.chk_ShowMovingObjects.Name = "chk_ShowMovingObjects"
        Me.chk_ShowMovingObjects.Size = New System.Drawing.Size(200, 18)
        Me.chk_ShowMovingObjects.TabIndex = 192
        Me.chk_ShowMovingObjects.Text = "Show moving (active) objects"
        Me.chk_ShowMovingObjects.UseVisualStyleBackColor = True
        '
        'chk_Wireframe
        '
        Me.chk_Wireframe.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_Wireframe.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_Wireframe.Location = New System.Drawing.Point(17, 118)
        Me.chk_Wireframe.Name = "chk_Wireframe"
        Me.chk_Wireframe.Size = New System.Drawing.Size(200, 18)
        Me.chk_Wireframe.TabIndex = 191
        Me.chk_Wireframe.Text = "Wireframe"
        Me.chk_Wireframe.UseVisualStyleBackColor = True
        '
        'chk_DisableSounds
        '
        Me.chk_DisableSounds.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_DisableSounds.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_DisableSounds.Location = New System.Drawing.Point(17, 86)
        Me.chk_DisableSounds.Name = "chk_DisableSounds"
        Me.chk_DisableSounds.Size = New System.Drawing.Size(200, 18)
        Me.chk_DisableSounds.TabIndex = 190
        Me.chk_DisableSounds.Text = "Disable sounds"
        Me.chk_DisableSounds.UseVisualStyleBackColor = True
        '
        'chk_Test3
        '
        Me.chk_Test3.AutoSize = True
        Me.chk_Test3.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.chk_Test3.Location = New System.Drawing.Point(155, 462)
        Me.chk_Test3.Name = "chk_Test3"
        Me.chk_Test3.Size = New System.Drawing.Size(57, 17)
        Me.chk_Test3.TabIndex = 189
        Me.chk_Test3.Text = "Test3"
        Me.chk_Test3.UseVisualStyleBackColor = True
        '
        'chk_Test2
        '
        Me.chk_Test2.AutoSize = True
        Me.chk_Test2.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.chk_Test2.Location = New System.Drawing.Point(87, 462)
        Me.chk_Test2.Name = "chk_Test2"
        Me.chk_Test2.Size = New System.Drawing.Size(57, 17)
        Me.chk_Test2.TabIndex = 188
        Me.chk_Test2.Text = "Test2"
        Me.chk_Test2.UseVisualStyleBackColor = True
        '
        'chk_ViewMainParams
        '
        Me.chk_ViewMainParams.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_ViewMainParams.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_ViewMainParams.Location = New System.Drawing.Point(17, 22)
        Me.chk_ViewMainParams.Name = "chk_ViewMainParams"
        Me.chk_ViewMainParams.Size = New System.Drawing.Size(200, 18)
        Me.chk_ViewMainParams.TabIndex = 187
        Me.chk_ViewMainParams.Text = "View params on main window"
        Me.chk_ViewMainParams.UseVisualStyleBackColor = True
        '
        'chk_Test1
        '
        Me.chk_Test1.AutoSize = True
        Me.chk_Test1.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.chk_Test1.Location = New System.Drawing.Point(16, 462)
        Me.chk_Test1.Name = "chk_Test1"
        Me.chk_Test1.Size = New System.Drawing.Size(57, 17)
        Me.chk_Test1.TabIndex = 186
        Me.chk_Test1.Text = "Test1"
        Me.chk_Test1.UseVisualStyleBackColor = True
        '
        'Label_Debug2
        '
        Me.Label_Debug2.BackColor = System.Drawing.Color.Cornsilk
        Me.Label_Debug2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label_Debug2.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Debug2.Location = New System.Drawing.Point(15, 291)
        Me.Label_Debug2.Name = "Label_Debug2"
        Me.Label_Debug2.Size = New System.Drawing.Size(200, 163)
        Me.Label_Debug2.TabIndex = 185
        '
        'chk_ViewDebugParams
        '
        Me.chk_ViewDebugParams.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_ViewDebugParams.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_ViewDebugParams.Location = New System.Drawing.Point(17, 182)
        Me.chk_ViewDebugParams.Name = "chk_ViewDebugParams"
        Me.chk_ViewDebugParams.Size = New System.Drawing.Size(200, 18)
        Me.chk_ViewDebugParams.TabIndex = 184
        Me.chk_ViewDebugParams.Text = "View debug params"
        Me.chk_ViewDebugParams.UseVisualStyleBackColor = True
        '
        'chk_ViewShadowMap
        '
        Me.chk_ViewShadowMap.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_ViewShadowMap.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_ViewShadowMap.Location = New System.Drawing.Point(17, 38)
        Me.chk_ViewShadowMap.Name = "chk_ViewShadowMap"
        Me.chk_ViewShadowMap.Size = New System.Drawing.Size(200, 18)
        Me.chk_ViewShadowMap.TabIndex = 183
        Me.chk_ViewShadowMap.Text = "View shadow map"
        Me.chk_ViewShadowMap.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label13.Location = New System.Drawing.Point(17, 27)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(130, 18)
        Me.Label13.TabIndex = 191
        Me.Label13.Text = "Light direction"
        '
        'txt_LightDirection
        '
        Me.txt_LightDirection.ArrowsIncrement = 1
        Me.txt_LightDirection.BackColor_Over = System.Drawing.SystemColors.Window
        Me.txt_LightDirection.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_LightDirection.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_LightDirection.Increment = 0.3
        Me.txt_LightDirection.Location = New System.Drawing.Point(154, 26)
        Me.txt_LightDirection.MaxValue = 9999
        Me.txt_LightDirection.MinValue = -9999
        Me.txt_LightDirection.Name = "txt_LightDirection"
        Me.txt_LightDirection.NumericValue = 0
        Me.txt_LightDirection.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_LightDirection.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.txt_LightDirection.RoundingStep = 0
        Me.txt_LightDirection.ShadowColor = System.Drawing.Color.Transparent
        Me.txt_LightDirection.Size = New System.Drawing.Size(61, 15)
        Me.txt_LightDirection.TabIndex = 190
        Me.txt_LightDirection.Text = "0"
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.GroupBox3.Controls.Add(Me.chk_DeviceHardwareVertexProcessing)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.cmb_Multisamples)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.cmb_BackBufferSize)
        Me.GroupBox3.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.GroupBox3.Location = New System.Drawing.Point(251, 9)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(233, 98)
        Me.GroupBox3.TabIndex = 101
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Device"
        '
        'chk_DeviceHardwareVertexProcessing
        '
        Me.chk_DeviceHardwareVertexProcessing.AutoSize = True
        Me.chk_DeviceHardwareVertexProcessing.Checked = True
        Me.chk_DeviceHardwareVertexProcessing.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_DeviceHardwareVertexProcessing.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.chk_DeviceHardwareVertexProcessing.Location = New System.Drawing.Point(20, 74)
        Me.chk_DeviceHardwareVertexProcessing.Name = "chk_DeviceHardwareVertexProcessing"
        Me.chk_DeviceHardwareVertexProcessing.Size = New System.Drawing.Size(178, 18)
        Me.chk_DeviceHardwareVertexProcessing.TabIndex = 182
        Me.chk_DeviceHardwareVertexProcessing.Text = "Hardware vertex processing"
        Me.chk_DeviceHardwareVertexProcessing.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label12.Location = New System.Drawing.Point(17, 51)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(74, 14)
        Me.Label12.TabIndex = 181
        Me.Label12.Text = "Multisamples"
        '
        'cmb_Multisamples
        '
        Me.cmb_Multisamples.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Multisamples.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.cmb_Multisamples.Items.AddRange(New Object() {"0", "2", "4", "8", "16"})
        Me.cmb_Multisamples.Location = New System.Drawing.Point(143, 46)
        Me.cmb_Multisamples.Name = "cmb_Multisamples"
        Me.cmb_Multisamples.Size = New System.Drawing.Size(72, 22)
        Me.cmb_Multisamples.TabIndex = 12
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label11.Location = New System.Drawing.Point(17, 25)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(69, 14)
        Me.Label11.TabIndex = 179
        Me.Label11.Text = "Back buffer"
        '
        'cmb_BackBufferSize
        '
        Me.cmb_BackBufferSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_BackBufferSize.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.cmb_BackBufferSize.Items.AddRange(New Object() {"Screen size", "512x384", "800x600", "1024x768", "1280x1024", "1600x1200"})
        Me.cmb_BackBufferSize.Location = New System.Drawing.Point(106, 20)
        Me.cmb_BackBufferSize.Name = "cmb_BackBufferSize"
        Me.cmb_BackBufferSize.Size = New System.Drawing.Size(109, 22)
        Me.cmb_BackBufferSize.TabIndex = 11
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.txt_SkyType)
        Me.GroupBox4.Controls.Add(Me.Label14)
        Me.GroupBox4.Controls.Add(Me.txt_LightHeigth)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Controls.Add(Me.txt_LightDirection)
        Me.GroupBox4.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.GroupBox4.Location = New System.Drawing.Point(10, 10)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(233, 97)
        Me.GroupBox4.TabIndex = 105
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Main controls"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label15.Location = New System.Drawing.Point(17, 68)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(130, 18)
        Me.Label15.TabIndex = 195
        Me.Label15.Text = "Sky type"
        '
        'txt_SkyType
        '
        Me.txt_SkyType.ArrowsIncrement = 1
        Me.txt_SkyType.BackColor_Over = System.Drawing.SystemColors.Window
        Me.txt_SkyType.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_SkyType.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_SkyType.Increment = 0.1
        Me.txt_SkyType.Location = New System.Drawing.Point(154, 67)
        Me.txt_SkyType.MaxValue = 1
        Me.txt_SkyType.MinValue = 0
        Me.txt_SkyType.Name = "txt_SkyType"
        Me.txt_SkyType.NumericValue = 0
        Me.txt_SkyType.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_SkyType.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.txt_SkyType.RoundingStep = 0
        Me.txt_SkyType.ShadowColor = System.Drawing.Color.Transparent
        Me.txt_SkyType.Size = New System.Drawing.Size(61, 15)
        Me.txt_SkyType.TabIndex = 194
        Me.txt_SkyType.Text = "0"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label14.Location = New System.Drawing.Point(17, 48)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(130, 18)
        Me.Label14.TabIndex = 193
        Me.Label14.Text = "Light heigth"
        '
        'txt_LightHeigth
        '
        Me.txt_LightHeigth.ArrowsIncrement = 1
        Me.txt_LightHeigth.BackColor_Over = System.Drawing.SystemColors.Window
        Me.txt_LightHeigth.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_LightHeigth.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_LightHeigth.Increment = 0.3
        Me.txt_LightHeigth.Location = New System.Drawing.Point(154, 47)
        Me.txt_LightHeigth.MaxValue = 80
        Me.txt_LightHeigth.MinValue = 10
        Me.txt_LightHeigth.Name = "txt_LightHeigth"
        Me.txt_LightHeigth.NumericValue = 60
        Me.txt_LightHeigth.NumericValueInteger = 60
        Me.txt_LightHeigth.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_LightHeigth.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.txt_LightHeigth.RoundingStep = 0
        Me.txt_LightHeigth.ShadowColor = System.Drawing.Color.Transparent
        Me.txt_LightHeigth.Size = New System.Drawing.Size(61, 15)
        Me.txt_LightHeigth.TabIndex = 192
        Me.txt_LightHeigth.Text = "60"
        '
        'GroupBox6
        '
        Me.GroupBox6.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.GroupBox6.Controls.Add(Me.lbl_SceneNum)
        Me.GroupBox6.Controls.Add(Me.Label18)
        Me.GroupBox6.Controls.Add(Me.Label17)
        Me.GroupBox6.Controls.Add(Me.cmb_SceneNumber)
        Me.GroupBox6.Controls.Add(Me.Label16)
        Me.GroupBox6.Controls.Add(Me.cmb_SceneGroup)
        Me.GroupBox6.Controls.Add(Me.RichTextBox2)
        Me.GroupBox6.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.GroupBox6.Location = New System.Drawing.Point(492, 9)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(224, 198)
        Me.GroupBox6.TabIndex = 106
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Scene selection"
        '
        'lbl_SceneNum
        '
        Me.lbl_SceneNum.BackColor = System.Drawing.Color.White
        Me.lbl_SceneNum.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_SceneNum.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lbl_SceneNum.Location = New System.Drawing.Point(141, 86)
        Me.lbl_SceneNum.Name = "lbl_SceneNum"
        Me.lbl_SceneNum.Size = New System.Drawing.Size(45, 20)
        Me.lbl_SceneNum.TabIndex = 184
        Me.lbl_SceneNum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label18.Location = New System.Drawing.Point(40, 90)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(99, 14)
        Me.Label18.TabIndex = 183
        Me.Label18.Text = "Selected scene: "
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label17.Location = New System.Drawing.Point(159, 29)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(41, 14)
        Me.Label17.TabIndex = 182
        Me.Label17.Text = "Scene"
        '
        'cmb_SceneNumber
        '
        Me.cmb_SceneNumber.DropDownHeight = 200
        Me.cmb_SceneNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_SceneNumber.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.cmb_SceneNumber.IntegralHeight = False
        Me.cmb_SceneNumber.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.cmb_SceneNumber.Location = New System.Drawing.Point(156, 48)
        Me.cmb_SceneNumber.Name = "cmb_SceneNumber"
        Me.cmb_SceneNumber.Size = New System.Drawing.Size(46, 22)
        Me.cmb_SceneNumber.TabIndex = 181
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label16.Location = New System.Drawing.Point(29, 29)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(77, 14)
        Me.Label16.TabIndex = 180
        Me.Label16.Text = "Scene group"
        '
        'cmb_SceneGroup
        '
        Me.cmb_SceneGroup.DropDownHeight = 200
        Me.cmb_SceneGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_SceneGroup.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.cmb_SceneGroup.IntegralHeight = False
        Me.cmb_SceneGroup.Items.AddRange(New Object() {"Simple scenes", "Rigid bodies 1", "Rigid bodies 2", "Soft bodies 1", "Soft bodies 2", "Cloth 1", "Cloth 2", "Ropes 1", "Ropes 2", "Destructions"})
        Me.cmb_SceneGroup.Location = New System.Drawing.Point(30, 48)
        Me.cmb_SceneGroup.Name = "cmb_SceneGroup"
        Me.cmb_SceneGroup.Size = New System.Drawing.Size(114, 22)
        Me.cmb_SceneGroup.TabIndex = 42
        '
        'GroupBox7
        '
        Me.GroupBox7.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.GroupBox7.Controls.Add(Me.txt_SlotUp)
        Me.GroupBox7.Controls.Add(Me.Label19)
        Me.GroupBox7.Controls.Add(Me.txt_Slot8)
        Me.GroupBox7.Controls.Add(Me.Label22)
        Me.GroupBox7.Controls.Add(Me.txt_Slot7)
        Me.GroupBox7.Controls.Add(Me.Label23)
        Me.GroupBox7.Controls.Add(Me.txt_Slot6)
        Me.GroupBox7.Controls.Add(Me.Label24)
        Me.GroupBox7.Controls.Add(Me.txt_Slot5)
        Me.GroupBox7.Controls.Add(Me.Label25)
        Me.GroupBox7.Controls.Add(Me.txt_SlotRbutton)
        Me.GroupBox7.Controls.Add(Me.Label26)
        Me.GroupBox7.Controls.Add(Me.txt_SlotLbutton)
        Me.GroupBox7.Controls.Add(Me.Label27)
        Me.GroupBox7.Controls.Add(Me.txt_SlotDir)
        Me.GroupBox7.Controls.Add(Me.Label28)
        Me.GroupBox7.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.GroupBox7.Location = New System.Drawing.Point(722, 10)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(132, 197)
        Me.GroupBox7.TabIndex = 151
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Slots"
        '
        'txt_SlotUp
        '
        Me.txt_SlotUp.ArrowsIncrement = 1
        Me.txt_SlotUp.BackColor = System.Drawing.Color.MintCream
        Me.txt_SlotUp.BackColor_Over = System.Drawing.Color.Moccasin
        Me.txt_SlotUp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_SlotUp.DimFactorGray = -65
        Me.txt_SlotUp.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_SlotUp.ForeColor = System.Drawing.Color.Black
        Me.txt_SlotUp.Increment = 0.2
        Me.txt_SlotUp.Location = New System.Drawing.Point(86, 46)
        Me.txt_SlotUp.MaxValue = 999
        Me.txt_SlotUp.MinValue = -1
        Me.txt_SlotUp.Name = "txt_SlotUp"
        Me.txt_SlotUp.NumericValue = -1
        Me.txt_SlotUp.NumericValueInteger = -1
        Me.txt_SlotUp.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_SlotUp.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Dashed
        Me.txt_SlotUp.RoundingStep = 0
        Me.txt_SlotUp.ShadowColor = System.Drawing.Color.LightGray
        Me.txt_SlotUp.Size = New System.Drawing.Size(28, 15)
        Me.txt_SlotUp.TabIndex = 147
        Me.txt_SlotUp.Text = "-1"
        Me.txt_SlotUp.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label19.Location = New System.Drawing.Point(23, 47)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(22, 14)
        Me.Label19.TabIndex = 148
        Me.Label19.Text = "Up"
        '
        'txt_Slot8
        '
        Me.txt_Slot8.ArrowsIncrement = 1
        Me.txt_Slot8.BackColor = System.Drawing.Color.MintCream
        Me.txt_Slot8.BackColor_Over = System.Drawing.Color.Moccasin
        Me.txt_Slot8.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Slot8.DimFactorGray = -65
        Me.txt_Slot8.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Slot8.ForeColor = System.Drawing.Color.Black
        Me.txt_Slot8.Increment = 0.2
        Me.txt_Slot8.Location = New System.Drawing.Point(86, 164)
        Me.txt_Slot8.MaxValue = 999
        Me.txt_Slot8.MinValue = -1
        Me.txt_Slot8.Name = "txt_Slot8"
        Me.txt_Slot8.NumericValue = -1
        Me.txt_Slot8.NumericValueInteger = -1
        Me.txt_Slot8.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Slot8.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Dashed
        Me.txt_Slot8.RoundingStep = 0
        Me.txt_Slot8.ShadowColor = System.Drawing.Color.LightGray
        Me.txt_Slot8.Size = New System.Drawing.Size(28, 15)
        Me.txt_Slot8.TabIndex = 141
        Me.txt_Slot8.Text = "-1"
        Me.txt_Slot8.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label22.Location = New System.Drawing.Point(23, 165)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(19, 14)
        Me.Label22.TabIndex = 142
        Me.Label22.Text = "---"
        '
        'txt_Slot7
        '
        Me.txt_Slot7.ArrowsIncrement = 1
        Me.txt_Slot7.BackColor = System.Drawing.Color.MintCream
        Me.txt_Slot7.BackColor_Over = System.Drawing.Color.Moccasin
        Me.txt_Slot7.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Slot7.DimFactorGray = -65
        Me.txt_Slot7.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Slot7.ForeColor = System.Drawing.Color.Black
        Me.txt_Slot7.Increment = 0.2
        Me.txt_Slot7.Location = New System.Drawing.Point(86, 144)
        Me.txt_Slot7.MaxValue = 999
        Me.txt_Slot7.MinValue = -1
        Me.txt_Slot7.Name = "txt_Slot7"
        Me.txt_Slot7.NumericValue = -1
        Me.txt_Slot7.NumericValueInteger = -1
        Me.txt_Slot7.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Slot7.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Dashed
        Me.txt_Slot7.RoundingStep = 0
        Me.txt_Slot7.ShadowColor = System.Drawing.Color.LightGray
        Me.txt_Slot7.Size = New System.Drawing.Size(28, 15)
        Me.txt_Slot7.TabIndex = 139
        Me.txt_Slot7.Text = "-1"
        Me.txt_Slot7.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label23.Location = New System.Drawing.Point(23, 145)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(19, 14)
        Me.Label23.TabIndex = 140
        Me.Label23.Text = "---"
        '
        'txt_Slot6
        '
        Me.txt_Slot6.ArrowsIncrement = 1
        Me.txt_Slot6.BackColor = System.Drawing.Color.MintCream
        Me.txt_Slot6.BackColor_Over = System.Drawing.Color.Moccasin
        Me.txt_Slot6.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Slot6.DimFactorGray = -65
        Me.txt_Slot6.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Slot6.ForeColor = System.Drawing.Color.Black
        Me.txt_Slot6.Increment = 0.2
        Me.txt_Slot6.Location = New System.Drawing.Point(86, 125)
        Me.txt_Slot6.MaxValue = 999
        Me.txt_Slot6.MinValue = -1
        Me.txt_Slot6.Name = "txt_Slot6"
        Me.txt_Slot6.NumericValue = -1
        Me.txt_Slot6.NumericValueInteger = -1
        Me.txt_Slot6.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Slot6.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Dashed
        Me.txt_Slot6.RoundingStep = 0
        Me.txt_Slot6.ShadowColor = System.Drawing.Color.LightGray
        Me.txt_Slot6.Size = New System.Drawing.Size(28, 15)
        Me.txt_Slot6.TabIndex = 137
        Me.txt_Slot6.Text = "-1"
        Me.txt_Slot6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label24.Location = New System.Drawing.Point(23, 126)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(19, 14)
        Me.Label24.TabIndex = 138
        Me.Label24.Text = "---"
        '
        'txt_Slot5
        '
        Me.txt_Slot5.ArrowsIncrement = 1
        Me.txt_Slot5.BackColor = System.Drawing.Color.MintCream
        Me.txt_Slot5.BackColor_Over = System.Drawing.Color.Moccasin
        Me.txt_Slot5.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Slot5.DimFactorGray = -65
        Me.txt_Slot5.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_Slot5.ForeColor = System.Drawing.Color.Black
        Me.txt_Slot5.Increment = 0.2
        Me.txt_Slot5.Location = New System.Drawing.Point(86, 106)
        Me.txt_Slot5.MaxValue = 999
        Me.txt_Slot5.MinValue = -1
        Me.txt_Slot5.Name = "txt_Slot5"
        Me.txt_Slot5.NumericValue = -1
        Me.txt_Slot5.NumericValueInteger = -1
        Me.txt_Slot5.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_Slot5.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Dashed
        Me.txt_Slot5.RoundingStep = 0
        Me.txt_Slot5.ShadowColor = System.Drawing.Color.LightGray
        Me.txt_Slot5.Size = New System.Drawing.Size(28, 15)
        Me.txt_Slot5.TabIndex = 135
        Me.txt_Slot5.Text = "-1"
        Me.txt_Slot5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label25.Location = New System.Drawing.Point(23, 107)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(19, 14)
        Me.Label25.TabIndex = 136
        Me.Label25.Text = "---"
        '
        'txt_SlotRbutton
        '
        Me.txt_SlotRbutton.ArrowsIncrement = 1
        Me.txt_SlotRbutton.BackColor = System.Drawing.Color.MintCream
        Me.txt_SlotRbutton.BackColor_Over = System.Drawing.Color.Moccasin
        Me.txt_SlotRbutton.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_SlotRbutton.DimFactorGray = -65
        Me.txt_SlotRbutton.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_SlotRbutton.ForeColor = System.Drawing.Color.Black
        Me.txt_SlotRbutton.Increment = 0.2
        Me.txt_SlotRbutton.Location = New System.Drawing.Point(86, 85)
        Me.txt_SlotRbutton.MaxValue = 999
        Me.txt_SlotRbutton.MinValue = -1
        Me.txt_SlotRbutton.Name = "txt_SlotRbutton"
        Me.txt_SlotRbutton.NumericValue = -1
        Me.txt_SlotRbutton.NumericValueInteger = -1
        Me.txt_SlotRbutton.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_SlotRbutton.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Dashed
        Me.txt_SlotRbutton.RoundingStep = 0
        Me.txt_SlotRbutton.ShadowColor = System.Drawing.Color.LightGray
        Me.txt_SlotRbutton.Size = New System.Drawing.Size(28, 15)
        Me.txt_SlotRbutton.TabIndex = 131
        Me.txt_SlotRbutton.Text = "-1"
        Me.txt_SlotRbutton.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label26.Location = New System.Drawing.Point(23, 86)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(52, 14)
        Me.Label26.TabIndex = 132
        Me.Label26.Text = "Rbutton"
        '
        'txt_SlotLbutton
        '
        Me.txt_SlotLbutton.ArrowsIncrement = 1
        Me.txt_SlotLbutton.BackColor = System.Drawing.Color.MintCream
        Me.txt_SlotLbutton.BackColor_Over = System.Drawing.Color.Moccasin
        Me.txt_SlotLbutton.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_SlotLbutton.DimFactorGray = -65
        Me.txt_SlotLbutton.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_SlotLbutton.ForeColor = System.Drawing.Color.Black
        Me.txt_SlotLbutton.Increment = 0.2
        Me.txt_SlotLbutton.Location = New System.Drawing.Point(86, 66)
        Me.txt_SlotLbutton.MaxValue = 999
        Me.txt_SlotLbutton.MinValue = -1
        Me.txt_SlotLbutton.Name = "txt_SlotLbutton"
        Me.txt_SlotLbutton.NumericValue = -1
        Me.txt_SlotLbutton.NumericValueInteger = -1
        Me.txt_SlotLbutton.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_SlotLbutton.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Dashed
        Me.txt_SlotLbutton.RoundingStep = 0
        Me.txt_SlotLbutton.ShadowColor = System.Drawing.Color.LightGray
        Me.txt_SlotLbutton.Size = New System.Drawing.Size(28, 15)
        Me.txt_SlotLbutton.TabIndex = 129
        Me.txt_SlotLbutton.Text = "-1"
        Me.txt_SlotLbutton.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label27.Location = New System.Drawing.Point(23, 67)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(51, 14)
        Me.Label27.TabIndex = 130
        Me.Label27.Text = "Lbutton"
        '
        'txt_SlotDir
        '
        Me.txt_SlotDir.ArrowsIncrement = 1
        Me.txt_SlotDir.BackColor = System.Drawing.Color.MintCream
        Me.txt_SlotDir.BackColor_Over = System.Drawing.Color.Moccasin
        Me.txt_SlotDir.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_SlotDir.DimFactorGray = -65
        Me.txt_SlotDir.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txt_SlotDir.ForeColor = System.Drawing.Color.Black
        Me.txt_SlotDir.Increment = 0.2
        Me.txt_SlotDir.Location = New System.Drawing.Point(86, 27)
        Me.txt_SlotDir.MaxValue = 999
        Me.txt_SlotDir.MinValue = -1
        Me.txt_SlotDir.Name = "txt_SlotDir"
        Me.txt_SlotDir.NumericValue = -1
        Me.txt_SlotDir.NumericValueInteger = -1
        Me.txt_SlotDir.RectangleColor = System.Drawing.Color.PowderBlue
        Me.txt_SlotDir.RectangleStyle = System.Windows.Forms.ButtonBorderStyle.Dashed
        Me.txt_SlotDir.RoundingStep = 0
        Me.txt_SlotDir.ShadowColor = System.Drawing.Color.LightGray
        Me.txt_SlotDir.Size = New System.Drawing.Size(28, 15)
        Me.txt_SlotDir.TabIndex = 127
        Me.txt_SlotDir.Text = "-1"
        Me.txt_SlotDir.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label28.Location = New System.Drawing.Point(23, 28)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(21, 14)
        Me.Label28.TabIndex = 128
        Me.Label28.Text = "Dir"
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(862, 606)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox5)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "Form2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Pribevel 3D - Controls"
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
