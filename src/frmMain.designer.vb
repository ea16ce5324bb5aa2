Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.tmrFSXLocation = New System.Windows.Forms.Timer()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.txtAircraft = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.optShowUser = New System.Windows.Forms.RadioButton()
        Me.optShowDefault = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblCamNum = New System.Windows.Forms.Label()
        Me.cmdView_3DTower = New System.Windows.Forms.RadioButton()
        Me.cmdView_3DLockedSpot = New System.Windows.Forms.RadioButton()
        Me.cmdView_3DSpot = New System.Windows.Forms.RadioButton()
        Me.cmdView_3DVC = New System.Windows.Forms.RadioButton()
        Me.cmdRestoreDefaultOffsets = New System.Windows.Forms.Button()
        Me.cmdSaveUserOffsets = New System.Windows.Forms.Button()
        Me.cmdReadOffsets = New System.Windows.Forms.Button()
        Me.camsGrid = New System.Windows.Forms.DataGridView()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.cmdReDetectScreens = New System.Windows.Forms.Button()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.cmdResume = New System.Windows.Forms.Button()
        Me.chkOverrideAltEnter = New System.Windows.Forms.CheckBox()
        Me.chkOverrideACDetection = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.lblBorderThreshold = New System.Windows.Forms.Label()
        Me.ScrollBorderThreshold = New System.Windows.Forms.HScrollBar()
        Me.chkUsingHeadTracking = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblDelayFactor = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ScrollDelay = New System.Windows.Forms.HScrollBar()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.optSelectByClick = New System.Windows.Forms.RadioButton()
        Me.optSelectByCtrlTab = New System.Windows.Forms.RadioButton()
        Me.scnLeft0 = New System.Windows.Forms.Label()
        Me.scnLeft3 = New System.Windows.Forms.Label()
        Me.scnLeft2 = New System.Windows.Forms.Label()
        Me.ScnLeft1 = New System.Windows.Forms.Label()
        Me.Screen0 = New System.Windows.Forms.Button()
        Me.Screen1 = New System.Windows.Forms.Button()
        Me.Screen2 = New System.Windows.Forms.Button()
        Me.Screen3 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.opt3DScn0 = New System.Windows.Forms.RadioButton()
        Me.opt3DScn1 = New System.Windows.Forms.RadioButton()
        Me.opt3DScn2 = New System.Windows.Forms.RadioButton()
        Me.opt3DScn3 = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.optTBFull = New System.Windows.Forms.RadioButton()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.optTBWin = New System.Windows.Forms.RadioButton()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.optSBS = New System.Windows.Forms.RadioButton()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btn3D = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ConnectSimconnect = New System.Windows.Forms.Label()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lstMenu = New System.Windows.Forms.ListBox()
        Me.tmrCloseFSXFOV3 = New System.Windows.Forms.Timer()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tmrCheckIfLoaded = New System.Windows.Forms.Timer()
        Me.tmrSaveDelay = New System.Windows.Forms.Timer()
        Me.lblClick = New System.Windows.Forms.Label()
        Me.tmrScrollChanged = New System.Windows.Forms.Timer()
        Me.tmrZoomReset = New System.Windows.Forms.Timer()
        Me.tmrViewReset = New System.Windows.Forms.Timer()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.camsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrFSXLocation
        '
        Me.tmrFSXLocation.Interval = 20000
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.txtAircraft)
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        Me.TabPage3.Controls.Add(Me.GroupBox1)
        Me.TabPage3.Controls.Add(Me.cmdRestoreDefaultOffsets)
        Me.TabPage3.Controls.Add(Me.cmdSaveUserOffsets)
        Me.TabPage3.Controls.Add(Me.cmdReadOffsets)
        Me.TabPage3.Controls.Add(Me.camsGrid)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(591, 340)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Calibration"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'txtAircraft
        '
        Me.txtAircraft.AutoSize = True
        Me.txtAircraft.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAircraft.Location = New System.Drawing.Point(5, 8)
        Me.txtAircraft.Name = "txtAircraft"
        Me.txtAircraft.Size = New System.Drawing.Size(55, 16)
        Me.txtAircraft.TabIndex = 88
        Me.txtAircraft.Text = "Aircraft :"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.optShowUser)
        Me.GroupBox4.Controls.Add(Me.optShowDefault)
        Me.GroupBox4.Location = New System.Drawing.Point(3, 30)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(168, 64)
        Me.GroupBox4.TabIndex = 87
        Me.GroupBox4.TabStop = False
        '
        'optShowUser
        '
        Me.optShowUser.AutoSize = True
        Me.optShowUser.Checked = True
        Me.optShowUser.Location = New System.Drawing.Point(15, 38)
        Me.optShowUser.Name = "optShowUser"
        Me.optShowUser.Size = New System.Drawing.Size(152, 17)
        Me.optShowUser.TabIndex = 1
        Me.optShowUser.TabStop = True
        Me.optShowUser.Text = "Show Saved User Settings"
        Me.optShowUser.UseVisualStyleBackColor = True
        '
        'optShowDefault
        '
        Me.optShowDefault.AutoSize = True
        Me.optShowDefault.Location = New System.Drawing.Point(15, 15)
        Me.optShowDefault.Name = "optShowDefault"
        Me.optShowDefault.Size = New System.Drawing.Size(130, 17)
        Me.optShowDefault.TabIndex = 0
        Me.optShowDefault.Text = "Show Default Settings"
        Me.optShowDefault.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblCamNum)
        Me.GroupBox1.Controls.Add(Me.cmdView_3DTower)
        Me.GroupBox1.Controls.Add(Me.cmdView_3DLockedSpot)
        Me.GroupBox1.Controls.Add(Me.cmdView_3DSpot)
        Me.GroupBox1.Controls.Add(Me.cmdView_3DVC)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 288)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(379, 38)
        Me.GroupBox1.TabIndex = 86
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Select View in FSX for Editing"
        '
        'lblCamNum
        '
        Me.lblCamNum.AutoSize = True
        Me.lblCamNum.ForeColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblCamNum.Location = New System.Drawing.Point(366, 8)
        Me.lblCamNum.Name = "lblCamNum"
        Me.lblCamNum.Size = New System.Drawing.Size(13, 13)
        Me.lblCamNum.TabIndex = 69
        Me.lblCamNum.Text = "9"
        '
        'cmdView_3DTower
        '
        Me.cmdView_3DTower.AutoSize = True
        Me.cmdView_3DTower.Location = New System.Drawing.Point(313, 15)
        Me.cmdView_3DTower.Name = "cmdView_3DTower"
        Me.cmdView_3DTower.Size = New System.Drawing.Size(55, 17)
        Me.cmdView_3DTower.TabIndex = 4
        Me.cmdView_3DTower.TabStop = True
        Me.cmdView_3DTower.Text = "Tower"
        Me.cmdView_3DTower.UseVisualStyleBackColor = True
        '
        'cmdView_3DLockedSpot
        '
        Me.cmdView_3DLockedSpot.AutoSize = True
        Me.cmdView_3DLockedSpot.Location = New System.Drawing.Point(207, 15)
        Me.cmdView_3DLockedSpot.Name = "cmdView_3DLockedSpot"
        Me.cmdView_3DLockedSpot.Size = New System.Drawing.Size(86, 17)
        Me.cmdView_3DLockedSpot.TabIndex = 2
        Me.cmdView_3DLockedSpot.TabStop = True
        Me.cmdView_3DLockedSpot.Text = "Locked Spot"
        Me.cmdView_3DLockedSpot.UseVisualStyleBackColor = True
        '
        'cmdView_3DSpot
        '
        Me.cmdView_3DSpot.AutoSize = True
        Me.cmdView_3DSpot.Location = New System.Drawing.Point(130, 15)
        Me.cmdView_3DSpot.Name = "cmdView_3DSpot"
        Me.cmdView_3DSpot.Size = New System.Drawing.Size(47, 17)
        Me.cmdView_3DSpot.TabIndex = 1
        Me.cmdView_3DSpot.TabStop = True
        Me.cmdView_3DSpot.Text = "Spot"
        Me.cmdView_3DSpot.UseVisualStyleBackColor = True
        '
        'cmdView_3DVC
        '
        Me.cmdView_3DVC.AutoSize = True
        Me.cmdView_3DVC.Location = New System.Drawing.Point(14, 15)
        Me.cmdView_3DVC.Name = "cmdView_3DVC"
        Me.cmdView_3DVC.Size = New System.Drawing.Size(93, 17)
        Me.cmdView_3DVC.TabIndex = 0
        Me.cmdView_3DVC.TabStop = True
        Me.cmdView_3DVC.Text = "Virtual Cockpit"
        Me.cmdView_3DVC.UseVisualStyleBackColor = True
        '
        'cmdRestoreDefaultOffsets
        '
        Me.cmdRestoreDefaultOffsets.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRestoreDefaultOffsets.Location = New System.Drawing.Point(407, 294)
        Me.cmdRestoreDefaultOffsets.Name = "cmdRestoreDefaultOffsets"
        Me.cmdRestoreDefaultOffsets.Size = New System.Drawing.Size(178, 32)
        Me.cmdRestoreDefaultOffsets.TabIndex = 67
        Me.cmdRestoreDefaultOffsets.Text = "Revert User Offsets to Default Offsets"
        Me.cmdRestoreDefaultOffsets.UseVisualStyleBackColor = True
        '
        'cmdSaveUserOffsets
        '
        Me.cmdSaveUserOffsets.Location = New System.Drawing.Point(522, 39)
        Me.cmdSaveUserOffsets.Name = "cmdSaveUserOffsets"
        Me.cmdSaveUserOffsets.Size = New System.Drawing.Size(63, 49)
        Me.cmdSaveUserOffsets.TabIndex = 66
        Me.cmdSaveUserOffsets.Text = "Save Flagged Offsets"
        Me.cmdSaveUserOffsets.UseVisualStyleBackColor = True
        '
        'cmdReadOffsets
        '
        Me.cmdReadOffsets.Location = New System.Drawing.Point(190, 39)
        Me.cmdReadOffsets.Name = "cmdReadOffsets"
        Me.cmdReadOffsets.Size = New System.Drawing.Size(194, 49)
        Me.cmdReadOffsets.TabIndex = 65
        Me.cmdReadOffsets.Text = "Read Current Offsets"
        Me.cmdReadOffsets.UseVisualStyleBackColor = True
        '
        'camsGrid
        '
        Me.camsGrid.AllowUserToAddRows = False
        Me.camsGrid.AllowUserToDeleteRows = False
        Me.camsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.camsGrid.GridColor = System.Drawing.SystemColors.ControlLight
        Me.camsGrid.Location = New System.Drawing.Point(3, 94)
        Me.camsGrid.Name = "camsGrid"
        Me.camsGrid.RowHeadersVisible = False
        Me.camsGrid.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.camsGrid.Size = New System.Drawing.Size(582, 182)
        Me.camsGrid.TabIndex = 64
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.cmdReDetectScreens)
        Me.TabPage1.Controls.Add(Me.GroupBox7)
        Me.TabPage1.Controls.Add(Me.GroupBox6)
        Me.TabPage1.Controls.Add(Me.lblDelayFactor)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.ScrollDelay)
        Me.TabPage1.Controls.Add(Me.GroupBox5)
        Me.TabPage1.Controls.Add(Me.scnLeft0)
        Me.TabPage1.Controls.Add(Me.scnLeft3)
        Me.TabPage1.Controls.Add(Me.scnLeft2)
        Me.TabPage1.Controls.Add(Me.ScnLeft1)
        Me.TabPage1.Controls.Add(Me.Screen0)
        Me.TabPage1.Controls.Add(Me.Screen1)
        Me.TabPage1.Controls.Add(Me.Screen2)
        Me.TabPage1.Controls.Add(Me.Screen3)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.btn3D)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(591, 340)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Screen & Misc Setup"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'cmdReDetectScreens
        '
        Me.cmdReDetectScreens.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdReDetectScreens.Location = New System.Drawing.Point(497, 6)
        Me.cmdReDetectScreens.Name = "cmdReDetectScreens"
        Me.cmdReDetectScreens.Size = New System.Drawing.Size(71, 21)
        Me.cmdReDetectScreens.TabIndex = 81
        Me.cmdReDetectScreens.Text = "Re-detect"
        Me.cmdReDetectScreens.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.cmdResume)
        Me.GroupBox7.Controls.Add(Me.chkOverrideAltEnter)
        Me.GroupBox7.Controls.Add(Me.chkOverrideACDetection)
        Me.GroupBox7.Location = New System.Drawing.Point(312, 224)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(271, 110)
        Me.GroupBox7.TabIndex = 80
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Manual Over-rides"
        '
        'cmdResume
        '
        Me.cmdResume.Location = New System.Drawing.Point(11, 77)
        Me.cmdResume.Name = "cmdResume"
        Me.cmdResume.Size = New System.Drawing.Size(245, 27)
        Me.cmdResume.TabIndex = 7
        Me.cmdResume.Text = "Resume 3D Controls without Setup"
        Me.cmdResume.UseVisualStyleBackColor = True
        '
        'chkOverrideAltEnter
        '
        Me.chkOverrideAltEnter.AutoSize = True
        Me.chkOverrideAltEnter.Location = New System.Drawing.Point(10, 47)
        Me.chkOverrideAltEnter.Name = "chkOverrideAltEnter"
        Me.chkOverrideAltEnter.Size = New System.Drawing.Size(158, 20)
        Me.chkOverrideAltEnter.TabIndex = 6
        Me.chkOverrideAltEnter.Text = "Don't Auto Full Screen"
        Me.chkOverrideAltEnter.UseVisualStyleBackColor = True
        '
        'chkOverrideACDetection
        '
        Me.chkOverrideACDetection.AutoSize = True
        Me.chkOverrideACDetection.Location = New System.Drawing.Point(10, 21)
        Me.chkOverrideACDetection.Name = "chkOverrideACDetection"
        Me.chkOverrideACDetection.Size = New System.Drawing.Size(246, 20)
        Me.chkOverrideACDetection.TabIndex = 5
        Me.chkOverrideACDetection.Text = "Don't Auto Restart 3D on New Aircraft"
        Me.chkOverrideACDetection.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.lblBorderThreshold)
        Me.GroupBox6.Controls.Add(Me.ScrollBorderThreshold)
        Me.GroupBox6.Controls.Add(Me.chkUsingHeadTracking)
        Me.GroupBox6.Controls.Add(Me.Label6)
        Me.GroupBox6.Location = New System.Drawing.Point(11, 224)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(271, 110)
        Me.GroupBox6.TabIndex = 79
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Head Tracking"
        '
        'lblBorderThreshold
        '
        Me.lblBorderThreshold.AutoSize = True
        Me.lblBorderThreshold.Location = New System.Drawing.Point(211, 80)
        Me.lblBorderThreshold.Name = "lblBorderThreshold"
        Me.lblBorderThreshold.Size = New System.Drawing.Size(22, 16)
        Me.lblBorderThreshold.TabIndex = 80
        Me.lblBorderThreshold.Text = "30"
        '
        'ScrollBorderThreshold
        '
        Me.ScrollBorderThreshold.LargeChange = 1
        Me.ScrollBorderThreshold.Location = New System.Drawing.Point(8, 74)
        Me.ScrollBorderThreshold.Maximum = 150
        Me.ScrollBorderThreshold.Minimum = 10
        Me.ScrollBorderThreshold.Name = "ScrollBorderThreshold"
        Me.ScrollBorderThreshold.Size = New System.Drawing.Size(187, 22)
        Me.ScrollBorderThreshold.TabIndex = 84
        Me.ScrollBorderThreshold.Value = 30
        '
        'chkUsingHeadTracking
        '
        Me.chkUsingHeadTracking.AutoSize = True
        Me.chkUsingHeadTracking.Location = New System.Drawing.Point(8, 21)
        Me.chkUsingHeadTracking.Name = "chkUsingHeadTracking"
        Me.chkUsingHeadTracking.Size = New System.Drawing.Size(180, 20)
        Me.chkUsingHeadTracking.TabIndex = 83
        Me.chkUsingHeadTracking.Text = "I am using Head Tracking"
        Me.chkUsingHeadTracking.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(5, 51)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(228, 16)
        Me.Label6.TabIndex = 80
        Me.Label6.Text = "Grayscale Threshold for View Border"
        '
        'lblDelayFactor
        '
        Me.lblDelayFactor.AutoSize = True
        Me.lblDelayFactor.Location = New System.Drawing.Point(403, 152)
        Me.lblDelayFactor.Name = "lblDelayFactor"
        Me.lblDelayFactor.Size = New System.Drawing.Size(41, 16)
        Me.lblDelayFactor.TabIndex = 78
        Me.lblDelayFactor.Text = "100%"
        Me.lblDelayFactor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(312, 152)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(85, 16)
        Me.Label7.TabIndex = 77
        Me.Label7.Text = "Delay Factor"
        '
        'ScrollDelay
        '
        Me.ScrollDelay.LargeChange = 1
        Me.ScrollDelay.Location = New System.Drawing.Point(312, 184)
        Me.ScrollDelay.Maximum = 300
        Me.ScrollDelay.Minimum = 80
        Me.ScrollDelay.Name = "ScrollDelay"
        Me.ScrollDelay.Size = New System.Drawing.Size(132, 22)
        Me.ScrollDelay.TabIndex = 76
        Me.ScrollDelay.Value = 100
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.optSelectByClick)
        Me.GroupBox5.Controls.Add(Me.optSelectByCtrlTab)
        Me.GroupBox5.Location = New System.Drawing.Point(11, 145)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(271, 61)
        Me.GroupBox5.TabIndex = 75
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Select Views by"
        '
        'optSelectByClick
        '
        Me.optSelectByClick.AutoSize = True
        Me.optSelectByClick.Location = New System.Drawing.Point(166, 25)
        Me.optSelectByClick.Name = "optSelectByClick"
        Me.optSelectByClick.Size = New System.Drawing.Size(55, 20)
        Me.optSelectByClick.TabIndex = 7
        Me.optSelectByClick.Text = "Click"
        Me.optSelectByClick.UseVisualStyleBackColor = True
        '
        'optSelectByCtrlTab
        '
        Me.optSelectByCtrlTab.AutoSize = True
        Me.optSelectByCtrlTab.Checked = True
        Me.optSelectByCtrlTab.Location = New System.Drawing.Point(17, 25)
        Me.optSelectByCtrlTab.Name = "optSelectByCtrlTab"
        Me.optSelectByCtrlTab.Size = New System.Drawing.Size(73, 20)
        Me.optSelectByCtrlTab.TabIndex = 6
        Me.optSelectByCtrlTab.TabStop = True
        Me.optSelectByCtrlTab.Text = "Ctrl Tab"
        Me.optSelectByCtrlTab.UseVisualStyleBackColor = True
        '
        'scnLeft0
        '
        Me.scnLeft0.AutoSize = True
        Me.scnLeft0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.scnLeft0.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.scnLeft0.Location = New System.Drawing.Point(240, 80)
        Me.scnLeft0.Name = "scnLeft0"
        Me.scnLeft0.Size = New System.Drawing.Size(13, 13)
        Me.scnLeft0.TabIndex = 70
        Me.scnLeft0.Text = "0"
        '
        'scnLeft3
        '
        Me.scnLeft3.AutoSize = True
        Me.scnLeft3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.scnLeft3.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.scnLeft3.Location = New System.Drawing.Point(494, 80)
        Me.scnLeft3.Name = "scnLeft3"
        Me.scnLeft3.Size = New System.Drawing.Size(13, 13)
        Me.scnLeft3.TabIndex = 69
        Me.scnLeft3.Text = "0"
        '
        'scnLeft2
        '
        Me.scnLeft2.AutoSize = True
        Me.scnLeft2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.scnLeft2.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.scnLeft2.Location = New System.Drawing.Point(414, 80)
        Me.scnLeft2.Name = "scnLeft2"
        Me.scnLeft2.Size = New System.Drawing.Size(13, 13)
        Me.scnLeft2.TabIndex = 68
        Me.scnLeft2.Text = "0"
        '
        'ScnLeft1
        '
        Me.ScnLeft1.AutoSize = True
        Me.ScnLeft1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ScnLeft1.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.ScnLeft1.Location = New System.Drawing.Point(326, 80)
        Me.ScnLeft1.Name = "ScnLeft1"
        Me.ScnLeft1.Size = New System.Drawing.Size(13, 13)
        Me.ScnLeft1.TabIndex = 67
        Me.ScnLeft1.Text = "0"
        '
        'Screen0
        '
        Me.Screen0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Screen0.Location = New System.Drawing.Point(243, 30)
        Me.Screen0.Name = "Screen0"
        Me.Screen0.Size = New System.Drawing.Size(72, 48)
        Me.Screen0.TabIndex = 21
        Me.Screen0.UseVisualStyleBackColor = True
        '
        'Screen1
        '
        Me.Screen1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Screen1.Location = New System.Drawing.Point(329, 30)
        Me.Screen1.Name = "Screen1"
        Me.Screen1.Size = New System.Drawing.Size(72, 48)
        Me.Screen1.TabIndex = 22
        Me.Screen1.UseVisualStyleBackColor = True
        '
        'Screen2
        '
        Me.Screen2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Screen2.Location = New System.Drawing.Point(414, 30)
        Me.Screen2.Name = "Screen2"
        Me.Screen2.Size = New System.Drawing.Size(72, 48)
        Me.Screen2.TabIndex = 23
        Me.Screen2.UseVisualStyleBackColor = True
        '
        'Screen3
        '
        Me.Screen3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Screen3.Location = New System.Drawing.Point(497, 30)
        Me.Screen3.Name = "Screen3"
        Me.Screen3.Size = New System.Drawing.Size(72, 48)
        Me.Screen3.TabIndex = 24
        Me.Screen3.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.opt3DScn0)
        Me.GroupBox2.Controls.Add(Me.opt3DScn1)
        Me.GroupBox2.Controls.Add(Me.opt3DScn2)
        Me.GroupBox2.Controls.Add(Me.opt3DScn3)
        Me.GroupBox2.Location = New System.Drawing.Point(243, 99)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(326, 30)
        Me.GroupBox2.TabIndex = 27
        Me.GroupBox2.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(151, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(25, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "3D"
        '
        'opt3DScn0
        '
        Me.opt3DScn0.AutoSize = True
        Me.opt3DScn0.Location = New System.Drawing.Point(31, 11)
        Me.opt3DScn0.Name = "opt3DScn0"
        Me.opt3DScn0.Size = New System.Drawing.Size(14, 13)
        Me.opt3DScn0.TabIndex = 3
        Me.opt3DScn0.UseVisualStyleBackColor = True
        '
        'opt3DScn1
        '
        Me.opt3DScn1.AutoSize = True
        Me.opt3DScn1.Location = New System.Drawing.Point(116, 11)
        Me.opt3DScn1.Name = "opt3DScn1"
        Me.opt3DScn1.Size = New System.Drawing.Size(14, 13)
        Me.opt3DScn1.TabIndex = 2
        Me.opt3DScn1.UseVisualStyleBackColor = True
        Me.opt3DScn1.Visible = False
        '
        'opt3DScn2
        '
        Me.opt3DScn2.AutoSize = True
        Me.opt3DScn2.Location = New System.Drawing.Point(198, 11)
        Me.opt3DScn2.Name = "opt3DScn2"
        Me.opt3DScn2.Size = New System.Drawing.Size(14, 13)
        Me.opt3DScn2.TabIndex = 1
        Me.opt3DScn2.UseVisualStyleBackColor = True
        Me.opt3DScn2.Visible = False
        '
        'opt3DScn3
        '
        Me.opt3DScn3.AutoSize = True
        Me.opt3DScn3.Location = New System.Drawing.Point(278, 11)
        Me.opt3DScn3.Name = "opt3DScn3"
        Me.opt3DScn3.Size = New System.Drawing.Size(14, 13)
        Me.opt3DScn3.TabIndex = 0
        Me.opt3DScn3.UseVisualStyleBackColor = True
        Me.opt3DScn3.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.optTBFull)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Button2)
        Me.GroupBox3.Controls.Add(Me.optTBWin)
        Me.GroupBox3.Controls.Add(Me.Button1)
        Me.GroupBox3.Controls.Add(Me.optSBS)
        Me.GroupBox3.Controls.Add(Me.Button4)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.Button3)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(12, 6)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(207, 123)
        Me.GroupBox3.TabIndex = 36
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "3D Format"
        '
        'optTBFull
        '
        Me.optTBFull.AutoSize = True
        Me.optTBFull.Location = New System.Drawing.Point(182, 102)
        Me.optTBFull.Name = "optTBFull"
        Me.optTBFull.Size = New System.Drawing.Size(14, 13)
        Me.optTBFull.TabIndex = 38
        Me.optTBFull.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(112, 102)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(60, 13)
        Me.Label9.TabIndex = 37
        Me.Label9.Text = "Full Screen"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(112, 83)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 13)
        Me.Label8.TabIndex = 36
        Me.Label8.Text = "Windowed"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(40, 21)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(33, 36)
        Me.Button2.TabIndex = 29
        Me.Button2.UseVisualStyleBackColor = True
        '
        'optTBWin
        '
        Me.optTBWin.AutoSize = True
        Me.optTBWin.Location = New System.Drawing.Point(182, 83)
        Me.optTBWin.Name = "optTBWin"
        Me.optTBWin.Size = New System.Drawing.Size(14, 13)
        Me.optTBWin.TabIndex = 35
        Me.optTBWin.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(7, 21)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(33, 36)
        Me.Button1.TabIndex = 28
        Me.Button1.UseVisualStyleBackColor = True
        '
        'optSBS
        '
        Me.optSBS.AutoSize = True
        Me.optSBS.Checked = True
        Me.optSBS.Location = New System.Drawing.Point(74, 60)
        Me.optSBS.Name = "optSBS"
        Me.optSBS.Size = New System.Drawing.Size(14, 13)
        Me.optSBS.TabIndex = 34
        Me.optSBS.TabStop = True
        Me.optSBS.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(115, 21)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(66, 18)
        Me.Button4.TabIndex = 30
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(112, 59)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(71, 13)
        Me.Label5.TabIndex = 33
        Me.Label5.Text = "Top + Bottom"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(115, 39)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(66, 18)
        Me.Button3.TabIndex = 31
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(7, 60)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(66, 13)
        Me.Label4.TabIndex = 32
        Me.Label4.Text = "Side by Side"
        '
        'btn3D
        '
        Me.btn3D.Location = New System.Drawing.Point(322, 24)
        Me.btn3D.Name = "btn3D"
        Me.btn3D.Size = New System.Drawing.Size(72, 48)
        Me.btn3D.TabIndex = 46
        Me.btn3D.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(254, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(309, 23)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Screen Setup"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ConnectSimconnect
        '
        Me.ConnectSimconnect.BackColor = System.Drawing.Color.Tomato
        Me.ConnectSimconnect.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConnectSimconnect.Location = New System.Drawing.Point(422, 6)
        Me.ConnectSimconnect.Name = "ConnectSimconnect"
        Me.ConnectSimconnect.Size = New System.Drawing.Size(173, 53)
        Me.ConnectSimconnect.TabIndex = 66
        Me.ConnectSimconnect.Text = "Simconnect Disconnected"
        Me.ConnectSimconnect.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.TabPage3)
        Me.tabMain.Controls.Add(Me.TabPage1)
        Me.tabMain.Controls.Add(Me.TabPage2)
        Me.tabMain.Location = New System.Drawing.Point(-4, 62)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(599, 366)
        Me.tabMain.TabIndex = 61
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lstMenu)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(591, 340)
        Me.TabPage2.TabIndex = 3
        Me.TabPage2.Text = "FSX Menu Commands"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lstMenu
        '
        Me.lstMenu.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstMenu.FormattingEnabled = True
        Me.lstMenu.ItemHeight = 25
        Me.lstMenu.Location = New System.Drawing.Point(11, 15)
        Me.lstMenu.Name = "lstMenu"
        Me.lstMenu.Size = New System.Drawing.Size(247, 304)
        Me.lstMenu.TabIndex = 0
        '
        'tmrCloseFSXFOV3
        '
        Me.tmrCloseFSXFOV3.Interval = 5000
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.ForestGreen
        Me.Label2.Location = New System.Drawing.Point(7, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(291, 42)
        Me.Label2.TabIndex = 67
        Me.Label2.Text = "FOV Adjustment for FSX Native 3D is provided courtesy of ToCAEDIT"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tmrCheckIfLoaded
        '
        Me.tmrCheckIfLoaded.Interval = 6000
        '
        'tmrSaveDelay
        '
        Me.tmrSaveDelay.Interval = 1500
        '
        'lblClick
        '
        Me.lblClick.AutoSize = True
        Me.lblClick.BackColor = System.Drawing.Color.Tomato
        Me.lblClick.Location = New System.Drawing.Point(435, 40)
        Me.lblClick.Name = "lblClick"
        Me.lblClick.Size = New System.Drawing.Size(150, 13)
        Me.lblClick.TabIndex = 68
        Me.lblClick.Text = "Click to Connect / Disconnect"
        '
        'tmrScrollChanged
        '
        Me.tmrScrollChanged.Interval = 5000
        '
        'tmrZoomReset
        '
        Me.tmrZoomReset.Interval = 4000
        '
        'tmrViewReset
        '
        Me.tmrViewReset.Interval = 4000
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(603, 431)
        Me.Controls.Add(Me.lblClick)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.ConnectSimconnect)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "FSX Native 3D Utility - v3.0  rennenia 2014"
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.camsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.tabMain.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tmrFSXLocation As System.Windows.Forms.Timer
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents scnLeft0 As System.Windows.Forms.Label
    Friend WithEvents scnLeft3 As System.Windows.Forms.Label
    Friend WithEvents scnLeft2 As System.Windows.Forms.Label
    Friend WithEvents ScnLeft1 As System.Windows.Forms.Label
    Friend WithEvents ConnectSimconnect As System.Windows.Forms.Label
    Friend WithEvents Screen0 As System.Windows.Forms.Button
    Friend WithEvents Screen1 As System.Windows.Forms.Button
    Friend WithEvents Screen2 As System.Windows.Forms.Button
    Friend WithEvents Screen3 As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents opt3DScn0 As System.Windows.Forms.RadioButton
    Friend WithEvents opt3DScn1 As System.Windows.Forms.RadioButton
    Friend WithEvents opt3DScn2 As System.Windows.Forms.RadioButton
    Friend WithEvents opt3DScn3 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents optTBWin As System.Windows.Forms.RadioButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents optSBS As System.Windows.Forms.RadioButton
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btn3D As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tmrCloseFSXFOV3 As System.Windows.Forms.Timer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tmrCheckIfLoaded As System.Windows.Forms.Timer
    Friend WithEvents camsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents cmdReadOffsets As System.Windows.Forms.Button
    Friend WithEvents tmrSaveDelay As System.Windows.Forms.Timer
    Friend WithEvents cmdRestoreDefaultOffsets As System.Windows.Forms.Button
    Friend WithEvents cmdSaveUserOffsets As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdView_3DTower As System.Windows.Forms.RadioButton
    Friend WithEvents cmdView_3DLockedSpot As System.Windows.Forms.RadioButton
    Friend WithEvents cmdView_3DSpot As System.Windows.Forms.RadioButton
    Friend WithEvents cmdView_3DVC As System.Windows.Forms.RadioButton
    Friend WithEvents lblClick As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents optShowUser As System.Windows.Forms.RadioButton
    Friend WithEvents optShowDefault As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents txtAircraft As System.Windows.Forms.Label
    Friend WithEvents optSelectByClick As System.Windows.Forms.RadioButton
    Friend WithEvents optSelectByCtrlTab As System.Windows.Forms.RadioButton
    Friend WithEvents lblCamNum As System.Windows.Forms.Label
    Friend WithEvents lblDelayFactor As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ScrollDelay As System.Windows.Forms.HScrollBar
    Friend WithEvents tmrScrollChanged As System.Windows.Forms.Timer
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents lblBorderThreshold As System.Windows.Forms.Label
    Friend WithEvents ScrollBorderThreshold As System.Windows.Forms.HScrollBar
    Friend WithEvents chkUsingHeadTracking As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
