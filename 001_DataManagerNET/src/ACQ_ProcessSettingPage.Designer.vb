<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ACQ_ProcessSettingPage
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ACQ_ProcessSettingPage))
        Me.LabelTitle_2 = New System.Windows.Forms.Label()
        Me.Button2_SoilCalibration = New System.Windows.Forms.Button()
        Me.LabelTitle_4 = New System.Windows.Forms.Label()
        Me.Button4_GainSTC = New System.Windows.Forms.Button()
        Me.LabelTitle_3 = New System.Windows.Forms.Label()
        Me.Button3_BackgroundRemoval = New System.Windows.Forms.Button()
        Me.LabelTitle_7 = New System.Windows.Forms.Label()
        Me.Button7_2ndGainSTC = New System.Windows.Forms.Button()
        Me.Label_ClearX_1 = New System.Windows.Forms.Label()
        Me.Label_ClearX_2 = New System.Windows.Forms.Label()
        Me.TextClearXwindow = New System.Windows.Forms.TextBox()
        Me.LabelTitle_6 = New System.Windows.Forms.Label()
        Me.Button6_SpaceHPMovingAvg = New System.Windows.Forms.Button()
        Me.Label_Migration_1 = New System.Windows.Forms.Label()
        Me.Label_Migration_2 = New System.Windows.Forms.Label()
        Me.TextMaxDepth = New System.Windows.Forms.TextBox()
        Me.LabelTitle_5 = New System.Windows.Forms.Label()
        Me.Button5_Migration = New System.Windows.Forms.Button()
        Me.Label_MaxDepth_1 = New System.Windows.Forms.Label()
        Me.Label_MaxDepth_2 = New System.Windows.Forms.Label()
        Me.TextMaxDepthT = New System.Windows.Forms.TextBox()
        Me.LabelTitle_8 = New System.Windows.Forms.Label()
        Me.Button8_CrossMigration = New System.Windows.Forms.Button()
        Me.LabelTitle_10 = New System.Windows.Forms.Label()
        Me.Button10_CrossGainSTC = New System.Windows.Forms.Button()
        Me.LabelTitle_9 = New System.Windows.Forms.Label()
        Me.Button9_CrossSpaceHPAvg = New System.Windows.Forms.Button()
        Me.Label_TimeDomainBP_Filter_3 = New System.Windows.Forms.Label()
        Me.Label_TimeDomainBP_Filter_4 = New System.Windows.Forms.Label()
        Me.Label_TimeDomainBP_Filter_1 = New System.Windows.Forms.Label()
        Me.TextFreqMax = New System.Windows.Forms.TextBox()
        Me.Label_TimeDomainBP_Filter_2 = New System.Windows.Forms.Label()
        Me.TextFreqMin = New System.Windows.Forms.TextBox()
        Me.LabelTitle_1 = New System.Windows.Forms.Label()
        Me.Button1_TimedomainBPfilter = New System.Windows.Forms.Button()
        Me.Label_Synth_2 = New System.Windows.Forms.Label()
        Me.TextThreshold = New System.Windows.Forms.TextBox()
        Me.TextDepthStep = New System.Windows.Forms.TextBox()
        Me.Label_Synth_1 = New System.Windows.Forms.Label()
        Me.LabelTitle_11 = New System.Windows.Forms.Label()
        Me.Label_Synth_4 = New System.Windows.Forms.Label()
        Me.Button11_Synthesis = New System.Windows.Forms.Button()
        Me.Label_Synth_3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LabelTitle_2
        '
        Me.LabelTitle_2.AutoSize = True
        Me.LabelTitle_2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle_2.Location = New System.Drawing.Point(44, 54)
        Me.LabelTitle_2.Name = "LabelTitle_2"
        Me.LabelTitle_2.Size = New System.Drawing.Size(122, 19)
        Me.LabelTitle_2.TabIndex = 9
        Me.LabelTitle_2.Text = "Soil calibration"
        '
        'Button2_SoilCalibration
        '
        Me.Button2_SoilCalibration.BackColor = System.Drawing.Color.Transparent
        Me.Button2_SoilCalibration.BackgroundImage = CType(resources.GetObject("Button2_SoilCalibration.BackgroundImage"), System.Drawing.Image)
        Me.Button2_SoilCalibration.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button2_SoilCalibration.FlatAppearance.BorderSize = 0
        Me.Button2_SoilCalibration.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2_SoilCalibration.Location = New System.Drawing.Point(3, 43)
        Me.Button2_SoilCalibration.Name = "Button2_SoilCalibration"
        Me.Button2_SoilCalibration.Size = New System.Drawing.Size(40, 40)
        Me.Button2_SoilCalibration.TabIndex = 8
        Me.Button2_SoilCalibration.UseVisualStyleBackColor = False
        '
        'LabelTitle_4
        '
        Me.LabelTitle_4.AutoSize = True
        Me.LabelTitle_4.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle_4.Location = New System.Drawing.Point(44, 138)
        Me.LabelTitle_4.Name = "LabelTitle_4"
        Me.LabelTitle_4.Size = New System.Drawing.Size(81, 19)
        Me.LabelTitle_4.TabIndex = 13
        Me.LabelTitle_4.Text = "Gain STC"
        '
        'Button4_GainSTC
        '
        Me.Button4_GainSTC.BackColor = System.Drawing.Color.Transparent
        Me.Button4_GainSTC.BackgroundImage = CType(resources.GetObject("Button4_GainSTC.BackgroundImage"), System.Drawing.Image)
        Me.Button4_GainSTC.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button4_GainSTC.FlatAppearance.BorderSize = 0
        Me.Button4_GainSTC.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4_GainSTC.Location = New System.Drawing.Point(3, 127)
        Me.Button4_GainSTC.Name = "Button4_GainSTC"
        Me.Button4_GainSTC.Size = New System.Drawing.Size(40, 40)
        Me.Button4_GainSTC.TabIndex = 12
        Me.Button4_GainSTC.UseVisualStyleBackColor = False
        '
        'LabelTitle_3
        '
        Me.LabelTitle_3.AutoSize = True
        Me.LabelTitle_3.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle_3.Location = New System.Drawing.Point(44, 96)
        Me.LabelTitle_3.Name = "LabelTitle_3"
        Me.LabelTitle_3.Size = New System.Drawing.Size(169, 19)
        Me.LabelTitle_3.TabIndex = 11
        Me.LabelTitle_3.Text = "Background removal"
        '
        'Button3_BackgroundRemoval
        '
        Me.Button3_BackgroundRemoval.BackColor = System.Drawing.Color.Transparent
        Me.Button3_BackgroundRemoval.BackgroundImage = CType(resources.GetObject("Button3_BackgroundRemoval.BackgroundImage"), System.Drawing.Image)
        Me.Button3_BackgroundRemoval.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button3_BackgroundRemoval.FlatAppearance.BorderSize = 0
        Me.Button3_BackgroundRemoval.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3_BackgroundRemoval.Location = New System.Drawing.Point(3, 85)
        Me.Button3_BackgroundRemoval.Name = "Button3_BackgroundRemoval"
        Me.Button3_BackgroundRemoval.Size = New System.Drawing.Size(40, 40)
        Me.Button3_BackgroundRemoval.TabIndex = 10
        Me.Button3_BackgroundRemoval.UseVisualStyleBackColor = False
        '
        'LabelTitle_7
        '
        Me.LabelTitle_7.AutoSize = True
        Me.LabelTitle_7.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle_7.Location = New System.Drawing.Point(44, 266)
        Me.LabelTitle_7.Name = "LabelTitle_7"
        Me.LabelTitle_7.Size = New System.Drawing.Size(114, 19)
        Me.LabelTitle_7.TabIndex = 25
        Me.LabelTitle_7.Text = "2nd Gain STC"
        '
        'Button7_2ndGainSTC
        '
        Me.Button7_2ndGainSTC.BackColor = System.Drawing.Color.Transparent
        Me.Button7_2ndGainSTC.BackgroundImage = CType(resources.GetObject("Button7_2ndGainSTC.BackgroundImage"), System.Drawing.Image)
        Me.Button7_2ndGainSTC.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button7_2ndGainSTC.FlatAppearance.BorderSize = 0
        Me.Button7_2ndGainSTC.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button7_2ndGainSTC.Location = New System.Drawing.Point(3, 255)
        Me.Button7_2ndGainSTC.Name = "Button7_2ndGainSTC"
        Me.Button7_2ndGainSTC.Size = New System.Drawing.Size(40, 40)
        Me.Button7_2ndGainSTC.TabIndex = 24
        Me.Button7_2ndGainSTC.UseVisualStyleBackColor = False
        '
        'Label_ClearX_1
        '
        Me.Label_ClearX_1.AutoSize = True
        Me.Label_ClearX_1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_ClearX_1.Location = New System.Drawing.Point(245, 225)
        Me.Label_ClearX_1.Name = "Label_ClearX_1"
        Me.Label_ClearX_1.Size = New System.Drawing.Size(115, 19)
        Me.Label_ClearX_1.TabIndex = 21
        Me.Label_ClearX_1.Text = "window width"
        '
        'Label_ClearX_2
        '
        Me.Label_ClearX_2.AutoSize = True
        Me.Label_ClearX_2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_ClearX_2.Location = New System.Drawing.Point(425, 226)
        Me.Label_ClearX_2.Name = "Label_ClearX_2"
        Me.Label_ClearX_2.Size = New System.Drawing.Size(33, 19)
        Me.Label_ClearX_2.TabIndex = 23
        Me.Label_ClearX_2.Text = "[m]"
        '
        'TextClearXwindow
        '
        Me.TextClearXwindow.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextClearXwindow.Location = New System.Drawing.Point(362, 222)
        Me.TextClearXwindow.Name = "TextClearXwindow"
        Me.TextClearXwindow.Size = New System.Drawing.Size(62, 26)
        Me.TextClearXwindow.TabIndex = 22
        '
        'LabelTitle_6
        '
        Me.LabelTitle_6.AutoSize = True
        Me.LabelTitle_6.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle_6.Location = New System.Drawing.Point(44, 224)
        Me.LabelTitle_6.Name = "LabelTitle_6"
        Me.LabelTitle_6.Size = New System.Drawing.Size(185, 19)
        Me.LabelTitle_6.TabIndex = 20
        Me.LabelTitle_6.Text = "Space HP  moving avg."
        '
        'Button6_SpaceHPMovingAvg
        '
        Me.Button6_SpaceHPMovingAvg.BackColor = System.Drawing.Color.Transparent
        Me.Button6_SpaceHPMovingAvg.BackgroundImage = CType(resources.GetObject("Button6_SpaceHPMovingAvg.BackgroundImage"), System.Drawing.Image)
        Me.Button6_SpaceHPMovingAvg.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button6_SpaceHPMovingAvg.FlatAppearance.BorderSize = 0
        Me.Button6_SpaceHPMovingAvg.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button6_SpaceHPMovingAvg.Location = New System.Drawing.Point(3, 213)
        Me.Button6_SpaceHPMovingAvg.Name = "Button6_SpaceHPMovingAvg"
        Me.Button6_SpaceHPMovingAvg.Size = New System.Drawing.Size(40, 40)
        Me.Button6_SpaceHPMovingAvg.TabIndex = 19
        Me.Button6_SpaceHPMovingAvg.UseVisualStyleBackColor = False
        '
        'Label_Migration_1
        '
        Me.Label_Migration_1.AutoSize = True
        Me.Label_Migration_1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Migration_1.Location = New System.Drawing.Point(222, 179)
        Me.Label_Migration_1.Name = "Label_Migration_1"
        Me.Label_Migration_1.Size = New System.Drawing.Size(88, 19)
        Me.Label_Migration_1.TabIndex = 16
        Me.Label_Migration_1.Text = "Max depth"
        '
        'Label_Migration_2
        '
        Me.Label_Migration_2.AutoSize = True
        Me.Label_Migration_2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Migration_2.Location = New System.Drawing.Point(379, 180)
        Me.Label_Migration_2.Name = "Label_Migration_2"
        Me.Label_Migration_2.Size = New System.Drawing.Size(33, 19)
        Me.Label_Migration_2.TabIndex = 18
        Me.Label_Migration_2.Text = "[m]"
        '
        'TextMaxDepth
        '
        Me.TextMaxDepth.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMaxDepth.Location = New System.Drawing.Point(316, 176)
        Me.TextMaxDepth.Name = "TextMaxDepth"
        Me.TextMaxDepth.Size = New System.Drawing.Size(62, 26)
        Me.TextMaxDepth.TabIndex = 17
        '
        'LabelTitle_5
        '
        Me.LabelTitle_5.AutoSize = True
        Me.LabelTitle_5.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle_5.Location = New System.Drawing.Point(44, 180)
        Me.LabelTitle_5.Name = "LabelTitle_5"
        Me.LabelTitle_5.Size = New System.Drawing.Size(80, 19)
        Me.LabelTitle_5.TabIndex = 15
        Me.LabelTitle_5.Text = "Migration"
        '
        'Button5_Migration
        '
        Me.Button5_Migration.BackColor = System.Drawing.Color.Transparent
        Me.Button5_Migration.BackgroundImage = CType(resources.GetObject("Button5_Migration.BackgroundImage"), System.Drawing.Image)
        Me.Button5_Migration.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button5_Migration.FlatAppearance.BorderSize = 0
        Me.Button5_Migration.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button5_Migration.Location = New System.Drawing.Point(3, 169)
        Me.Button5_Migration.Name = "Button5_Migration"
        Me.Button5_Migration.Size = New System.Drawing.Size(40, 40)
        Me.Button5_Migration.TabIndex = 14
        Me.Button5_Migration.UseVisualStyleBackColor = False
        '
        'Label_MaxDepth_1
        '
        Me.Label_MaxDepth_1.AutoSize = True
        Me.Label_MaxDepth_1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_MaxDepth_1.Location = New System.Drawing.Point(226, 305)
        Me.Label_MaxDepth_1.Name = "Label_MaxDepth_1"
        Me.Label_MaxDepth_1.Size = New System.Drawing.Size(88, 19)
        Me.Label_MaxDepth_1.TabIndex = 28
        Me.Label_MaxDepth_1.Text = "Max depth"
        '
        'Label_MaxDepth_2
        '
        Me.Label_MaxDepth_2.AutoSize = True
        Me.Label_MaxDepth_2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_MaxDepth_2.Location = New System.Drawing.Point(383, 306)
        Me.Label_MaxDepth_2.Name = "Label_MaxDepth_2"
        Me.Label_MaxDepth_2.Size = New System.Drawing.Size(33, 19)
        Me.Label_MaxDepth_2.TabIndex = 30
        Me.Label_MaxDepth_2.Text = "[m]"
        '
        'TextMaxDepthT
        '
        Me.TextMaxDepthT.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMaxDepthT.Location = New System.Drawing.Point(320, 302)
        Me.TextMaxDepthT.Name = "TextMaxDepthT"
        Me.TextMaxDepthT.Size = New System.Drawing.Size(62, 26)
        Me.TextMaxDepthT.TabIndex = 29
        '
        'LabelTitle_8
        '
        Me.LabelTitle_8.AutoSize = True
        Me.LabelTitle_8.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle_8.Location = New System.Drawing.Point(44, 306)
        Me.LabelTitle_8.Name = "LabelTitle_8"
        Me.LabelTitle_8.Size = New System.Drawing.Size(130, 19)
        Me.LabelTitle_8.TabIndex = 27
        Me.LabelTitle_8.Text = "Cross Migration"
        '
        'Button8_CrossMigration
        '
        Me.Button8_CrossMigration.BackColor = System.Drawing.Color.Transparent
        Me.Button8_CrossMigration.BackgroundImage = CType(resources.GetObject("Button8_CrossMigration.BackgroundImage"), System.Drawing.Image)
        Me.Button8_CrossMigration.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button8_CrossMigration.FlatAppearance.BorderSize = 0
        Me.Button8_CrossMigration.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button8_CrossMigration.Location = New System.Drawing.Point(3, 298)
        Me.Button8_CrossMigration.Name = "Button8_CrossMigration"
        Me.Button8_CrossMigration.Size = New System.Drawing.Size(40, 40)
        Me.Button8_CrossMigration.TabIndex = 26
        Me.Button8_CrossMigration.UseVisualStyleBackColor = False
        '
        'LabelTitle_10
        '
        Me.LabelTitle_10.AutoSize = True
        Me.LabelTitle_10.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle_10.Location = New System.Drawing.Point(44, 395)
        Me.LabelTitle_10.Name = "LabelTitle_10"
        Me.LabelTitle_10.Size = New System.Drawing.Size(131, 19)
        Me.LabelTitle_10.TabIndex = 34
        Me.LabelTitle_10.Text = "Cross Gain STC"
        '
        'Button10_CrossGainSTC
        '
        Me.Button10_CrossGainSTC.BackColor = System.Drawing.Color.Transparent
        Me.Button10_CrossGainSTC.BackgroundImage = CType(resources.GetObject("Button10_CrossGainSTC.BackgroundImage"), System.Drawing.Image)
        Me.Button10_CrossGainSTC.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button10_CrossGainSTC.FlatAppearance.BorderSize = 0
        Me.Button10_CrossGainSTC.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button10_CrossGainSTC.Location = New System.Drawing.Point(3, 384)
        Me.Button10_CrossGainSTC.Name = "Button10_CrossGainSTC"
        Me.Button10_CrossGainSTC.Size = New System.Drawing.Size(40, 40)
        Me.Button10_CrossGainSTC.TabIndex = 33
        Me.Button10_CrossGainSTC.UseVisualStyleBackColor = False
        '
        'LabelTitle_9
        '
        Me.LabelTitle_9.AutoSize = True
        Me.LabelTitle_9.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle_9.Location = New System.Drawing.Point(44, 352)
        Me.LabelTitle_9.Name = "LabelTitle_9"
        Me.LabelTitle_9.Size = New System.Drawing.Size(168, 19)
        Me.LabelTitle_9.TabIndex = 32
        Me.LabelTitle_9.Text = "Cross space HP avg."
        '
        'Button9_CrossSpaceHPAvg
        '
        Me.Button9_CrossSpaceHPAvg.BackColor = System.Drawing.Color.Transparent
        Me.Button9_CrossSpaceHPAvg.BackgroundImage = CType(resources.GetObject("Button9_CrossSpaceHPAvg.BackgroundImage"), System.Drawing.Image)
        Me.Button9_CrossSpaceHPAvg.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button9_CrossSpaceHPAvg.FlatAppearance.BorderSize = 0
        Me.Button9_CrossSpaceHPAvg.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button9_CrossSpaceHPAvg.Location = New System.Drawing.Point(3, 341)
        Me.Button9_CrossSpaceHPAvg.Name = "Button9_CrossSpaceHPAvg"
        Me.Button9_CrossSpaceHPAvg.Size = New System.Drawing.Size(40, 40)
        Me.Button9_CrossSpaceHPAvg.TabIndex = 31
        Me.Button9_CrossSpaceHPAvg.UseVisualStyleBackColor = False
        '
        'Label_TimeDomainBP_Filter_3
        '
        Me.Label_TimeDomainBP_Filter_3.AutoSize = True
        Me.Label_TimeDomainBP_Filter_3.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_TimeDomainBP_Filter_3.Location = New System.Drawing.Point(444, 11)
        Me.Label_TimeDomainBP_Filter_3.Name = "Label_TimeDomainBP_Filter_3"
        Me.Label_TimeDomainBP_Filter_3.Size = New System.Drawing.Size(56, 19)
        Me.Label_TimeDomainBP_Filter_3.TabIndex = 5
        Me.Label_TimeDomainBP_Filter_3.Text = "Hi Cut"
        '
        'Label_TimeDomainBP_Filter_4
        '
        Me.Label_TimeDomainBP_Filter_4.AutoSize = True
        Me.Label_TimeDomainBP_Filter_4.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_TimeDomainBP_Filter_4.Location = New System.Drawing.Point(564, 11)
        Me.Label_TimeDomainBP_Filter_4.Name = "Label_TimeDomainBP_Filter_4"
        Me.Label_TimeDomainBP_Filter_4.Size = New System.Drawing.Size(53, 19)
        Me.Label_TimeDomainBP_Filter_4.TabIndex = 7
        Me.Label_TimeDomainBP_Filter_4.Text = "[MHz]"
        '
        'Label_TimeDomainBP_Filter_1
        '
        Me.Label_TimeDomainBP_Filter_1.AutoSize = True
        Me.Label_TimeDomainBP_Filter_1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_TimeDomainBP_Filter_1.Location = New System.Drawing.Point(235, 11)
        Me.Label_TimeDomainBP_Filter_1.Name = "Label_TimeDomainBP_Filter_1"
        Me.Label_TimeDomainBP_Filter_1.Size = New System.Drawing.Size(73, 19)
        Me.Label_TimeDomainBP_Filter_1.TabIndex = 2
        Me.Label_TimeDomainBP_Filter_1.Text = "Low Cut"
        '
        'TextFreqMax
        '
        Me.TextFreqMax.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextFreqMax.Location = New System.Drawing.Point(502, 7)
        Me.TextFreqMax.Name = "TextFreqMax"
        Me.TextFreqMax.Size = New System.Drawing.Size(62, 26)
        Me.TextFreqMax.TabIndex = 6
        '
        'Label_TimeDomainBP_Filter_2
        '
        Me.Label_TimeDomainBP_Filter_2.AutoSize = True
        Me.Label_TimeDomainBP_Filter_2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_TimeDomainBP_Filter_2.Location = New System.Drawing.Point(374, 11)
        Me.Label_TimeDomainBP_Filter_2.Name = "Label_TimeDomainBP_Filter_2"
        Me.Label_TimeDomainBP_Filter_2.Size = New System.Drawing.Size(53, 19)
        Me.Label_TimeDomainBP_Filter_2.TabIndex = 4
        Me.Label_TimeDomainBP_Filter_2.Text = "[MHz]"
        '
        'TextFreqMin
        '
        Me.TextFreqMin.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextFreqMin.Location = New System.Drawing.Point(311, 7)
        Me.TextFreqMin.Name = "TextFreqMin"
        Me.TextFreqMin.Size = New System.Drawing.Size(62, 26)
        Me.TextFreqMin.TabIndex = 3
        '
        'LabelTitle_1
        '
        Me.LabelTitle_1.AutoSize = True
        Me.LabelTitle_1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle_1.Location = New System.Drawing.Point(44, 11)
        Me.LabelTitle_1.Name = "LabelTitle_1"
        Me.LabelTitle_1.Size = New System.Drawing.Size(171, 19)
        Me.LabelTitle_1.TabIndex = 1
        Me.LabelTitle_1.Text = "Time domain BP filter"
        '
        'Button1_TimedomainBPfilter
        '
        Me.Button1_TimedomainBPfilter.BackColor = System.Drawing.Color.Transparent
        Me.Button1_TimedomainBPfilter.BackgroundImage = CType(resources.GetObject("Button1_TimedomainBPfilter.BackgroundImage"), System.Drawing.Image)
        Me.Button1_TimedomainBPfilter.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button1_TimedomainBPfilter.FlatAppearance.BorderSize = 0
        Me.Button1_TimedomainBPfilter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1_TimedomainBPfilter.Location = New System.Drawing.Point(3, 0)
        Me.Button1_TimedomainBPfilter.Name = "Button1_TimedomainBPfilter"
        Me.Button1_TimedomainBPfilter.Size = New System.Drawing.Size(40, 40)
        Me.Button1_TimedomainBPfilter.TabIndex = 0
        Me.Button1_TimedomainBPfilter.UseVisualStyleBackColor = False
        '
        'Label_Synth_2
        '
        Me.Label_Synth_2.AutoSize = True
        Me.Label_Synth_2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Synth_2.Location = New System.Drawing.Point(363, 438)
        Me.Label_Synth_2.Name = "Label_Synth_2"
        Me.Label_Synth_2.Size = New System.Drawing.Size(33, 19)
        Me.Label_Synth_2.TabIndex = 39
        Me.Label_Synth_2.Text = "[m]"
        '
        'TextThreshold
        '
        Me.TextThreshold.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextThreshold.Location = New System.Drawing.Point(503, 434)
        Me.TextThreshold.Name = "TextThreshold"
        Me.TextThreshold.Size = New System.Drawing.Size(62, 26)
        Me.TextThreshold.TabIndex = 41
        '
        'TextDepthStep
        '
        Me.TextDepthStep.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextDepthStep.Location = New System.Drawing.Point(300, 434)
        Me.TextDepthStep.Name = "TextDepthStep"
        Me.TextDepthStep.Size = New System.Drawing.Size(62, 26)
        Me.TextDepthStep.TabIndex = 38
        '
        'Label_Synth_1
        '
        Me.Label_Synth_1.AutoSize = True
        Me.Label_Synth_1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Synth_1.Location = New System.Drawing.Point(203, 438)
        Me.Label_Synth_1.Name = "Label_Synth_1"
        Me.Label_Synth_1.Size = New System.Drawing.Size(92, 19)
        Me.Label_Synth_1.TabIndex = 37
        Me.Label_Synth_1.Text = "Depth step"
        '
        'LabelTitle_11
        '
        Me.LabelTitle_11.AutoSize = True
        Me.LabelTitle_11.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitle_11.Location = New System.Drawing.Point(44, 438)
        Me.LabelTitle_11.Name = "LabelTitle_11"
        Me.LabelTitle_11.Size = New System.Drawing.Size(85, 19)
        Me.LabelTitle_11.TabIndex = 36
        Me.LabelTitle_11.Text = "Synthesis"
        '
        'Label_Synth_4
        '
        Me.Label_Synth_4.AutoSize = True
        Me.Label_Synth_4.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Synth_4.Location = New System.Drawing.Point(565, 438)
        Me.Label_Synth_4.Name = "Label_Synth_4"
        Me.Label_Synth_4.Size = New System.Drawing.Size(41, 19)
        Me.Label_Synth_4.TabIndex = 42
        Me.Label_Synth_4.Text = "[dB]"
        '
        'Button11_Synthesis
        '
        Me.Button11_Synthesis.BackColor = System.Drawing.Color.Transparent
        Me.Button11_Synthesis.BackgroundImage = My.Resources.Resources.accensione_off
        Me.Button11_Synthesis.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button11_Synthesis.FlatAppearance.BorderSize = 0
        Me.Button11_Synthesis.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button11_Synthesis.Location = New System.Drawing.Point(3, 427)
        Me.Button11_Synthesis.Name = "Button11_Synthesis"
        Me.Button11_Synthesis.Size = New System.Drawing.Size(40, 40)
        Me.Button11_Synthesis.TabIndex = 35
        Me.Button11_Synthesis.UseVisualStyleBackColor = False
        '
        'Label_Synth_3
        '
        Me.Label_Synth_3.AutoSize = True
        Me.Label_Synth_3.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Synth_3.Location = New System.Drawing.Point(412, 438)
        Me.Label_Synth_3.Name = "Label_Synth_3"
        Me.Label_Synth_3.Size = New System.Drawing.Size(87, 19)
        Me.Label_Synth_3.TabIndex = 40
        Me.Label_Synth_3.Text = "Threshold"
        '
        'ACQ_ProcessSettingPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label_Synth_3)
        Me.Controls.Add(Me.LabelTitle_10)
        Me.Controls.Add(Me.Button11_Synthesis)
        Me.Controls.Add(Me.Label_Synth_4)
        Me.Controls.Add(Me.LabelTitle_9)
        Me.Controls.Add(Me.LabelTitle_11)
        Me.Controls.Add(Me.Button10_CrossGainSTC)
        Me.Controls.Add(Me.Label_Synth_1)
        Me.Controls.Add(Me.Label_MaxDepth_1)
        Me.Controls.Add(Me.TextDepthStep)
        Me.Controls.Add(Me.Button9_CrossSpaceHPAvg)
        Me.Controls.Add(Me.TextThreshold)
        Me.Controls.Add(Me.LabelTitle_7)
        Me.Controls.Add(Me.Label_Synth_2)
        Me.Controls.Add(Me.Label_MaxDepth_2)
        Me.Controls.Add(Me.Label_ClearX_1)
        Me.Controls.Add(Me.TextMaxDepthT)
        Me.Controls.Add(Me.Button7_2ndGainSTC)
        Me.Controls.Add(Me.LabelTitle_8)
        Me.Controls.Add(Me.Label_Migration_1)
        Me.Controls.Add(Me.Button8_CrossMigration)
        Me.Controls.Add(Me.Label_ClearX_2)
        Me.Controls.Add(Me.LabelTitle_4)
        Me.Controls.Add(Me.TextClearXwindow)
        Me.Controls.Add(Me.Label_Migration_2)
        Me.Controls.Add(Me.LabelTitle_6)
        Me.Controls.Add(Me.LabelTitle_3)
        Me.Controls.Add(Me.Button6_SpaceHPMovingAvg)
        Me.Controls.Add(Me.TextMaxDepth)
        Me.Controls.Add(Me.Button4_GainSTC)
        Me.Controls.Add(Me.LabelTitle_5)
        Me.Controls.Add(Me.LabelTitle_2)
        Me.Controls.Add(Me.Button5_Migration)
        Me.Controls.Add(Me.Button3_BackgroundRemoval)
        Me.Controls.Add(Me.Label_TimeDomainBP_Filter_3)
        Me.Controls.Add(Me.Button2_SoilCalibration)
        Me.Controls.Add(Me.Label_TimeDomainBP_Filter_4)
        Me.Controls.Add(Me.Label_TimeDomainBP_Filter_1)
        Me.Controls.Add(Me.TextFreqMax)
        Me.Controls.Add(Me.Label_TimeDomainBP_Filter_2)
        Me.Controls.Add(Me.TextFreqMin)
        Me.Controls.Add(Me.LabelTitle_1)
        Me.Controls.Add(Me.Button1_TimedomainBPfilter)
        Me.Name = "ACQ_ProcessSettingPage"
        Me.Size = New System.Drawing.Size(635, 471)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelTitle_2 As System.Windows.Forms.Label
    Friend WithEvents Button2_SoilCalibration As System.Windows.Forms.Button
    Friend WithEvents LabelTitle_4 As System.Windows.Forms.Label
    Friend WithEvents Button4_GainSTC As System.Windows.Forms.Button
    Friend WithEvents LabelTitle_3 As System.Windows.Forms.Label
    Friend WithEvents Button3_BackgroundRemoval As System.Windows.Forms.Button
    Friend WithEvents LabelTitle_7 As System.Windows.Forms.Label
    Friend WithEvents Button7_2ndGainSTC As System.Windows.Forms.Button
    Friend WithEvents Label_ClearX_1 As System.Windows.Forms.Label
    Friend WithEvents Label_ClearX_2 As System.Windows.Forms.Label
    Friend WithEvents TextClearXwindow As System.Windows.Forms.TextBox
    Friend WithEvents LabelTitle_6 As System.Windows.Forms.Label
    Friend WithEvents Button6_SpaceHPMovingAvg As System.Windows.Forms.Button
    Friend WithEvents Label_Migration_1 As System.Windows.Forms.Label
    Friend WithEvents Label_Migration_2 As System.Windows.Forms.Label
    Friend WithEvents TextMaxDepth As System.Windows.Forms.TextBox
    Friend WithEvents LabelTitle_5 As System.Windows.Forms.Label
    Friend WithEvents Button5_Migration As System.Windows.Forms.Button
    Friend WithEvents Label_MaxDepth_1 As System.Windows.Forms.Label
    Friend WithEvents Label_MaxDepth_2 As System.Windows.Forms.Label
    Friend WithEvents TextMaxDepthT As System.Windows.Forms.TextBox
    Friend WithEvents LabelTitle_8 As System.Windows.Forms.Label
    Friend WithEvents Button8_CrossMigration As System.Windows.Forms.Button
    Friend WithEvents LabelTitle_10 As System.Windows.Forms.Label
    Friend WithEvents Button10_CrossGainSTC As System.Windows.Forms.Button
    Friend WithEvents LabelTitle_9 As System.Windows.Forms.Label
    Friend WithEvents Button9_CrossSpaceHPAvg As System.Windows.Forms.Button
    Friend WithEvents Label_TimeDomainBP_Filter_3 As System.Windows.Forms.Label
    Friend WithEvents Label_TimeDomainBP_Filter_4 As System.Windows.Forms.Label
    Friend WithEvents Label_TimeDomainBP_Filter_1 As System.Windows.Forms.Label
    Friend WithEvents TextFreqMax As System.Windows.Forms.TextBox
    Friend WithEvents Label_TimeDomainBP_Filter_2 As System.Windows.Forms.Label
    Friend WithEvents TextFreqMin As System.Windows.Forms.TextBox
    Friend WithEvents LabelTitle_1 As System.Windows.Forms.Label
    Friend WithEvents Button1_TimedomainBPfilter As System.Windows.Forms.Button
    Friend WithEvents Label_Synth_2 As System.Windows.Forms.Label
    Friend WithEvents TextThreshold As System.Windows.Forms.TextBox
    Friend WithEvents TextDepthStep As System.Windows.Forms.TextBox
    Friend WithEvents Label_Synth_1 As System.Windows.Forms.Label
    Friend WithEvents LabelTitle_11 As System.Windows.Forms.Label
    Friend WithEvents Label_Synth_4 As System.Windows.Forms.Label
    Friend WithEvents Button11_Synthesis As System.Windows.Forms.Button
    Friend WithEvents Label_Synth_3 As System.Windows.Forms.Label

End Class
