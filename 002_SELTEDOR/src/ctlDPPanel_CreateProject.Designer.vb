Partial Class ctlDPPanel_CreateProject
    Inherits ctlDPPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series3 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series4 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series5 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series6 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea2 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series7 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea3 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series8 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.txtProjectName = New System.Windows.Forms.TextBox()
        Me.lblProjectName = New System.Windows.Forms.Label()
        Me.tctCreateProject = New System.Windows.Forms.TabControl()
        Me.tabCreateProjectMain = New System.Windows.Forms.TabPage()
        Me.sptFull = New System.Windows.Forms.SplitContainer()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.sptLeftMain = New System.Windows.Forms.SplitContainer()
        Me.pnlTopLeft = New System.Windows.Forms.Panel()
        Me.grpDataSelection = New ctlDPGroupBox()
        Me.btnDataSettings = New System.Windows.Forms.Button()
        Me.btnImportData2 = New System.Windows.Forms.Button()
        Me.btnImportData = New System.Windows.Forms.Button()
        Me.dgvExternalData = New System.Windows.Forms.DataGridView()
        Me.pnlBottomLeft = New System.Windows.Forms.Panel()
        Me.grpCleaning = New ctlDPGroupBox()
        Me.rtbProjectDelay = New ctlDPLinkedTextBox()
        Me.pbUpdate = New System.Windows.Forms.ProgressBar()
        Me.lblDataSettingsLink = New ctlNDRolloverLabel()
        Me.lblAutosettingsWarning = New System.Windows.Forms.Label()
        Me.grpCleaningNulls = New ctlDPExpandableGroupBox()
        Me.rdoNullsRemove = New System.Windows.Forms.RadioButton()
        Me.rdoNullsReplace = New System.Windows.Forms.RadioButton()
        Me.lblSelectedData = New System.Windows.Forms.Label()
        Me.grpCleaningOutliers = New ctlDPExpandableGroupBox()
        Me.rdoOutliersRemove = New System.Windows.Forms.RadioButton()
        Me.lblOutlierThreshold = New System.Windows.Forms.Label()
        Me.rdoOutliersIgnore = New System.Windows.Forms.RadioButton()
        Me.rdoOutliersClip = New System.Windows.Forms.RadioButton()
        Me.tbOutlierThreshold = New System.Windows.Forms.TrackBar()
        Me.lblRows_SelectedData = New System.Windows.Forms.Label()
        Me.lblAdditionalCleaning = New System.Windows.Forms.Label()
        Me.chkDataIsSequential = New System.Windows.Forms.CheckBox()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.sptRightMain = New System.Windows.Forms.SplitContainer()
        Me.pnlTopRight = New System.Windows.Forms.Panel()
        Me.grpDesired = New ctlDPGroupBox()
        Me.cboPredictionType = New System.Windows.Forms.ComboBox()
        Me.lblDataSettingsLink2 = New ctlNDRolloverLabel()
        Me.btnDesiredSettings = New System.Windows.Forms.Button()
        Me.lblAdditionalDesired = New System.Windows.Forms.Label()
        Me.lblFocus = New System.Windows.Forms.Label()
        Me.lblPredictRows = New System.Windows.Forms.Label()
        Me.nudPredictRows = New System.Windows.Forms.NumericUpDown()
        Me.chkPredict = New System.Windows.Forms.CheckBox()
        Me.cboDesiredColumn = New System.Windows.Forms.ComboBox()
        Me.pnlBottomRight = New System.Windows.Forms.Panel()
        Me.grpDataAllocation = New ctlDPGroupBox()
        Me.lblAllocationType = New System.Windows.Forms.Label()
        Me.lblProjectValidityWarning = New System.Windows.Forms.Label()
        Me.lblDataSequence = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblTotalRows = New System.Windows.Forms.Label()
        Me.rdoCustomAllocation = New System.Windows.Forms.RadioButton()
        Me.lblAllocationInfo = New System.Windows.Forms.Label()
        Me.lblTestingPercent = New System.Windows.Forms.Label()
        Me.lblAllocationSliderMax = New System.Windows.Forms.Label()
        Me.btnAllocationSettings = New System.Windows.Forms.Button()
        Me.lblCrossValPercent = New System.Windows.Forms.Label()
        Me.lblAllocationSliderMin = New System.Windows.Forms.Label()
        Me.cboCustomAllocation = New System.Windows.Forms.ComboBox()
        Me.tbAllocationSlider = New System.Windows.Forms.TrackBar()
        Me.lblTrainingPercent = New System.Windows.Forms.Label()
        Me.lblTestingRows = New System.Windows.Forms.Label()
        Me.rdoDefaultAllocation = New System.Windows.Forms.RadioButton()
        Me.lblCrossVal = New System.Windows.Forms.Label()
        Me.lblTraining = New System.Windows.Forms.Label()
        Me.lblTrainingRows = New System.Windows.Forms.Label()
        Me.lblTesting = New System.Windows.Forms.Label()
        Me.lblCrossValRows = New System.Windows.Forms.Label()
        Me.lblUnderline = New System.Windows.Forms.Label()
        Me.chtLeaveNOutBarChart = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.chtSegmentationPieChart = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.tabCreateProjectData = New System.Windows.Forms.TabPage()
        Me.sptFull_Data = New System.Windows.Forms.SplitContainer()
        Me.pnlTop2 = New System.Windows.Forms.Panel()
        Me.grpProjectColumns = New ctlDPGroupBox()
        Me.dgvProjectColumns = New System.Windows.Forms.DataGridView()
        Me.pnlBottom2 = New System.Windows.Forms.Panel()
        Me.grpDistribution = New ctlDPGroupBox()
        Me.tctColumnDisplay = New System.Windows.Forms.TabControl()
        Me.tabDistribution = New System.Windows.Forms.TabPage()
        Me.chtDistribution = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.tabHighValues = New System.Windows.Forms.TabPage()
        Me.dgvHighestValues = New System.Windows.Forms.DataGridView()
        Me.tabLowValues = New System.Windows.Forms.TabPage()
        Me.dgvLowestValues = New System.Windows.Forms.DataGridView()
        Me.btnCreateProject = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tctCreateProject.SuspendLayout()
        Me.tabCreateProjectMain.SuspendLayout()
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull.Panel1.SuspendLayout()
        Me.sptFull.Panel2.SuspendLayout()
        Me.sptFull.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        CType(Me.sptLeftMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptLeftMain.Panel1.SuspendLayout()
        Me.sptLeftMain.Panel2.SuspendLayout()
        Me.sptLeftMain.SuspendLayout()
        Me.pnlTopLeft.SuspendLayout()
        Me.grpDataSelection.SuspendLayout()
        CType(Me.dgvExternalData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottomLeft.SuspendLayout()
        Me.grpCleaning.SuspendLayout()
        Me.grpCleaningNulls.SuspendLayout()
        Me.grpCleaningOutliers.SuspendLayout()
        CType(Me.tbOutlierThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRight.SuspendLayout()
        CType(Me.sptRightMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptRightMain.Panel1.SuspendLayout()
        Me.sptRightMain.Panel2.SuspendLayout()
        Me.sptRightMain.SuspendLayout()
        Me.pnlTopRight.SuspendLayout()
        Me.grpDesired.SuspendLayout()
        CType(Me.nudPredictRows, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottomRight.SuspendLayout()
        Me.grpDataAllocation.SuspendLayout()
        CType(Me.tbAllocationSlider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chtLeaveNOutBarChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chtSegmentationPieChart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabCreateProjectData.SuspendLayout()
        CType(Me.sptFull_Data, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull_Data.Panel1.SuspendLayout()
        Me.sptFull_Data.Panel2.SuspendLayout()
        Me.sptFull_Data.SuspendLayout()
        Me.pnlTop2.SuspendLayout()
        Me.grpProjectColumns.SuspendLayout()
        CType(Me.dgvProjectColumns, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom2.SuspendLayout()
        Me.grpDistribution.SuspendLayout()
        Me.tctColumnDisplay.SuspendLayout()
        Me.tabDistribution.SuspendLayout()
        CType(Me.chtDistribution, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabHighValues.SuspendLayout()
        CType(Me.dgvHighestValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabLowValues.SuspendLayout()
        CType(Me.dgvLowestValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtProjectName
        '
        Me.txtProjectName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProjectName.Location = New System.Drawing.Point(103, 475)
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.Size = New System.Drawing.Size(457, 22)
        Me.txtProjectName.TabIndex = 4
        '
        'lblProjectName
        '
        Me.lblProjectName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblProjectName.AutoSize = True
        Me.lblProjectName.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProjectName.Location = New System.Drawing.Point(3, 476)
        Me.lblProjectName.Name = "lblProjectName"
        Me.lblProjectName.Size = New System.Drawing.Size(94, 19)
        Me.lblProjectName.TabIndex = 3
        Me.lblProjectName.Text = "Project Name:"
        '
        'tctCreateProject
        '
        Me.tctCreateProject.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tctCreateProject.Controls.Add(Me.tabCreateProjectMain)
        Me.tctCreateProject.Controls.Add(Me.tabCreateProjectData)
        Me.tctCreateProject.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tctCreateProject.Location = New System.Drawing.Point(0, 0)
        Me.tctCreateProject.Multiline = True
        Me.tctCreateProject.Name = "tctCreateProject"
        Me.tctCreateProject.SelectedIndex = 0
        Me.tctCreateProject.Size = New System.Drawing.Size(760, 468)
        Me.tctCreateProject.TabIndex = 1
        '
        'tabCreateProjectMain
        '
        Me.tabCreateProjectMain.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tabCreateProjectMain.Controls.Add(Me.sptFull)
        Me.tabCreateProjectMain.Location = New System.Drawing.Point(4, 24)
        Me.tabCreateProjectMain.Name = "tabCreateProjectMain"
        Me.tabCreateProjectMain.Padding = New System.Windows.Forms.Padding(3)
        Me.tabCreateProjectMain.Size = New System.Drawing.Size(752, 440)
        Me.tabCreateProjectMain.TabIndex = 0
        Me.tabCreateProjectMain.Text = "Project Settings"
        '
        'sptFull
        '
        Me.sptFull.BackColor = System.Drawing.Color.Transparent
        Me.sptFull.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptFull.Location = New System.Drawing.Point(3, 3)
        Me.sptFull.Name = "sptFull"
        '
        'sptFull.Panel1
        '
        Me.sptFull.Panel1.Controls.Add(Me.pnlLeft)
        Me.sptFull.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.sptFull.Panel1MinSize = 300
        '
        'sptFull.Panel2
        '
        Me.sptFull.Panel2.Controls.Add(Me.pnlRight)
        Me.sptFull.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.sptFull.Panel2MinSize = 375
        Me.sptFull.Size = New System.Drawing.Size(746, 434)
        Me.sptFull.SplitterDistance = 365
        Me.sptFull.TabIndex = 0
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.sptLeftMain)
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlLeft.Name = "pnlLeft"
        Me.pnlLeft.Size = New System.Drawing.Size(365, 434)
        Me.pnlLeft.TabIndex = 0
        '
        'sptLeftMain
        '
        Me.sptLeftMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptLeftMain.ForeColor = System.Drawing.SystemColors.InactiveCaption
        Me.sptLeftMain.Location = New System.Drawing.Point(0, 0)
        Me.sptLeftMain.Name = "sptLeftMain"
        Me.sptLeftMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptLeftMain.Panel1
        '
        Me.sptLeftMain.Panel1.Controls.Add(Me.pnlTopLeft)
        Me.sptLeftMain.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.sptLeftMain.Panel1MinSize = 100
        '
        'sptLeftMain.Panel2
        '
        Me.sptLeftMain.Panel2.Controls.Add(Me.pnlBottomLeft)
        Me.sptLeftMain.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.sptLeftMain.Panel2MinSize = 290
        Me.sptLeftMain.Size = New System.Drawing.Size(365, 434)
        Me.sptLeftMain.SplitterDistance = 140
        Me.sptLeftMain.TabIndex = 0
        '
        'pnlTopLeft
        '
        Me.pnlTopLeft.Controls.Add(Me.grpDataSelection)
        Me.pnlTopLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeft.Name = "pnlTopLeft"
        Me.pnlTopLeft.Size = New System.Drawing.Size(365, 140)
        Me.pnlTopLeft.TabIndex = 0
        '
        'grpDataSelection
        '
        Me.grpDataSelection.Controls.Add(Me.btnDataSettings)
        Me.grpDataSelection.Controls.Add(Me.btnImportData2)
        Me.grpDataSelection.Controls.Add(Me.btnImportData)
        Me.grpDataSelection.Controls.Add(Me.dgvExternalData)
        Me.grpDataSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDataSelection.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDataSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDataSelection.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDataSelection.Location = New System.Drawing.Point(0, 0)
        Me.grpDataSelection.Name = "grpDataSelection"
        Me.grpDataSelection.Size = New System.Drawing.Size(365, 140)
        Me.grpDataSelection.TabIndex = 2
        Me.grpDataSelection.TabStop = False
        Me.grpDataSelection.Text = "1. Which data should this project analyze?"
        Me.grpDataSelection.Text2 = ""
        '
        'btnDataSettings
        '
        Me.btnDataSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDataSettings.Image = Global.My.Resources.Resources.graySettings
        Me.btnDataSettings.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDataSettings.Location = New System.Drawing.Point(322, 20)
        Me.btnDataSettings.Name = "btnDataSettings"
        Me.btnDataSettings.Size = New System.Drawing.Size(40, 32)
        Me.btnDataSettings.TabIndex = 8
        Me.btnDataSettings.UseVisualStyleBackColor = True
        '
        'btnImportData2
        '
        Me.btnImportData2.Image = Global.My.Resources.Resources.grayNew
        Me.btnImportData2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImportData2.Location = New System.Drawing.Point(1, 20)
        Me.btnImportData2.Name = "btnImportData2"
        Me.btnImportData2.Size = New System.Drawing.Size(40, 32)
        Me.btnImportData2.TabIndex = 7
        Me.btnImportData2.UseVisualStyleBackColor = True
        '
        'btnImportData
        '
        Me.btnImportData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportData.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImportData.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnImportData.Location = New System.Drawing.Point(41, 20)
        Me.btnImportData.Name = "btnImportData"
        Me.btnImportData.Size = New System.Drawing.Size(281, 32)
        Me.btnImportData.TabIndex = 6
        Me.btnImportData.Text = "Import New Data..."
        Me.btnImportData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImportData.UseVisualStyleBackColor = True
        '
        'dgvExternalData
        '
        Me.dgvExternalData.AllowUserToAddRows = False
        Me.dgvExternalData.AllowUserToDeleteRows = False
        Me.dgvExternalData.AllowUserToResizeRows = False
        Me.dgvExternalData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvExternalData.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvExternalData.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvExternalData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvExternalData.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvExternalData.EnableHeadersVisualStyles = False
        Me.dgvExternalData.Location = New System.Drawing.Point(3, 53)
        Me.dgvExternalData.MultiSelect = False
        Me.dgvExternalData.Name = "dgvExternalData"
        Me.dgvExternalData.ReadOnly = True
        Me.dgvExternalData.RowHeadersVisible = False
        Me.dgvExternalData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvExternalData.Size = New System.Drawing.Size(359, 81)
        Me.dgvExternalData.TabIndex = 5
        '
        'pnlBottomLeft
        '
        Me.pnlBottomLeft.Controls.Add(Me.grpCleaning)
        Me.pnlBottomLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomLeft.Name = "pnlBottomLeft"
        Me.pnlBottomLeft.Size = New System.Drawing.Size(365, 290)
        Me.pnlBottomLeft.TabIndex = 0
        '
        'grpCleaning
        '
        Me.grpCleaning.Controls.Add(Me.rtbProjectDelay)
        Me.grpCleaning.Controls.Add(Me.pbUpdate)
        Me.grpCleaning.Controls.Add(Me.lblDataSettingsLink)
        Me.grpCleaning.Controls.Add(Me.lblAutosettingsWarning)
        Me.grpCleaning.Controls.Add(Me.grpCleaningNulls)
        Me.grpCleaning.Controls.Add(Me.lblSelectedData)
        Me.grpCleaning.Controls.Add(Me.grpCleaningOutliers)
        Me.grpCleaning.Controls.Add(Me.lblRows_SelectedData)
        Me.grpCleaning.Controls.Add(Me.lblAdditionalCleaning)
        Me.grpCleaning.Controls.Add(Me.chkDataIsSequential)
        Me.grpCleaning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpCleaning.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpCleaning.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpCleaning.ForeColor2 = System.Drawing.Color.Empty
        Me.grpCleaning.Location = New System.Drawing.Point(0, 0)
        Me.grpCleaning.Name = "grpCleaning"
        Me.grpCleaning.Size = New System.Drawing.Size(365, 290)
        Me.grpCleaning.TabIndex = 8
        Me.grpCleaning.TabStop = False
        Me.grpCleaning.Text = "3. How should abnormal data be handled?"
        Me.grpCleaning.Text2 = ""
        '
        'rtbProjectDelay
        '
        Me.rtbProjectDelay.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbProjectDelay.BackColor = System.Drawing.SystemColors.Info
        Me.rtbProjectDelay.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbProjectDelay.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.rtbProjectDelay.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbProjectDelay.HideLinksUntilMouseover = True
        Me.rtbProjectDelay.Location = New System.Drawing.Point(6, 133)
        Me.rtbProjectDelay.Name = "rtbProjectDelay"
        Me.rtbProjectDelay.ReadOnly = True
        Me.rtbProjectDelay.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbProjectDelay.Size = New System.Drawing.Size(353, 136)
        Me.rtbProjectDelay.TabIndex = 28
        Me.rtbProjectDelay.Text = "The selected data is being indexed and analyzed."
        Me.rtbProjectDelay.Visible = False
        '
        'pbUpdate
        '
        Me.pbUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbUpdate.Location = New System.Drawing.Point(259, 26)
        Me.pbUpdate.Name = "pbUpdate"
        Me.pbUpdate.Size = New System.Drawing.Size(100, 16)
        Me.pbUpdate.TabIndex = 27
        Me.pbUpdate.Visible = False
        '
        'lblDataSettingsLink
        '
        Me.lblDataSettingsLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDataSettingsLink.AutoSize = True
        Me.lblDataSettingsLink.ChangeColorOnRollover = False
        Me.lblDataSettingsLink.Font = New System.Drawing.Font("Segoe UI", 8.25!, CType((System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDataSettingsLink.ForeColor = System.Drawing.Color.Blue
        Me.lblDataSettingsLink.ForeColorRollover = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.lblDataSettingsLink.Location = New System.Drawing.Point(267, 272)
        Me.lblDataSettingsLink.Name = "lblDataSettingsLink"
        Me.lblDataSettingsLink.Size = New System.Drawing.Size(71, 13)
        Me.lblDataSettingsLink.TabIndex = 26
        Me.lblDataSettingsLink.Text = "Data Settings"
        Me.lblDataSettingsLink.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAutosettingsWarning
        '
        Me.lblAutosettingsWarning.AutoSize = True
        Me.lblAutosettingsWarning.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAutosettingsWarning.ForeColor = System.Drawing.Color.Red
        Me.lblAutosettingsWarning.Location = New System.Drawing.Point(6, 114)
        Me.lblAutosettingsWarning.Name = "lblAutosettingsWarning"
        Me.lblAutosettingsWarning.Size = New System.Drawing.Size(157, 13)
        Me.lblAutosettingsWarning.TabIndex = 25
        Me.lblAutosettingsWarning.Text = "Automatic settings warnings."
        Me.lblAutosettingsWarning.Visible = False
        '
        'grpCleaningNulls
        '
        Me.grpCleaningNulls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpCleaningNulls.Controls.Add(Me.rdoNullsRemove)
        Me.grpCleaningNulls.Controls.Add(Me.rdoNullsReplace)
        Me.grpCleaningNulls.ExpansionHeight = 80
        Me.grpCleaningNulls.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
        Me.grpCleaningNulls.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpCleaningNulls.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpCleaningNulls.ForeColor2 = System.Drawing.Color.Empty
        Me.grpCleaningNulls.Location = New System.Drawing.Point(6, 48)
        Me.grpCleaningNulls.Name = "grpCleaningNulls"
        Me.grpCleaningNulls.Size = New System.Drawing.Size(353, 16)
        Me.grpCleaningNulls.TabIndex = 0
        Me.grpCleaningNulls.TabStop = False
        Me.grpCleaningNulls.Text = "Remove Nulls"
        Me.grpCleaningNulls.Text2 = ""
        '
        'rdoNullsRemove
        '
        Me.rdoNullsRemove.AutoSize = True
        Me.rdoNullsRemove.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoNullsRemove.Location = New System.Drawing.Point(11, 23)
        Me.rdoNullsRemove.Name = "rdoNullsRemove"
        Me.rdoNullsRemove.Size = New System.Drawing.Size(190, 17)
        Me.rdoNullsRemove.TabIndex = 2
        Me.rdoNullsRemove.TabStop = True
        Me.rdoNullsRemove.Text = "Remove rows with missing data."
        Me.rdoNullsRemove.UseVisualStyleBackColor = True
        '
        'rdoNullsReplace
        '
        Me.rdoNullsReplace.AutoSize = True
        Me.rdoNullsReplace.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoNullsReplace.Location = New System.Drawing.Point(11, 46)
        Me.rdoNullsReplace.Name = "rdoNullsReplace"
        Me.rdoNullsReplace.Size = New System.Drawing.Size(232, 17)
        Me.rdoNullsReplace.TabIndex = 3
        Me.rdoNullsReplace.TabStop = True
        Me.rdoNullsReplace.Text = "Replace missing values with mean value."
        Me.rdoNullsReplace.UseVisualStyleBackColor = True
        '
        'lblSelectedData
        '
        Me.lblSelectedData.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectedData.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectedData.Location = New System.Drawing.Point(8, 26)
        Me.lblSelectedData.Name = "lblSelectedData"
        Me.lblSelectedData.Size = New System.Drawing.Size(265, 19)
        Me.lblSelectedData.TabIndex = 24
        Me.lblSelectedData.Text = "Selected Data"
        Me.lblSelectedData.Visible = False
        '
        'grpCleaningOutliers
        '
        Me.grpCleaningOutliers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpCleaningOutliers.Controls.Add(Me.rdoOutliersRemove)
        Me.grpCleaningOutliers.Controls.Add(Me.lblOutlierThreshold)
        Me.grpCleaningOutliers.Controls.Add(Me.rdoOutliersIgnore)
        Me.grpCleaningOutliers.Controls.Add(Me.rdoOutliersClip)
        Me.grpCleaningOutliers.Controls.Add(Me.tbOutlierThreshold)
        Me.grpCleaningOutliers.ExpansionHeight = 135
        Me.grpCleaningOutliers.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
        Me.grpCleaningOutliers.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpCleaningOutliers.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpCleaningOutliers.ForeColor2 = System.Drawing.Color.Empty
        Me.grpCleaningOutliers.Location = New System.Drawing.Point(6, 71)
        Me.grpCleaningOutliers.Name = "grpCleaningOutliers"
        Me.grpCleaningOutliers.Size = New System.Drawing.Size(353, 16)
        Me.grpCleaningOutliers.TabIndex = 0
        Me.grpCleaningOutliers.TabStop = False
        Me.grpCleaningOutliers.Text = "Remove Outliers"
        Me.grpCleaningOutliers.Text2 = ""
        '
        'rdoOutliersRemove
        '
        Me.rdoOutliersRemove.AutoSize = True
        Me.rdoOutliersRemove.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoOutliersRemove.Location = New System.Drawing.Point(20, 64)
        Me.rdoOutliersRemove.Name = "rdoOutliersRemove"
        Me.rdoOutliersRemove.Size = New System.Drawing.Size(252, 17)
        Me.rdoOutliersRemove.TabIndex = 5
        Me.rdoOutliersRemove.TabStop = True
        Me.rdoOutliersRemove.Text = "Remove rows with values outside threshold."
        Me.rdoOutliersRemove.UseVisualStyleBackColor = True
        '
        'lblOutlierThreshold
        '
        Me.lblOutlierThreshold.AutoSize = True
        Me.lblOutlierThreshold.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutlierThreshold.Location = New System.Drawing.Point(17, 33)
        Me.lblOutlierThreshold.Name = "lblOutlierThreshold"
        Me.lblOutlierThreshold.Size = New System.Drawing.Size(114, 13)
        Me.lblOutlierThreshold.TabIndex = 24
        Me.lblOutlierThreshold.Text = "Standard Deviations:"
        '
        'rdoOutliersIgnore
        '
        Me.rdoOutliersIgnore.AutoSize = True
        Me.rdoOutliersIgnore.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoOutliersIgnore.Location = New System.Drawing.Point(20, 110)
        Me.rdoOutliersIgnore.Name = "rdoOutliersIgnore"
        Me.rdoOutliersIgnore.Size = New System.Drawing.Size(185, 17)
        Me.rdoOutliersIgnore.TabIndex = 22
        Me.rdoOutliersIgnore.TabStop = True
        Me.rdoOutliersIgnore.Text = "Do not adjust data for outliers."
        Me.rdoOutliersIgnore.UseVisualStyleBackColor = True
        '
        'rdoOutliersClip
        '
        Me.rdoOutliersClip.AutoSize = True
        Me.rdoOutliersClip.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoOutliersClip.Location = New System.Drawing.Point(20, 87)
        Me.rdoOutliersClip.Name = "rdoOutliersClip"
        Me.rdoOutliersClip.Size = New System.Drawing.Size(150, 17)
        Me.rdoOutliersClip.TabIndex = 6
        Me.rdoOutliersClip.TabStop = True
        Me.rdoOutliersClip.Text = "Clip values to threshold."
        Me.rdoOutliersClip.UseVisualStyleBackColor = True
        '
        'tbOutlierThreshold
        '
        Me.tbOutlierThreshold.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbOutlierThreshold.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tbOutlierThreshold.Location = New System.Drawing.Point(137, 23)
        Me.tbOutlierThreshold.Maximum = 5
        Me.tbOutlierThreshold.Minimum = 1
        Me.tbOutlierThreshold.Name = "tbOutlierThreshold"
        Me.tbOutlierThreshold.Size = New System.Drawing.Size(210, 45)
        Me.tbOutlierThreshold.TabIndex = 20
        Me.tbOutlierThreshold.Tag = ""
        Me.tbOutlierThreshold.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbOutlierThreshold.Value = 5
        '
        'lblRows_SelectedData
        '
        Me.lblRows_SelectedData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRows_SelectedData.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRows_SelectedData.ForeColor = System.Drawing.Color.Blue
        Me.lblRows_SelectedData.Location = New System.Drawing.Point(278, 26)
        Me.lblRows_SelectedData.Name = "lblRows_SelectedData"
        Me.lblRows_SelectedData.Size = New System.Drawing.Size(80, 19)
        Me.lblRows_SelectedData.TabIndex = 11
        Me.lblRows_SelectedData.Text = "100000 Rows"
        Me.lblRows_SelectedData.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblRows_SelectedData.Visible = False
        '
        'lblAdditionalCleaning
        '
        Me.lblAdditionalCleaning.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAdditionalCleaning.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdditionalCleaning.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAdditionalCleaning.Location = New System.Drawing.Point(6, 272)
        Me.lblAdditionalCleaning.Name = "lblAdditionalCleaning"
        Me.lblAdditionalCleaning.Size = New System.Drawing.Size(353, 18)
        Me.lblAdditionalCleaning.TabIndex = 23
        Me.lblAdditionalCleaning.Text = "Additional cleaning settings available on the Data Settings tab."
        Me.lblAdditionalCleaning.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'chkDataIsSequential
        '
        Me.chkDataIsSequential.AutoSize = True
        Me.chkDataIsSequential.Enabled = False
        Me.chkDataIsSequential.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDataIsSequential.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDataIsSequential.Location = New System.Drawing.Point(7, 94)
        Me.chkDataIsSequential.Name = "chkDataIsSequential"
        Me.chkDataIsSequential.Size = New System.Drawing.Size(191, 17)
        Me.chkDataIsSequential.TabIndex = 12
        Me.chkDataIsSequential.Text = "Data should be kept sequential."
        Me.chkDataIsSequential.UseVisualStyleBackColor = True
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.sptRightMain)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(377, 434)
        Me.pnlRight.TabIndex = 0
        '
        'sptRightMain
        '
        Me.sptRightMain.BackColor = System.Drawing.Color.Transparent
        Me.sptRightMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptRightMain.Location = New System.Drawing.Point(0, 0)
        Me.sptRightMain.Name = "sptRightMain"
        Me.sptRightMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptRightMain.Panel1
        '
        Me.sptRightMain.Panel1.Controls.Add(Me.pnlTopRight)
        Me.sptRightMain.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.sptRightMain.Panel1MinSize = 130
        '
        'sptRightMain.Panel2
        '
        Me.sptRightMain.Panel2.Controls.Add(Me.pnlBottomRight)
        Me.sptRightMain.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.sptRightMain.Panel2MinSize = 290
        Me.sptRightMain.Size = New System.Drawing.Size(377, 434)
        Me.sptRightMain.SplitterDistance = 140
        Me.sptRightMain.TabIndex = 0
        '
        'pnlTopRight
        '
        Me.pnlTopRight.Controls.Add(Me.grpDesired)
        Me.pnlTopRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopRight.Name = "pnlTopRight"
        Me.pnlTopRight.Size = New System.Drawing.Size(377, 140)
        Me.pnlTopRight.TabIndex = 0
        '
        'grpDesired
        '
        Me.grpDesired.Controls.Add(Me.cboPredictionType)
        Me.grpDesired.Controls.Add(Me.lblDataSettingsLink2)
        Me.grpDesired.Controls.Add(Me.btnDesiredSettings)
        Me.grpDesired.Controls.Add(Me.lblAdditionalDesired)
        Me.grpDesired.Controls.Add(Me.lblFocus)
        Me.grpDesired.Controls.Add(Me.lblPredictRows)
        Me.grpDesired.Controls.Add(Me.nudPredictRows)
        Me.grpDesired.Controls.Add(Me.chkPredict)
        Me.grpDesired.Controls.Add(Me.cboDesiredColumn)
        Me.grpDesired.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDesired.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDesired.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDesired.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDesired.Location = New System.Drawing.Point(0, 0)
        Me.grpDesired.Name = "grpDesired"
        Me.grpDesired.Size = New System.Drawing.Size(377, 140)
        Me.grpDesired.TabIndex = 0
        Me.grpDesired.TabStop = False
        Me.grpDesired.Text = "2. What is the focus of this project?"
        Me.grpDesired.Text2 = ""
        '
        'cboPredictionType
        '
        Me.cboPredictionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPredictionType.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboPredictionType.FormattingEnabled = True
        Me.cboPredictionType.Location = New System.Drawing.Point(74, 80)
        Me.cboPredictionType.Name = "cboPredictionType"
        Me.cboPredictionType.Size = New System.Drawing.Size(127, 21)
        Me.cboPredictionType.TabIndex = 36
        '
        'lblDataSettingsLink2
        '
        Me.lblDataSettingsLink2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDataSettingsLink2.AutoSize = True
        Me.lblDataSettingsLink2.ChangeColorOnRollover = False
        Me.lblDataSettingsLink2.Font = New System.Drawing.Font("Segoe UI", 8.25!, CType((System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDataSettingsLink2.ForeColor = System.Drawing.Color.Blue
        Me.lblDataSettingsLink2.ForeColorRollover = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.lblDataSettingsLink2.Location = New System.Drawing.Point(279, 119)
        Me.lblDataSettingsLink2.Name = "lblDataSettingsLink2"
        Me.lblDataSettingsLink2.Size = New System.Drawing.Size(71, 13)
        Me.lblDataSettingsLink2.TabIndex = 35
        Me.lblDataSettingsLink2.Text = "Data Settings"
        Me.lblDataSettingsLink2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnDesiredSettings
        '
        Me.btnDesiredSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDesiredSettings.Image = Global.My.Resources.Resources.graySettings
        Me.btnDesiredSettings.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDesiredSettings.Location = New System.Drawing.Point(331, 39)
        Me.btnDesiredSettings.Name = "btnDesiredSettings"
        Me.btnDesiredSettings.Size = New System.Drawing.Size(40, 32)
        Me.btnDesiredSettings.TabIndex = 34
        Me.btnDesiredSettings.UseVisualStyleBackColor = True
        '
        'lblAdditionalDesired
        '
        Me.lblAdditionalDesired.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAdditionalDesired.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdditionalDesired.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAdditionalDesired.Location = New System.Drawing.Point(6, 119)
        Me.lblAdditionalDesired.Name = "lblAdditionalDesired"
        Me.lblAdditionalDesired.Size = New System.Drawing.Size(365, 18)
        Me.lblAdditionalDesired.TabIndex = 24
        Me.lblAdditionalDesired.Text = "Additional desired values can be specified on the Data Settings tab."
        Me.lblAdditionalDesired.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblFocus
        '
        Me.lblFocus.AutoSize = True
        Me.lblFocus.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFocus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFocus.Location = New System.Drawing.Point(6, 30)
        Me.lblFocus.Name = "lblFocus"
        Me.lblFocus.Size = New System.Drawing.Size(181, 13)
        Me.lblFocus.TabIndex = 7
        Me.lblFocus.Text = "Classify or approximate this value:"
        '
        'lblPredictRows
        '
        Me.lblPredictRows.AutoSize = True
        Me.lblPredictRows.Enabled = False
        Me.lblPredictRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPredictRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPredictRows.Location = New System.Drawing.Point(257, 83)
        Me.lblPredictRows.Name = "lblPredictRows"
        Me.lblPredictRows.Size = New System.Drawing.Size(93, 13)
        Me.lblPredictRows.TabIndex = 6
        Me.lblPredictRows.Text = "rows in advance."
        '
        'nudPredictRows
        '
        Me.nudPredictRows.Enabled = False
        Me.nudPredictRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudPredictRows.Location = New System.Drawing.Point(213, 81)
        Me.nudPredictRows.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudPredictRows.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPredictRows.Name = "nudPredictRows"
        Me.nudPredictRows.Size = New System.Drawing.Size(38, 22)
        Me.nudPredictRows.TabIndex = 5
        Me.nudPredictRows.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkPredict
        '
        Me.chkPredict.AutoSize = True
        Me.chkPredict.Enabled = False
        Me.chkPredict.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPredict.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPredict.Location = New System.Drawing.Point(9, 82)
        Me.chkPredict.Name = "chkPredict"
        Me.chkPredict.Size = New System.Drawing.Size(61, 17)
        Me.chkPredict.TabIndex = 4
        Me.chkPredict.Text = "Predict"
        Me.chkPredict.UseVisualStyleBackColor = True
        '
        'cboDesiredColumn
        '
        Me.cboDesiredColumn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDesiredColumn.BackColor = System.Drawing.SystemColors.Window
        Me.cboDesiredColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDesiredColumn.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDesiredColumn.FormattingEnabled = True
        Me.cboDesiredColumn.Location = New System.Drawing.Point(9, 47)
        Me.cboDesiredColumn.Name = "cboDesiredColumn"
        Me.cboDesiredColumn.Size = New System.Drawing.Size(316, 21)
        Me.cboDesiredColumn.TabIndex = 2
        '
        'pnlBottomRight
        '
        Me.pnlBottomRight.Controls.Add(Me.grpDataAllocation)
        Me.pnlBottomRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomRight.Name = "pnlBottomRight"
        Me.pnlBottomRight.Size = New System.Drawing.Size(377, 290)
        Me.pnlBottomRight.TabIndex = 0
        '
        'grpDataAllocation
        '
        Me.grpDataAllocation.Controls.Add(Me.lblAllocationType)
        Me.grpDataAllocation.Controls.Add(Me.lblProjectValidityWarning)
        Me.grpDataAllocation.Controls.Add(Me.lblDataSequence)
        Me.grpDataAllocation.Controls.Add(Me.Label2)
        Me.grpDataAllocation.Controls.Add(Me.lblTotalRows)
        Me.grpDataAllocation.Controls.Add(Me.rdoCustomAllocation)
        Me.grpDataAllocation.Controls.Add(Me.lblAllocationInfo)
        Me.grpDataAllocation.Controls.Add(Me.lblTestingPercent)
        Me.grpDataAllocation.Controls.Add(Me.lblAllocationSliderMax)
        Me.grpDataAllocation.Controls.Add(Me.btnAllocationSettings)
        Me.grpDataAllocation.Controls.Add(Me.lblCrossValPercent)
        Me.grpDataAllocation.Controls.Add(Me.lblAllocationSliderMin)
        Me.grpDataAllocation.Controls.Add(Me.cboCustomAllocation)
        Me.grpDataAllocation.Controls.Add(Me.tbAllocationSlider)
        Me.grpDataAllocation.Controls.Add(Me.lblTrainingPercent)
        Me.grpDataAllocation.Controls.Add(Me.lblTestingRows)
        Me.grpDataAllocation.Controls.Add(Me.rdoDefaultAllocation)
        Me.grpDataAllocation.Controls.Add(Me.lblCrossVal)
        Me.grpDataAllocation.Controls.Add(Me.lblTraining)
        Me.grpDataAllocation.Controls.Add(Me.lblTrainingRows)
        Me.grpDataAllocation.Controls.Add(Me.lblTesting)
        Me.grpDataAllocation.Controls.Add(Me.lblCrossValRows)
        Me.grpDataAllocation.Controls.Add(Me.lblUnderline)
        Me.grpDataAllocation.Controls.Add(Me.chtLeaveNOutBarChart)
        Me.grpDataAllocation.Controls.Add(Me.chtSegmentationPieChart)
        Me.grpDataAllocation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDataAllocation.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDataAllocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDataAllocation.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDataAllocation.Location = New System.Drawing.Point(0, 0)
        Me.grpDataAllocation.Name = "grpDataAllocation"
        Me.grpDataAllocation.Size = New System.Drawing.Size(377, 290)
        Me.grpDataAllocation.TabIndex = 3
        Me.grpDataAllocation.TabStop = False
        Me.grpDataAllocation.Text = "4. How should the data be allocated for verification?"
        Me.grpDataAllocation.Text2 = ""
        '
        'lblAllocationType
        '
        Me.lblAllocationType.AutoSize = True
        Me.lblAllocationType.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllocationType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAllocationType.Location = New System.Drawing.Point(173, 22)
        Me.lblAllocationType.Name = "lblAllocationType"
        Me.lblAllocationType.Size = New System.Drawing.Size(139, 19)
        Me.lblAllocationType.TabIndex = 36
        Me.lblAllocationType.Text = "Set-Aside Verification"
        '
        'lblProjectValidityWarning
        '
        Me.lblProjectValidityWarning.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProjectValidityWarning.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProjectValidityWarning.ForeColor = System.Drawing.Color.Red
        Me.lblProjectValidityWarning.Location = New System.Drawing.Point(6, 274)
        Me.lblProjectValidityWarning.Name = "lblProjectValidityWarning"
        Me.lblProjectValidityWarning.Size = New System.Drawing.Size(365, 16)
        Me.lblProjectValidityWarning.TabIndex = 28
        Me.lblProjectValidityWarning.Text = "Project validity warning."
        Me.lblProjectValidityWarning.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblProjectValidityWarning.Visible = False
        '
        'lblDataSequence
        '
        Me.lblDataSequence.AutoSize = True
        Me.lblDataSequence.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDataSequence.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDataSequence.Location = New System.Drawing.Point(174, 57)
        Me.lblDataSequence.Name = "lblDataSequence"
        Me.lblDataSequence.Size = New System.Drawing.Size(144, 13)
        Me.lblDataSequence.TabIndex = 34
        Me.lblDataSequence.Text = "Data sequence description"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(174, 131)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Total:"
        '
        'lblTotalRows
        '
        Me.lblTotalRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTotalRows.Location = New System.Drawing.Point(243, 131)
        Me.lblTotalRows.Name = "lblTotalRows"
        Me.lblTotalRows.Size = New System.Drawing.Size(116, 15)
        Me.lblTotalRows.TabIndex = 15
        Me.lblTotalRows.Text = "100000 rows"
        Me.lblTotalRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'rdoCustomAllocation
        '
        Me.rdoCustomAllocation.AutoSize = True
        Me.rdoCustomAllocation.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoCustomAllocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdoCustomAllocation.Location = New System.Drawing.Point(9, 222)
        Me.rdoCustomAllocation.Name = "rdoCustomAllocation"
        Me.rdoCustomAllocation.Size = New System.Drawing.Size(194, 17)
        Me.rdoCustomAllocation.TabIndex = 27
        Me.rdoCustomAllocation.Text = "Or, use a custom data allocation:"
        Me.rdoCustomAllocation.UseVisualStyleBackColor = True
        '
        'lblAllocationInfo
        '
        Me.lblAllocationInfo.AutoSize = True
        Me.lblAllocationInfo.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllocationInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAllocationInfo.Location = New System.Drawing.Point(174, 44)
        Me.lblAllocationInfo.Name = "lblAllocationInfo"
        Me.lblAllocationInfo.Size = New System.Drawing.Size(146, 13)
        Me.lblAllocationInfo.TabIndex = 14
        Me.lblAllocationInfo.Text = "Data allocation description"
        '
        'lblTestingPercent
        '
        Me.lblTestingPercent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTestingPercent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTestingPercent.Location = New System.Drawing.Point(240, 113)
        Me.lblTestingPercent.Name = "lblTestingPercent"
        Me.lblTestingPercent.Size = New System.Drawing.Size(40, 15)
        Me.lblTestingPercent.TabIndex = 12
        Me.lblTestingPercent.Text = "33.3%"
        Me.lblTestingPercent.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAllocationSliderMax
        '
        Me.lblAllocationSliderMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAllocationSliderMax.AutoSize = True
        Me.lblAllocationSliderMax.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllocationSliderMax.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAllocationSliderMax.Location = New System.Drawing.Point(265, 174)
        Me.lblAllocationSliderMax.Name = "lblAllocationSliderMax"
        Me.lblAllocationSliderMax.Size = New System.Drawing.Size(69, 13)
        Me.lblAllocationSliderMax.TabIndex = 32
        Me.lblAllocationSliderMax.Text = "Best Quality"
        '
        'btnAllocationSettings
        '
        Me.btnAllocationSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAllocationSettings.Image = Global.My.Resources.Resources.graySettings
        Me.btnAllocationSettings.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAllocationSettings.Location = New System.Drawing.Point(331, 237)
        Me.btnAllocationSettings.Name = "btnAllocationSettings"
        Me.btnAllocationSettings.Size = New System.Drawing.Size(40, 32)
        Me.btnAllocationSettings.TabIndex = 33
        Me.btnAllocationSettings.UseVisualStyleBackColor = True
        '
        'lblCrossValPercent
        '
        Me.lblCrossValPercent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCrossValPercent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCrossValPercent.Location = New System.Drawing.Point(240, 98)
        Me.lblCrossValPercent.Name = "lblCrossValPercent"
        Me.lblCrossValPercent.Size = New System.Drawing.Size(40, 15)
        Me.lblCrossValPercent.TabIndex = 11
        Me.lblCrossValPercent.Text = "33.3%"
        Me.lblCrossValPercent.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAllocationSliderMin
        '
        Me.lblAllocationSliderMin.AutoSize = True
        Me.lblAllocationSliderMin.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllocationSliderMin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAllocationSliderMin.Location = New System.Drawing.Point(52, 174)
        Me.lblAllocationSliderMin.Name = "lblAllocationSliderMin"
        Me.lblAllocationSliderMin.Size = New System.Drawing.Size(83, 13)
        Me.lblAllocationSliderMin.TabIndex = 31
        Me.lblAllocationSliderMin.Text = "Fastest Results"
        '
        'cboCustomAllocation
        '
        Me.cboCustomAllocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboCustomAllocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCustomAllocation.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboCustomAllocation.FormattingEnabled = True
        Me.cboCustomAllocation.Location = New System.Drawing.Point(55, 245)
        Me.cboCustomAllocation.Name = "cboCustomAllocation"
        Me.cboCustomAllocation.Size = New System.Drawing.Size(270, 21)
        Me.cboCustomAllocation.TabIndex = 28
        '
        'tbAllocationSlider
        '
        Me.tbAllocationSlider.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbAllocationSlider.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tbAllocationSlider.Location = New System.Drawing.Point(74, 186)
        Me.tbAllocationSlider.Maximum = 5
        Me.tbAllocationSlider.Minimum = 1
        Me.tbAllocationSlider.Name = "tbAllocationSlider"
        Me.tbAllocationSlider.Size = New System.Drawing.Size(241, 45)
        Me.tbAllocationSlider.TabIndex = 29
        Me.tbAllocationSlider.Tag = ""
        Me.tbAllocationSlider.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbAllocationSlider.Value = 3
        '
        'lblTrainingPercent
        '
        Me.lblTrainingPercent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrainingPercent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTrainingPercent.Location = New System.Drawing.Point(240, 83)
        Me.lblTrainingPercent.Name = "lblTrainingPercent"
        Me.lblTrainingPercent.Size = New System.Drawing.Size(40, 15)
        Me.lblTrainingPercent.TabIndex = 10
        Me.lblTrainingPercent.Text = "33.3%"
        Me.lblTrainingPercent.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTestingRows
        '
        Me.lblTestingRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTestingRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTestingRows.Location = New System.Drawing.Point(282, 113)
        Me.lblTestingRows.Name = "lblTestingRows"
        Me.lblTestingRows.Size = New System.Drawing.Size(76, 15)
        Me.lblTestingRows.TabIndex = 9
        Me.lblTestingRows.Text = "33334 rows"
        Me.lblTestingRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'rdoDefaultAllocation
        '
        Me.rdoDefaultAllocation.AutoSize = True
        Me.rdoDefaultAllocation.Checked = True
        Me.rdoDefaultAllocation.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoDefaultAllocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdoDefaultAllocation.Location = New System.Drawing.Point(9, 152)
        Me.rdoDefaultAllocation.Name = "rdoDefaultAllocation"
        Me.rdoDefaultAllocation.Size = New System.Drawing.Size(284, 17)
        Me.rdoDefaultAllocation.TabIndex = 26
        Me.rdoDefaultAllocation.TabStop = True
        Me.rdoDefaultAllocation.Text = "Use a default project data allocation designed for:"
        Me.rdoDefaultAllocation.UseVisualStyleBackColor = True
        '
        'lblCrossVal
        '
        Me.lblCrossVal.AutoSize = True
        Me.lblCrossVal.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCrossVal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCrossVal.Location = New System.Drawing.Point(174, 98)
        Me.lblCrossVal.Name = "lblCrossVal"
        Me.lblCrossVal.Size = New System.Drawing.Size(63, 13)
        Me.lblCrossVal.TabIndex = 1
        Me.lblCrossVal.Text = "Validation:"
        '
        'lblTraining
        '
        Me.lblTraining.AutoSize = True
        Me.lblTraining.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTraining.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTraining.Location = New System.Drawing.Point(174, 83)
        Me.lblTraining.Name = "lblTraining"
        Me.lblTraining.Size = New System.Drawing.Size(52, 13)
        Me.lblTraining.TabIndex = 0
        Me.lblTraining.Text = "Training:"
        '
        'lblTrainingRows
        '
        Me.lblTrainingRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrainingRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTrainingRows.Location = New System.Drawing.Point(282, 83)
        Me.lblTrainingRows.Name = "lblTrainingRows"
        Me.lblTrainingRows.Size = New System.Drawing.Size(76, 15)
        Me.lblTrainingRows.TabIndex = 7
        Me.lblTrainingRows.Text = "33333 rows"
        Me.lblTrainingRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTesting
        '
        Me.lblTesting.AutoSize = True
        Me.lblTesting.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTesting.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTesting.Location = New System.Drawing.Point(174, 113)
        Me.lblTesting.Name = "lblTesting"
        Me.lblTesting.Size = New System.Drawing.Size(53, 13)
        Me.lblTesting.TabIndex = 2
        Me.lblTesting.Text = "Evaluate:"
        '
        'lblCrossValRows
        '
        Me.lblCrossValRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCrossValRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCrossValRows.Location = New System.Drawing.Point(282, 98)
        Me.lblCrossValRows.Name = "lblCrossValRows"
        Me.lblCrossValRows.Size = New System.Drawing.Size(76, 15)
        Me.lblCrossValRows.TabIndex = 8
        Me.lblCrossValRows.Text = "33333 rows"
        Me.lblCrossValRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblUnderline
        '
        Me.lblUnderline.AutoSize = True
        Me.lblUnderline.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnderline.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblUnderline.Location = New System.Drawing.Point(175, 117)
        Me.lblUnderline.Name = "lblUnderline"
        Me.lblUnderline.Size = New System.Drawing.Size(184, 13)
        Me.lblUnderline.TabIndex = 28
        Me.lblUnderline.Text = "                                                           "
        '
        'chtLeaveNOutBarChart
        '
        Me.chtLeaveNOutBarChart.BorderlineColor = System.Drawing.Color.Black
        Me.chtLeaveNOutBarChart.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtLeaveNOutBarChart.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea1.Area3DStyle.PointDepth = 50
        ChartArea1.Area3DStyle.WallWidth = 0
        ChartArea1.AxisX.Enabled = System.Windows.Forms.DataVisualization.Charting.AxisEnabled.[False]
        ChartArea1.AxisY.Enabled = System.Windows.Forms.DataVisualization.Charting.AxisEnabled.[False]
        ChartArea1.Name = "ChartArea1"
        Me.chtLeaveNOutBarChart.ChartAreas.Add(ChartArea1)
        Me.chtLeaveNOutBarChart.Location = New System.Drawing.Point(6, 24)
        Me.chtLeaveNOutBarChart.Name = "chtLeaveNOutBarChart"
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series1.Color = System.Drawing.Color.FromArgb(CType(CType(65, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(240, Byte), Integer))
        Series1.CustomProperties = "PieStartAngle=180"
        Series1.Name = "Series_Train1"
        Series2.ChartArea = "ChartArea1"
        Series2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series2.Color = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(65, Byte), Integer))
        Series2.Name = "Series_CV1"
        Series3.ChartArea = "ChartArea1"
        Series3.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series3.Color = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(10, Byte), Integer))
        Series3.Name = "Series_Test1"
        Series4.ChartArea = "ChartArea1"
        Series4.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series4.Color = System.Drawing.Color.FromArgb(CType(CType(65, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(240, Byte), Integer))
        Series4.Name = "Series_Train2"
        Series5.ChartArea = "ChartArea1"
        Series5.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series5.Color = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(65, Byte), Integer))
        Series5.Name = "Series_CV2"
        Series6.ChartArea = "ChartArea1"
        Series6.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series6.Color = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(10, Byte), Integer))
        Series6.Name = "Series_Test2"
        Me.chtLeaveNOutBarChart.Series.Add(Series1)
        Me.chtLeaveNOutBarChart.Series.Add(Series2)
        Me.chtLeaveNOutBarChart.Series.Add(Series3)
        Me.chtLeaveNOutBarChart.Series.Add(Series4)
        Me.chtLeaveNOutBarChart.Series.Add(Series5)
        Me.chtLeaveNOutBarChart.Series.Add(Series6)
        Me.chtLeaveNOutBarChart.Size = New System.Drawing.Size(162, 120)
        Me.chtLeaveNOutBarChart.TabIndex = 35
        Me.chtLeaveNOutBarChart.Text = "Chart1"
        '
        'chtSegmentationPieChart
        '
        Me.chtSegmentationPieChart.BorderlineColor = System.Drawing.Color.Black
        Me.chtSegmentationPieChart.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtSegmentationPieChart.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea2.Name = "ChartArea1"
        Me.chtSegmentationPieChart.ChartAreas.Add(ChartArea2)
        Me.chtSegmentationPieChart.Location = New System.Drawing.Point(6, 24)
        Me.chtSegmentationPieChart.Name = "chtSegmentationPieChart"
        Series7.ChartArea = "ChartArea1"
        Series7.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie
        Series7.CustomProperties = "PieStartAngle=180"
        Series7.Name = "Series1"
        Me.chtSegmentationPieChart.Series.Add(Series7)
        Me.chtSegmentationPieChart.Size = New System.Drawing.Size(162, 120)
        Me.chtSegmentationPieChart.TabIndex = 5
        Me.chtSegmentationPieChart.Text = "Chart1"
        '
        'tabCreateProjectData
        '
        Me.tabCreateProjectData.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tabCreateProjectData.Controls.Add(Me.sptFull_Data)
        Me.tabCreateProjectData.Location = New System.Drawing.Point(4, 24)
        Me.tabCreateProjectData.Name = "tabCreateProjectData"
        Me.tabCreateProjectData.Padding = New System.Windows.Forms.Padding(3)
        Me.tabCreateProjectData.Size = New System.Drawing.Size(752, 440)
        Me.tabCreateProjectData.TabIndex = 1
        Me.tabCreateProjectData.Text = "Data Settings and Analysis"
        '
        'sptFull_Data
        '
        Me.sptFull_Data.BackColor = System.Drawing.Color.Transparent
        Me.sptFull_Data.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptFull_Data.Location = New System.Drawing.Point(3, 3)
        Me.sptFull_Data.Name = "sptFull_Data"
        Me.sptFull_Data.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptFull_Data.Panel1
        '
        Me.sptFull_Data.Panel1.Controls.Add(Me.pnlTop2)
        Me.sptFull_Data.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.sptFull_Data.Panel1MinSize = 100
        '
        'sptFull_Data.Panel2
        '
        Me.sptFull_Data.Panel2.Controls.Add(Me.pnlBottom2)
        Me.sptFull_Data.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.sptFull_Data.Panel2MinSize = 100
        Me.sptFull_Data.Size = New System.Drawing.Size(746, 434)
        Me.sptFull_Data.SplitterDistance = 200
        Me.sptFull_Data.TabIndex = 0
        '
        'pnlTop2
        '
        Me.pnlTop2.Controls.Add(Me.grpProjectColumns)
        Me.pnlTop2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop2.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop2.Name = "pnlTop2"
        Me.pnlTop2.Size = New System.Drawing.Size(746, 200)
        Me.pnlTop2.TabIndex = 0
        '
        'grpProjectColumns
        '
        Me.grpProjectColumns.Controls.Add(Me.dgvProjectColumns)
        Me.grpProjectColumns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProjectColumns.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProjectColumns.ForeColor2 = System.Drawing.Color.Empty
        Me.grpProjectColumns.Location = New System.Drawing.Point(0, 0)
        Me.grpProjectColumns.Name = "grpProjectColumns"
        Me.grpProjectColumns.Size = New System.Drawing.Size(746, 200)
        Me.grpProjectColumns.TabIndex = 0
        Me.grpProjectColumns.TabStop = False
        Me.grpProjectColumns.Text = "Data Column Settings"
        Me.grpProjectColumns.Text2 = ""
        '
        'dgvProjectColumns
        '
        Me.dgvProjectColumns.AllowUserToAddRows = False
        Me.dgvProjectColumns.AllowUserToDeleteRows = False
        Me.dgvProjectColumns.AllowUserToResizeRows = False
        Me.dgvProjectColumns.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvProjectColumns.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvProjectColumns.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvProjectColumns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvProjectColumns.Location = New System.Drawing.Point(3, 21)
        Me.dgvProjectColumns.MultiSelect = False
        Me.dgvProjectColumns.Name = "dgvProjectColumns"
        Me.dgvProjectColumns.RowHeadersVisible = False
        Me.dgvProjectColumns.Size = New System.Drawing.Size(740, 176)
        Me.dgvProjectColumns.TabIndex = 2
        '
        'pnlBottom2
        '
        Me.pnlBottom2.Controls.Add(Me.grpDistribution)
        Me.pnlBottom2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottom2.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottom2.Name = "pnlBottom2"
        Me.pnlBottom2.Size = New System.Drawing.Size(746, 230)
        Me.pnlBottom2.TabIndex = 0
        '
        'grpDistribution
        '
        Me.grpDistribution.Controls.Add(Me.tctColumnDisplay)
        Me.grpDistribution.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDistribution.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDistribution.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDistribution.Location = New System.Drawing.Point(0, 0)
        Me.grpDistribution.Name = "grpDistribution"
        Me.grpDistribution.Size = New System.Drawing.Size(746, 230)
        Me.grpDistribution.TabIndex = 0
        Me.grpDistribution.TabStop = False
        Me.grpDistribution.Text = "Distribution of Values for Selected Column"
        Me.grpDistribution.Text2 = ""
        '
        'tctColumnDisplay
        '
        Me.tctColumnDisplay.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.tctColumnDisplay.Controls.Add(Me.tabDistribution)
        Me.tctColumnDisplay.Controls.Add(Me.tabHighValues)
        Me.tctColumnDisplay.Controls.Add(Me.tabLowValues)
        Me.tctColumnDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tctColumnDisplay.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tctColumnDisplay.Location = New System.Drawing.Point(3, 21)
        Me.tctColumnDisplay.Multiline = True
        Me.tctColumnDisplay.Name = "tctColumnDisplay"
        Me.tctColumnDisplay.SelectedIndex = 0
        Me.tctColumnDisplay.Size = New System.Drawing.Size(740, 206)
        Me.tctColumnDisplay.TabIndex = 0
        '
        'tabDistribution
        '
        Me.tabDistribution.Controls.Add(Me.chtDistribution)
        Me.tabDistribution.Location = New System.Drawing.Point(4, 4)
        Me.tabDistribution.Margin = New System.Windows.Forms.Padding(0)
        Me.tabDistribution.Name = "tabDistribution"
        Me.tabDistribution.Size = New System.Drawing.Size(732, 180)
        Me.tabDistribution.TabIndex = 0
        Me.tabDistribution.Text = "Distribution of Values"
        Me.tabDistribution.UseVisualStyleBackColor = True
        '
        'chtDistribution
        '
        Me.chtDistribution.BorderSkin.BackColor = System.Drawing.Color.Transparent
        Me.chtDistribution.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea3.AxisX.Interval = 1.0R
        ChartArea3.Name = "ChartArea1"
        Me.chtDistribution.ChartAreas.Add(ChartArea3)
        Me.chtDistribution.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtDistribution.Location = New System.Drawing.Point(0, 0)
        Me.chtDistribution.Name = "chtDistribution"
        Series8.ChartArea = "ChartArea1"
        Series8.Name = "Series1"
        Series8.SmartLabelStyle.IsOverlappedHidden = False
        Me.chtDistribution.Series.Add(Series8)
        Me.chtDistribution.Size = New System.Drawing.Size(732, 180)
        Me.chtDistribution.TabIndex = 0
        '
        'tabHighValues
        '
        Me.tabHighValues.Controls.Add(Me.dgvHighestValues)
        Me.tabHighValues.Location = New System.Drawing.Point(4, 4)
        Me.tabHighValues.Margin = New System.Windows.Forms.Padding(0)
        Me.tabHighValues.Name = "tabHighValues"
        Me.tabHighValues.Size = New System.Drawing.Size(732, 180)
        Me.tabHighValues.TabIndex = 2
        Me.tabHighValues.Text = "Highest Values"
        Me.tabHighValues.UseVisualStyleBackColor = True
        '
        'dgvHighestValues
        '
        Me.dgvHighestValues.AllowUserToAddRows = False
        Me.dgvHighestValues.AllowUserToDeleteRows = False
        Me.dgvHighestValues.AllowUserToResizeRows = False
        Me.dgvHighestValues.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvHighestValues.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvHighestValues.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvHighestValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvHighestValues.EnableHeadersVisualStyles = False
        Me.dgvHighestValues.Location = New System.Drawing.Point(0, 0)
        Me.dgvHighestValues.MultiSelect = False
        Me.dgvHighestValues.Name = "dgvHighestValues"
        Me.dgvHighestValues.ReadOnly = True
        Me.dgvHighestValues.RowHeadersVisible = False
        Me.dgvHighestValues.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvHighestValues.Size = New System.Drawing.Size(732, 180)
        Me.dgvHighestValues.TabIndex = 3
        '
        'tabLowValues
        '
        Me.tabLowValues.Controls.Add(Me.dgvLowestValues)
        Me.tabLowValues.Location = New System.Drawing.Point(4, 4)
        Me.tabLowValues.Margin = New System.Windows.Forms.Padding(0)
        Me.tabLowValues.Name = "tabLowValues"
        Me.tabLowValues.Size = New System.Drawing.Size(732, 180)
        Me.tabLowValues.TabIndex = 1
        Me.tabLowValues.Text = "Lowest Values"
        Me.tabLowValues.UseVisualStyleBackColor = True
        '
        'dgvLowestValues
        '
        Me.dgvLowestValues.AllowUserToAddRows = False
        Me.dgvLowestValues.AllowUserToDeleteRows = False
        Me.dgvLowestValues.AllowUserToResizeRows = False
        Me.dgvLowestValues.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvLowestValues.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvLowestValues.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLowestValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLowestValues.EnableHeadersVisualStyles = False
        Me.dgvLowestValues.Location = New System.Drawing.Point(0, 0)
        Me.dgvLowestValues.MultiSelect = False
        Me.dgvLowestValues.Name = "dgvLowestValues"
        Me.dgvLowestValues.ReadOnly = True
        Me.dgvLowestValues.RowHeadersVisible = False
        Me.dgvLowestValues.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLowestValues.Size = New System.Drawing.Size(732, 180)
        Me.dgvLowestValues.TabIndex = 4
        '
        'btnCreateProject
        '
        Me.btnCreateProject.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateProject.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnCreateProject.Location = New System.Drawing.Point(566, 474)
        Me.btnCreateProject.Name = "btnCreateProject"
        Me.btnCreateProject.Size = New System.Drawing.Size(110, 23)
        Me.btnCreateProject.TabIndex = 2
        Me.btnCreateProject.Text = "Create Project"
        Me.btnCreateProject.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(682, 474)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ctlDPPanel_CreateProject
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.txtProjectName)
        Me.Controls.Add(Me.lblProjectName)
        Me.Controls.Add(Me.tctCreateProject)
        Me.Controls.Add(Me.btnCreateProject)
        Me.Controls.Add(Me.btnCancel)
        Me.Name = "ctlDPPanel_CreateProject"
        Me.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.Controls.SetChildIndex(Me.btnCreateProject, 0)
        Me.Controls.SetChildIndex(Me.tctCreateProject, 0)
        Me.Controls.SetChildIndex(Me.lblProjectName, 0)
        Me.Controls.SetChildIndex(Me.txtProjectName, 0)
        Me.tctCreateProject.ResumeLayout(False)
        Me.tabCreateProjectMain.ResumeLayout(False)
        Me.sptFull.Panel1.ResumeLayout(False)
        Me.sptFull.Panel2.ResumeLayout(False)
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull.ResumeLayout(False)
        Me.pnlLeft.ResumeLayout(False)
        Me.sptLeftMain.Panel1.ResumeLayout(False)
        Me.sptLeftMain.Panel2.ResumeLayout(False)
        CType(Me.sptLeftMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptLeftMain.ResumeLayout(False)
        Me.pnlTopLeft.ResumeLayout(False)
        Me.grpDataSelection.ResumeLayout(False)
        CType(Me.dgvExternalData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottomLeft.ResumeLayout(False)
        Me.grpCleaning.ResumeLayout(False)
        Me.grpCleaning.PerformLayout()
        Me.grpCleaningNulls.ResumeLayout(False)
        Me.grpCleaningNulls.PerformLayout()
        Me.grpCleaningOutliers.ResumeLayout(False)
        Me.grpCleaningOutliers.PerformLayout()
        CType(Me.tbOutlierThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRight.ResumeLayout(False)
        Me.sptRightMain.Panel1.ResumeLayout(False)
        Me.sptRightMain.Panel2.ResumeLayout(False)
        CType(Me.sptRightMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptRightMain.ResumeLayout(False)
        Me.pnlTopRight.ResumeLayout(False)
        Me.grpDesired.ResumeLayout(False)
        Me.grpDesired.PerformLayout()
        CType(Me.nudPredictRows, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottomRight.ResumeLayout(False)
        Me.grpDataAllocation.ResumeLayout(False)
        Me.grpDataAllocation.PerformLayout()
        CType(Me.tbAllocationSlider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chtLeaveNOutBarChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chtSegmentationPieChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabCreateProjectData.ResumeLayout(False)
        Me.sptFull_Data.Panel1.ResumeLayout(False)
        Me.sptFull_Data.Panel2.ResumeLayout(False)
        CType(Me.sptFull_Data, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull_Data.ResumeLayout(False)
        Me.pnlTop2.ResumeLayout(False)
        Me.grpProjectColumns.ResumeLayout(False)
        CType(Me.dgvProjectColumns, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom2.ResumeLayout(False)
        Me.grpDistribution.ResumeLayout(False)
        Me.tctColumnDisplay.ResumeLayout(False)
        Me.tabDistribution.ResumeLayout(False)
        CType(Me.chtDistribution, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabHighValues.ResumeLayout(False)
        CType(Me.dgvHighestValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabLowValues.ResumeLayout(False)
        CType(Me.dgvLowestValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
