Partial Class FS_Installer
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbCompatibility = New System.Windows.Forms.GroupBox
        Me.rbCompatibility_Single = New System.Windows.Forms.RadioButton
        Me.rbCompatibility_Multiple = New System.Windows.Forms.RadioButton
        Me.gbCompatibility_Addons = New System.Windows.Forms.GroupBox
        Me.rbVicPlus = New System.Windows.Forms.RadioButton
        Me.rbEVI = New System.Windows.Forms.RadioButton
        Me.rbBCRoads = New System.Windows.Forms.RadioButton
        Me.rbBCRoads_and_EVI = New System.Windows.Forms.RadioButton
        Me.rbVanPlus = New System.Windows.Forms.RadioButton
        Me.rbDefault = New System.Windows.Forms.RadioButton
        Me.rbUT = New System.Windows.Forms.RadioButton
        Me.rbPNW = New System.Windows.Forms.RadioButton
        Me.chkSL_Backup = New System.Windows.Forms.CheckBox
        Me.lblSL_Name = New System.Windows.Forms.Label
        Me.tbSL_Name = New System.Windows.Forms.TextBox
        Me.chkSL_Update = New System.Windows.Forms.CheckBox
        Me.lblAirport = New System.Windows.Forms.Label
        Me.chkDelTemp = New System.Windows.Forms.CheckBox
        Me.gbMode = New System.Windows.Forms.GroupBox
        Me.rbUpdate_VicPlus = New System.Windows.Forms.RadioButton
        Me.rbUpdate = New System.Windows.Forms.RadioButton
        Me.rbNew = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rbFSX = New System.Windows.Forms.RadioButton
        Me.rbFS9 = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblCompatibility = New System.Windows.Forms.Label
        Me.btnPath_Install = New System.Windows.Forms.Button
        Me.btnPath_FS = New System.Windows.Forms.Button
        Me.tbPath_Install = New System.Windows.Forms.TextBox
        Me.tbPath_FS = New System.Windows.Forms.TextBox
        Me.btnInstall = New System.Windows.Forms.Button
        Me.lblPath_Install = New System.Windows.Forms.Label
        Me.lblPath_FS = New System.Windows.Forms.Label
        Me.chkPNW = New System.Windows.Forms.CheckBox
        Me.chkVanPlus = New System.Windows.Forms.CheckBox
        Me.chkUT = New System.Windows.Forms.CheckBox
        Me.lblOptionalScenery = New System.Windows.Forms.Label
        Me.chkVicPlus = New System.Windows.Forms.CheckBox
        Me.chkEVI = New System.Windows.Forms.CheckBox
        Me.chkBCRoads = New System.Windows.Forms.CheckBox
        Me.chkInstallACs = New System.Windows.Forms.CheckBox
        Me.lblAI_VFC_Models = New System.Windows.Forms.Label
        Me.chkVIVA = New System.Windows.Forms.CheckBox
        Me.lblVIVA_Version = New System.Windows.Forms.Label
        Me.lblVIVA = New System.Windows.Forms.Label
        Me.lblAI_VFC_TNG = New System.Windows.Forms.Label
        Me.chkAI_VFC_TNG_152 = New System.Windows.Forms.CheckBox
        Me.chkCustomAI_3 = New System.Windows.Forms.CheckBox
        Me.gbAI_VFC_Models = New System.Windows.Forms.GroupBox
        Me.rbAI_VFC_HTAI = New System.Windows.Forms.RadioButton
        Me.rbAI_VFC_Stock = New System.Windows.Forms.RadioButton
        Me.chkCustomAI_2 = New System.Windows.Forms.CheckBox
        Me.chkAI_VFC_TNG_172 = New System.Windows.Forms.CheckBox
        Me.chkAI_VFC = New System.Windows.Forms.CheckBox
        Me.chkCustomAI_1 = New System.Windows.Forms.CheckBox
        Me.lblAI = New System.Windows.Forms.Label
        Me.btnPath_VIVA = New System.Windows.Forms.Button
        Me.tbPath_VIVA = New System.Windows.Forms.TextBox
        Me.btnPath_AC = New System.Windows.Forms.Button
        Me.tbPath_AC = New System.Windows.Forms.TextBox
        Me.gbVIVA_Version = New System.Windows.Forms.GroupBox
        Me.rbViva_Org = New System.Windows.Forms.RadioButton
        Me.rbViva_PS = New System.Windows.Forms.RadioButton
        Me.chkAutoJetways = New System.Windows.Forms.CheckBox
        Me.lblLights = New System.Windows.Forms.Label
        Me.chkStaticAC_3 = New System.Windows.Forms.CheckBox
        Me.gbLights = New System.Windows.Forms.GroupBox
        Me.rbLights_Custom = New System.Windows.Forms.RadioButton
        Me.rbLights_Stock = New System.Windows.Forms.RadioButton
        Me.chkAutoGates = New System.Windows.Forms.CheckBox
        Me.chkOptionalScenery_4 = New System.Windows.Forms.CheckBox
        Me.chkStaticAC_4 = New System.Windows.Forms.CheckBox
        Me.chkOptionalScenery_2 = New System.Windows.Forms.CheckBox
        Me.chkOptionalScenery_3 = New System.Windows.Forms.CheckBox
        Me.chkStaticAC_2 = New System.Windows.Forms.CheckBox
        Me.chkOptionalScenery_1 = New System.Windows.Forms.CheckBox
        Me.chkStaticAC_1 = New System.Windows.Forms.CheckBox
        Me.chkOptionalScenery_6 = New System.Windows.Forms.CheckBox
        Me.chkOptionalScenery_5 = New System.Windows.Forms.CheckBox
        Me.chkStaticAC_5 = New System.Windows.Forms.CheckBox
        Me.chkSaveAll = New System.Windows.Forms.CheckBox
        Me.chkStaticAC_6 = New System.Windows.Forms.CheckBox
        Me.chkCustomAI_6 = New System.Windows.Forms.CheckBox
        Me.chkCustomAI_5 = New System.Windows.Forms.CheckBox
        Me.chkCustomAI_4 = New System.Windows.Forms.CheckBox
        Me.gbCompatibility.SuspendLayout()
        Me.gbCompatibility_Addons.SuspendLayout()
        Me.gbMode.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.gbAI_VFC_Models.SuspendLayout()
        Me.gbVIVA_Version.SuspendLayout()
        Me.gbLights.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbCompatibility
        '
        Me.gbCompatibility.Controls.Add(Me.rbCompatibility_Single)
        Me.gbCompatibility.Controls.Add(Me.rbCompatibility_Multiple)
        Me.gbCompatibility.Location = New System.Drawing.Point(367, 189)
        Me.gbCompatibility.Name = "gbCompatibility"
        Me.gbCompatibility.Size = New System.Drawing.Size(146, 32)
        Me.gbCompatibility.TabIndex = 270
        Me.gbCompatibility.TabStop = False
        '
        'rbCompatibility_Single
        '
        Me.rbCompatibility_Single.AutoSize = True
        Me.rbCompatibility_Single.Location = New System.Drawing.Point(9, 10)
        Me.rbCompatibility_Single.Name = "rbCompatibility_Single"
        Me.rbCompatibility_Single.Size = New System.Drawing.Size(54, 17)
        Me.rbCompatibility_Single.TabIndex = 94
        Me.rbCompatibility_Single.TabStop = True
        Me.rbCompatibility_Single.Text = "Single"
        Me.rbCompatibility_Single.UseVisualStyleBackColor = True
        '
        'rbCompatibility_Multiple
        '
        Me.rbCompatibility_Multiple.AutoSize = True
        Me.rbCompatibility_Multiple.Location = New System.Drawing.Point(79, 10)
        Me.rbCompatibility_Multiple.Name = "rbCompatibility_Multiple"
        Me.rbCompatibility_Multiple.Size = New System.Drawing.Size(61, 17)
        Me.rbCompatibility_Multiple.TabIndex = 95
        Me.rbCompatibility_Multiple.TabStop = True
        Me.rbCompatibility_Multiple.Text = "Multiple"
        Me.rbCompatibility_Multiple.UseVisualStyleBackColor = True
        '
        'gbCompatibility_Addons
        '
        Me.gbCompatibility_Addons.Controls.Add(Me.rbVicPlus)
        Me.gbCompatibility_Addons.Controls.Add(Me.rbEVI)
        Me.gbCompatibility_Addons.Controls.Add(Me.rbBCRoads)
        Me.gbCompatibility_Addons.Controls.Add(Me.rbBCRoads_and_EVI)
        Me.gbCompatibility_Addons.Controls.Add(Me.rbVanPlus)
        Me.gbCompatibility_Addons.Controls.Add(Me.rbDefault)
        Me.gbCompatibility_Addons.Controls.Add(Me.rbUT)
        Me.gbCompatibility_Addons.Controls.Add(Me.rbPNW)
        Me.gbCompatibility_Addons.Location = New System.Drawing.Point(16, 217)
        Me.gbCompatibility_Addons.Name = "gbCompatibility_Addons"
        Me.gbCompatibility_Addons.Size = New System.Drawing.Size(775, 35)
        Me.gbCompatibility_Addons.TabIndex = 268
        Me.gbCompatibility_Addons.TabStop = False
        '
        'rbVicPlus
        '
        Me.rbVicPlus.AutoSize = True
        Me.rbVicPlus.Location = New System.Drawing.Point(387, 12)
        Me.rbVicPlus.Name = "rbVicPlus"
        Me.rbVicPlus.Size = New System.Drawing.Size(66, 17)
        Me.rbVicPlus.TabIndex = 217
        Me.rbVicPlus.TabStop = True
        Me.rbVicPlus.Text = "Victoria+"
        Me.rbVicPlus.UseVisualStyleBackColor = True
        '
        'rbEVI
        '
        Me.rbEVI.AutoSize = True
        Me.rbEVI.Location = New System.Drawing.Point(567, 12)
        Me.rbEVI.Name = "rbEVI"
        Me.rbEVI.Size = New System.Drawing.Size(94, 17)
        Me.rbEVI.TabIndex = 216
        Me.rbEVI.TabStop = True
        Me.rbEVI.Text = "EVI Shorelines"
        Me.rbEVI.UseVisualStyleBackColor = True
        '
        'rbBCRoads
        '
        Me.rbBCRoads.AutoSize = True
        Me.rbBCRoads.Location = New System.Drawing.Point(478, 12)
        Me.rbBCRoads.Name = "rbBCRoads"
        Me.rbBCRoads.Size = New System.Drawing.Size(73, 17)
        Me.rbBCRoads.TabIndex = 215
        Me.rbBCRoads.TabStop = True
        Me.rbBCRoads.Text = "BC Roads"
        Me.rbBCRoads.UseVisualStyleBackColor = True
        '
        'rbBCRoads_and_EVI
        '
        Me.rbBCRoads_and_EVI.AutoSize = True
        Me.rbBCRoads_and_EVI.Location = New System.Drawing.Point(676, 12)
        Me.rbBCRoads_and_EVI.Name = "rbBCRoads_and_EVI"
        Me.rbBCRoads_and_EVI.Size = New System.Drawing.Size(99, 17)
        Me.rbBCRoads_and_EVI.TabIndex = 214
        Me.rbBCRoads_and_EVI.TabStop = True
        Me.rbBCRoads_and_EVI.Text = "BCRoads && EVI"
        Me.rbBCRoads_and_EVI.UseVisualStyleBackColor = True
        '
        'rbVanPlus
        '
        Me.rbVanPlus.AutoSize = True
        Me.rbVanPlus.Location = New System.Drawing.Point(293, 12)
        Me.rbVanPlus.Name = "rbVanPlus"
        Me.rbVanPlus.Size = New System.Drawing.Size(83, 17)
        Me.rbVanPlus.TabIndex = 213
        Me.rbVanPlus.TabStop = True
        Me.rbVanPlus.Text = "Vancouver+"
        Me.rbVanPlus.UseVisualStyleBackColor = True
        '
        'rbDefault
        '
        Me.rbDefault.AutoSize = True
        Me.rbDefault.Location = New System.Drawing.Point(6, 12)
        Me.rbDefault.Name = "rbDefault"
        Me.rbDefault.Size = New System.Drawing.Size(59, 17)
        Me.rbDefault.TabIndex = 206
        Me.rbDefault.TabStop = True
        Me.rbDefault.Text = "Default"
        Me.rbDefault.UseVisualStyleBackColor = True
        '
        'rbUT
        '
        Me.rbUT.AutoSize = True
        Me.rbUT.Location = New System.Drawing.Point(74, 12)
        Me.rbUT.Name = "rbUT"
        Me.rbUT.Size = New System.Drawing.Size(99, 17)
        Me.rbUT.TabIndex = 209
        Me.rbUT.TabStop = True
        Me.rbUT.Text = "Ultimate Terrain"
        Me.rbUT.UseVisualStyleBackColor = True
        '
        'rbPNW
        '
        Me.rbPNW.AutoSize = True
        Me.rbPNW.Location = New System.Drawing.Point(180, 12)
        Me.rbPNW.Name = "rbPNW"
        Me.rbPNW.Size = New System.Drawing.Size(107, 17)
        Me.rbPNW.TabIndex = 208
        Me.rbPNW.TabStop = True
        Me.rbPNW.Text = "ORBX FTX PNW"
        Me.rbPNW.UseVisualStyleBackColor = True
        '
        'chkSL_Backup
        '
        Me.chkSL_Backup.AutoSize = True
        Me.chkSL_Backup.Checked = True
        Me.chkSL_Backup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSL_Backup.Location = New System.Drawing.Point(530, 334)
        Me.chkSL_Backup.Name = "chkSL_Backup"
        Me.chkSL_Backup.Size = New System.Drawing.Size(139, 17)
        Me.chkSL_Backup.TabIndex = 266
        Me.chkSL_Backup.Text = "Backup Scenery Library"
        Me.chkSL_Backup.UseVisualStyleBackColor = True
        '
        'lblSL_Name
        '
        Me.lblSL_Name.AutoSize = True
        Me.lblSL_Name.Location = New System.Drawing.Point(305, 335)
        Me.lblSL_Name.Name = "lblSL_Name"
        Me.lblSL_Name.Size = New System.Drawing.Size(35, 13)
        Me.lblSL_Name.TabIndex = 265
        Me.lblSL_Name.Text = "Name"
        '
        'tbSL_Name
        '
        Me.tbSL_Name.Location = New System.Drawing.Point(346, 331)
        Me.tbSL_Name.Name = "tbSL_Name"
        Me.tbSL_Name.Size = New System.Drawing.Size(123, 20)
        Me.tbSL_Name.TabIndex = 264
        '
        'chkSL_Update
        '
        Me.chkSL_Update.AutoSize = True
        Me.chkSL_Update.Location = New System.Drawing.Point(119, 334)
        Me.chkSL_Update.Name = "chkSL_Update"
        Me.chkSL_Update.Size = New System.Drawing.Size(137, 17)
        Me.chkSL_Update.TabIndex = 262
        Me.chkSL_Update.Text = "Update Scenery Library"
        Me.chkSL_Update.UseVisualStyleBackColor = True
        '
        'lblAirport
        '
        Me.lblAirport.AutoSize = True
        Me.lblAirport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAirport.Location = New System.Drawing.Point(353, 87)
        Me.lblAirport.Name = "lblAirport"
        Me.lblAirport.Size = New System.Drawing.Size(57, 13)
        Me.lblAirport.TabIndex = 259
        Me.lblAirport.Text = "lblAirport"
        '
        'chkDelTemp
        '
        Me.chkDelTemp.AutoSize = True
        Me.chkDelTemp.Location = New System.Drawing.Point(447, 381)
        Me.chkDelTemp.Name = "chkDelTemp"
        Me.chkDelTemp.Size = New System.Drawing.Size(171, 17)
        Me.chkDelTemp.TabIndex = 256
        Me.chkDelTemp.Text = "Delete Temporary Files On Exit"
        Me.chkDelTemp.UseVisualStyleBackColor = True
        '
        'gbMode
        '
        Me.gbMode.Controls.Add(Me.rbUpdate_VicPlus)
        Me.gbMode.Controls.Add(Me.rbUpdate)
        Me.gbMode.Controls.Add(Me.rbNew)
        Me.gbMode.Location = New System.Drawing.Point(192, 103)
        Me.gbMode.Name = "gbMode"
        Me.gbMode.Size = New System.Drawing.Size(485, 34)
        Me.gbMode.TabIndex = 230
        Me.gbMode.TabStop = False
        '
        'rbUpdate_VicPlus
        '
        Me.rbUpdate_VicPlus.AutoSize = True
        Me.rbUpdate_VicPlus.Location = New System.Drawing.Point(304, 11)
        Me.rbUpdate_VicPlus.Name = "rbUpdate_VicPlus"
        Me.rbUpdate_VicPlus.Size = New System.Drawing.Size(158, 17)
        Me.rbUpdate_VicPlus.TabIndex = 68
        Me.rbUpdate_VicPlus.Text = "Update Victoria+ FSX Ver. 7"
        Me.rbUpdate_VicPlus.UseVisualStyleBackColor = True
        '
        'rbUpdate
        '
        Me.rbUpdate.AutoSize = True
        Me.rbUpdate.Location = New System.Drawing.Point(132, 11)
        Me.rbUpdate.Name = "rbUpdate"
        Me.rbUpdate.Size = New System.Drawing.Size(135, 17)
        Me.rbUpdate.TabIndex = 67
        Me.rbUpdate.TabStop = True
        Me.rbUpdate.Text = "Update existing version"
        Me.rbUpdate.UseVisualStyleBackColor = True
        '
        'rbNew
        '
        Me.rbNew.AutoSize = True
        Me.rbNew.Location = New System.Drawing.Point(9, 11)
        Me.rbNew.Name = "rbNew"
        Me.rbNew.Size = New System.Drawing.Size(99, 17)
        Me.rbNew.TabIndex = 66
        Me.rbNew.TabStop = True
        Me.rbNew.Text = "New installation"
        Me.rbNew.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 664)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.TabIndex = 229
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbFSX)
        Me.GroupBox2.Controls.Add(Me.rbFS9)
        Me.GroupBox2.Location = New System.Drawing.Point(393, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(110, 34)
        Me.GroupBox2.TabIndex = 227
        Me.GroupBox2.TabStop = False
        '
        'rbFSX
        '
        Me.rbFSX.AllowDrop = True
        Me.rbFSX.AutoCheck = False
        Me.rbFSX.AutoSize = True
        Me.rbFSX.Location = New System.Drawing.Point(56, 12)
        Me.rbFSX.Name = "rbFSX"
        Me.rbFSX.Size = New System.Drawing.Size(45, 17)
        Me.rbFSX.TabIndex = 53
        Me.rbFSX.TabStop = True
        Me.rbFSX.Text = "FSX"
        Me.rbFSX.UseVisualStyleBackColor = True
        '
        'rbFS9
        '
        Me.rbFS9.AutoCheck = False
        Me.rbFS9.AutoSize = True
        Me.rbFS9.Location = New System.Drawing.Point(6, 12)
        Me.rbFS9.Name = "rbFS9"
        Me.rbFS9.Size = New System.Drawing.Size(44, 17)
        Me.rbFS9.TabIndex = 52
        Me.rbFS9.TabStop = True
        Me.rbFS9.Text = "FS9"
        Me.rbFS9.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(251, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "FLIGHTSIM VERSION:"
        '
        'lblCompatibility
        '
        Me.lblCompatibility.AutoSize = True
        Me.lblCompatibility.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompatibility.Location = New System.Drawing.Point(283, 201)
        Me.lblCompatibility.Name = "lblCompatibility"
        Me.lblCompatibility.Size = New System.Drawing.Size(78, 13)
        Me.lblCompatibility.TabIndex = 225
        Me.lblCompatibility.Text = "Compatibility"
        '
        'btnPath_Install
        '
        Me.btnPath_Install.Location = New System.Drawing.Point(640, 142)
        Me.btnPath_Install.Name = "btnPath_Install"
        Me.btnPath_Install.Size = New System.Drawing.Size(56, SPACING_CHK)
        Me.btnPath_Install.TabIndex = 224
        Me.btnPath_Install.Text = "Select"
        Me.btnPath_Install.UseVisualStyleBackColor = True
        '
        'btnPath_FS
        '
        Me.btnPath_FS.Location = New System.Drawing.Point(640, 45)
        Me.btnPath_FS.Name = "btnPath_FS"
        Me.btnPath_FS.Size = New System.Drawing.Size(56, SPACING_CHK)
        Me.btnPath_FS.TabIndex = 223
        Me.btnPath_FS.Text = "Select"
        Me.btnPath_FS.UseVisualStyleBackColor = True
        '
        'tbPath_Install
        '
        Me.tbPath_Install.Location = New System.Drawing.Point(165, 152)
        Me.tbPath_Install.Name = "tbPath_Install"
        Me.tbPath_Install.Size = New System.Drawing.Size(453, 20)
        Me.tbPath_Install.TabIndex = 222
        '
        'tbPath_FS
        '
        Me.tbPath_FS.Location = New System.Drawing.Point(165, 51)
        Me.tbPath_FS.Name = "tbPath_FS"
        Me.tbPath_FS.Size = New System.Drawing.Size(453, 20)
        Me.tbPath_FS.TabIndex = 221
        '
        'btnInstall
        '
        Me.btnInstall.Location = New System.Drawing.Point(283, 373)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(93, 31)
        Me.btnInstall.TabIndex = 220
        Me.btnInstall.Text = "Install"
        Me.btnInstall.UseVisualStyleBackColor = True
        '
        'lblPath_Install
        '
        Me.lblPath_Install.AutoSize = True
        Me.lblPath_Install.Location = New System.Drawing.Point(72, 155)
        Me.lblPath_Install.Name = "lblPath_Install"
        Me.lblPath_Install.Size = New System.Drawing.Size(87, 13)
        Me.lblPath_Install.TabIndex = 219
        Me.lblPath_Install.Text = "Top Level Folder"
        '
        'lblPath_FS
        '
        Me.lblPath_FS.AutoSize = True
        Me.lblPath_FS.Location = New System.Drawing.Point(80, 54)
        Me.lblPath_FS.Name = "lblPath_FS"
        Me.lblPath_FS.Size = New System.Drawing.Size(79, 13)
        Me.lblPath_FS.TabIndex = 218
        Me.lblPath_FS.Text = "FS Base Folder"
        '
        'chkPNW
        '
        Me.chkPNW.AutoSize = True
        Me.chkPNW.Location = New System.Drawing.Point(243, 437)
        Me.chkPNW.Name = "chkPNW"
        Me.chkPNW.Size = New System.Drawing.Size(108, 17)
        Me.chkPNW.TabIndex = 275
        Me.chkPNW.Text = "ORBX FTX PNW"
        Me.chkPNW.UseVisualStyleBackColor = True
        '
        'chkVanPlus
        '
        Me.chkVanPlus.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.chkVanPlus.AutoSize = True
        Me.chkVanPlus.Location = New System.Drawing.Point(44, 437)
        Me.chkVanPlus.Name = "chkVanPlus"
        Me.chkVanPlus.Size = New System.Drawing.Size(84, 17)
        Me.chkVanPlus.TabIndex = 273
        Me.chkVanPlus.Text = "Vancouver+"
        Me.chkVanPlus.UseVisualStyleBackColor = True
        '
        'chkUT
        '
        Me.chkUT.AutoSize = True
        Me.chkUT.Location = New System.Drawing.Point(134, 437)
        Me.chkUT.Name = "chkUT"
        Me.chkUT.Size = New System.Drawing.Size(100, 17)
        Me.chkUT.TabIndex = 271
        Me.chkUT.Text = "Ultimate Terrain"
        Me.chkUT.UseVisualStyleBackColor = True
        '
        'lblOptionalScenery
        '
        Me.lblOptionalScenery.AutoSize = True
        Me.lblOptionalScenery.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOptionalScenery.Location = New System.Drawing.Point(330, 270)
        Me.lblOptionalScenery.Name = "lblOptionalScenery"
        Me.lblOptionalScenery.Size = New System.Drawing.Size(104, 13)
        Me.lblOptionalScenery.TabIndex = 278
        Me.lblOptionalScenery.Text = "Optional Scenery"
        '
        'chkVicPlus
        '
        Me.chkVicPlus.AutoSize = True
        Me.chkVicPlus.Location = New System.Drawing.Point(569, 437)
        Me.chkVicPlus.Name = "chkVicPlus"
        Me.chkVicPlus.Size = New System.Drawing.Size(67, 17)
        Me.chkVicPlus.TabIndex = 281
        Me.chkVicPlus.Text = "Victoria+"
        Me.chkVicPlus.UseVisualStyleBackColor = True
        '
        'chkEVI
        '
        Me.chkEVI.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.chkEVI.AutoSize = True
        Me.chkEVI.Location = New System.Drawing.Point(361, 437)
        Me.chkEVI.Name = "chkEVI"
        Me.chkEVI.Size = New System.Drawing.Size(95, 17)
        Me.chkEVI.TabIndex = 280
        Me.chkEVI.Text = "EVI Shorelines"
        Me.chkEVI.UseVisualStyleBackColor = True
        '
        'chkBCRoads
        '
        Me.chkBCRoads.AutoSize = True
        Me.chkBCRoads.Location = New System.Drawing.Point(462, 437)
        Me.chkBCRoads.Name = "chkBCRoads"
        Me.chkBCRoads.Size = New System.Drawing.Size(74, 17)
        Me.chkBCRoads.TabIndex = 279
        Me.chkBCRoads.Text = "BC Roads"
        Me.chkBCRoads.UseVisualStyleBackColor = True
        '
        'chkInstallACs
        '
        Me.chkInstallACs.AutoSize = True
        Me.chkInstallACs.Location = New System.Drawing.Point(89, 700)
        Me.chkInstallACs.Name = "chkInstallACs"
        Me.chkInstallACs.Size = New System.Drawing.Size(100, 17)
        Me.chkInstallACs.TabIndex = 300
        Me.chkInstallACs.Text = "Install Aircraft in"
        Me.chkInstallACs.UseVisualStyleBackColor = True
        '
        'lblAI_VFC_Models
        '
        Me.lblAI_VFC_Models.AutoSize = True
        Me.lblAI_VFC_Models.Location = New System.Drawing.Point(427, 647)
        Me.lblAI_VFC_Models.Name = "lblAI_VFC_Models"
        Me.lblAI_VFC_Models.Size = New System.Drawing.Size(44, 13)
        Me.lblAI_VFC_Models.TabIndex = 299
        Me.lblAI_VFC_Models.Text = "Models:"
        '
        'chkVIVA
        '
        Me.chkVIVA.AutoSize = True
        Me.chkVIVA.Location = New System.Drawing.Point(119, 762)
        Me.chkVIVA.Name = "chkVIVA"
        Me.chkVIVA.Size = New System.Drawing.Size(64, 17)
        Me.chkVIVA.TabIndex = 298
        Me.chkVIVA.Text = "Install in"
        Me.chkVIVA.UseVisualStyleBackColor = True
        '
        'lblVIVA_Version
        '
        Me.lblVIVA_Version.AutoSize = True
        Me.lblVIVA_Version.Location = New System.Drawing.Point(251, 791)
        Me.lblVIVA_Version.Name = "lblVIVA_Version"
        Me.lblVIVA_Version.Size = New System.Drawing.Size(45, 13)
        Me.lblVIVA_Version.TabIndex = 297
        Me.lblVIVA_Version.Text = "Version:"
        '
        'lblVIVA
        '
        Me.lblVIVA.AutoSize = True
        Me.lblVIVA.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVIVA.Location = New System.Drawing.Point(326, 738)
        Me.lblVIVA.Name = "lblVIVA"
        Me.lblVIVA.Size = New System.Drawing.Size(71, 13)
        Me.lblVIVA.TabIndex = 296
        Me.lblVIVA.Text = "VIVA BASE"
        '
        'lblAI_VFC_TNG
        '
        Me.lblAI_VFC_TNG.AutoSize = True
        Me.lblAI_VFC_TNG.Location = New System.Drawing.Point(436, 668)
        Me.lblAI_VFC_TNG.Name = "lblAI_VFC_TNG"
        Me.lblAI_VFC_TNG.Size = New System.Drawing.Size(33, 13)
        Me.lblAI_VFC_TNG.TabIndex = 295
        Me.lblAI_VFC_TNG.Text = "TNG:"
        '
        'chkAI_VFC_TNG_152
        '
        Me.chkAI_VFC_TNG_152.AutoSize = True
        Me.chkAI_VFC_TNG_152.Location = New System.Drawing.Point(480, 668)
        Me.chkAI_VFC_TNG_152.Name = "chkAI_VFC_TNG_152"
        Me.chkAI_VFC_TNG_152.Size = New System.Drawing.Size(56, 17)
        Me.chkAI_VFC_TNG_152.TabIndex = 294
        Me.chkAI_VFC_TNG_152.Text = "C152s"
        Me.chkAI_VFC_TNG_152.UseVisualStyleBackColor = True
        '
        'chkCustomAI_3
        '
        Me.chkCustomAI_3.AutoSize = True
        Me.chkCustomAI_3.Checked = True
        Me.chkCustomAI_3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCustomAI_3.Location = New System.Drawing.Point(302, 615)
        Me.chkCustomAI_3.Name = "chkCustomAI_3"
        Me.chkCustomAI_3.Size = New System.Drawing.Size(83, 17)
        Me.chkCustomAI_3.TabIndex = 293
        Me.chkCustomAI_3.Text = "Custom AI 3"
        Me.chkCustomAI_3.UseVisualStyleBackColor = True
        '
        'gbAI_VFC_Models
        '
        Me.gbAI_VFC_Models.Controls.Add(Me.rbAI_VFC_HTAI)
        Me.gbAI_VFC_Models.Controls.Add(Me.rbAI_VFC_Stock)
        Me.gbAI_VFC_Models.Location = New System.Drawing.Point(471, 635)
        Me.gbAI_VFC_Models.Name = "gbAI_VFC_Models"
        Me.gbAI_VFC_Models.Size = New System.Drawing.Size(132, 32)
        Me.gbAI_VFC_Models.TabIndex = 292
        Me.gbAI_VFC_Models.TabStop = False
        '
        'rbAI_VFC_HTAI
        '
        Me.rbAI_VFC_HTAI.AutoSize = True
        Me.rbAI_VFC_HTAI.Location = New System.Drawing.Point(9, 10)
        Me.rbAI_VFC_HTAI.Name = "rbAI_VFC_HTAI"
        Me.rbAI_VFC_HTAI.Size = New System.Drawing.Size(50, 17)
        Me.rbAI_VFC_HTAI.TabIndex = 94
        Me.rbAI_VFC_HTAI.TabStop = True
        Me.rbAI_VFC_HTAI.Text = "HTAI"
        Me.rbAI_VFC_HTAI.UseVisualStyleBackColor = True
        '
        'rbAI_VFC_Stock
        '
        Me.rbAI_VFC_Stock.AutoSize = True
        Me.rbAI_VFC_Stock.Location = New System.Drawing.Point(62, 10)
        Me.rbAI_VFC_Stock.Name = "rbAI_VFC_Stock"
        Me.rbAI_VFC_Stock.Size = New System.Drawing.Size(69, 17)
        Me.rbAI_VFC_Stock.TabIndex = 95
        Me.rbAI_VFC_Stock.TabStop = True
        Me.rbAI_VFC_Stock.Text = "Freeware"
        Me.rbAI_VFC_Stock.UseVisualStyleBackColor = True
        '
        'chkCustomAI_2
        '
        Me.chkCustomAI_2.AutoSize = True
        Me.chkCustomAI_2.Checked = True
        Me.chkCustomAI_2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCustomAI_2.Location = New System.Drawing.Point(201, 612)
        Me.chkCustomAI_2.Name = "chkCustomAI_2"
        Me.chkCustomAI_2.Size = New System.Drawing.Size(83, 17)
        Me.chkCustomAI_2.TabIndex = 291
        Me.chkCustomAI_2.Text = "Custom AI 2"
        Me.chkCustomAI_2.UseVisualStyleBackColor = True
        '
        'chkAI_VFC_TNG_172
        '
        Me.chkAI_VFC_TNG_172.AutoSize = True
        Me.chkAI_VFC_TNG_172.Location = New System.Drawing.Point(547, 668)
        Me.chkAI_VFC_TNG_172.Name = "chkAI_VFC_TNG_172"
        Me.chkAI_VFC_TNG_172.Size = New System.Drawing.Size(56, 17)
        Me.chkAI_VFC_TNG_172.TabIndex = 290
        Me.chkAI_VFC_TNG_172.Text = "C172s"
        Me.chkAI_VFC_TNG_172.UseVisualStyleBackColor = True
        '
        'chkAI_VFC
        '
        Me.chkAI_VFC.AutoSize = True
        Me.chkAI_VFC.Location = New System.Drawing.Point(377, 645)
        Me.chkAI_VFC.Name = "chkAI_VFC"
        Me.chkAI_VFC.Size = New System.Drawing.Size(46, 17)
        Me.chkAI_VFC.TabIndex = 289
        Me.chkAI_VFC.Text = "VFC"
        Me.chkAI_VFC.UseVisualStyleBackColor = True
        '
        'chkCustomAI_1
        '
        Me.chkCustomAI_1.AutoSize = True
        Me.chkCustomAI_1.Checked = True
        Me.chkCustomAI_1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCustomAI_1.Location = New System.Drawing.Point(100, 612)
        Me.chkCustomAI_1.Name = "chkCustomAI_1"
        Me.chkCustomAI_1.Size = New System.Drawing.Size(83, 17)
        Me.chkCustomAI_1.TabIndex = 288
        Me.chkCustomAI_1.Text = "Custom AI 1"
        Me.chkCustomAI_1.UseVisualStyleBackColor = True
        '
        'lblAI
        '
        Me.lblAI.AutoSize = True
        Me.lblAI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAI.Location = New System.Drawing.Point(343, 599)
        Me.lblAI.Name = "lblAI"
        Me.lblAI.Size = New System.Drawing.Size(79, 13)
        Me.lblAI.TabIndex = 287
        Me.lblAI.Text = "CUSTOM AI "
        '
        'btnPath_VIVA
        '
        Me.btnPath_VIVA.Location = New System.Drawing.Point(640, 754)
        Me.btnPath_VIVA.Name = "btnPath_VIVA"
        Me.btnPath_VIVA.Size = New System.Drawing.Size(52, SPACING_CHK)
        Me.btnPath_VIVA.TabIndex = 286
        Me.btnPath_VIVA.Text = "Select"
        Me.btnPath_VIVA.UseVisualStyleBackColor = True
        '
        'tbPath_VIVA
        '
        Me.tbPath_VIVA.Location = New System.Drawing.Point(189, 760)
        Me.tbPath_VIVA.Name = "tbPath_VIVA"
        Me.tbPath_VIVA.Size = New System.Drawing.Size(429, 20)
        Me.tbPath_VIVA.TabIndex = 285
        '
        'btnPath_AC
        '
        Me.btnPath_AC.Location = New System.Drawing.Point(640, 692)
        Me.btnPath_AC.Name = "btnPath_AC"
        Me.btnPath_AC.Size = New System.Drawing.Size(56, SPACING_CHK)
        Me.btnPath_AC.TabIndex = 284
        Me.btnPath_AC.Text = "Select"
        Me.btnPath_AC.UseVisualStyleBackColor = True
        '
        'tbPath_AC
        '
        Me.tbPath_AC.Location = New System.Drawing.Point(189, 698)
        Me.tbPath_AC.Name = "tbPath_AC"
        Me.tbPath_AC.Size = New System.Drawing.Size(429, 20)
        Me.tbPath_AC.TabIndex = 283
        '
        'gbVIVA_Version
        '
        Me.gbVIVA_Version.Controls.Add(Me.rbViva_Org)
        Me.gbVIVA_Version.Controls.Add(Me.rbViva_PS)
        Me.gbVIVA_Version.Location = New System.Drawing.Point(302, 779)
        Me.gbVIVA_Version.Name = "gbVIVA_Version"
        Me.gbVIVA_Version.Size = New System.Drawing.Size(173, SPACING_CHK)
        Me.gbVIVA_Version.TabIndex = 282
        Me.gbVIVA_Version.TabStop = False
        '
        'rbViva_Org
        '
        Me.rbViva_Org.AutoSize = True
        Me.rbViva_Org.Location = New System.Drawing.Point(11, 10)
        Me.rbViva_Org.Name = "rbViva_Org"
        Me.rbViva_Org.Size = New System.Drawing.Size(60, 17)
        Me.rbViva_Org.TabIndex = 59
        Me.rbViva_Org.TabStop = True
        Me.rbViva_Org.Text = "Original"
        Me.rbViva_Org.UseVisualStyleBackColor = True
        '
        'rbViva_PS
        '
        Me.rbViva_PS.AutoSize = True
        Me.rbViva_PS.Location = New System.Drawing.Point(77, 10)
        Me.rbViva_PS.Name = "rbViva_PS"
        Me.rbViva_PS.Size = New System.Drawing.Size(93, 17)
        Me.rbViva_PS.TabIndex = 58
        Me.rbViva_PS.TabStop = True
        Me.rbViva_PS.Text = "Pete and Sid's"
        Me.rbViva_PS.UseVisualStyleBackColor = True
        '
        'chkAutoJetways
        '
        Me.chkAutoJetways.AutoSize = True
        Me.chkAutoJetways.Checked = True
        Me.chkAutoJetways.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoJetways.Location = New System.Drawing.Point(550, 485)
        Me.chkAutoJetways.Name = "chkAutoJetways"
        Me.chkAutoJetways.Size = New System.Drawing.Size(162, 17)
        Me.chkAutoJetways.TabIndex = 314
        Me.chkAutoJetways.Text = "Animated Jetways (FSX only)"
        Me.chkAutoJetways.UseVisualStyleBackColor = True
        '
        'lblLights
        '
        Me.lblLights.AutoSize = True
        Me.lblLights.Location = New System.Drawing.Point(82, 487)
        Me.lblLights.Name = "lblLights"
        Me.lblLights.Size = New System.Drawing.Size(69, 13)
        Me.lblLights.TabIndex = 312
        Me.lblLights.Text = "Airfield Lights"
        '
        'chkStaticAC_3
        '
        Me.chkStaticAC_3.AutoSize = True
        Me.chkStaticAC_3.Checked = True
        Me.chkStaticAC_3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStaticAC_3.Location = New System.Drawing.Point(297, 537)
        Me.chkStaticAC_3.Name = "chkStaticAC_3"
        Me.chkStaticAC_3.Size = New System.Drawing.Size(79, 17)
        Me.chkStaticAC_3.TabIndex = 313
        Me.chkStaticAC_3.Text = "Static AC 3"
        Me.chkStaticAC_3.UseVisualStyleBackColor = True
        '
        'gbLights
        '
        Me.gbLights.Controls.Add(Me.rbLights_Custom)
        Me.gbLights.Controls.Add(Me.rbLights_Stock)
        Me.gbLights.Location = New System.Drawing.Point(150, 474)
        Me.gbLights.Name = "gbLights"
        Me.gbLights.Size = New System.Drawing.Size(135, 34)
        Me.gbLights.TabIndex = 311
        Me.gbLights.TabStop = False
        '
        'rbLights_Custom
        '
        Me.rbLights_Custom.AutoSize = True
        Me.rbLights_Custom.Checked = True
        Me.rbLights_Custom.Location = New System.Drawing.Point(6, 11)
        Me.rbLights_Custom.Name = "rbLights_Custom"
        Me.rbLights_Custom.Size = New System.Drawing.Size(60, 17)
        Me.rbLights_Custom.TabIndex = 67
        Me.rbLights_Custom.TabStop = True
        Me.rbLights_Custom.Text = "Custom"
        Me.rbLights_Custom.UseVisualStyleBackColor = True
        '
        'rbLights_Stock
        '
        Me.rbLights_Stock.AutoSize = True
        Me.rbLights_Stock.Location = New System.Drawing.Point(82, 11)
        Me.rbLights_Stock.Name = "rbLights_Stock"
        Me.rbLights_Stock.Size = New System.Drawing.Size(53, 17)
        Me.rbLights_Stock.TabIndex = 66
        Me.rbLights_Stock.TabStop = True
        Me.rbLights_Stock.Text = "Stock"
        Me.rbLights_Stock.UseVisualStyleBackColor = True
        '
        'chkAutoGates
        '
        Me.chkAutoGates.AutoSize = True
        Me.chkAutoGates.Location = New System.Drawing.Point(324, 485)
        Me.chkAutoGates.Name = "chkAutoGates"
        Me.chkAutoGates.Size = New System.Drawing.Size(200, 17)
        Me.chkAutoGates.TabIndex = 310
        Me.chkAutoGates.Text = "Animated Gates in Fences (FS9 only)"
        Me.chkAutoGates.UseVisualStyleBackColor = True
        '
        'chkOptionalScenery_4
        '
        Me.chkOptionalScenery_4.AutoSize = True
        Me.chkOptionalScenery_4.Checked = True
        Me.chkOptionalScenery_4.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOptionalScenery_4.Location = New System.Drawing.Point(403, 514)
        Me.chkOptionalScenery_4.Name = "chkOptionalScenery_4"
        Me.chkOptionalScenery_4.Size = New System.Drawing.Size(74, 17)
        Me.chkOptionalScenery_4.TabIndex = 309
        Me.chkOptionalScenery_4.Text = "Scenery 4"
        Me.chkOptionalScenery_4.UseVisualStyleBackColor = True
        '
        'chkStaticAC_4
        '
        Me.chkStaticAC_4.AutoSize = True
        Me.chkStaticAC_4.Checked = True
        Me.chkStaticAC_4.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStaticAC_4.Location = New System.Drawing.Point(415, 543)
        Me.chkStaticAC_4.Name = "chkStaticAC_4"
        Me.chkStaticAC_4.Size = New System.Drawing.Size(79, 17)
        Me.chkStaticAC_4.TabIndex = 308
        Me.chkStaticAC_4.Text = "Static AC 4"
        Me.chkStaticAC_4.UseVisualStyleBackColor = True
        '
        'chkOptionalScenery_2
        '
        Me.chkOptionalScenery_2.AutoSize = True
        Me.chkOptionalScenery_2.Checked = True
        Me.chkOptionalScenery_2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOptionalScenery_2.Location = New System.Drawing.Point(185, 514)
        Me.chkOptionalScenery_2.Name = "chkOptionalScenery_2"
        Me.chkOptionalScenery_2.Size = New System.Drawing.Size(74, 17)
        Me.chkOptionalScenery_2.TabIndex = 307
        Me.chkOptionalScenery_2.Text = "Scenery 2"
        Me.chkOptionalScenery_2.UseVisualStyleBackColor = True
        '
        'chkOptionalScenery_3
        '
        Me.chkOptionalScenery_3.AutoSize = True
        Me.chkOptionalScenery_3.Checked = True
        Me.chkOptionalScenery_3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOptionalScenery_3.Location = New System.Drawing.Point(297, 514)
        Me.chkOptionalScenery_3.Name = "chkOptionalScenery_3"
        Me.chkOptionalScenery_3.Size = New System.Drawing.Size(74, 17)
        Me.chkOptionalScenery_3.TabIndex = 306
        Me.chkOptionalScenery_3.Text = "Scenery 3"
        Me.chkOptionalScenery_3.UseVisualStyleBackColor = True
        '
        'chkStaticAC_2
        '
        Me.chkStaticAC_2.AutoSize = True
        Me.chkStaticAC_2.Checked = True
        Me.chkStaticAC_2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStaticAC_2.Location = New System.Drawing.Point(180, 543)
        Me.chkStaticAC_2.Name = "chkStaticAC_2"
        Me.chkStaticAC_2.Size = New System.Drawing.Size(79, 17)
        Me.chkStaticAC_2.TabIndex = 305
        Me.chkStaticAC_2.Text = "Static AC 2"
        Me.chkStaticAC_2.UseVisualStyleBackColor = True
        '
        'chkOptionalScenery_1
        '
        Me.chkOptionalScenery_1.AutoSize = True
        Me.chkOptionalScenery_1.Checked = True
        Me.chkOptionalScenery_1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOptionalScenery_1.Location = New System.Drawing.Point(86, 514)
        Me.chkOptionalScenery_1.Name = "chkOptionalScenery_1"
        Me.chkOptionalScenery_1.Size = New System.Drawing.Size(74, 17)
        Me.chkOptionalScenery_1.TabIndex = 304
        Me.chkOptionalScenery_1.Text = "Scenery 1"
        Me.chkOptionalScenery_1.UseVisualStyleBackColor = True
        '
        'chkStaticAC_1
        '
        Me.chkStaticAC_1.AutoSize = True
        Me.chkStaticAC_1.Checked = True
        Me.chkStaticAC_1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStaticAC_1.Location = New System.Drawing.Point(83, 537)
        Me.chkStaticAC_1.Name = "chkStaticAC_1"
        Me.chkStaticAC_1.Size = New System.Drawing.Size(79, 17)
        Me.chkStaticAC_1.TabIndex = 303
        Me.chkStaticAC_1.Text = "Static AC 1"
        Me.chkStaticAC_1.UseVisualStyleBackColor = True
        '
        'chkOptionalScenery_6
        '
        Me.chkOptionalScenery_6.AutoSize = True
        Me.chkOptionalScenery_6.Checked = True
        Me.chkOptionalScenery_6.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOptionalScenery_6.Location = New System.Drawing.Point(623, 514)
        Me.chkOptionalScenery_6.Name = "chkOptionalScenery_6"
        Me.chkOptionalScenery_6.Size = New System.Drawing.Size(74, 17)
        Me.chkOptionalScenery_6.TabIndex = 302
        Me.chkOptionalScenery_6.Text = "Scenery 6"
        Me.chkOptionalScenery_6.UseVisualStyleBackColor = True
        '
        'chkOptionalScenery_5
        '
        Me.chkOptionalScenery_5.AutoSize = True
        Me.chkOptionalScenery_5.Location = New System.Drawing.Point(508, 514)
        Me.chkOptionalScenery_5.Name = "chkOptionalScenery_5"
        Me.chkOptionalScenery_5.Size = New System.Drawing.Size(74, 17)
        Me.chkOptionalScenery_5.TabIndex = 319
        Me.chkOptionalScenery_5.Text = "Scenery 5"
        Me.chkOptionalScenery_5.UseVisualStyleBackColor = True
        '
        'chkStaticAC_5
        '
        Me.chkStaticAC_5.AutoSize = True
        Me.chkStaticAC_5.Checked = True
        Me.chkStaticAC_5.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStaticAC_5.Location = New System.Drawing.Point(523, 543)
        Me.chkStaticAC_5.Name = "chkStaticAC_5"
        Me.chkStaticAC_5.Size = New System.Drawing.Size(79, 17)
        Me.chkStaticAC_5.TabIndex = 320
        Me.chkStaticAC_5.Text = "Static AC 5"
        Me.chkStaticAC_5.UseVisualStyleBackColor = True
        '
        'chkSaveAll
        '
        Me.chkSaveAll.AutoSize = True
        Me.chkSaveAll.Location = New System.Drawing.Point(563, 281)
        Me.chkSaveAll.Name = "chkSaveAll"
        Me.chkSaveAll.Size = New System.Drawing.Size(125, 17)
        Me.chkSaveAll.TabIndex = 321
        Me.chkSaveAll.Text = "Save all optional files"
        Me.chkSaveAll.UseVisualStyleBackColor = True
        '
        'chkStaticAC_6
        '
        Me.chkStaticAC_6.AutoSize = True
        Me.chkStaticAC_6.Checked = True
        Me.chkStaticAC_6.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStaticAC_6.Location = New System.Drawing.Point(617, 543)
        Me.chkStaticAC_6.Name = "chkStaticAC_6"
        Me.chkStaticAC_6.Size = New System.Drawing.Size(79, 17)
        Me.chkStaticAC_6.TabIndex = 322
        Me.chkStaticAC_6.Text = "Static AC 6"
        Me.chkStaticAC_6.UseVisualStyleBackColor = True
        '
        'chkCustomAI_6
        '
        Me.chkCustomAI_6.AutoSize = True
        Me.chkCustomAI_6.Checked = True
        Me.chkCustomAI_6.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCustomAI_6.Location = New System.Drawing.Point(609, 615)
        Me.chkCustomAI_6.Name = "chkCustomAI_6"
        Me.chkCustomAI_6.Size = New System.Drawing.Size(83, 17)
        Me.chkCustomAI_6.TabIndex = 325
        Me.chkCustomAI_6.Text = "Custom AI 6"
        Me.chkCustomAI_6.UseVisualStyleBackColor = True
        '
        'chkCustomAI_5
        '
        Me.chkCustomAI_5.AutoSize = True
        Me.chkCustomAI_5.Checked = True
        Me.chkCustomAI_5.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCustomAI_5.Location = New System.Drawing.Point(508, 612)
        Me.chkCustomAI_5.Name = "chkCustomAI_5"
        Me.chkCustomAI_5.Size = New System.Drawing.Size(83, 17)
        Me.chkCustomAI_5.TabIndex = 324
        Me.chkCustomAI_5.Text = "Custom AI 5"
        Me.chkCustomAI_5.UseVisualStyleBackColor = True
        '
        'chkCustomAI_4
        '
        Me.chkCustomAI_4.AutoSize = True
        Me.chkCustomAI_4.Checked = True
        Me.chkCustomAI_4.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCustomAI_4.Location = New System.Drawing.Point(407, 612)
        Me.chkCustomAI_4.Name = "chkCustomAI_4"
        Me.chkCustomAI_4.Size = New System.Drawing.Size(83, 17)
        Me.chkCustomAI_4.TabIndex = 323
        Me.chkCustomAI_4.Text = "Custom AI 4"
        Me.chkCustomAI_4.UseVisualStyleBackColor = True
        '
        'FS_Installer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(815, 842)
        Me.Controls.Add(Me.chkCustomAI_6)
        Me.Controls.Add(Me.chkCustomAI_5)
        Me.Controls.Add(Me.chkCustomAI_4)
        Me.Controls.Add(Me.chkStaticAC_6)
        Me.Controls.Add(Me.chkSaveAll)
        Me.Controls.Add(Me.chkStaticAC_5)
        Me.Controls.Add(Me.chkOptionalScenery_5)
        Me.Controls.Add(Me.chkAutoJetways)
        Me.Controls.Add(Me.lblLights)
        Me.Controls.Add(Me.chkStaticAC_3)
        Me.Controls.Add(Me.gbLights)
        Me.Controls.Add(Me.chkAutoGates)
        Me.Controls.Add(Me.chkOptionalScenery_4)
        Me.Controls.Add(Me.chkStaticAC_4)
        Me.Controls.Add(Me.chkOptionalScenery_2)
        Me.Controls.Add(Me.chkOptionalScenery_3)
        Me.Controls.Add(Me.chkStaticAC_2)
        Me.Controls.Add(Me.chkOptionalScenery_1)
        Me.Controls.Add(Me.chkStaticAC_1)
        Me.Controls.Add(Me.chkOptionalScenery_6)
        Me.Controls.Add(Me.chkInstallACs)
        Me.Controls.Add(Me.lblAI_VFC_Models)
        Me.Controls.Add(Me.chkVIVA)
        Me.Controls.Add(Me.lblVIVA_Version)
        Me.Controls.Add(Me.lblVIVA)
        Me.Controls.Add(Me.lblAI_VFC_TNG)
        Me.Controls.Add(Me.chkAI_VFC_TNG_152)
        Me.Controls.Add(Me.chkCustomAI_3)
        Me.Controls.Add(Me.gbAI_VFC_Models)
        Me.Controls.Add(Me.chkCustomAI_2)
        Me.Controls.Add(Me.chkAI_VFC_TNG_172)
        Me.Controls.Add(Me.chkAI_VFC)
        Me.Controls.Add(Me.chkCustomAI_1)
        Me.Controls.Add(Me.lblAI)
        Me.Controls.Add(Me.btnPath_VIVA)
        Me.Controls.Add(Me.tbPath_VIVA)
        Me.Controls.Add(Me.btnPath_AC)
        Me.Controls.Add(Me.tbPath_AC)
        Me.Controls.Add(Me.gbVIVA_Version)
        Me.Controls.Add(Me.chkVicPlus)
        Me.Controls.Add(Me.chkEVI)
        Me.Controls.Add(Me.chkBCRoads)
        Me.Controls.Add(Me.lblOptionalScenery)
        Me.Controls.Add(Me.chkPNW)
        Me.Controls.Add(Me.chkVanPlus)
        Me.Controls.Add(Me.chkUT)
        Me.Controls.Add(Me.gbCompatibility)
        Me.Controls.Add(Me.gbCompatibility_Addons)
        Me.Controls.Add(Me.chkSL_Backup)
        Me.Controls.Add(Me.lblSL_Name)
        Me.Controls.Add(Me.tbSL_Name)
        Me.Controls.Add(Me.chkSL_Update)
        Me.Controls.Add(Me.lblAirport)
        Me.Controls.Add(Me.chkDelTemp)
        Me.Controls.Add(Me.gbMode)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblCompatibility)
        Me.Controls.Add(Me.btnPath_Install)
        Me.Controls.Add(Me.btnPath_FS)
        Me.Controls.Add(Me.tbPath_Install)
        Me.Controls.Add(Me.tbPath_FS)
        Me.Controls.Add(Me.btnInstall)
        Me.Controls.Add(Me.lblPath_Install)
        Me.Controls.Add(Me.lblPath_FS)
        Me.Name = "FS_Installer"
        Me.gbCompatibility.ResumeLayout(False)
        Me.gbCompatibility.PerformLayout()
        Me.gbCompatibility_Addons.ResumeLayout(False)
        Me.gbCompatibility_Addons.PerformLayout()
        Me.gbMode.ResumeLayout(False)
        Me.gbMode.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.gbAI_VFC_Models.ResumeLayout(False)
        Me.gbAI_VFC_Models.PerformLayout()
        Me.gbVIVA_Version.ResumeLayout(False)
        Me.gbVIVA_Version.PerformLayout()
        Me.gbLights.ResumeLayout(False)
        Me.gbLights.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
