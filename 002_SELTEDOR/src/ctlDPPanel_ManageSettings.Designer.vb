<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPPanel_ManageSettings
    Inherits ctlDPPanel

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
        Me.sptFull = New System.Windows.Forms.SplitContainer()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.sptLeft = New System.Windows.Forms.SplitContainer()
        Me.pnlTopLeft = New System.Windows.Forms.Panel()
        Me.grpDatabaseSettings = New ctlDPGroupBox()
        Me.chkDatabaseMaxMemory = New System.Windows.Forms.CheckBox()
        Me.nudDatabaseMaxMemory = New System.Windows.Forms.NumericUpDown()
        Me.chkDatabaseReleaseMemory = New System.Windows.Forms.CheckBox()
        Me.btnDeleteDatabase = New System.Windows.Forms.Button()
        Me.txtDatabaseSize = New System.Windows.Forms.TextBox()
        Me.lblDatabaseSizeLabel = New System.Windows.Forms.Label()
        Me.btnImportFolder = New System.Windows.Forms.Button()
        Me.lblImportFolder = New System.Windows.Forms.Label()
        Me.txtImportFolder = New System.Windows.Forms.TextBox()
        Me.btnRunMaintenance = New System.Windows.Forms.Button()
        Me.txtDatabaseName = New System.Windows.Forms.TextBox()
        Me.lblDatabaseName = New System.Windows.Forms.Label()
        Me.btnChangeDatabase = New System.Windows.Forms.Button()
        Me.pnlBottomLeft = New System.Windows.Forms.Panel()
        Me.grpAccelerator = New ctlDPGroupBox()
        Me.rtbAcceleratorStatus = New ctlDPLinkedTextBox()
        Me.lblAcceleratorConfigHelp = New ctlNDRolloverLabel()
        Me.btnAcceleratorLibrarySwitch = New System.Windows.Forms.Button()
        Me.grpAcceleratorDevices = New ctlDPGroupBox()
        Me.clbAcceleratorDevices = New System.Windows.Forms.CheckedListBox()
        Me.chkAcceleratorDoublePrecision = New System.Windows.Forms.CheckBox()
        Me.chkAcceleratorEnabled = New System.Windows.Forms.CheckBox()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.sptRight = New System.Windows.Forms.SplitContainer()
        Me.pnlTopRight = New System.Windows.Forms.Panel()
        Me.grpProcessing = New ctlDPGroupBox()
        Me.chkStartWithWindows = New System.Windows.Forms.CheckBox()
        Me.grpMaxProcessors = New ctlDPGroupBox()
        Me.sptSearchSliders = New System.Windows.Forms.SplitContainer()
        Me.lblLiveWorksLabel = New System.Windows.Forms.Label()
        Me.btnLiveProcPlus = New System.Windows.Forms.Button()
        Me.btnLiveProcMinus = New System.Windows.Forms.Button()
        Me.lblLiveWorkersCount = New System.Windows.Forms.Label()
        Me.lblLiveWorkersUnits = New System.Windows.Forms.Label()
        Me.lblIdleWorksLabel = New System.Windows.Forms.Label()
        Me.btnIdleProcPlus = New System.Windows.Forms.Button()
        Me.btnIdleProcMinus = New System.Windows.Forms.Button()
        Me.lblIdleWorkersCount = New System.Windows.Forms.Label()
        Me.lblIdleWorkersUnits = New System.Windows.Forms.Label()
        Me.pnlBottomRight = New System.Windows.Forms.Panel()
        Me.grpNotificationSettings = New ctlDPGroupBox()
        Me.cmbNotificationCopySource = New System.Windows.Forms.ComboBox()
        Me.btnNotificationCopy = New System.Windows.Forms.Button()
        Me.btnNotificationDefaults = New System.Windows.Forms.Button()
        Me.btnNotificationGMail = New System.Windows.Forms.Button()
        Me.lblDefaultEmail = New System.Windows.Forms.Label()
        Me.lblFromEmail = New System.Windows.Forms.Label()
        Me.grpOutgoingSMTPServer = New ctlDPGroupBox()
        Me.grpServerRequiresAuth = New ctlDPGroupBox()
        Me.txtAuthPassword = New System.Windows.Forms.TextBox()
        Me.lblAuthPassword = New System.Windows.Forms.Label()
        Me.txtAuthLoginName = New System.Windows.Forms.TextBox()
        Me.lblAuthLoginName = New System.Windows.Forms.Label()
        Me.btnTestEmail = New System.Windows.Forms.Button()
        Me.nudPort = New System.Windows.Forms.NumericUpDown()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.chkServerRequiresAuth = New System.Windows.Forms.CheckBox()
        Me.txtHostName = New System.Windows.Forms.TextBox()
        Me.lblHostName = New System.Windows.Forms.Label()
        Me.txtDefaultEmail = New System.Windows.Forms.TextBox()
        Me.txtFromEmail = New System.Windows.Forms.TextBox()
        Me.btnClose = New System.Windows.Forms.Button()
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull.Panel1.SuspendLayout()
        Me.sptFull.Panel2.SuspendLayout()
        Me.sptFull.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        CType(Me.sptLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptLeft.Panel1.SuspendLayout()
        Me.sptLeft.Panel2.SuspendLayout()
        Me.sptLeft.SuspendLayout()
        Me.pnlTopLeft.SuspendLayout()
        Me.grpDatabaseSettings.SuspendLayout()
        CType(Me.nudDatabaseMaxMemory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottomLeft.SuspendLayout()
        Me.grpAccelerator.SuspendLayout()
        Me.grpAcceleratorDevices.SuspendLayout()
        Me.pnlRight.SuspendLayout()
        CType(Me.sptRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptRight.Panel1.SuspendLayout()
        Me.sptRight.Panel2.SuspendLayout()
        Me.sptRight.SuspendLayout()
        Me.pnlTopRight.SuspendLayout()
        Me.grpProcessing.SuspendLayout()
        Me.grpMaxProcessors.SuspendLayout()
        CType(Me.sptSearchSliders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptSearchSliders.Panel1.SuspendLayout()
        Me.sptSearchSliders.Panel2.SuspendLayout()
        Me.sptSearchSliders.SuspendLayout()
        Me.pnlBottomRight.SuspendLayout()
        Me.grpNotificationSettings.SuspendLayout()
        Me.grpOutgoingSMTPServer.SuspendLayout()
        Me.grpServerRequiresAuth.SuspendLayout()
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sptFull
        '
        Me.sptFull.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.sptFull.Location = New System.Drawing.Point(0, 0)
        Me.sptFull.Name = "sptFull"
        '
        'sptFull.Panel1
        '
        Me.sptFull.Panel1.Controls.Add(Me.pnlLeft)
        Me.sptFull.Panel1MinSize = 370
        '
        'sptFull.Panel2
        '
        Me.sptFull.Panel2.Controls.Add(Me.pnlRight)
        Me.sptFull.Panel2MinSize = 370
        Me.sptFull.Size = New System.Drawing.Size(760, 468)
        Me.sptFull.SplitterDistance = 378
        Me.sptFull.TabIndex = 2
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.sptLeft)
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlLeft.Name = "pnlLeft"
        Me.pnlLeft.Size = New System.Drawing.Size(378, 468)
        Me.pnlLeft.TabIndex = 0
        '
        'sptLeft
        '
        Me.sptLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptLeft.Location = New System.Drawing.Point(0, 0)
        Me.sptLeft.Name = "sptLeft"
        Me.sptLeft.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptLeft.Panel1
        '
        Me.sptLeft.Panel1.Controls.Add(Me.pnlTopLeft)
        '
        'sptLeft.Panel2
        '
        Me.sptLeft.Panel2.Controls.Add(Me.pnlBottomLeft)
        Me.sptLeft.Size = New System.Drawing.Size(378, 468)
        Me.sptLeft.SplitterDistance = 181
        Me.sptLeft.TabIndex = 0
        '
        'pnlTopLeft
        '
        Me.pnlTopLeft.Controls.Add(Me.grpDatabaseSettings)
        Me.pnlTopLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeft.Name = "pnlTopLeft"
        Me.pnlTopLeft.Size = New System.Drawing.Size(378, 181)
        Me.pnlTopLeft.TabIndex = 0
        '
        'grpDatabaseSettings
        '
        Me.grpDatabaseSettings.Controls.Add(Me.chkDatabaseMaxMemory)
        Me.grpDatabaseSettings.Controls.Add(Me.nudDatabaseMaxMemory)
        Me.grpDatabaseSettings.Controls.Add(Me.chkDatabaseReleaseMemory)
        Me.grpDatabaseSettings.Controls.Add(Me.btnDeleteDatabase)
        Me.grpDatabaseSettings.Controls.Add(Me.txtDatabaseSize)
        Me.grpDatabaseSettings.Controls.Add(Me.lblDatabaseSizeLabel)
        Me.grpDatabaseSettings.Controls.Add(Me.btnImportFolder)
        Me.grpDatabaseSettings.Controls.Add(Me.lblImportFolder)
        Me.grpDatabaseSettings.Controls.Add(Me.txtImportFolder)
        Me.grpDatabaseSettings.Controls.Add(Me.btnRunMaintenance)
        Me.grpDatabaseSettings.Controls.Add(Me.txtDatabaseName)
        Me.grpDatabaseSettings.Controls.Add(Me.lblDatabaseName)
        Me.grpDatabaseSettings.Controls.Add(Me.btnChangeDatabase)
        Me.grpDatabaseSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDatabaseSettings.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDatabaseSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDatabaseSettings.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDatabaseSettings.Location = New System.Drawing.Point(0, 0)
        Me.grpDatabaseSettings.Name = "grpDatabaseSettings"
        Me.grpDatabaseSettings.Size = New System.Drawing.Size(378, 181)
        Me.grpDatabaseSettings.TabIndex = 0
        Me.grpDatabaseSettings.TabStop = False
        Me.grpDatabaseSettings.Text = "Database Settings"
        Me.grpDatabaseSettings.Text2 = ""
        '
        'chkDatabaseMaxMemory
        '
        Me.chkDatabaseMaxMemory.AutoSize = True
        Me.chkDatabaseMaxMemory.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDatabaseMaxMemory.Location = New System.Drawing.Point(9, 120)
        Me.chkDatabaseMaxMemory.Name = "chkDatabaseMaxMemory"
        Me.chkDatabaseMaxMemory.Size = New System.Drawing.Size(121, 17)
        Me.chkDatabaseMaxMemory.TabIndex = 7
        Me.chkDatabaseMaxMemory.Text = "Max. Memory (GB):"
        Me.chkDatabaseMaxMemory.UseVisualStyleBackColor = True
        '
        'nudDatabaseMaxMemory
        '
        Me.nudDatabaseMaxMemory.DecimalPlaces = 1
        Me.nudDatabaseMaxMemory.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudDatabaseMaxMemory.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudDatabaseMaxMemory.Location = New System.Drawing.Point(131, 119)
        Me.nudDatabaseMaxMemory.Maximum = New Decimal(New Integer() {256, 0, 0, 0})
        Me.nudDatabaseMaxMemory.Minimum = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudDatabaseMaxMemory.Name = "nudDatabaseMaxMemory"
        Me.nudDatabaseMaxMemory.Size = New System.Drawing.Size(48, 22)
        Me.nudDatabaseMaxMemory.TabIndex = 8
        Me.nudDatabaseMaxMemory.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'chkDatabaseReleaseMemory
        '
        Me.chkDatabaseReleaseMemory.AutoSize = True
        Me.chkDatabaseReleaseMemory.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDatabaseReleaseMemory.Location = New System.Drawing.Point(197, 120)
        Me.chkDatabaseReleaseMemory.Name = "chkDatabaseReleaseMemory"
        Me.chkDatabaseReleaseMemory.Size = New System.Drawing.Size(141, 17)
        Me.chkDatabaseReleaseMemory.TabIndex = 9
        Me.chkDatabaseReleaseMemory.Text = "Release on shutdown."
        Me.chkDatabaseReleaseMemory.UseVisualStyleBackColor = True
        '
        'btnDeleteDatabase
        '
        Me.btnDeleteDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteDatabase.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeleteDatabase.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnDeleteDatabase.Location = New System.Drawing.Point(318, 152)
        Me.btnDeleteDatabase.MaximumSize = New System.Drawing.Size(150, 23)
        Me.btnDeleteDatabase.Name = "btnDeleteDatabase"
        Me.btnDeleteDatabase.Size = New System.Drawing.Size(57, 23)
        Me.btnDeleteDatabase.TabIndex = 12
        Me.btnDeleteDatabase.Text = "Delete Database... (ND)"
        Me.btnDeleteDatabase.UseVisualStyleBackColor = True
        Me.btnDeleteDatabase.Visible = False
        '
        'txtDatabaseSize
        '
        Me.txtDatabaseSize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatabaseSize.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatabaseSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtDatabaseSize.Location = New System.Drawing.Point(131, 85)
        Me.txtDatabaseSize.Name = "txtDatabaseSize"
        Me.txtDatabaseSize.ReadOnly = True
        Me.txtDatabaseSize.Size = New System.Drawing.Size(241, 22)
        Me.txtDatabaseSize.TabIndex = 6
        '
        'lblDatabaseSizeLabel
        '
        Me.lblDatabaseSizeLabel.AutoSize = True
        Me.lblDatabaseSizeLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseSizeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatabaseSizeLabel.Location = New System.Drawing.Point(6, 88)
        Me.lblDatabaseSizeLabel.Name = "lblDatabaseSizeLabel"
        Me.lblDatabaseSizeLabel.Size = New System.Drawing.Size(107, 13)
        Me.lblDatabaseSizeLabel.TabIndex = 5
        Me.lblDatabaseSizeLabel.Text = "Database Size (MB):"
        '
        'btnImportFolder
        '
        Me.btnImportFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportFolder.Image = My.Resources.Resources.grayNew
        Me.btnImportFolder.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImportFolder.Location = New System.Drawing.Point(332, 48)
        Me.btnImportFolder.Name = "btnImportFolder"
        Me.btnImportFolder.Size = New System.Drawing.Size(40, 32)
        Me.btnImportFolder.TabIndex = 4
        Me.btnImportFolder.UseVisualStyleBackColor = True
        '
        'lblImportFolder
        '
        Me.lblImportFolder.AutoSize = True
        Me.lblImportFolder.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblImportFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblImportFolder.Location = New System.Drawing.Point(6, 56)
        Me.lblImportFolder.Name = "lblImportFolder"
        Me.lblImportFolder.Size = New System.Drawing.Size(119, 13)
        Me.lblImportFolder.TabIndex = 2
        Me.lblImportFolder.Text = "Shared Import Folder:"
        '
        'txtImportFolder
        '
        Me.txtImportFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtImportFolder.BackColor = System.Drawing.SystemColors.Control
        Me.txtImportFolder.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtImportFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtImportFolder.Location = New System.Drawing.Point(131, 53)
        Me.txtImportFolder.Name = "txtImportFolder"
        Me.txtImportFolder.Size = New System.Drawing.Size(195, 22)
        Me.txtImportFolder.TabIndex = 3
        '
        'btnRunMaintenance
        '
        Me.btnRunMaintenance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRunMaintenance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRunMaintenance.Location = New System.Drawing.Point(162, 152)
        Me.btnRunMaintenance.Name = "btnRunMaintenance"
        Me.btnRunMaintenance.Size = New System.Drawing.Size(150, 23)
        Me.btnRunMaintenance.TabIndex = 11
        Me.btnRunMaintenance.Text = "Perform Maintenance..."
        Me.btnRunMaintenance.UseVisualStyleBackColor = True
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatabaseName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatabaseName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtDatabaseName.Location = New System.Drawing.Point(131, 21)
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.ReadOnly = True
        Me.txtDatabaseName.Size = New System.Drawing.Size(241, 22)
        Me.txtDatabaseName.TabIndex = 1
        '
        'lblDatabaseName
        '
        Me.lblDatabaseName.AutoSize = True
        Me.lblDatabaseName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatabaseName.Location = New System.Drawing.Point(6, 24)
        Me.lblDatabaseName.Name = "lblDatabaseName"
        Me.lblDatabaseName.Size = New System.Drawing.Size(100, 13)
        Me.lblDatabaseName.TabIndex = 0
        Me.lblDatabaseName.Text = "Current Database:"
        '
        'btnChangeDatabase
        '
        Me.btnChangeDatabase.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnChangeDatabase.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnChangeDatabase.Location = New System.Drawing.Point(6, 152)
        Me.btnChangeDatabase.Name = "btnChangeDatabase"
        Me.btnChangeDatabase.Size = New System.Drawing.Size(150, 23)
        Me.btnChangeDatabase.TabIndex = 10
        Me.btnChangeDatabase.Text = "Change Database..."
        Me.btnChangeDatabase.UseVisualStyleBackColor = True
        '
        'pnlBottomLeft
        '
        Me.pnlBottomLeft.Controls.Add(Me.grpAccelerator)
        Me.pnlBottomLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomLeft.Name = "pnlBottomLeft"
        Me.pnlBottomLeft.Size = New System.Drawing.Size(378, 283)
        Me.pnlBottomLeft.TabIndex = 0
        '
        'grpAccelerator
        '
        Me.grpAccelerator.Controls.Add(Me.rtbAcceleratorStatus)
        Me.grpAccelerator.Controls.Add(Me.lblAcceleratorConfigHelp)
        Me.grpAccelerator.Controls.Add(Me.btnAcceleratorLibrarySwitch)
        Me.grpAccelerator.Controls.Add(Me.grpAcceleratorDevices)
        Me.grpAccelerator.Controls.Add(Me.chkAcceleratorDoublePrecision)
        Me.grpAccelerator.Controls.Add(Me.chkAcceleratorEnabled)
        Me.grpAccelerator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpAccelerator.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAccelerator.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpAccelerator.ForeColor2 = System.Drawing.Color.Empty
        Me.grpAccelerator.Location = New System.Drawing.Point(0, 0)
        Me.grpAccelerator.Name = "grpAccelerator"
        Me.grpAccelerator.Size = New System.Drawing.Size(378, 283)
        Me.grpAccelerator.TabIndex = 0
        Me.grpAccelerator.TabStop = False
        Me.grpAccelerator.Text = "CaldeNex Accelerator Settings"
        Me.grpAccelerator.Text2 = "Not Licensed"
        '
        'rtbAcceleratorStatus
        '
        Me.rtbAcceleratorStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbAcceleratorStatus.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.rtbAcceleratorStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbAcceleratorStatus.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.rtbAcceleratorStatus.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbAcceleratorStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rtbAcceleratorStatus.HideLinksUntilMouseover = False
        Me.rtbAcceleratorStatus.Location = New System.Drawing.Point(11, 177)
        Me.rtbAcceleratorStatus.Name = "rtbAcceleratorStatus"
        Me.rtbAcceleratorStatus.ReadOnly = True
        Me.rtbAcceleratorStatus.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbAcceleratorStatus.Size = New System.Drawing.Size(355, 72)
        Me.rtbAcceleratorStatus.TabIndex = 5
        Me.rtbAcceleratorStatus.Text = "CaldeNex Accelerator status."
        '
        'lblAcceleratorConfigHelp
        '
        Me.lblAcceleratorConfigHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAcceleratorConfigHelp.AutoSize = True
        Me.lblAcceleratorConfigHelp.ChangeColorOnRollover = False
        Me.lblAcceleratorConfigHelp.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAcceleratorConfigHelp.ForeColor = System.Drawing.Color.Blue
        Me.lblAcceleratorConfigHelp.ForeColorRollover = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.lblAcceleratorConfigHelp.Location = New System.Drawing.Point(265, 53)
        Me.lblAcceleratorConfigHelp.Name = "lblAcceleratorConfigHelp"
        Me.lblAcceleratorConfigHelp.Size = New System.Drawing.Size(107, 13)
        Me.lblAcceleratorConfigHelp.TabIndex = 3
        Me.lblAcceleratorConfigHelp.Text = "Configuration Help"
        Me.lblAcceleratorConfigHelp.Visible = False
        '
        'btnAcceleratorLibrarySwitch
        '
        Me.btnAcceleratorLibrarySwitch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAcceleratorLibrarySwitch.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAcceleratorLibrarySwitch.Location = New System.Drawing.Point(222, 24)
        Me.btnAcceleratorLibrarySwitch.Name = "btnAcceleratorLibrarySwitch"
        Me.btnAcceleratorLibrarySwitch.Size = New System.Drawing.Size(150, 23)
        Me.btnAcceleratorLibrarySwitch.TabIndex = 1
        Me.btnAcceleratorLibrarySwitch.Text = "Change to NVIDIA CUDA"
        Me.btnAcceleratorLibrarySwitch.UseVisualStyleBackColor = True
        '
        'grpAcceleratorDevices
        '
        Me.grpAcceleratorDevices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpAcceleratorDevices.Controls.Add(Me.clbAcceleratorDevices)
        Me.grpAcceleratorDevices.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAcceleratorDevices.ForeColor2 = System.Drawing.Color.Empty
        Me.grpAcceleratorDevices.Location = New System.Drawing.Point(5, 77)
        Me.grpAcceleratorDevices.Name = "grpAcceleratorDevices"
        Me.grpAcceleratorDevices.Size = New System.Drawing.Size(367, 94)
        Me.grpAcceleratorDevices.TabIndex = 4
        Me.grpAcceleratorDevices.TabStop = False
        Me.grpAcceleratorDevices.Text = "Available GPU Devices"
        Me.grpAcceleratorDevices.Text2 = "OpenCL Support Installed"
        '
        'clbAcceleratorDevices
        '
        Me.clbAcceleratorDevices.CheckOnClick = True
        Me.clbAcceleratorDevices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.clbAcceleratorDevices.FormattingEnabled = True
        Me.clbAcceleratorDevices.Location = New System.Drawing.Point(3, 18)
        Me.clbAcceleratorDevices.Name = "clbAcceleratorDevices"
        Me.clbAcceleratorDevices.Size = New System.Drawing.Size(361, 73)
        Me.clbAcceleratorDevices.TabIndex = 0
        '
        'chkAcceleratorDoublePrecision
        '
        Me.chkAcceleratorDoublePrecision.AutoSize = True
        Me.chkAcceleratorDoublePrecision.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAcceleratorDoublePrecision.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAcceleratorDoublePrecision.Location = New System.Drawing.Point(6, 52)
        Me.chkAcceleratorDoublePrecision.Name = "chkAcceleratorDoublePrecision"
        Me.chkAcceleratorDoublePrecision.Size = New System.Drawing.Size(205, 17)
        Me.chkAcceleratorDoublePrecision.TabIndex = 2
        Me.chkAcceleratorDoublePrecision.Text = "Use Double Precision GPU Support"
        Me.chkAcceleratorDoublePrecision.UseVisualStyleBackColor = True
        '
        'chkAcceleratorEnabled
        '
        Me.chkAcceleratorEnabled.AutoSize = True
        Me.chkAcceleratorEnabled.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAcceleratorEnabled.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAcceleratorEnabled.Location = New System.Drawing.Point(6, 29)
        Me.chkAcceleratorEnabled.Name = "chkAcceleratorEnabled"
        Me.chkAcceleratorEnabled.Size = New System.Drawing.Size(212, 17)
        Me.chkAcceleratorEnabled.TabIndex = 0
        Me.chkAcceleratorEnabled.Text = "CaldeNex Accelerator Enabled"
        Me.chkAcceleratorEnabled.UseVisualStyleBackColor = True
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.sptRight)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(378, 468)
        Me.pnlRight.TabIndex = 0
        '
        'sptRight
        '
        Me.sptRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptRight.Location = New System.Drawing.Point(0, 0)
        Me.sptRight.Name = "sptRight"
        Me.sptRight.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptRight.Panel1
        '
        Me.sptRight.Panel1.Controls.Add(Me.pnlTopRight)
        '
        'sptRight.Panel2
        '
        Me.sptRight.Panel2.Controls.Add(Me.pnlBottomRight)
        Me.sptRight.Size = New System.Drawing.Size(378, 468)
        Me.sptRight.SplitterDistance = 151
        Me.sptRight.TabIndex = 0
        '
        'pnlTopRight
        '
        Me.pnlTopRight.Controls.Add(Me.grpProcessing)
        Me.pnlTopRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopRight.Name = "pnlTopRight"
        Me.pnlTopRight.Size = New System.Drawing.Size(378, 151)
        Me.pnlTopRight.TabIndex = 0
        '
        'grpProcessing
        '
        Me.grpProcessing.Controls.Add(Me.chkStartWithWindows)
        Me.grpProcessing.Controls.Add(Me.grpMaxProcessors)
        Me.grpProcessing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProcessing.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProcessing.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpProcessing.ForeColor2 = System.Drawing.Color.Empty
        Me.grpProcessing.Location = New System.Drawing.Point(0, 0)
        Me.grpProcessing.Name = "grpProcessing"
        Me.grpProcessing.Size = New System.Drawing.Size(378, 151)
        Me.grpProcessing.TabIndex = 0
        Me.grpProcessing.TabStop = False
        Me.grpProcessing.Text = "Processing Settings"
        Me.grpProcessing.Text2 = ""
        '
        'chkStartWithWindows
        '
        Me.chkStartWithWindows.AutoSize = True
        Me.chkStartWithWindows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkStartWithWindows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkStartWithWindows.Location = New System.Drawing.Point(6, 125)
        Me.chkStartWithWindows.Name = "chkStartWithWindows"
        Me.chkStartWithWindows.Size = New System.Drawing.Size(200, 17)
        Me.chkStartWithWindows.TabIndex = 1
        Me.chkStartWithWindows.Text = "Launch when Windows is started."
        Me.chkStartWithWindows.UseVisualStyleBackColor = True
        '
        'grpMaxProcessors
        '
        Me.grpMaxProcessors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpMaxProcessors.Controls.Add(Me.sptSearchSliders)
        Me.grpMaxProcessors.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpMaxProcessors.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpMaxProcessors.ForeColor2 = System.Drawing.Color.Empty
        Me.grpMaxProcessors.Location = New System.Drawing.Point(6, 21)
        Me.grpMaxProcessors.Name = "grpMaxProcessors"
        Me.grpMaxProcessors.Size = New System.Drawing.Size(366, 98)
        Me.grpMaxProcessors.TabIndex = 0
        Me.grpMaxProcessors.TabStop = False
        Me.grpMaxProcessors.Text = "Maximum Work Processors"
        Me.grpMaxProcessors.Text2 = ""
        '
        'sptSearchSliders
        '
        Me.sptSearchSliders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sptSearchSliders.IsSplitterFixed = True
        Me.sptSearchSliders.Location = New System.Drawing.Point(6, 22)
        Me.sptSearchSliders.Name = "sptSearchSliders"
        '
        'sptSearchSliders.Panel1
        '
        Me.sptSearchSliders.Panel1.Controls.Add(Me.lblLiveWorksLabel)
        Me.sptSearchSliders.Panel1.Controls.Add(Me.btnLiveProcPlus)
        Me.sptSearchSliders.Panel1.Controls.Add(Me.btnLiveProcMinus)
        Me.sptSearchSliders.Panel1.Controls.Add(Me.lblLiveWorkersCount)
        Me.sptSearchSliders.Panel1.Controls.Add(Me.lblLiveWorkersUnits)
        Me.sptSearchSliders.Panel1MinSize = 150
        '
        'sptSearchSliders.Panel2
        '
        Me.sptSearchSliders.Panel2.Controls.Add(Me.lblIdleWorksLabel)
        Me.sptSearchSliders.Panel2.Controls.Add(Me.btnIdleProcPlus)
        Me.sptSearchSliders.Panel2.Controls.Add(Me.btnIdleProcMinus)
        Me.sptSearchSliders.Panel2.Controls.Add(Me.lblIdleWorkersCount)
        Me.sptSearchSliders.Panel2.Controls.Add(Me.lblIdleWorkersUnits)
        Me.sptSearchSliders.Panel2MinSize = 150
        Me.sptSearchSliders.Size = New System.Drawing.Size(354, 68)
        Me.sptSearchSliders.SplitterDistance = 169
        Me.sptSearchSliders.TabIndex = 0
        '
        'lblLiveWorksLabel
        '
        Me.lblLiveWorksLabel.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblLiveWorksLabel.AutoSize = True
        Me.lblLiveWorksLabel.Location = New System.Drawing.Point(20, 45)
        Me.lblLiveWorksLabel.Name = "lblLiveWorksLabel"
        Me.lblLiveWorksLabel.Size = New System.Drawing.Size(127, 13)
        Me.lblLiveWorksLabel.TabIndex = 3
        Me.lblLiveWorksLabel.Text = "When Computer In Use"
        '
        'btnLiveProcPlus
        '
        Me.btnLiveProcPlus.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnLiveProcPlus.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLiveProcPlus.Location = New System.Drawing.Point(115, 10)
        Me.btnLiveProcPlus.Name = "btnLiveProcPlus"
        Me.btnLiveProcPlus.Size = New System.Drawing.Size(20, 30)
        Me.btnLiveProcPlus.TabIndex = 1
        Me.btnLiveProcPlus.Text = ">"
        Me.btnLiveProcPlus.UseVisualStyleBackColor = True
        '
        'btnLiveProcMinus
        '
        Me.btnLiveProcMinus.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnLiveProcMinus.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLiveProcMinus.Location = New System.Drawing.Point(33, 10)
        Me.btnLiveProcMinus.Name = "btnLiveProcMinus"
        Me.btnLiveProcMinus.Size = New System.Drawing.Size(20, 30)
        Me.btnLiveProcMinus.TabIndex = 0
        Me.btnLiveProcMinus.Text = "<"
        Me.btnLiveProcMinus.UseVisualStyleBackColor = True
        '
        'lblLiveWorkersCount
        '
        Me.lblLiveWorkersCount.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblLiveWorkersCount.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLiveWorkersCount.Location = New System.Drawing.Point(54, 9)
        Me.lblLiveWorkersCount.Name = "lblLiveWorkersCount"
        Me.lblLiveWorkersCount.Size = New System.Drawing.Size(60, 19)
        Me.lblLiveWorkersCount.TabIndex = 11
        Me.lblLiveWorkersCount.Text = "8/8"
        Me.lblLiveWorkersCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLiveWorkersUnits
        '
        Me.lblLiveWorkersUnits.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblLiveWorkersUnits.Font = New System.Drawing.Font("Segoe UI", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLiveWorkersUnits.Location = New System.Drawing.Point(54, 27)
        Me.lblLiveWorkersUnits.Name = "lblLiveWorkersUnits"
        Me.lblLiveWorkersUnits.Size = New System.Drawing.Size(60, 11)
        Me.lblLiveWorkersUnits.TabIndex = 2
        Me.lblLiveWorkersUnits.Text = "Processors"
        Me.lblLiveWorkersUnits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblIdleWorksLabel
        '
        Me.lblIdleWorksLabel.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblIdleWorksLabel.AutoSize = True
        Me.lblIdleWorksLabel.Location = New System.Drawing.Point(28, 45)
        Me.lblIdleWorksLabel.Name = "lblIdleWorksLabel"
        Me.lblIdleWorksLabel.Size = New System.Drawing.Size(125, 13)
        Me.lblIdleWorksLabel.TabIndex = 3
        Me.lblIdleWorksLabel.Text = "When Computer Is Idle"
        '
        'btnIdleProcPlus
        '
        Me.btnIdleProcPlus.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnIdleProcPlus.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIdleProcPlus.Location = New System.Drawing.Point(121, 10)
        Me.btnIdleProcPlus.Name = "btnIdleProcPlus"
        Me.btnIdleProcPlus.Size = New System.Drawing.Size(20, 30)
        Me.btnIdleProcPlus.TabIndex = 1
        Me.btnIdleProcPlus.Text = ">"
        Me.btnIdleProcPlus.UseVisualStyleBackColor = True
        '
        'btnIdleProcMinus
        '
        Me.btnIdleProcMinus.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnIdleProcMinus.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIdleProcMinus.Location = New System.Drawing.Point(39, 10)
        Me.btnIdleProcMinus.Name = "btnIdleProcMinus"
        Me.btnIdleProcMinus.Size = New System.Drawing.Size(20, 30)
        Me.btnIdleProcMinus.TabIndex = 0
        Me.btnIdleProcMinus.Text = "<"
        Me.btnIdleProcMinus.UseVisualStyleBackColor = True
        '
        'lblIdleWorkersCount
        '
        Me.lblIdleWorkersCount.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblIdleWorkersCount.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIdleWorkersCount.Location = New System.Drawing.Point(60, 9)
        Me.lblIdleWorkersCount.Name = "lblIdleWorkersCount"
        Me.lblIdleWorkersCount.Size = New System.Drawing.Size(60, 19)
        Me.lblIdleWorkersCount.TabIndex = 11
        Me.lblIdleWorkersCount.Text = "8/8"
        Me.lblIdleWorkersCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblIdleWorkersUnits
        '
        Me.lblIdleWorkersUnits.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblIdleWorkersUnits.Font = New System.Drawing.Font("Segoe UI", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIdleWorkersUnits.Location = New System.Drawing.Point(60, 27)
        Me.lblIdleWorkersUnits.Name = "lblIdleWorkersUnits"
        Me.lblIdleWorkersUnits.Size = New System.Drawing.Size(60, 11)
        Me.lblIdleWorkersUnits.TabIndex = 2
        Me.lblIdleWorkersUnits.Text = "Processors"
        Me.lblIdleWorkersUnits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlBottomRight
        '
        Me.pnlBottomRight.Controls.Add(Me.grpNotificationSettings)
        Me.pnlBottomRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomRight.Name = "pnlBottomRight"
        Me.pnlBottomRight.Size = New System.Drawing.Size(378, 313)
        Me.pnlBottomRight.TabIndex = 0
        '
        'grpNotificationSettings
        '
        Me.grpNotificationSettings.Controls.Add(Me.cmbNotificationCopySource)
        Me.grpNotificationSettings.Controls.Add(Me.btnNotificationCopy)
        Me.grpNotificationSettings.Controls.Add(Me.btnNotificationDefaults)
        Me.grpNotificationSettings.Controls.Add(Me.btnNotificationGMail)
        Me.grpNotificationSettings.Controls.Add(Me.lblDefaultEmail)
        Me.grpNotificationSettings.Controls.Add(Me.lblFromEmail)
        Me.grpNotificationSettings.Controls.Add(Me.grpOutgoingSMTPServer)
        Me.grpNotificationSettings.Controls.Add(Me.txtDefaultEmail)
        Me.grpNotificationSettings.Controls.Add(Me.txtFromEmail)
        Me.grpNotificationSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpNotificationSettings.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpNotificationSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpNotificationSettings.ForeColor2 = System.Drawing.Color.Empty
        Me.grpNotificationSettings.Location = New System.Drawing.Point(0, 0)
        Me.grpNotificationSettings.Name = "grpNotificationSettings"
        Me.grpNotificationSettings.Size = New System.Drawing.Size(378, 313)
        Me.grpNotificationSettings.TabIndex = 0
        Me.grpNotificationSettings.TabStop = False
        Me.grpNotificationSettings.Text = "E-mail Notification Settings"
        Me.grpNotificationSettings.Text2 = ""
        '
        'cmbNotificationCopySource
        '
        Me.cmbNotificationCopySource.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbNotificationCopySource.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNotificationCopySource.FormattingEnabled = True
        Me.cmbNotificationCopySource.Location = New System.Drawing.Point(162, 282)
        Me.cmbNotificationCopySource.Name = "cmbNotificationCopySource"
        Me.cmbNotificationCopySource.Size = New System.Drawing.Size(213, 21)
        Me.cmbNotificationCopySource.TabIndex = 8
        '
        'btnNotificationCopy
        '
        Me.btnNotificationCopy.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNotificationCopy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnNotificationCopy.Location = New System.Drawing.Point(6, 282)
        Me.btnNotificationCopy.Name = "btnNotificationCopy"
        Me.btnNotificationCopy.Size = New System.Drawing.Size(150, 23)
        Me.btnNotificationCopy.TabIndex = 7
        Me.btnNotificationCopy.Text = "Copy from Computer:"
        Me.btnNotificationCopy.UseVisualStyleBackColor = True
        '
        'btnNotificationDefaults
        '
        Me.btnNotificationDefaults.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNotificationDefaults.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnNotificationDefaults.Location = New System.Drawing.Point(6, 253)
        Me.btnNotificationDefaults.Name = "btnNotificationDefaults"
        Me.btnNotificationDefaults.Size = New System.Drawing.Size(150, 23)
        Me.btnNotificationDefaults.TabIndex = 5
        Me.btnNotificationDefaults.Text = "Set to Normal Defaults"
        Me.btnNotificationDefaults.UseVisualStyleBackColor = True
        '
        'btnNotificationGMail
        '
        Me.btnNotificationGMail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNotificationGMail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnNotificationGMail.Location = New System.Drawing.Point(162, 253)
        Me.btnNotificationGMail.Name = "btnNotificationGMail"
        Me.btnNotificationGMail.Size = New System.Drawing.Size(150, 23)
        Me.btnNotificationGMail.TabIndex = 6
        Me.btnNotificationGMail.Text = "Set to gmail Defaults"
        Me.btnNotificationGMail.UseVisualStyleBackColor = True
        '
        'lblDefaultEmail
        '
        Me.lblDefaultEmail.AutoSize = True
        Me.lblDefaultEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDefaultEmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDefaultEmail.Location = New System.Drawing.Point(10, 24)
        Me.lblDefaultEmail.Name = "lblDefaultEmail"
        Me.lblDefaultEmail.Size = New System.Drawing.Size(82, 13)
        Me.lblDefaultEmail.TabIndex = 0
        Me.lblDefaultEmail.Text = "Default E-mail:"
        '
        'lblFromEmail
        '
        Me.lblFromEmail.AutoSize = True
        Me.lblFromEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFromEmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFromEmail.Location = New System.Drawing.Point(10, 52)
        Me.lblFromEmail.Name = "lblFromEmail"
        Me.lblFromEmail.Size = New System.Drawing.Size(80, 13)
        Me.lblFromEmail.TabIndex = 2
        Me.lblFromEmail.Text = "From Address:"
        '
        'grpOutgoingSMTPServer
        '
        Me.grpOutgoingSMTPServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpOutgoingSMTPServer.Controls.Add(Me.grpServerRequiresAuth)
        Me.grpOutgoingSMTPServer.Controls.Add(Me.btnTestEmail)
        Me.grpOutgoingSMTPServer.Controls.Add(Me.nudPort)
        Me.grpOutgoingSMTPServer.Controls.Add(Me.lblPort)
        Me.grpOutgoingSMTPServer.Controls.Add(Me.chkServerRequiresAuth)
        Me.grpOutgoingSMTPServer.Controls.Add(Me.txtHostName)
        Me.grpOutgoingSMTPServer.Controls.Add(Me.lblHostName)
        Me.grpOutgoingSMTPServer.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpOutgoingSMTPServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpOutgoingSMTPServer.ForeColor2 = System.Drawing.Color.Empty
        Me.grpOutgoingSMTPServer.Location = New System.Drawing.Point(6, 77)
        Me.grpOutgoingSMTPServer.Name = "grpOutgoingSMTPServer"
        Me.grpOutgoingSMTPServer.Size = New System.Drawing.Size(366, 170)
        Me.grpOutgoingSMTPServer.TabIndex = 4
        Me.grpOutgoingSMTPServer.TabStop = False
        Me.grpOutgoingSMTPServer.Text = "Outgoing SMTP Server"
        Me.grpOutgoingSMTPServer.Text2 = ""
        '
        'grpServerRequiresAuth
        '
        Me.grpServerRequiresAuth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpServerRequiresAuth.Controls.Add(Me.txtAuthPassword)
        Me.grpServerRequiresAuth.Controls.Add(Me.lblAuthPassword)
        Me.grpServerRequiresAuth.Controls.Add(Me.txtAuthLoginName)
        Me.grpServerRequiresAuth.Controls.Add(Me.lblAuthLoginName)
        Me.grpServerRequiresAuth.ForeColor2 = System.Drawing.Color.Empty
        Me.grpServerRequiresAuth.Location = New System.Drawing.Point(6, 98)
        Me.grpServerRequiresAuth.Name = "grpServerRequiresAuth"
        Me.grpServerRequiresAuth.Size = New System.Drawing.Size(354, 66)
        Me.grpServerRequiresAuth.TabIndex = 6
        Me.grpServerRequiresAuth.TabStop = False
        Me.grpServerRequiresAuth.Text2 = ""
        '
        'txtAuthPassword
        '
        Me.txtAuthPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAuthPassword.Location = New System.Drawing.Point(99, 36)
        Me.txtAuthPassword.Name = "txtAuthPassword"
        Me.txtAuthPassword.Size = New System.Drawing.Size(249, 22)
        Me.txtAuthPassword.TabIndex = 3
        Me.txtAuthPassword.UseSystemPasswordChar = True
        '
        'lblAuthPassword
        '
        Me.lblAuthPassword.AutoSize = True
        Me.lblAuthPassword.Location = New System.Drawing.Point(6, 39)
        Me.lblAuthPassword.Name = "lblAuthPassword"
        Me.lblAuthPassword.Size = New System.Drawing.Size(59, 13)
        Me.lblAuthPassword.TabIndex = 2
        Me.lblAuthPassword.Text = "Password:"
        '
        'txtAuthLoginName
        '
        Me.txtAuthLoginName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAuthLoginName.Location = New System.Drawing.Point(99, 8)
        Me.txtAuthLoginName.Name = "txtAuthLoginName"
        Me.txtAuthLoginName.Size = New System.Drawing.Size(249, 22)
        Me.txtAuthLoginName.TabIndex = 1
        '
        'lblAuthLoginName
        '
        Me.lblAuthLoginName.AutoSize = True
        Me.lblAuthLoginName.Location = New System.Drawing.Point(6, 11)
        Me.lblAuthLoginName.Name = "lblAuthLoginName"
        Me.lblAuthLoginName.Size = New System.Drawing.Size(71, 13)
        Me.lblAuthLoginName.TabIndex = 0
        Me.lblAuthLoginName.Text = "Login Name:"
        '
        'btnTestEmail
        '
        Me.btnTestEmail.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnTestEmail.Location = New System.Drawing.Point(210, 49)
        Me.btnTestEmail.Name = "btnTestEmail"
        Me.btnTestEmail.Size = New System.Drawing.Size(150, 23)
        Me.btnTestEmail.TabIndex = 4
        Me.btnTestEmail.Text = "Send Test E-Mail"
        Me.btnTestEmail.UseVisualStyleBackColor = True
        '
        'nudPort
        '
        Me.nudPort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudPort.Location = New System.Drawing.Point(105, 49)
        Me.nudPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudPort.Name = "nudPort"
        Me.nudPort.Size = New System.Drawing.Size(99, 22)
        Me.nudPort.TabIndex = 3
        '
        'lblPort
        '
        Me.lblPort.AutoSize = True
        Me.lblPort.Location = New System.Drawing.Point(6, 51)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(56, 13)
        Me.lblPort.TabIndex = 2
        Me.lblPort.Text = "Port (TLS):"
        '
        'chkServerRequiresAuth
        '
        Me.chkServerRequiresAuth.AutoSize = True
        Me.chkServerRequiresAuth.Location = New System.Drawing.Point(9, 77)
        Me.chkServerRequiresAuth.Name = "chkServerRequiresAuth"
        Me.chkServerRequiresAuth.Size = New System.Drawing.Size(185, 17)
        Me.chkServerRequiresAuth.TabIndex = 5
        Me.chkServerRequiresAuth.Text = "Server Requires Authentication"
        Me.chkServerRequiresAuth.UseVisualStyleBackColor = True
        '
        'txtHostName
        '
        Me.txtHostName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHostName.Location = New System.Drawing.Point(105, 21)
        Me.txtHostName.Name = "txtHostName"
        Me.txtHostName.Size = New System.Drawing.Size(255, 22)
        Me.txtHostName.TabIndex = 1
        '
        'lblHostName
        '
        Me.lblHostName.AutoSize = True
        Me.lblHostName.Location = New System.Drawing.Point(6, 24)
        Me.lblHostName.Name = "lblHostName"
        Me.lblHostName.Size = New System.Drawing.Size(66, 13)
        Me.lblHostName.TabIndex = 0
        Me.lblHostName.Text = "Host Name:"
        '
        'txtDefaultEmail
        '
        Me.txtDefaultEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDefaultEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDefaultEmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtDefaultEmail.Location = New System.Drawing.Point(111, 21)
        Me.txtDefaultEmail.Name = "txtDefaultEmail"
        Me.txtDefaultEmail.Size = New System.Drawing.Size(261, 22)
        Me.txtDefaultEmail.TabIndex = 1
        '
        'txtFromEmail
        '
        Me.txtFromEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFromEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromEmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtFromEmail.Location = New System.Drawing.Point(111, 49)
        Me.txtFromEmail.Name = "txtFromEmail"
        Me.txtFromEmail.Size = New System.Drawing.Size(261, 22)
        Me.txtFromEmail.TabIndex = 3
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(682, 474)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'ctlDPPanel_ManageSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.sptFull)
        Me.Controls.Add(Me.btnClose)
        Me.Name = "ctlDPPanel_ManageSettings"
        Me.Controls.SetChildIndex(Me.btnClose, 0)
        Me.Controls.SetChildIndex(Me.sptFull, 0)
        Me.sptFull.Panel1.ResumeLayout(False)
        Me.sptFull.Panel2.ResumeLayout(False)
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull.ResumeLayout(False)
        Me.pnlLeft.ResumeLayout(False)
        Me.sptLeft.Panel1.ResumeLayout(False)
        Me.sptLeft.Panel2.ResumeLayout(False)
        CType(Me.sptLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptLeft.ResumeLayout(False)
        Me.pnlTopLeft.ResumeLayout(False)
        Me.grpDatabaseSettings.ResumeLayout(False)
        Me.grpDatabaseSettings.PerformLayout()
        CType(Me.nudDatabaseMaxMemory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottomLeft.ResumeLayout(False)
        Me.grpAccelerator.ResumeLayout(False)
        Me.grpAccelerator.PerformLayout()
        Me.grpAcceleratorDevices.ResumeLayout(False)
        Me.pnlRight.ResumeLayout(False)
        Me.sptRight.Panel1.ResumeLayout(False)
        Me.sptRight.Panel2.ResumeLayout(False)
        CType(Me.sptRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptRight.ResumeLayout(False)
        Me.pnlTopRight.ResumeLayout(False)
        Me.grpProcessing.ResumeLayout(False)
        Me.grpProcessing.PerformLayout()
        Me.grpMaxProcessors.ResumeLayout(False)
        Me.sptSearchSliders.Panel1.ResumeLayout(False)
        Me.sptSearchSliders.Panel1.PerformLayout()
        Me.sptSearchSliders.Panel2.ResumeLayout(False)
        Me.sptSearchSliders.Panel2.PerformLayout()
        CType(Me.sptSearchSliders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptSearchSliders.ResumeLayout(False)
        Me.pnlBottomRight.ResumeLayout(False)
        Me.grpNotificationSettings.ResumeLayout(False)
        Me.grpNotificationSettings.PerformLayout()
        Me.grpOutgoingSMTPServer.ResumeLayout(False)
        Me.grpOutgoingSMTPServer.PerformLayout()
        Me.grpServerRequiresAuth.ResumeLayout(False)
        Me.grpServerRequiresAuth.PerformLayout()
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents sptFull As System.Windows.Forms.SplitContainer
    Friend WithEvents sptLeft As System.Windows.Forms.SplitContainer
    Friend WithEvents grpProcessing As ctlDPGroupBox
    Friend WithEvents grpNotificationSettings As ctlDPGroupBox
    Friend WithEvents sptRight As System.Windows.Forms.SplitContainer
    Friend WithEvents grpDatabaseSettings As ctlDPGroupBox
    Friend WithEvents btnNotificationDefaults As System.Windows.Forms.Button
    Friend WithEvents btnNotificationGMail As System.Windows.Forms.Button
    Friend WithEvents lblDefaultEmail As System.Windows.Forms.Label
    Friend WithEvents lblFromEmail As System.Windows.Forms.Label
    Friend WithEvents grpOutgoingSMTPServer As ctlDPGroupBox
    Friend WithEvents grpServerRequiresAuth As ctlDPGroupBox
    Friend WithEvents txtAuthPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblAuthPassword As System.Windows.Forms.Label
    Friend WithEvents txtAuthLoginName As System.Windows.Forms.TextBox
    Friend WithEvents lblAuthLoginName As System.Windows.Forms.Label
    Friend WithEvents chkServerRequiresAuth As System.Windows.Forms.CheckBox
    Friend WithEvents btnTestEmail As System.Windows.Forms.Button
    Friend WithEvents nudPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents txtHostName As System.Windows.Forms.TextBox
    Friend WithEvents lblHostName As System.Windows.Forms.Label
    Friend WithEvents txtDefaultEmail As System.Windows.Forms.TextBox
    Friend WithEvents txtFromEmail As System.Windows.Forms.TextBox
    Friend WithEvents btnRunMaintenance As System.Windows.Forms.Button
    Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents lblDatabaseName As System.Windows.Forms.Label
    Friend WithEvents btnChangeDatabase As System.Windows.Forms.Button
    Friend WithEvents chkStartWithWindows As System.Windows.Forms.CheckBox
    Friend WithEvents grpMaxProcessors As ctlDPGroupBox
    Friend WithEvents sptSearchSliders As System.Windows.Forms.SplitContainer
    Friend WithEvents btnLiveProcPlus As System.Windows.Forms.Button
    Friend WithEvents btnLiveProcMinus As System.Windows.Forms.Button
    Friend WithEvents lblLiveWorkersCount As System.Windows.Forms.Label
    Friend WithEvents lblLiveWorkersUnits As System.Windows.Forms.Label
    Friend WithEvents btnIdleProcPlus As System.Windows.Forms.Button
    Friend WithEvents btnIdleProcMinus As System.Windows.Forms.Button
    Friend WithEvents lblIdleWorkersCount As System.Windows.Forms.Label
    Friend WithEvents lblIdleWorkersUnits As System.Windows.Forms.Label
    Friend WithEvents lblLiveWorksLabel As System.Windows.Forms.Label
    Friend WithEvents lblIdleWorksLabel As System.Windows.Forms.Label
    Friend WithEvents cmbNotificationCopySource As System.Windows.Forms.ComboBox
    Friend WithEvents btnNotificationCopy As System.Windows.Forms.Button
    Friend WithEvents lblImportFolder As System.Windows.Forms.Label
    Friend WithEvents txtImportFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnImportFolder As System.Windows.Forms.Button
    Friend WithEvents grpAccelerator As ctlDPGroupBox
    Friend WithEvents chkAcceleratorDoublePrecision As System.Windows.Forms.CheckBox
    Friend WithEvents chkAcceleratorEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents txtDatabaseSize As System.Windows.Forms.TextBox
    Friend WithEvents lblDatabaseSizeLabel As System.Windows.Forms.Label
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlTopLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents pnlTopRight As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomRight As System.Windows.Forms.Panel
    Friend WithEvents btnAcceleratorLibrarySwitch As System.Windows.Forms.Button
    Friend WithEvents grpAcceleratorDevices As ctlDPGroupBox
    Friend WithEvents clbAcceleratorDevices As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblAcceleratorConfigHelp As ctlNDRolloverLabel
    Friend WithEvents rtbAcceleratorStatus As ctlDPLinkedTextBox
    Friend WithEvents btnDeleteDatabase As System.Windows.Forms.Button
    Friend WithEvents nudDatabaseMaxMemory As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkDatabaseReleaseMemory As System.Windows.Forms.CheckBox
    Friend WithEvents chkDatabaseMaxMemory As System.Windows.Forms.CheckBox
End Class
