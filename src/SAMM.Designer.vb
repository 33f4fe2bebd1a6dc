<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SAMM
    Inherits System.Windows.Forms.Form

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkKillShadow = New System.Windows.Forms.CheckBox()
        Me.lblAircraftFolder = New System.Windows.Forms.Label()
        Me.btnSelect_AC = New System.Windows.Forms.Button()
        Me.tbACFolder = New System.Windows.Forms.TextBox()
        Me.lblAircraft = New System.Windows.Forms.Label()
        Me.cbAircraft = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.rbOther = New System.Windows.Forms.RadioButton()
        Me.rbFSX = New System.Windows.Forms.RadioButton()
        Me.rbFS9 = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkGearUp = New System.Windows.Forms.CheckBox()
        Me.tbAircraft = New System.Windows.Forms.TextBox()
        Me.lblStaticModelFile = New System.Windows.Forms.Label()
        Me.tbPath_Static_Open = New System.Windows.Forms.TextBox()
        Me.btnSelect_Static_Open = New System.Windows.Forms.Button()
        Me.lblStatic_Open = New System.Windows.Forms.Label()
        Me.chkDecal = New System.Windows.Forms.CheckBox()
        Me.chkFrontDoors = New System.Windows.Forms.CheckBox()
        Me.chkRearDoors = New System.Windows.Forms.CheckBox()
        Me.chkReversers = New System.Windows.Forms.CheckBox()
        Me.chkSpoilers = New System.Windows.Forms.CheckBox()
        Me.chkEngineOn = New System.Windows.Forms.CheckBox()
        Me.tbFlaps_LE = New System.Windows.Forms.TextBox()
        Me.lblFlaps_LE = New System.Windows.Forms.Label()
        Me.tbFlaps_TE = New System.Windows.Forms.TextBox()
        Me.lblFlaps_TE = New System.Windows.Forms.Label()
        Me.chkWingsFolded = New System.Windows.Forms.CheckBox()
        Me.chkNoseDropped = New System.Windows.Forms.CheckBox()
        Me.chkTailHook = New System.Windows.Forms.CheckBox()
        Me.chkCowlFlaps = New System.Windows.Forms.CheckBox()
        Me.chkKeepCrash = New System.Windows.Forms.CheckBox()
        Me.chkPilot = New System.Windows.Forms.CheckBox()
        Me.rbHasLODs = New System.Windows.Forms.RadioButton()
        Me.lblAnimations = New System.Windows.Forms.Label()
        Me.btnSave_bgl = New System.Windows.Forms.Button()
        Me.chkListings = New System.Windows.Forms.CheckBox()
        Me.tbName_Static = New System.Windows.Forms.TextBox()
        Me.lblName_Static = New System.Windows.Forms.Label()
        Me.lblStaticModel = New System.Windows.Forms.Label()
        Me.lblDeploy = New System.Windows.Forms.Label()
        Me.gbAnimations = New System.Windows.Forms.GroupBox()
        Me.rbAnimations_Custom = New System.Windows.Forms.RadioButton()
        Me.rbAnimations_All = New System.Windows.Forms.RadioButton()
        Me.rbAnimations_Auto = New System.Windows.Forms.RadioButton()
        Me.lblOptions_Pose = New System.Windows.Forms.Label()
        Me.lblOptions_Other = New System.Windows.Forms.Label()
        Me.btnSave_mdl = New System.Windows.Forms.Button()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.tbVersion = New System.Windows.Forms.TextBox()
        Me.chkDedicatedTextures = New System.Windows.Forms.CheckBox()
        Me.btnMakeLibrary = New System.Windows.Forms.Button()
        Me.lblTextureFolder = New System.Windows.Forms.Label()
        Me.chkNightTextures = New System.Windows.Forms.CheckBox()
        Me.GroupBox3.SuspendLayout()
        Me.gbAnimations.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkKillShadow
        '
        Me.chkKillShadow.AutoSize = True
        Me.chkKillShadow.Location = New System.Drawing.Point(28, 462)
        Me.chkKillShadow.Name = "chkKillShadow"
        Me.chkKillShadow.Size = New System.Drawing.Size(112, 17)
        Me.chkKillShadow.TabIndex = 24
        Me.chkKillShadow.Text = "Suppress Shadow"
        Me.chkKillShadow.UseVisualStyleBackColor = True
        '
        'lblAircraftFolder
        '
        Me.lblAircraftFolder.AutoSize = True
        Me.lblAircraftFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAircraftFolder.Location = New System.Drawing.Point(211, 41)
        Me.lblAircraftFolder.Name = "lblAircraftFolder"
        Me.lblAircraftFolder.Size = New System.Drawing.Size(72, 13)
        Me.lblAircraftFolder.TabIndex = 40
        Me.lblAircraftFolder.Text = "Aircraft Folder"
        '
        'btnSelect_AC
        '
        Me.btnSelect_AC.Location = New System.Drawing.Point(447, 51)
        Me.btnSelect_AC.Name = "btnSelect_AC"
        Me.btnSelect_AC.Size = New System.Drawing.Size(61, 30)
        Me.btnSelect_AC.TabIndex = 39
        Me.btnSelect_AC.Text = "Select"
        Me.btnSelect_AC.UseVisualStyleBackColor = True
        '
        'tbACFolder
        '
        Me.tbACFolder.Location = New System.Drawing.Point(23, 57)
        Me.tbACFolder.Name = "tbACFolder"
        Me.tbACFolder.Size = New System.Drawing.Size(411, 20)
        Me.tbACFolder.TabIndex = 37
        '
        'lblAircraft
        '
        Me.lblAircraft.AutoSize = True
        Me.lblAircraft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAircraft.Location = New System.Drawing.Point(202, 89)
        Me.lblAircraft.Name = "lblAircraft"
        Me.lblAircraft.Size = New System.Drawing.Size(96, 13)
        Me.lblAircraft.TabIndex = 41
        Me.lblAircraft.Text = "Select Aircraft Title"
        '
        'cbAircraft
        '
        Me.cbAircraft.FormattingEnabled = True
        Me.cbAircraft.Location = New System.Drawing.Point(22, 105)
        Me.cbAircraft.MaxDropDownItems = 50
        Me.cbAircraft.Name = "cbAircraft"
        Me.cbAircraft.Size = New System.Drawing.Size(414, 21)
        Me.cbAircraft.TabIndex = 38
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rbOther)
        Me.GroupBox3.Controls.Add(Me.rbFSX)
        Me.GroupBox3.Controls.Add(Me.rbFS9)
        Me.GroupBox3.Location = New System.Drawing.Point(320, 2)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(187, 35)
        Me.GroupBox3.TabIndex = 49
        Me.GroupBox3.TabStop = False
        '
        'rbOther
        '
        Me.rbOther.AutoSize = True
        Me.rbOther.Location = New System.Drawing.Point(129, 12)
        Me.rbOther.Name = "rbOther"
        Me.rbOther.Size = New System.Drawing.Size(51, 17)
        Me.rbOther.TabIndex = 51
        Me.rbOther.TabStop = True
        Me.rbOther.Text = "Other"
        Me.rbOther.UseVisualStyleBackColor = True
        '
        'rbFSX
        '
        Me.rbFSX.AutoSize = True
        Me.rbFSX.Location = New System.Drawing.Point(75, 12)
        Me.rbFSX.Name = "rbFSX"
        Me.rbFSX.Size = New System.Drawing.Size(45, 17)
        Me.rbFSX.TabIndex = 1
        Me.rbFSX.TabStop = True
        Me.rbFSX.Text = "FSX"
        Me.rbFSX.UseVisualStyleBackColor = True
        '
        'rbFS9
        '
        Me.rbFS9.AutoSize = True
        Me.rbFS9.Location = New System.Drawing.Point(15, 12)
        Me.rbFS9.Name = "rbFS9"
        Me.rbFS9.Size = New System.Drawing.Size(44, 17)
        Me.rbFS9.TabIndex = 0
        Me.rbFS9.TabStop = True
        Me.rbFS9.Text = "FS9"
        Me.rbFS9.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(211, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 13)
        Me.Label2.TabIndex = 50
        Me.Label2.Text = "Get Aircraft From"
        '
        'chkGearUp
        '
        Me.chkGearUp.AutoSize = True
        Me.chkGearUp.Location = New System.Drawing.Point(28, 343)
        Me.chkGearUp.Name = "chkGearUp"
        Me.chkGearUp.Size = New System.Drawing.Size(66, 17)
        Me.chkGearUp.TabIndex = 51
        Me.chkGearUp.Text = "Gear Up"
        Me.chkGearUp.UseVisualStyleBackColor = True
        '
        'tbAircraft
        '
        Me.tbAircraft.Location = New System.Drawing.Point(412, 129)
        Me.tbAircraft.Name = "tbAircraft"
        Me.tbAircraft.Size = New System.Drawing.Size(415, 20)
        Me.tbAircraft.TabIndex = 52
        '
        'lblStaticModelFile
        '
        Me.lblStaticModelFile.AutoSize = True
        Me.lblStaticModelFile.Location = New System.Drawing.Point(213, 184)
        Me.lblStaticModelFile.Name = "lblStaticModelFile"
        Me.lblStaticModelFile.Size = New System.Drawing.Size(85, 13)
        Me.lblStaticModelFile.TabIndex = 55
        Me.lblStaticModelFile.Text = "Static Model File"
        '
        'tbPath_Static_Open
        '
        Me.tbPath_Static_Open.Location = New System.Drawing.Point(23, 161)
        Me.tbPath_Static_Open.Name = "tbPath_Static_Open"
        Me.tbPath_Static_Open.Size = New System.Drawing.Size(411, 20)
        Me.tbPath_Static_Open.TabIndex = 54
        '
        'btnSelect_Static_Open
        '
        Me.btnSelect_Static_Open.Location = New System.Drawing.Point(447, 155)
        Me.btnSelect_Static_Open.Name = "btnSelect_Static_Open"
        Me.btnSelect_Static_Open.Size = New System.Drawing.Size(61, 30)
        Me.btnSelect_Static_Open.TabIndex = 53
        Me.btnSelect_Static_Open.Text = "Select"
        Me.btnSelect_Static_Open.UseVisualStyleBackColor = True
        '
        'lblStatic_Open
        '
        Me.lblStatic_Open.AutoSize = True
        Me.lblStatic_Open.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatic_Open.Location = New System.Drawing.Point(151, 140)
        Me.lblStatic_Open.Name = "lblStatic_Open"
        Me.lblStatic_Open.Size = New System.Drawing.Size(222, 13)
        Me.lblStatic_Open.TabIndex = 56
        Me.lblStatic_Open.Text = "-------------------  or open static model ------------------"
        '
        'chkDecal
        '
        Me.chkDecal.AutoSize = True
        Me.chkDecal.Location = New System.Drawing.Point(413, 462)
        Me.chkDecal.Name = "chkDecal"
        Me.chkDecal.Size = New System.Drawing.Size(90, 17)
        Me.chkDecal.TabIndex = 57
        Me.chkDecal.Text = "Enable Decal"
        Me.chkDecal.UseVisualStyleBackColor = True
        '
        'chkFrontDoors
        '
        Me.chkFrontDoors.AutoSize = True
        Me.chkFrontDoors.Location = New System.Drawing.Point(28, 364)
        Me.chkFrontDoors.Name = "chkFrontDoors"
        Me.chkFrontDoors.Size = New System.Drawing.Size(210, 17)
        Me.chkFrontDoors.TabIndex = 58
        Me.chkFrontDoors.Text = "Passenger Door(s)/Front Canopy Open"
        Me.chkFrontDoors.UseVisualStyleBackColor = True
        '
        'chkRearDoors
        '
        Me.chkRearDoors.AutoSize = True
        Me.chkRearDoors.Location = New System.Drawing.Point(290, 364)
        Me.chkRearDoors.Name = "chkRearDoors"
        Me.chkRearDoors.Size = New System.Drawing.Size(187, 17)
        Me.chkRearDoors.TabIndex = 59
        Me.chkRearDoors.Text = "Cargo Door(s)/Rear Canopy Open"
        Me.chkRearDoors.UseVisualStyleBackColor = True
        '
        'chkReversers
        '
        Me.chkReversers.AutoSize = True
        Me.chkReversers.Location = New System.Drawing.Point(157, 388)
        Me.chkReversers.Name = "chkReversers"
        Me.chkReversers.Size = New System.Drawing.Size(107, 17)
        Me.chkReversers.TabIndex = 61
        Me.chkReversers.Text = "Thrust Reversers"
        Me.chkReversers.UseVisualStyleBackColor = True
        '
        'chkSpoilers
        '
        Me.chkSpoilers.AutoSize = True
        Me.chkSpoilers.Location = New System.Drawing.Point(290, 388)
        Me.chkSpoilers.Name = "chkSpoilers"
        Me.chkSpoilers.Size = New System.Drawing.Size(63, 17)
        Me.chkSpoilers.TabIndex = 60
        Me.chkSpoilers.Text = "Spoilers"
        Me.chkSpoilers.UseVisualStyleBackColor = True
        '
        'chkEngineOn
        '
        Me.chkEngineOn.AutoSize = True
        Me.chkEngineOn.Location = New System.Drawing.Point(155, 343)
        Me.chkEngineOn.Name = "chkEngineOn"
        Me.chkEngineOn.Size = New System.Drawing.Size(113, 17)
        Me.chkEngineOn.TabIndex = 62
        Me.chkEngineOn.Text = "Engine(s) Running"
        Me.chkEngineOn.UseVisualStyleBackColor = True
        '
        'tbFlaps_LE
        '
        Me.tbFlaps_LE.Location = New System.Drawing.Point(266, 409)
        Me.tbFlaps_LE.Name = "tbFlaps_LE"
        Me.tbFlaps_LE.Size = New System.Drawing.Size(49, 20)
        Me.tbFlaps_LE.TabIndex = 64
        '
        'lblFlaps_LE
        '
        Me.lblFlaps_LE.AutoSize = True
        Me.lblFlaps_LE.Location = New System.Drawing.Point(140, 413)
        Me.lblFlaps_LE.Name = "lblFlaps_LE"
        Me.lblFlaps_LE.Size = New System.Drawing.Size(118, 13)
        Me.lblFlaps_LE.TabIndex = 63
        Me.lblFlaps_LE.Text = "Leading Edge Flaps (%)"
        '
        'tbFlaps_TE
        '
        Me.tbFlaps_TE.Location = New System.Drawing.Point(460, 410)
        Me.tbFlaps_TE.Name = "tbFlaps_TE"
        Me.tbFlaps_TE.Size = New System.Drawing.Size(44, 20)
        Me.tbFlaps_TE.TabIndex = 66
        '
        'lblFlaps_TE
        '
        Me.lblFlaps_TE.AutoSize = True
        Me.lblFlaps_TE.Location = New System.Drawing.Point(344, 413)
        Me.lblFlaps_TE.Name = "lblFlaps_TE"
        Me.lblFlaps_TE.Size = New System.Drawing.Size(114, 13)
        Me.lblFlaps_TE.TabIndex = 65
        Me.lblFlaps_TE.Text = "Trailing Edge Flaps (%)"
        '
        'chkWingsFolded
        '
        Me.chkWingsFolded.AutoSize = True
        Me.chkWingsFolded.Location = New System.Drawing.Point(413, 343)
        Me.chkWingsFolded.Name = "chkWingsFolded"
        Me.chkWingsFolded.Size = New System.Drawing.Size(91, 17)
        Me.chkWingsFolded.TabIndex = 69
        Me.chkWingsFolded.Text = "Wings Folded"
        Me.chkWingsFolded.UseVisualStyleBackColor = True
        '
        'chkNoseDropped
        '
        Me.chkNoseDropped.AutoSize = True
        Me.chkNoseDropped.Location = New System.Drawing.Point(290, 343)
        Me.chkNoseDropped.Name = "chkNoseDropped"
        Me.chkNoseDropped.Size = New System.Drawing.Size(95, 17)
        Me.chkNoseDropped.TabIndex = 68
        Me.chkNoseDropped.Text = "Nose Dropped"
        Me.chkNoseDropped.UseVisualStyleBackColor = True
        '
        'chkTailHook
        '
        Me.chkTailHook.AutoSize = True
        Me.chkTailHook.Location = New System.Drawing.Point(69, 387)
        Me.chkTailHook.Name = "chkTailHook"
        Me.chkTailHook.Size = New System.Drawing.Size(72, 17)
        Me.chkTailHook.TabIndex = 67
        Me.chkTailHook.Text = "Tail-Hook"
        Me.chkTailHook.UseVisualStyleBackColor = True
        '
        'chkCowlFlaps
        '
        Me.chkCowlFlaps.AutoSize = True
        Me.chkCowlFlaps.Location = New System.Drawing.Point(413, 387)
        Me.chkCowlFlaps.Name = "chkCowlFlaps"
        Me.chkCowlFlaps.Size = New System.Drawing.Size(77, 17)
        Me.chkCowlFlaps.TabIndex = 70
        Me.chkCowlFlaps.Text = "Cowl Flaps"
        Me.chkCowlFlaps.UseVisualStyleBackColor = True
        '
        'chkKeepCrash
        '
        Me.chkKeepCrash.AutoSize = True
        Me.chkKeepCrash.Location = New System.Drawing.Point(157, 462)
        Me.chkKeepCrash.Name = "chkKeepCrash"
        Me.chkKeepCrash.Size = New System.Drawing.Size(109, 17)
        Me.chkKeepCrash.TabIndex = 71
        Me.chkKeepCrash.Text = "Keep Crash Code"
        Me.chkKeepCrash.UseVisualStyleBackColor = True
        '
        'chkPilot
        '
        Me.chkPilot.AutoSize = True
        Me.chkPilot.Location = New System.Drawing.Point(28, 412)
        Me.chkPilot.Name = "chkPilot"
        Me.chkPilot.Size = New System.Drawing.Size(83, 17)
        Me.chkPilot.TabIndex = 72
        Me.chkPilot.Text = "Pilot in View"
        Me.chkPilot.UseVisualStyleBackColor = True
        '
        'rbHasLODs
        '
        Me.rbHasLODs.AutoCheck = False
        Me.rbHasLODs.AutoSize = True
        Me.rbHasLODs.Location = New System.Drawing.Point(449, 106)
        Me.rbHasLODs.Name = "rbHasLODs"
        Me.rbHasLODs.Size = New System.Drawing.Size(74, 17)
        Me.rbHasLODs.TabIndex = 75
        Me.rbHasLODs.TabStop = True
        Me.rbHasLODs.Text = "Has LODs"
        Me.rbHasLODs.UseVisualStyleBackColor = True
        '
        'lblAnimations
        '
        Me.lblAnimations.AutoSize = True
        Me.lblAnimations.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAnimations.Location = New System.Drawing.Point(103, 290)
        Me.lblAnimations.Name = "lblAnimations"
        Me.lblAnimations.Size = New System.Drawing.Size(121, 13)
        Me.lblAnimations.TabIndex = 76
        Me.lblAnimations.Text = "Animations Included"
        '
        'btnSave_bgl
        '
        Me.btnSave_bgl.Location = New System.Drawing.Point(206, 520)
        Me.btnSave_bgl.Name = "btnSave_bgl"
        Me.btnSave_bgl.Size = New System.Drawing.Size(113, 30)
        Me.btnSave_bgl.TabIndex = 78
        Me.btnSave_bgl.Text = "Save .bgl file"
        Me.btnSave_bgl.UseVisualStyleBackColor = True
        '
        'chkListings
        '
        Me.chkListings.AutoSize = True
        Me.chkListings.Location = New System.Drawing.Point(22, 14)
        Me.chkListings.Name = "chkListings"
        Me.chkListings.Size = New System.Drawing.Size(111, 17)
        Me.chkListings.TabIndex = 79
        Me.chkListings.Text = "Listings and Tools"
        Me.chkListings.UseVisualStyleBackColor = True
        '
        'tbName_Static
        '
        Me.tbName_Static.Location = New System.Drawing.Point(98, 233)
        Me.tbName_Static.Name = "tbName_Static"
        Me.tbName_Static.Size = New System.Drawing.Size(241, 20)
        Me.tbName_Static.TabIndex = 80
        '
        'lblName_Static
        '
        Me.lblName_Static.AutoSize = True
        Me.lblName_Static.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName_Static.Location = New System.Drawing.Point(53, 236)
        Me.lblName_Static.Name = "lblName_Static"
        Me.lblName_Static.Size = New System.Drawing.Size(39, 13)
        Me.lblName_Static.TabIndex = 81
        Me.lblName_Static.Text = "Name"
        Me.lblName_Static.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStaticModel
        '
        Me.lblStaticModel.AutoSize = True
        Me.lblStaticModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStaticModel.Location = New System.Drawing.Point(211, 213)
        Me.lblStaticModel.Name = "lblStaticModel"
        Me.lblStaticModel.Size = New System.Drawing.Size(98, 13)
        Me.lblStaticModel.TabIndex = 82
        Me.lblStaticModel.Text = "STATIC MODEL"
        '
        'lblDeploy
        '
        Me.lblDeploy.AutoSize = True
        Me.lblDeploy.Location = New System.Drawing.Point(26, 388)
        Me.lblDeploy.Name = "lblDeploy"
        Me.lblDeploy.Size = New System.Drawing.Size(43, 13)
        Me.lblDeploy.TabIndex = 83
        Me.lblDeploy.Text = "Deploy:"
        '
        'gbAnimations
        '
        Me.gbAnimations.Controls.Add(Me.rbAnimations_Custom)
        Me.gbAnimations.Controls.Add(Me.rbAnimations_All)
        Me.gbAnimations.Controls.Add(Me.rbAnimations_Auto)
        Me.gbAnimations.Location = New System.Drawing.Point(230, 276)
        Me.gbAnimations.Name = "gbAnimations"
        Me.gbAnimations.Size = New System.Drawing.Size(184, 35)
        Me.gbAnimations.TabIndex = 84
        Me.gbAnimations.TabStop = False
        '
        'rbAnimations_Custom
        '
        Me.rbAnimations_Custom.AutoSize = True
        Me.rbAnimations_Custom.Location = New System.Drawing.Point(69, 12)
        Me.rbAnimations_Custom.Name = "rbAnimations_Custom"
        Me.rbAnimations_Custom.Size = New System.Drawing.Size(60, 17)
        Me.rbAnimations_Custom.TabIndex = 2
        Me.rbAnimations_Custom.TabStop = True
        Me.rbAnimations_Custom.Text = "Custom"
        Me.rbAnimations_Custom.UseVisualStyleBackColor = True
        '
        'rbAnimations_All
        '
        Me.rbAnimations_All.AutoSize = True
        Me.rbAnimations_All.Location = New System.Drawing.Point(139, 12)
        Me.rbAnimations_All.Name = "rbAnimations_All"
        Me.rbAnimations_All.Size = New System.Drawing.Size(39, 17)
        Me.rbAnimations_All.TabIndex = 1
        Me.rbAnimations_All.Text = " All"
        Me.rbAnimations_All.UseVisualStyleBackColor = True
        '
        'rbAnimations_Auto
        '
        Me.rbAnimations_Auto.AutoSize = True
        Me.rbAnimations_Auto.Checked = True
        Me.rbAnimations_Auto.Location = New System.Drawing.Point(6, 12)
        Me.rbAnimations_Auto.Name = "rbAnimations_Auto"
        Me.rbAnimations_Auto.Size = New System.Drawing.Size(47, 17)
        Me.rbAnimations_Auto.TabIndex = 0
        Me.rbAnimations_Auto.TabStop = True
        Me.rbAnimations_Auto.Text = "Auto"
        Me.rbAnimations_Auto.UseVisualStyleBackColor = True
        '
        'lblOptions_Pose
        '
        Me.lblOptions_Pose.AutoSize = True
        Me.lblOptions_Pose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOptions_Pose.Location = New System.Drawing.Point(224, 323)
        Me.lblOptions_Pose.Name = "lblOptions_Pose"
        Me.lblOptions_Pose.Size = New System.Drawing.Size(82, 13)
        Me.lblOptions_Pose.TabIndex = 85
        Me.lblOptions_Pose.Text = "Pose Options"
        '
        'lblOptions_Other
        '
        Me.lblOptions_Other.AutoSize = True
        Me.lblOptions_Other.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOptions_Other.Location = New System.Drawing.Point(216, 443)
        Me.lblOptions_Other.Name = "lblOptions_Other"
        Me.lblOptions_Other.Size = New System.Drawing.Size(85, 13)
        Me.lblOptions_Other.TabIndex = 86
        Me.lblOptions_Other.Text = "Other Options"
        '
        'btnSave_mdl
        '
        Me.btnSave_mdl.Location = New System.Drawing.Point(41, 520)
        Me.btnSave_mdl.Name = "btnSave_mdl"
        Me.btnSave_mdl.Size = New System.Drawing.Size(113, 30)
        Me.btnSave_mdl.TabIndex = 88
        Me.btnSave_mdl.Text = "Save .mdl file"
        Me.btnSave_mdl.UseVisualStyleBackColor = True
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.Location = New System.Drawing.Point(358, 236)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(49, 13)
        Me.lblVersion.TabIndex = 90
        Me.lblVersion.Text = "Version"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbVersion
        '
        Me.tbVersion.Location = New System.Drawing.Point(413, 233)
        Me.tbVersion.Name = "tbVersion"
        Me.tbVersion.Size = New System.Drawing.Size(61, 20)
        Me.tbVersion.TabIndex = 89
        '
        'chkDedicatedTextures
        '
        Me.chkDedicatedTextures.AutoSize = True
        Me.chkDedicatedTextures.Location = New System.Drawing.Point(179, 490)
        Me.chkDedicatedTextures.Name = "chkDedicatedTextures"
        Me.chkDedicatedTextures.Size = New System.Drawing.Size(194, 17)
        Me.chkDedicatedTextures.TabIndex = 91
        Me.chkDedicatedTextures.Text = "Create texture folder for each model"
        Me.chkDedicatedTextures.UseVisualStyleBackColor = True
        '
        'btnMakeLibrary
        '
        Me.btnMakeLibrary.Location = New System.Drawing.Point(377, 520)
        Me.btnMakeLibrary.Name = "btnMakeLibrary"
        Me.btnMakeLibrary.Size = New System.Drawing.Size(113, 30)
        Me.btnMakeLibrary.TabIndex = 92
        Me.btnMakeLibrary.Text = "Make Library"
        Me.btnMakeLibrary.UseVisualStyleBackColor = True
        '
        'lblTextureFolder
        '
        Me.lblTextureFolder.AutoSize = True
        Me.lblTextureFolder.Location = New System.Drawing.Point(227, 260)
        Me.lblTextureFolder.Name = "lblTextureFolder"
        Me.lblTextureFolder.Size = New System.Drawing.Size(68, 13)
        Me.lblTextureFolder.TabIndex = 93
        Me.lblTextureFolder.Text = "texture folder"
        '
        'chkNightTextures
        '
        Me.chkNightTextures.AutoSize = True
        Me.chkNightTextures.Location = New System.Drawing.Point(290, 462)
        Me.chkNightTextures.Name = "chkNightTextures"
        Me.chkNightTextures.Size = New System.Drawing.Size(95, 17)
        Me.chkNightTextures.TabIndex = 94
        Me.chkNightTextures.Text = "Night Textures"
        Me.chkNightTextures.UseVisualStyleBackColor = True
        '
        'SAMM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(540, 567)
        Me.Controls.Add(Me.chkNightTextures)
        Me.Controls.Add(Me.lblTextureFolder)
        Me.Controls.Add(Me.btnMakeLibrary)
        Me.Controls.Add(Me.chkDedicatedTextures)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.tbVersion)
        Me.Controls.Add(Me.btnSave_mdl)
        Me.Controls.Add(Me.lblOptions_Other)
        Me.Controls.Add(Me.lblOptions_Pose)
        Me.Controls.Add(Me.gbAnimations)
        Me.Controls.Add(Me.lblDeploy)
        Me.Controls.Add(Me.lblStaticModel)
        Me.Controls.Add(Me.lblName_Static)
        Me.Controls.Add(Me.tbName_Static)
        Me.Controls.Add(Me.chkListings)
        Me.Controls.Add(Me.btnSave_bgl)
        Me.Controls.Add(Me.lblAnimations)
        Me.Controls.Add(Me.rbHasLODs)
        Me.Controls.Add(Me.chkPilot)
        Me.Controls.Add(Me.chkKeepCrash)
        Me.Controls.Add(Me.chkCowlFlaps)
        Me.Controls.Add(Me.chkWingsFolded)
        Me.Controls.Add(Me.chkNoseDropped)
        Me.Controls.Add(Me.chkTailHook)
        Me.Controls.Add(Me.tbFlaps_TE)
        Me.Controls.Add(Me.lblFlaps_TE)
        Me.Controls.Add(Me.tbFlaps_LE)
        Me.Controls.Add(Me.lblFlaps_LE)
        Me.Controls.Add(Me.chkEngineOn)
        Me.Controls.Add(Me.chkReversers)
        Me.Controls.Add(Me.chkSpoilers)
        Me.Controls.Add(Me.chkRearDoors)
        Me.Controls.Add(Me.chkFrontDoors)
        Me.Controls.Add(Me.chkDecal)
        Me.Controls.Add(Me.lblStatic_Open)
        Me.Controls.Add(Me.lblStaticModelFile)
        Me.Controls.Add(Me.tbPath_Static_Open)
        Me.Controls.Add(Me.btnSelect_Static_Open)
        Me.Controls.Add(Me.tbAircraft)
        Me.Controls.Add(Me.chkGearUp)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.lblAircraftFolder)
        Me.Controls.Add(Me.btnSelect_AC)
        Me.Controls.Add(Me.tbACFolder)
        Me.Controls.Add(Me.lblAircraft)
        Me.Controls.Add(Me.cbAircraft)
        Me.Controls.Add(Me.chkKillShadow)
        Me.Name = "SAMM"
        Me.Text = "Form1"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.gbAnimations.ResumeLayout(False)
        Me.gbAnimations.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkKillShadow As System.Windows.Forms.CheckBox
    Friend WithEvents lblAircraftFolder As System.Windows.Forms.Label
    Friend WithEvents btnSelect_AC As System.Windows.Forms.Button
    Friend WithEvents tbACFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblAircraft As System.Windows.Forms.Label
    Friend WithEvents cbAircraft As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rbFSX As System.Windows.Forms.RadioButton
    Friend WithEvents rbFS9 As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rbOther As System.Windows.Forms.RadioButton
    Friend WithEvents chkGearUp As System.Windows.Forms.CheckBox
    Friend WithEvents tbAircraft As System.Windows.Forms.TextBox
    Friend WithEvents lblStaticModelFile As System.Windows.Forms.Label
    Friend WithEvents tbPath_Static_Open As System.Windows.Forms.TextBox
    Friend WithEvents btnSelect_Static_Open As System.Windows.Forms.Button
    Friend WithEvents lblStatic_Open As System.Windows.Forms.Label
    Friend WithEvents chkDecal As System.Windows.Forms.CheckBox
    Friend WithEvents chkFrontDoors As System.Windows.Forms.CheckBox
    Friend WithEvents chkRearDoors As System.Windows.Forms.CheckBox
    Friend WithEvents chkReversers As System.Windows.Forms.CheckBox
    Friend WithEvents chkSpoilers As System.Windows.Forms.CheckBox
    Friend WithEvents chkEngineOn As System.Windows.Forms.CheckBox
    Friend WithEvents tbFlaps_LE As System.Windows.Forms.TextBox
    Friend WithEvents lblFlaps_LE As System.Windows.Forms.Label
    Friend WithEvents tbFlaps_TE As System.Windows.Forms.TextBox
    Friend WithEvents lblFlaps_TE As System.Windows.Forms.Label
    Friend WithEvents chkWingsFolded As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoseDropped As System.Windows.Forms.CheckBox
    Friend WithEvents chkTailHook As System.Windows.Forms.CheckBox
    Friend WithEvents chkCowlFlaps As System.Windows.Forms.CheckBox
    Friend WithEvents chkKeepCrash As System.Windows.Forms.CheckBox
    Friend WithEvents chkPilot As System.Windows.Forms.CheckBox
    Friend WithEvents rbHasLODs As System.Windows.Forms.RadioButton
    Friend WithEvents lblAnimations As System.Windows.Forms.Label
    Friend WithEvents btnSave_bgl As System.Windows.Forms.Button
    Friend WithEvents chkListings As System.Windows.Forms.CheckBox
    Friend WithEvents tbName_Static As System.Windows.Forms.TextBox
    Friend WithEvents lblName_Static As System.Windows.Forms.Label
    Friend WithEvents lblStaticModel As System.Windows.Forms.Label
    Friend WithEvents lblDeploy As System.Windows.Forms.Label
    Friend WithEvents gbAnimations As System.Windows.Forms.GroupBox
    Friend WithEvents rbAnimations_All As System.Windows.Forms.RadioButton
    Friend WithEvents rbAnimations_Auto As System.Windows.Forms.RadioButton
    Friend WithEvents lblOptions_Pose As System.Windows.Forms.Label
    Friend WithEvents lblOptions_Other As System.Windows.Forms.Label
    Friend WithEvents btnSave_mdl As System.Windows.Forms.Button
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents tbVersion As System.Windows.Forms.TextBox
    Friend WithEvents chkDedicatedTextures As System.Windows.Forms.CheckBox
    Friend WithEvents btnMakeLibrary As System.Windows.Forms.Button
    Friend WithEvents lblTextureFolder As System.Windows.Forms.Label
    Friend WithEvents rbAnimations_Custom As System.Windows.Forms.RadioButton
    Friend WithEvents chkNightTextures As System.Windows.Forms.CheckBox

End Class
