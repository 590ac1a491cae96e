Partial Class ctlDPPanel_CreateExperiment
    Inherits ctlDPPanel

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea2 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series_Train1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series_CV1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series_Test1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series_Train2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series_CV2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series_Test2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea3 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series5 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.tctCreateExperiment = New System.Windows.Forms.TabControl()
        Me.tabExperimentSettings = New System.Windows.Forms.TabPage()
        Me.sptFullMain = New System.Windows.Forms.SplitContainer()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.sptLeft = New System.Windows.Forms.SplitContainer()
        Me.pnlTopLeft = New System.Windows.Forms.Panel()
        Me.grpProcessingSelection = New ctlDPGroupBox()
        Me.grpListFilter = New ctlDPGroupBox()
        Me.cboPreprocessingLevel = New System.Windows.Forms.ComboBox()
        Me.lblPreprocessingLevel = New System.Windows.Forms.Label()
        Me.lblNeuralLevel = New System.Windows.Forms.Label()
        Me.cboNeuralLevel = New System.Windows.Forms.ComboBox()
        Me.lblTemporalLevel = New System.Windows.Forms.Label()
        Me.cboTemporalLevel = New System.Windows.Forms.ComboBox()
        Me.lblSearchSelected = New System.Windows.Forms.Label()
        Me.lblSearchList = New System.Windows.Forms.Label()
        Me.lblSearchTree = New ctlNDRolloverLabel()
        Me.lblNetworkCountLabel = New System.Windows.Forms.Label()
        Me.lblNetworkCountMax = New System.Windows.Forms.Label()
        Me.lblFunctionCountMax = New System.Windows.Forms.Label()
        Me.lblFunctionCountLabel = New System.Windows.Forms.Label()
        Me.btnProcessingSettings = New System.Windows.Forms.Button()
        Me.cboProcessingList = New System.Windows.Forms.ComboBox()
        Me.lblFunctionCount = New System.Windows.Forms.Label()
        Me.lblNetworkCount = New System.Windows.Forms.Label()
        Me.lblProcessingListRequriresUpdate = New System.Windows.Forms.Label()
        Me.pnlBottomLeft = New System.Windows.Forms.Panel()
        Me.grpExperimentActions = New ctlDPGroupBox()
        Me.cboAdjustExperiment = New System.Windows.Forms.ComboBox()
        Me.lblHaltExperiment = New System.Windows.Forms.Label()
        Me.cboHaltExperiment = New System.Windows.Forms.ComboBox()
        Me.lblAdjustExperiment = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.sptRight = New System.Windows.Forms.SplitContainer()
        Me.pnlTopRight = New System.Windows.Forms.Panel()
        Me.grpDataAllocation = New ctlDPGroupBox()
        Me.lblAllocationType = New System.Windows.Forms.Label()
        Me.prgCleaningProgress = New System.Windows.Forms.ProgressBar()
        Me.lblDataSequence = New System.Windows.Forms.Label()
        Me.lblProjectTotalRows = New System.Windows.Forms.Label()
        Me.lblDataAllocationPending = New System.Windows.Forms.Label()
        Me.lblSetAsideRows = New System.Windows.Forms.Label()
        Me.rdoCustomAllocation = New System.Windows.Forms.RadioButton()
        Me.lblProjectTotal = New System.Windows.Forms.Label()
        Me.btnAllocationSettings = New System.Windows.Forms.Button()
        Me.lblSetAside = New System.Windows.Forms.Label()
        Me.lblAllocationSliderMax = New System.Windows.Forms.Label()
        Me.lblExperimentTotal = New System.Windows.Forms.Label()
        Me.lblTotalRows = New System.Windows.Forms.Label()
        Me.lblAllocationSliderMin = New System.Windows.Forms.Label()
        Me.tbAllocationSlider = New System.Windows.Forms.TrackBar()
        Me.lblTestingPercent = New System.Windows.Forms.Label()
        Me.lblAllocationInfo = New System.Windows.Forms.Label()
        Me.cboCustomAllocation = New System.Windows.Forms.ComboBox()
        Me.lblCrossValPercent = New System.Windows.Forms.Label()
        Me.rdoDefaultAllocation = New System.Windows.Forms.RadioButton()
        Me.lblTrainingPercent = New System.Windows.Forms.Label()
        Me.lblCrossVal = New System.Windows.Forms.Label()
        Me.lblUnderline2 = New System.Windows.Forms.Label()
        Me.lblTraining = New System.Windows.Forms.Label()
        Me.lblTestingRows = New System.Windows.Forms.Label()
        Me.lblCrossValRows = New System.Windows.Forms.Label()
        Me.lblTrainingRows = New System.Windows.Forms.Label()
        Me.lblTesting = New System.Windows.Forms.Label()
        Me.lblUnderline = New System.Windows.Forms.Label()
        Me.chtSegmentationPieChart = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.chtLeaveNOutBarChart = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.pnlBottomRight = New System.Windows.Forms.Panel()
        Me.grpSeedExperiments = New ctlDPGroupBox()
        Me.clbSeedExperiments = New System.Windows.Forms.CheckedListBox()
        Me.tabExperimentData = New System.Windows.Forms.TabPage()
        Me.sptFull_Data = New System.Windows.Forms.SplitContainer()
        Me.pnlTop2 = New System.Windows.Forms.Panel()
        Me.grpExperimentColumns = New ctlDPGroupBox()
        Me.dgvExperimentColumns = New System.Windows.Forms.DataGridView()
        Me.pnlBottom2 = New System.Windows.Forms.Panel()
        Me.grpDistribution = New ctlDPGroupBox()
        Me.chtDistribution = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.txtExperimentName = New System.Windows.Forms.TextBox()
        Me.lblExperimentName = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnCreateExperiment = New System.Windows.Forms.Button()
        Me.tctCreateExperiment.SuspendLayout()
        Me.tabExperimentSettings.SuspendLayout()
        CType(Me.sptFullMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFullMain.Panel1.SuspendLayout()
        Me.sptFullMain.Panel2.SuspendLayout()
        Me.sptFullMain.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        CType(Me.sptLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptLeft.Panel1.SuspendLayout()
        Me.sptLeft.Panel2.SuspendLayout()
        Me.sptLeft.SuspendLayout()
        Me.pnlTopLeft.SuspendLayout()
        Me.grpProcessingSelection.SuspendLayout()
        Me.grpListFilter.SuspendLayout()
        Me.pnlBottomLeft.SuspendLayout()
        Me.grpExperimentActions.SuspendLayout()
        Me.pnlRight.SuspendLayout()
        CType(Me.sptRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptRight.Panel1.SuspendLayout()
        Me.sptRight.Panel2.SuspendLayout()
        Me.sptRight.SuspendLayout()
        Me.pnlTopRight.SuspendLayout()
        Me.grpDataAllocation.SuspendLayout()
        CType(Me.tbAllocationSlider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chtSegmentationPieChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chtLeaveNOutBarChart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottomRight.SuspendLayout()
        Me.grpSeedExperiments.SuspendLayout()
        Me.tabExperimentData.SuspendLayout()
        CType(Me.sptFull_Data, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull_Data.Panel1.SuspendLayout()
        Me.sptFull_Data.Panel2.SuspendLayout()
        Me.sptFull_Data.SuspendLayout()
        Me.pnlTop2.SuspendLayout()
        Me.grpExperimentColumns.SuspendLayout()
        CType(Me.dgvExperimentColumns, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom2.SuspendLayout()
        Me.grpDistribution.SuspendLayout()
        CType(Me.chtDistribution, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tctCreateExperiment
        '
        Me.tctCreateExperiment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tctCreateExperiment.Controls.Add(Me.tabExperimentSettings)
        Me.tctCreateExperiment.Controls.Add(Me.tabExperimentData)
        Me.tctCreateExperiment.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tctCreateExperiment.Location = New System.Drawing.Point(0, 0)
        Me.tctCreateExperiment.Name = "tctCreateExperiment"
        Me.tctCreateExperiment.SelectedIndex = 0
        Me.tctCreateExperiment.Size = New System.Drawing.Size(760, 468)
        Me.tctCreateExperiment.TabIndex = 1
        '
        'tabExperimentSettings
        '
        Me.tabExperimentSettings.BackColor = System.Drawing.Color.Transparent
        Me.tabExperimentSettings.Controls.Add(Me.sptFullMain)
        Me.tabExperimentSettings.Location = New System.Drawing.Point(4, 24)
        Me.tabExperimentSettings.Name = "tabExperimentSettings"
        Me.tabExperimentSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.tabExperimentSettings.Size = New System.Drawing.Size(752, 440)
        Me.tabExperimentSettings.TabIndex = 0
        Me.tabExperimentSettings.Text = "Experiment Settings"
        '
        'sptFullMain
        '
        Me.sptFullMain.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.sptFullMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptFullMain.Location = New System.Drawing.Point(3, 3)
        Me.sptFullMain.Name = "sptFullMain"
        '
        'sptFullMain.Panel1
        '
        Me.sptFullMain.Panel1.Controls.Add(Me.pnlLeft)
        Me.sptFullMain.Panel1MinSize = 370
        '
        'sptFullMain.Panel2
        '
        Me.sptFullMain.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.sptFullMain.Panel2.Controls.Add(Me.pnlRight)
        Me.sptFullMain.Panel2MinSize = 370
        Me.sptFullMain.Size = New System.Drawing.Size(746, 434)
        Me.sptFullMain.SplitterDistance = 370
        Me.sptFullMain.TabIndex = 0
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.sptLeft)
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlLeft.Name = "pnlLeft"
        Me.pnlLeft.Size = New System.Drawing.Size(370, 434)
        Me.pnlLeft.TabIndex = 0
        '
        'sptLeft
        '
        Me.sptLeft.BackColor = System.Drawing.Color.Transparent
        Me.sptLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptLeft.Location = New System.Drawing.Point(0, 0)
        Me.sptLeft.Name = "sptLeft"
        Me.sptLeft.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptLeft.Panel1
        '
        Me.sptLeft.Panel1.Controls.Add(Me.pnlTopLeft)
        Me.sptLeft.Panel1MinSize = 275
        '
        'sptLeft.Panel2
        '
        Me.sptLeft.Panel2.Controls.Add(Me.pnlBottomLeft)
        Me.sptLeft.Panel2MinSize = 115
        Me.sptLeft.Size = New System.Drawing.Size(370, 434)
        Me.sptLeft.SplitterDistance = 315
        Me.sptLeft.TabIndex = 0
        '
        'pnlTopLeft
        '
        Me.pnlTopLeft.Controls.Add(Me.grpProcessingSelection)
        Me.pnlTopLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeft.Name = "pnlTopLeft"
        Me.pnlTopLeft.Size = New System.Drawing.Size(370, 315)
        Me.pnlTopLeft.TabIndex = 0
        '
        'grpProcessingSelection
        '
        Me.grpProcessingSelection.Controls.Add(Me.grpListFilter)
        Me.grpProcessingSelection.Controls.Add(Me.lblSearchSelected)
        Me.grpProcessingSelection.Controls.Add(Me.lblSearchList)
        Me.grpProcessingSelection.Controls.Add(Me.lblSearchTree)
        Me.grpProcessingSelection.Controls.Add(Me.lblNetworkCountLabel)
        Me.grpProcessingSelection.Controls.Add(Me.lblNetworkCountMax)
        Me.grpProcessingSelection.Controls.Add(Me.lblFunctionCountMax)
        Me.grpProcessingSelection.Controls.Add(Me.lblFunctionCountLabel)
        Me.grpProcessingSelection.Controls.Add(Me.btnProcessingSettings)
        Me.grpProcessingSelection.Controls.Add(Me.cboProcessingList)
        Me.grpProcessingSelection.Controls.Add(Me.lblFunctionCount)
        Me.grpProcessingSelection.Controls.Add(Me.lblNetworkCount)
        Me.grpProcessingSelection.Controls.Add(Me.lblProcessingListRequriresUpdate)
        Me.grpProcessingSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProcessingSelection.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProcessingSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpProcessingSelection.ForeColor2 = System.Drawing.Color.Empty
        Me.grpProcessingSelection.Location = New System.Drawing.Point(0, 0)
        Me.grpProcessingSelection.Name = "grpProcessingSelection"
        Me.grpProcessingSelection.Size = New System.Drawing.Size(370, 315)
        Me.grpProcessingSelection.TabIndex = 2
        Me.grpProcessingSelection.TabStop = False
        Me.grpProcessingSelection.Text = "1. How should this experiment search for results?"
        Me.grpProcessingSelection.Text2 = ""
        '
        'grpListFilter
        '
        Me.grpListFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpListFilter.Controls.Add(Me.cboPreprocessingLevel)
        Me.grpListFilter.Controls.Add(Me.lblPreprocessingLevel)
        Me.grpListFilter.Controls.Add(Me.lblNeuralLevel)
        Me.grpListFilter.Controls.Add(Me.cboNeuralLevel)
        Me.grpListFilter.Controls.Add(Me.lblTemporalLevel)
        Me.grpListFilter.Controls.Add(Me.cboTemporalLevel)
        Me.grpListFilter.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpListFilter.ForeColor2 = System.Drawing.Color.Empty
        Me.grpListFilter.Location = New System.Drawing.Point(9, 157)
        Me.grpListFilter.Name = "grpListFilter"
        Me.grpListFilter.Size = New System.Drawing.Size(354, 108)
        Me.grpListFilter.TabIndex = 50
        Me.grpListFilter.TabStop = False
        Me.grpListFilter.Text = "How should this processing list be filtered?"
        Me.grpListFilter.Text2 = ""
        '
        'cboPreprocessingLevel
        '
        Me.cboPreprocessingLevel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboPreprocessingLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPreprocessingLevel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboPreprocessingLevel.FormattingEnabled = True
        Me.cboPreprocessingLevel.Location = New System.Drawing.Point(131, 24)
        Me.cboPreprocessingLevel.Name = "cboPreprocessingLevel"
        Me.cboPreprocessingLevel.Size = New System.Drawing.Size(217, 21)
        Me.cboPreprocessingLevel.TabIndex = 26
        '
        'lblPreprocessingLevel
        '
        Me.lblPreprocessingLevel.AutoSize = True
        Me.lblPreprocessingLevel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPreprocessingLevel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPreprocessingLevel.Location = New System.Drawing.Point(6, 27)
        Me.lblPreprocessingLevel.Name = "lblPreprocessingLevel"
        Me.lblPreprocessingLevel.Size = New System.Drawing.Size(82, 13)
        Me.lblPreprocessingLevel.TabIndex = 0
        Me.lblPreprocessingLevel.Text = "Preprocessing:"
        '
        'lblNeuralLevel
        '
        Me.lblNeuralLevel.AutoSize = True
        Me.lblNeuralLevel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNeuralLevel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNeuralLevel.Location = New System.Drawing.Point(6, 54)
        Me.lblNeuralLevel.Name = "lblNeuralLevel"
        Me.lblNeuralLevel.Size = New System.Drawing.Size(96, 13)
        Me.lblNeuralLevel.TabIndex = 1
        Me.lblNeuralLevel.Text = "Neural Networks:"
        '
        'cboNeuralLevel
        '
        Me.cboNeuralLevel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboNeuralLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNeuralLevel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboNeuralLevel.FormattingEnabled = True
        Me.cboNeuralLevel.Location = New System.Drawing.Point(131, 51)
        Me.cboNeuralLevel.Name = "cboNeuralLevel"
        Me.cboNeuralLevel.Size = New System.Drawing.Size(217, 21)
        Me.cboNeuralLevel.TabIndex = 28
        '
        'lblTemporalLevel
        '
        Me.lblTemporalLevel.AutoSize = True
        Me.lblTemporalLevel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTemporalLevel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTemporalLevel.Location = New System.Drawing.Point(6, 80)
        Me.lblTemporalLevel.Name = "lblTemporalLevel"
        Me.lblTemporalLevel.Size = New System.Drawing.Size(115, 13)
        Me.lblTemporalLevel.TabIndex = 34
        Me.lblTemporalLevel.Text = "Temporal Processing:"
        '
        'cboTemporalLevel
        '
        Me.cboTemporalLevel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboTemporalLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTemporalLevel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboTemporalLevel.FormattingEnabled = True
        Me.cboTemporalLevel.Location = New System.Drawing.Point(131, 77)
        Me.cboTemporalLevel.Name = "cboTemporalLevel"
        Me.cboTemporalLevel.Size = New System.Drawing.Size(217, 21)
        Me.cboTemporalLevel.TabIndex = 35
        '
        'lblSearchSelected
        '
        Me.lblSearchSelected.AutoSize = True
        Me.lblSearchSelected.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearchSelected.Location = New System.Drawing.Point(6, 35)
        Me.lblSearchSelected.Name = "lblSearchSelected"
        Me.lblSearchSelected.Size = New System.Drawing.Size(114, 15)
        Me.lblSearchSelected.TabIndex = 49
        Me.lblSearchSelected.Text = "Selected Processing:"
        '
        'lblSearchList
        '
        Me.lblSearchList.AutoSize = True
        Me.lblSearchList.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearchList.Location = New System.Drawing.Point(5, 101)
        Me.lblSearchList.Name = "lblSearchList"
        Me.lblSearchList.Size = New System.Drawing.Size(129, 15)
        Me.lblSearchList.TabIndex = 47
        Me.lblSearchList.Text = "Use this processing list:"
        '
        'lblSearchTree
        '
        Me.lblSearchTree.AutoSize = True
        Me.lblSearchTree.ChangeColorOnRollover = False
        Me.lblSearchTree.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearchTree.ForeColor = System.Drawing.Color.Blue
        Me.lblSearchTree.ForeColorRollover = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.lblSearchTree.Location = New System.Drawing.Point(32, 62)
        Me.lblSearchTree.Name = "lblSearchTree"
        Me.lblSearchTree.Size = New System.Drawing.Size(93, 13)
        Me.lblSearchTree.TabIndex = 45
        Me.lblSearchTree.Text = "View Search Tree"
        '
        'lblNetworkCountLabel
        '
        Me.lblNetworkCountLabel.AutoSize = True
        Me.lblNetworkCountLabel.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNetworkCountLabel.Location = New System.Drawing.Point(256, 78)
        Me.lblNetworkCountLabel.Name = "lblNetworkCountLabel"
        Me.lblNetworkCountLabel.Size = New System.Drawing.Size(56, 13)
        Me.lblNetworkCountLabel.TabIndex = 44
        Me.lblNetworkCountLabel.Text = "Networks"
        '
        'lblNetworkCountMax
        '
        Me.lblNetworkCountMax.AutoSize = True
        Me.lblNetworkCountMax.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNetworkCountMax.Location = New System.Drawing.Point(280, 56)
        Me.lblNetworkCountMax.Name = "lblNetworkCountMax"
        Me.lblNetworkCountMax.Size = New System.Drawing.Size(34, 21)
        Me.lblNetworkCountMax.TabIndex = 43
        Me.lblNetworkCountMax.Text = "/50"
        '
        'lblFunctionCountMax
        '
        Me.lblFunctionCountMax.AutoSize = True
        Me.lblFunctionCountMax.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFunctionCountMax.Location = New System.Drawing.Point(197, 56)
        Me.lblFunctionCountMax.Name = "lblFunctionCountMax"
        Me.lblFunctionCountMax.Size = New System.Drawing.Size(34, 21)
        Me.lblFunctionCountMax.TabIndex = 42
        Me.lblFunctionCountMax.Text = "/50"
        '
        'lblFunctionCountLabel
        '
        Me.lblFunctionCountLabel.AutoSize = True
        Me.lblFunctionCountLabel.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFunctionCountLabel.Location = New System.Drawing.Point(170, 78)
        Me.lblFunctionCountLabel.Name = "lblFunctionCountLabel"
        Me.lblFunctionCountLabel.Size = New System.Drawing.Size(58, 13)
        Me.lblFunctionCountLabel.TabIndex = 41
        Me.lblFunctionCountLabel.Text = "Functions"
        '
        'btnProcessingSettings
        '
        Me.btnProcessingSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProcessingSettings.Image = Global.My.Resources.Resources.graySettings
        Me.btnProcessingSettings.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnProcessingSettings.Location = New System.Drawing.Point(325, 111)
        Me.btnProcessingSettings.Name = "btnProcessingSettings"
        Me.btnProcessingSettings.Size = New System.Drawing.Size(40, 32)
        Me.btnProcessingSettings.TabIndex = 25
        Me.btnProcessingSettings.UseVisualStyleBackColor = True
        '
        'cboProcessingList
        '
        Me.cboProcessingList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboProcessingList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProcessingList.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboProcessingList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cboProcessingList.FormattingEnabled = True
        Me.cboProcessingList.Location = New System.Drawing.Point(9, 121)
        Me.cboProcessingList.Name = "cboProcessingList"
        Me.cboProcessingList.Size = New System.Drawing.Size(310, 21)
        Me.cboProcessingList.TabIndex = 7
        '
        'lblFunctionCount
        '
        Me.lblFunctionCount.Font = New System.Drawing.Font("Segoe UI", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFunctionCount.Location = New System.Drawing.Point(143, 37)
        Me.lblFunctionCount.Name = "lblFunctionCount"
        Me.lblFunctionCount.Size = New System.Drawing.Size(65, 45)
        Me.lblFunctionCount.TabIndex = 38
        Me.lblFunctionCount.Text = "17"
        Me.lblFunctionCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblNetworkCount
        '
        Me.lblNetworkCount.Font = New System.Drawing.Font("Segoe UI", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNetworkCount.Location = New System.Drawing.Point(226, 37)
        Me.lblNetworkCount.Name = "lblNetworkCount"
        Me.lblNetworkCount.Size = New System.Drawing.Size(65, 45)
        Me.lblNetworkCount.TabIndex = 40
        Me.lblNetworkCount.Text = "6"
        Me.lblNetworkCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblProcessingListRequriresUpdate
        '
        Me.lblProcessingListRequriresUpdate.AutoSize = True
        Me.lblProcessingListRequriresUpdate.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.lblProcessingListRequriresUpdate.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProcessingListRequriresUpdate.ForeColor = System.Drawing.Color.OrangeRed
        Me.lblProcessingListRequriresUpdate.Location = New System.Drawing.Point(173, 62)
        Me.lblProcessingListRequriresUpdate.Name = "lblProcessingListRequriresUpdate"
        Me.lblProcessingListRequriresUpdate.Size = New System.Drawing.Size(122, 13)
        Me.lblProcessingListRequriresUpdate.TabIndex = 46
        Me.lblProcessingListRequriresUpdate.Text = "Search Tree Initializing"
        Me.lblProcessingListRequriresUpdate.Visible = False
        '
        'pnlBottomLeft
        '
        Me.pnlBottomLeft.Controls.Add(Me.grpExperimentActions)
        Me.pnlBottomLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomLeft.Name = "pnlBottomLeft"
        Me.pnlBottomLeft.Size = New System.Drawing.Size(370, 115)
        Me.pnlBottomLeft.TabIndex = 0
        '
        'grpExperimentActions
        '
        Me.grpExperimentActions.Controls.Add(Me.cboAdjustExperiment)
        Me.grpExperimentActions.Controls.Add(Me.lblHaltExperiment)
        Me.grpExperimentActions.Controls.Add(Me.cboHaltExperiment)
        Me.grpExperimentActions.Controls.Add(Me.lblAdjustExperiment)
        Me.grpExperimentActions.Controls.Add(Me.lblEmail)
        Me.grpExperimentActions.Controls.Add(Me.txtEmail)
        Me.grpExperimentActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpExperimentActions.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpExperimentActions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpExperimentActions.ForeColor2 = System.Drawing.Color.Empty
        Me.grpExperimentActions.Location = New System.Drawing.Point(0, 0)
        Me.grpExperimentActions.Name = "grpExperimentActions"
        Me.grpExperimentActions.Size = New System.Drawing.Size(370, 115)
        Me.grpExperimentActions.TabIndex = 3
        Me.grpExperimentActions.TabStop = False
        Me.grpExperimentActions.Text = "3. When should this experiment adjust or halt?"
        Me.grpExperimentActions.Text2 = ""
        '
        'cboAdjustExperiment
        '
        Me.cboAdjustExperiment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAdjustExperiment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdjustExperiment.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAdjustExperiment.FormattingEnabled = True
        Me.cboAdjustExperiment.Location = New System.Drawing.Point(177, 24)
        Me.cboAdjustExperiment.Name = "cboAdjustExperiment"
        Me.cboAdjustExperiment.Size = New System.Drawing.Size(187, 21)
        Me.cboAdjustExperiment.TabIndex = 30
        '
        'lblHaltExperiment
        '
        Me.lblHaltExperiment.AutoSize = True
        Me.lblHaltExperiment.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHaltExperiment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHaltExperiment.Location = New System.Drawing.Point(6, 54)
        Me.lblHaltExperiment.Name = "lblHaltExperiment"
        Me.lblHaltExperiment.Size = New System.Drawing.Size(161, 13)
        Me.lblHaltExperiment.TabIndex = 29
        Me.lblHaltExperiment.Text = "Halt Search On Potential Best:"
        '
        'cboHaltExperiment
        '
        Me.cboHaltExperiment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboHaltExperiment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHaltExperiment.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboHaltExperiment.FormattingEnabled = True
        Me.cboHaltExperiment.Location = New System.Drawing.Point(177, 51)
        Me.cboHaltExperiment.Name = "cboHaltExperiment"
        Me.cboHaltExperiment.Size = New System.Drawing.Size(187, 21)
        Me.cboHaltExperiment.TabIndex = 28
        '
        'lblAdjustExperiment
        '
        Me.lblAdjustExperiment.AutoSize = True
        Me.lblAdjustExperiment.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdjustExperiment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAdjustExperiment.Location = New System.Drawing.Point(6, 27)
        Me.lblAdjustExperiment.Name = "lblAdjustExperiment"
        Me.lblAdjustExperiment.Size = New System.Drawing.Size(160, 13)
        Me.lblAdjustExperiment.TabIndex = 27
        Me.lblAdjustExperiment.Text = "Adjust Search During Plateau:"
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEmail.Location = New System.Drawing.Point(6, 81)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(105, 13)
        Me.lblEmail.TabIndex = 9
        Me.lblEmail.Text = "Notification E-mail:"
        '
        'txtEmail
        '
        Me.txtEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEmail.Location = New System.Drawing.Point(140, 78)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(224, 22)
        Me.txtEmail.TabIndex = 8
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.sptRight)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(372, 434)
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
        Me.sptRight.Panel1MinSize = 315
        '
        'sptRight.Panel2
        '
        Me.sptRight.Panel2.Controls.Add(Me.pnlBottomRight)
        Me.sptRight.Panel2MinSize = 60
        Me.sptRight.Size = New System.Drawing.Size(372, 434)
        Me.sptRight.SplitterDistance = 315
        Me.sptRight.TabIndex = 0
        '
        'pnlTopRight
        '
        Me.pnlTopRight.Controls.Add(Me.grpDataAllocation)
        Me.pnlTopRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopRight.Name = "pnlTopRight"
        Me.pnlTopRight.Size = New System.Drawing.Size(372, 315)
        Me.pnlTopRight.TabIndex = 0
        '
        'grpDataAllocation
        '
        Me.grpDataAllocation.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.grpDataAllocation.Controls.Add(Me.lblAllocationType)
        Me.grpDataAllocation.Controls.Add(Me.prgCleaningProgress)
        Me.grpDataAllocation.Controls.Add(Me.lblDataSequence)
        Me.grpDataAllocation.Controls.Add(Me.lblProjectTotalRows)
        Me.grpDataAllocation.Controls.Add(Me.lblDataAllocationPending)
        Me.grpDataAllocation.Controls.Add(Me.lblSetAsideRows)
        Me.grpDataAllocation.Controls.Add(Me.rdoCustomAllocation)
        Me.grpDataAllocation.Controls.Add(Me.lblProjectTotal)
        Me.grpDataAllocation.Controls.Add(Me.btnAllocationSettings)
        Me.grpDataAllocation.Controls.Add(Me.lblSetAside)
        Me.grpDataAllocation.Controls.Add(Me.lblAllocationSliderMax)
        Me.grpDataAllocation.Controls.Add(Me.lblExperimentTotal)
        Me.grpDataAllocation.Controls.Add(Me.lblTotalRows)
        Me.grpDataAllocation.Controls.Add(Me.lblAllocationSliderMin)
        Me.grpDataAllocation.Controls.Add(Me.tbAllocationSlider)
        Me.grpDataAllocation.Controls.Add(Me.lblTestingPercent)
        Me.grpDataAllocation.Controls.Add(Me.lblAllocationInfo)
        Me.grpDataAllocation.Controls.Add(Me.cboCustomAllocation)
        Me.grpDataAllocation.Controls.Add(Me.lblCrossValPercent)
        Me.grpDataAllocation.Controls.Add(Me.rdoDefaultAllocation)
        Me.grpDataAllocation.Controls.Add(Me.lblTrainingPercent)
        Me.grpDataAllocation.Controls.Add(Me.lblCrossVal)
        Me.grpDataAllocation.Controls.Add(Me.lblUnderline2)
        Me.grpDataAllocation.Controls.Add(Me.lblTraining)
        Me.grpDataAllocation.Controls.Add(Me.lblTestingRows)
        Me.grpDataAllocation.Controls.Add(Me.lblCrossValRows)
        Me.grpDataAllocation.Controls.Add(Me.lblTrainingRows)
        Me.grpDataAllocation.Controls.Add(Me.lblTesting)
        Me.grpDataAllocation.Controls.Add(Me.lblUnderline)
        Me.grpDataAllocation.Controls.Add(Me.chtSegmentationPieChart)
        Me.grpDataAllocation.Controls.Add(Me.chtLeaveNOutBarChart)
        Me.grpDataAllocation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDataAllocation.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDataAllocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDataAllocation.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDataAllocation.Location = New System.Drawing.Point(0, 0)
        Me.grpDataAllocation.Name = "grpDataAllocation"
        Me.grpDataAllocation.Size = New System.Drawing.Size(372, 315)
        Me.grpDataAllocation.TabIndex = 3
        Me.grpDataAllocation.TabStop = False
        Me.grpDataAllocation.Text = "2. How should the data be allocated for optimization?"
        Me.grpDataAllocation.Text2 = ""
        '
        'lblAllocationType
        '
        Me.lblAllocationType.AutoSize = True
        Me.lblAllocationType.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllocationType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAllocationType.Location = New System.Drawing.Point(172, 24)
        Me.lblAllocationType.Name = "lblAllocationType"
        Me.lblAllocationType.Size = New System.Drawing.Size(117, 19)
        Me.lblAllocationType.TabIndex = 39
        Me.lblAllocationType.Text = "Standard Training"
        '
        'prgCleaningProgress
        '
        Me.prgCleaningProgress.Location = New System.Drawing.Point(177, 162)
        Me.prgCleaningProgress.Name = "prgCleaningProgress"
        Me.prgCleaningProgress.Size = New System.Drawing.Size(162, 16)
        Me.prgCleaningProgress.TabIndex = 37
        Me.prgCleaningProgress.Visible = False
        '
        'lblDataSequence
        '
        Me.lblDataSequence.AutoSize = True
        Me.lblDataSequence.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDataSequence.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDataSequence.Location = New System.Drawing.Point(173, 60)
        Me.lblDataSequence.Name = "lblDataSequence"
        Me.lblDataSequence.Size = New System.Drawing.Size(144, 13)
        Me.lblDataSequence.TabIndex = 36
        Me.lblDataSequence.Text = "Data sequence description"
        '
        'lblProjectTotalRows
        '
        Me.lblProjectTotalRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProjectTotalRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProjectTotalRows.Location = New System.Drawing.Point(281, 163)
        Me.lblProjectTotalRows.Name = "lblProjectTotalRows"
        Me.lblProjectTotalRows.Size = New System.Drawing.Size(76, 15)
        Me.lblProjectTotalRows.TabIndex = 33
        Me.lblProjectTotalRows.Text = "1000 rows"
        Me.lblProjectTotalRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblDataAllocationPending
        '
        Me.lblDataAllocationPending.AutoSize = True
        Me.lblDataAllocationPending.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.lblDataAllocationPending.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDataAllocationPending.ForeColor = System.Drawing.Color.OrangeRed
        Me.lblDataAllocationPending.Location = New System.Drawing.Point(174, 144)
        Me.lblDataAllocationPending.Name = "lblDataAllocationPending"
        Me.lblDataAllocationPending.Size = New System.Drawing.Size(165, 13)
        Me.lblDataAllocationPending.TabIndex = 34
        Me.lblDataAllocationPending.Text = "Row Counts Pending Cleaning"
        Me.lblDataAllocationPending.Visible = False
        '
        'lblSetAsideRows
        '
        Me.lblSetAsideRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSetAsideRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSetAsideRows.Location = New System.Drawing.Point(281, 144)
        Me.lblSetAsideRows.Name = "lblSetAsideRows"
        Me.lblSetAsideRows.Size = New System.Drawing.Size(76, 15)
        Me.lblSetAsideRows.TabIndex = 32
        Me.lblSetAsideRows.Text = "1000 rows"
        Me.lblSetAsideRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'rdoCustomAllocation
        '
        Me.rdoCustomAllocation.AutoSize = True
        Me.rdoCustomAllocation.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoCustomAllocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdoCustomAllocation.Location = New System.Drawing.Point(13, 258)
        Me.rdoCustomAllocation.Name = "rdoCustomAllocation"
        Me.rdoCustomAllocation.Size = New System.Drawing.Size(194, 17)
        Me.rdoCustomAllocation.TabIndex = 8
        Me.rdoCustomAllocation.Text = "Or, use a custom data allocation:"
        Me.rdoCustomAllocation.UseVisualStyleBackColor = True
        '
        'lblProjectTotal
        '
        Me.lblProjectTotal.AutoSize = True
        Me.lblProjectTotal.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProjectTotal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProjectTotal.Location = New System.Drawing.Point(173, 163)
        Me.lblProjectTotal.Name = "lblProjectTotal"
        Me.lblProjectTotal.Size = New System.Drawing.Size(73, 13)
        Me.lblProjectTotal.TabIndex = 31
        Me.lblProjectTotal.Text = "Project Total:"
        '
        'btnAllocationSettings
        '
        Me.btnAllocationSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAllocationSettings.Image = Global.My.Resources.Resources.graySettings
        Me.btnAllocationSettings.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAllocationSettings.Location = New System.Drawing.Point(326, 273)
        Me.btnAllocationSettings.Name = "btnAllocationSettings"
        Me.btnAllocationSettings.Size = New System.Drawing.Size(40, 32)
        Me.btnAllocationSettings.TabIndex = 25
        Me.btnAllocationSettings.UseVisualStyleBackColor = True
        '
        'lblSetAside
        '
        Me.lblSetAside.AutoSize = True
        Me.lblSetAside.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSetAside.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSetAside.Location = New System.Drawing.Point(173, 144)
        Me.lblSetAside.Name = "lblSetAside"
        Me.lblSetAside.Size = New System.Drawing.Size(96, 13)
        Me.lblSetAside.TabIndex = 29
        Me.lblSetAside.Text = "Project Set-Aside:"
        '
        'lblAllocationSliderMax
        '
        Me.lblAllocationSliderMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAllocationSliderMax.AutoSize = True
        Me.lblAllocationSliderMax.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllocationSliderMax.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAllocationSliderMax.Location = New System.Drawing.Point(249, 208)
        Me.lblAllocationSliderMax.Name = "lblAllocationSliderMax"
        Me.lblAllocationSliderMax.Size = New System.Drawing.Size(96, 13)
        Me.lblAllocationSliderMax.TabIndex = 17
        Me.lblAllocationSliderMax.Text = "Full Optimization"
        '
        'lblExperimentTotal
        '
        Me.lblExperimentTotal.AutoSize = True
        Me.lblExperimentTotal.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExperimentTotal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExperimentTotal.Location = New System.Drawing.Point(173, 129)
        Me.lblExperimentTotal.Name = "lblExperimentTotal"
        Me.lblExperimentTotal.Size = New System.Drawing.Size(95, 13)
        Me.lblExperimentTotal.TabIndex = 17
        Me.lblExperimentTotal.Text = "Experiment Total:"
        '
        'lblTotalRows
        '
        Me.lblTotalRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTotalRows.Location = New System.Drawing.Point(281, 129)
        Me.lblTotalRows.Name = "lblTotalRows"
        Me.lblTotalRows.Size = New System.Drawing.Size(76, 15)
        Me.lblTotalRows.TabIndex = 15
        Me.lblTotalRows.Text = "1000 rows"
        Me.lblTotalRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAllocationSliderMin
        '
        Me.lblAllocationSliderMin.AutoSize = True
        Me.lblAllocationSliderMin.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllocationSliderMin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAllocationSliderMin.Location = New System.Drawing.Point(29, 208)
        Me.lblAllocationSliderMin.Name = "lblAllocationSliderMin"
        Me.lblAllocationSliderMin.Size = New System.Drawing.Size(99, 13)
        Me.lblAllocationSliderMin.TabIndex = 16
        Me.lblAllocationSliderMin.Text = "Quick Exploration"
        '
        'tbAllocationSlider
        '
        Me.tbAllocationSlider.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbAllocationSlider.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tbAllocationSlider.Location = New System.Drawing.Point(62, 220)
        Me.tbAllocationSlider.Maximum = 5
        Me.tbAllocationSlider.Minimum = 1
        Me.tbAllocationSlider.Name = "tbAllocationSlider"
        Me.tbAllocationSlider.Size = New System.Drawing.Size(246, 45)
        Me.tbAllocationSlider.TabIndex = 14
        Me.tbAllocationSlider.Tag = ""
        Me.tbAllocationSlider.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbAllocationSlider.Value = 3
        '
        'lblTestingPercent
        '
        Me.lblTestingPercent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTestingPercent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTestingPercent.Location = New System.Drawing.Point(239, 110)
        Me.lblTestingPercent.Name = "lblTestingPercent"
        Me.lblTestingPercent.Size = New System.Drawing.Size(40, 15)
        Me.lblTestingPercent.TabIndex = 12
        Me.lblTestingPercent.Text = "33.3%"
        Me.lblTestingPercent.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAllocationInfo
        '
        Me.lblAllocationInfo.AutoSize = True
        Me.lblAllocationInfo.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllocationInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAllocationInfo.Location = New System.Drawing.Point(173, 46)
        Me.lblAllocationInfo.Name = "lblAllocationInfo"
        Me.lblAllocationInfo.Size = New System.Drawing.Size(146, 13)
        Me.lblAllocationInfo.TabIndex = 14
        Me.lblAllocationInfo.Text = "Data allocation description"
        '
        'cboCustomAllocation
        '
        Me.cboCustomAllocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboCustomAllocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCustomAllocation.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboCustomAllocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cboCustomAllocation.FormattingEnabled = True
        Me.cboCustomAllocation.Location = New System.Drawing.Point(32, 281)
        Me.cboCustomAllocation.Name = "cboCustomAllocation"
        Me.cboCustomAllocation.Size = New System.Drawing.Size(285, 21)
        Me.cboCustomAllocation.TabIndex = 9
        '
        'lblCrossValPercent
        '
        Me.lblCrossValPercent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCrossValPercent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCrossValPercent.Location = New System.Drawing.Point(239, 95)
        Me.lblCrossValPercent.Name = "lblCrossValPercent"
        Me.lblCrossValPercent.Size = New System.Drawing.Size(40, 15)
        Me.lblCrossValPercent.TabIndex = 11
        Me.lblCrossValPercent.Text = "33.3%"
        Me.lblCrossValPercent.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'rdoDefaultAllocation
        '
        Me.rdoDefaultAllocation.AutoSize = True
        Me.rdoDefaultAllocation.Checked = True
        Me.rdoDefaultAllocation.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoDefaultAllocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdoDefaultAllocation.Location = New System.Drawing.Point(13, 185)
        Me.rdoDefaultAllocation.Name = "rdoDefaultAllocation"
        Me.rdoDefaultAllocation.Size = New System.Drawing.Size(245, 17)
        Me.rdoDefaultAllocation.TabIndex = 1
        Me.rdoDefaultAllocation.TabStop = True
        Me.rdoDefaultAllocation.Text = "Use a default data allocation designed for:"
        Me.rdoDefaultAllocation.UseVisualStyleBackColor = True
        '
        'lblTrainingPercent
        '
        Me.lblTrainingPercent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrainingPercent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTrainingPercent.Location = New System.Drawing.Point(239, 80)
        Me.lblTrainingPercent.Name = "lblTrainingPercent"
        Me.lblTrainingPercent.Size = New System.Drawing.Size(40, 15)
        Me.lblTrainingPercent.TabIndex = 10
        Me.lblTrainingPercent.Text = "33.3%"
        Me.lblTrainingPercent.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCrossVal
        '
        Me.lblCrossVal.AutoSize = True
        Me.lblCrossVal.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCrossVal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCrossVal.Location = New System.Drawing.Point(173, 95)
        Me.lblCrossVal.Name = "lblCrossVal"
        Me.lblCrossVal.Size = New System.Drawing.Size(63, 13)
        Me.lblCrossVal.TabIndex = 1
        Me.lblCrossVal.Text = "Validation:"
        '
        'lblUnderline2
        '
        Me.lblUnderline2.AutoSize = True
        Me.lblUnderline2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnderline2.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblUnderline2.Location = New System.Drawing.Point(173, 148)
        Me.lblUnderline2.Name = "lblUnderline2"
        Me.lblUnderline2.Size = New System.Drawing.Size(184, 13)
        Me.lblUnderline2.TabIndex = 30
        Me.lblUnderline2.Text = "                                                           "
        '
        'lblTraining
        '
        Me.lblTraining.AutoSize = True
        Me.lblTraining.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTraining.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTraining.Location = New System.Drawing.Point(173, 80)
        Me.lblTraining.Name = "lblTraining"
        Me.lblTraining.Size = New System.Drawing.Size(52, 13)
        Me.lblTraining.TabIndex = 0
        Me.lblTraining.Text = "Training:"
        '
        'lblTestingRows
        '
        Me.lblTestingRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTestingRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTestingRows.Location = New System.Drawing.Point(281, 110)
        Me.lblTestingRows.Name = "lblTestingRows"
        Me.lblTestingRows.Size = New System.Drawing.Size(76, 15)
        Me.lblTestingRows.TabIndex = 9
        Me.lblTestingRows.Text = "1000 rows"
        Me.lblTestingRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCrossValRows
        '
        Me.lblCrossValRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCrossValRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCrossValRows.Location = New System.Drawing.Point(281, 95)
        Me.lblCrossValRows.Name = "lblCrossValRows"
        Me.lblCrossValRows.Size = New System.Drawing.Size(76, 15)
        Me.lblCrossValRows.TabIndex = 8
        Me.lblCrossValRows.Text = "1000 rows"
        Me.lblCrossValRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTrainingRows
        '
        Me.lblTrainingRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrainingRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTrainingRows.Location = New System.Drawing.Point(281, 80)
        Me.lblTrainingRows.Name = "lblTrainingRows"
        Me.lblTrainingRows.Size = New System.Drawing.Size(76, 15)
        Me.lblTrainingRows.TabIndex = 7
        Me.lblTrainingRows.Text = "1000 rows"
        Me.lblTrainingRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTesting
        '
        Me.lblTesting.AutoSize = True
        Me.lblTesting.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTesting.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTesting.Location = New System.Drawing.Point(173, 110)
        Me.lblTesting.Name = "lblTesting"
        Me.lblTesting.Size = New System.Drawing.Size(53, 13)
        Me.lblTesting.TabIndex = 2
        Me.lblTesting.Text = "Evaluate:"
        '
        'lblUnderline
        '
        Me.lblUnderline.AutoSize = True
        Me.lblUnderline.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnderline.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblUnderline.Location = New System.Drawing.Point(174, 114)
        Me.lblUnderline.Name = "lblUnderline"
        Me.lblUnderline.Size = New System.Drawing.Size(184, 13)
        Me.lblUnderline.TabIndex = 28
        Me.lblUnderline.Text = "                                                           "
        '
        'chtSegmentationPieChart
        '
        Me.chtSegmentationPieChart.BorderlineColor = System.Drawing.Color.Black
        Me.chtSegmentationPieChart.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtSegmentationPieChart.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea1.Name = "ChartArea1"
        Me.chtSegmentationPieChart.ChartAreas.Add(ChartArea1)
        Me.chtSegmentationPieChart.Location = New System.Drawing.Point(6, 24)
        Me.chtSegmentationPieChart.Name = "chtSegmentationPieChart"
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie
        Series1.Name = "Series1"
        Me.chtSegmentationPieChart.Series.Add(Series1)
        Me.chtSegmentationPieChart.Size = New System.Drawing.Size(161, 155)
        Me.chtSegmentationPieChart.TabIndex = 5
        Me.chtSegmentationPieChart.Text = "Chart1"
        '
        'chtLeaveNOutBarChart
        '
        Me.chtLeaveNOutBarChart.BorderlineColor = System.Drawing.Color.Black
        Me.chtLeaveNOutBarChart.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtLeaveNOutBarChart.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea2.Area3DStyle.PointDepth = 50
        ChartArea2.Area3DStyle.WallWidth = 0
        ChartArea2.AxisX.Enabled = System.Windows.Forms.DataVisualization.Charting.AxisEnabled.[False]
        ChartArea2.AxisY.Enabled = System.Windows.Forms.DataVisualization.Charting.AxisEnabled.[False]
        ChartArea2.Name = "ChartArea1"
        Me.chtLeaveNOutBarChart.ChartAreas.Add(ChartArea2)
        Me.chtLeaveNOutBarChart.Location = New System.Drawing.Point(6, 24)
        Me.chtLeaveNOutBarChart.Name = "chtLeaveNOutBarChart"
        Series_Train1.ChartArea = "ChartArea1"
        Series_Train1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series_Train1.Color = System.Drawing.Color.FromArgb(CType(CType(65, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(240, Byte), Integer))
        Series_Train1.CustomProperties = "PieStartAngle=180"
        Series_Train1.Name = "Series_Train1"
        Series_CV1.ChartArea = "ChartArea1"
        Series_CV1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series_CV1.Color = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(65, Byte), Integer))
        Series_CV1.Name = "Series_CV1"
        Series_Test1.ChartArea = "ChartArea1"
        Series_Test1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series_Test1.Color = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(10, Byte), Integer))
        Series_Test1.Name = "Series_Test1"
        Series_Train2.ChartArea = "ChartArea1"
        Series_Train2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series_Train2.Color = System.Drawing.Color.FromArgb(CType(CType(65, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(240, Byte), Integer))
        Series_Train2.Name = "Series_Train2"
        Series_CV2.ChartArea = "ChartArea1"
        Series_CV2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series_CV2.Color = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(65, Byte), Integer))
        Series_CV2.Name = "Series_CV2"
        Series_Test2.ChartArea = "ChartArea1"
        Series_Test2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series_Test2.Color = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(10, Byte), Integer))
        Series_Test2.Name = "Series_Test2"
        Me.chtLeaveNOutBarChart.Series.Add(Series_Train1)
        Me.chtLeaveNOutBarChart.Series.Add(Series_CV1)
        Me.chtLeaveNOutBarChart.Series.Add(Series_Test1)
        Me.chtLeaveNOutBarChart.Series.Add(Series_Train2)
        Me.chtLeaveNOutBarChart.Series.Add(Series_CV2)
        Me.chtLeaveNOutBarChart.Series.Add(Series_Test2)
        Me.chtLeaveNOutBarChart.Size = New System.Drawing.Size(161, 155)
        Me.chtLeaveNOutBarChart.TabIndex = 38
        Me.chtLeaveNOutBarChart.Text = "Chart1"
        '
        'pnlBottomRight
        '
        Me.pnlBottomRight.Controls.Add(Me.grpSeedExperiments)
        Me.pnlBottomRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomRight.Name = "pnlBottomRight"
        Me.pnlBottomRight.Size = New System.Drawing.Size(372, 115)
        Me.pnlBottomRight.TabIndex = 0
        '
        'grpSeedExperiments
        '
        Me.grpSeedExperiments.Controls.Add(Me.clbSeedExperiments)
        Me.grpSeedExperiments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSeedExperiments.Enabled = False
        Me.grpSeedExperiments.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSeedExperiments.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpSeedExperiments.ForeColor2 = System.Drawing.Color.Empty
        Me.grpSeedExperiments.Location = New System.Drawing.Point(0, 0)
        Me.grpSeedExperiments.Name = "grpSeedExperiments"
        Me.grpSeedExperiments.Size = New System.Drawing.Size(372, 115)
        Me.grpSeedExperiments.TabIndex = 4
        Me.grpSeedExperiments.TabStop = False
        Me.grpSeedExperiments.Text = "4. Which experiments seed the results?"
        Me.grpSeedExperiments.Text2 = ""
        Me.grpSeedExperiments.Visible = False
        '
        'clbSeedExperiments
        '
        Me.clbSeedExperiments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clbSeedExperiments.Enabled = False
        Me.clbSeedExperiments.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.clbSeedExperiments.FormattingEnabled = True
        Me.clbSeedExperiments.IntegralHeight = False
        Me.clbSeedExperiments.Location = New System.Drawing.Point(6, 21)
        Me.clbSeedExperiments.Name = "clbSeedExperiments"
        Me.clbSeedExperiments.Size = New System.Drawing.Size(360, 88)
        Me.clbSeedExperiments.TabIndex = 0
        Me.clbSeedExperiments.Visible = False
        '
        'tabExperimentData
        '
        Me.tabExperimentData.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tabExperimentData.Controls.Add(Me.sptFull_Data)
        Me.tabExperimentData.Location = New System.Drawing.Point(4, 24)
        Me.tabExperimentData.Name = "tabExperimentData"
        Me.tabExperimentData.Padding = New System.Windows.Forms.Padding(3)
        Me.tabExperimentData.Size = New System.Drawing.Size(752, 440)
        Me.tabExperimentData.TabIndex = 1
        Me.tabExperimentData.Text = "Data Settings and Analysis"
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
        Me.sptFull_Data.Panel1MinSize = 100
        '
        'sptFull_Data.Panel2
        '
        Me.sptFull_Data.Panel2.Controls.Add(Me.pnlBottom2)
        Me.sptFull_Data.Panel2MinSize = 100
        Me.sptFull_Data.Size = New System.Drawing.Size(746, 434)
        Me.sptFull_Data.SplitterDistance = 200
        Me.sptFull_Data.TabIndex = 1
        '
        'pnlTop2
        '
        Me.pnlTop2.Controls.Add(Me.grpExperimentColumns)
        Me.pnlTop2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop2.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop2.Name = "pnlTop2"
        Me.pnlTop2.Size = New System.Drawing.Size(746, 200)
        Me.pnlTop2.TabIndex = 0
        '
        'grpExperimentColumns
        '
        Me.grpExperimentColumns.Controls.Add(Me.dgvExperimentColumns)
        Me.grpExperimentColumns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpExperimentColumns.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpExperimentColumns.ForeColor2 = System.Drawing.Color.Empty
        Me.grpExperimentColumns.Location = New System.Drawing.Point(0, 0)
        Me.grpExperimentColumns.Margin = New System.Windows.Forms.Padding(0)
        Me.grpExperimentColumns.Name = "grpExperimentColumns"
        Me.grpExperimentColumns.Padding = New System.Windows.Forms.Padding(0)
        Me.grpExperimentColumns.Size = New System.Drawing.Size(746, 200)
        Me.grpExperimentColumns.TabIndex = 0
        Me.grpExperimentColumns.TabStop = False
        Me.grpExperimentColumns.Text = "Data Column Settings"
        Me.grpExperimentColumns.Text2 = ""
        '
        'dgvExperimentColumns
        '
        Me.dgvExperimentColumns.AllowUserToAddRows = False
        Me.dgvExperimentColumns.AllowUserToDeleteRows = False
        Me.dgvExperimentColumns.AllowUserToResizeRows = False
        Me.dgvExperimentColumns.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvExperimentColumns.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvExperimentColumns.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvExperimentColumns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvExperimentColumns.Location = New System.Drawing.Point(0, 18)
        Me.dgvExperimentColumns.MultiSelect = False
        Me.dgvExperimentColumns.Name = "dgvExperimentColumns"
        Me.dgvExperimentColumns.ReadOnly = True
        Me.dgvExperimentColumns.RowHeadersVisible = False
        Me.dgvExperimentColumns.Size = New System.Drawing.Size(746, 182)
        Me.dgvExperimentColumns.TabIndex = 2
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
        Me.grpDistribution.Controls.Add(Me.chtDistribution)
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
        'chtDistribution
        '
        Me.chtDistribution.BorderSkin.BackColor = System.Drawing.Color.Transparent
        Me.chtDistribution.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea3.Name = "chaBars"
        Me.chtDistribution.ChartAreas.Add(ChartArea3)
        Me.chtDistribution.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtDistribution.Location = New System.Drawing.Point(3, 21)
        Me.chtDistribution.Name = "chtDistribution"
        Series5.ChartArea = "chaBars"
        Series5.Name = "Series1"
        Me.chtDistribution.Series.Add(Series5)
        Me.chtDistribution.Size = New System.Drawing.Size(740, 206)
        Me.chtDistribution.TabIndex = 4
        '
        'txtExperimentName
        '
        Me.txtExperimentName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExperimentName.Location = New System.Drawing.Point(129, 476)
        Me.txtExperimentName.Name = "txtExperimentName"
        Me.txtExperimentName.Size = New System.Drawing.Size(433, 22)
        Me.txtExperimentName.TabIndex = 4
        '
        'lblExperimentName
        '
        Me.lblExperimentName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblExperimentName.AutoSize = True
        Me.lblExperimentName.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExperimentName.Location = New System.Drawing.Point(3, 476)
        Me.lblExperimentName.Name = "lblExperimentName"
        Me.lblExperimentName.Size = New System.Drawing.Size(120, 19)
        Me.lblExperimentName.TabIndex = 3
        Me.lblExperimentName.Text = "Experiment Name:"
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
        'btnCreateExperiment
        '
        Me.btnCreateExperiment.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateExperiment.Location = New System.Drawing.Point(566, 474)
        Me.btnCreateExperiment.Name = "btnCreateExperiment"
        Me.btnCreateExperiment.Size = New System.Drawing.Size(110, 23)
        Me.btnCreateExperiment.TabIndex = 2
        Me.btnCreateExperiment.Text = "Create Experiment"
        Me.btnCreateExperiment.UseVisualStyleBackColor = True
        '
        'ctlDPPanel_CreateExperiment
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.tctCreateExperiment)
        Me.Controls.Add(Me.txtExperimentName)
        Me.Controls.Add(Me.lblExperimentName)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnCreateExperiment)
        Me.ForeColor = System.Drawing.Color.Black
        Me.Name = "ctlDPPanel_CreateExperiment"
        Me.Controls.SetChildIndex(Me.btnCreateExperiment, 0)
        Me.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.Controls.SetChildIndex(Me.lblExperimentName, 0)
        Me.Controls.SetChildIndex(Me.txtExperimentName, 0)
        Me.Controls.SetChildIndex(Me.tctCreateExperiment, 0)
        Me.tctCreateExperiment.ResumeLayout(False)
        Me.tabExperimentSettings.ResumeLayout(False)
        Me.sptFullMain.Panel1.ResumeLayout(False)
        Me.sptFullMain.Panel2.ResumeLayout(False)
        CType(Me.sptFullMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFullMain.ResumeLayout(False)
        Me.pnlLeft.ResumeLayout(False)
        Me.sptLeft.Panel1.ResumeLayout(False)
        Me.sptLeft.Panel2.ResumeLayout(False)
        CType(Me.sptLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptLeft.ResumeLayout(False)
        Me.pnlTopLeft.ResumeLayout(False)
        Me.grpProcessingSelection.ResumeLayout(False)
        Me.grpProcessingSelection.PerformLayout()
        Me.grpListFilter.ResumeLayout(False)
        Me.grpListFilter.PerformLayout()
        Me.pnlBottomLeft.ResumeLayout(False)
        Me.grpExperimentActions.ResumeLayout(False)
        Me.grpExperimentActions.PerformLayout()
        Me.pnlRight.ResumeLayout(False)
        Me.sptRight.Panel1.ResumeLayout(False)
        Me.sptRight.Panel2.ResumeLayout(False)
        CType(Me.sptRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptRight.ResumeLayout(False)
        Me.pnlTopRight.ResumeLayout(False)
        Me.grpDataAllocation.ResumeLayout(False)
        Me.grpDataAllocation.PerformLayout()
        CType(Me.tbAllocationSlider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chtSegmentationPieChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chtLeaveNOutBarChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottomRight.ResumeLayout(False)
        Me.grpSeedExperiments.ResumeLayout(False)
        Me.tabExperimentData.ResumeLayout(False)
        Me.sptFull_Data.Panel1.ResumeLayout(False)
        Me.sptFull_Data.Panel2.ResumeLayout(False)
        CType(Me.sptFull_Data, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull_Data.ResumeLayout(False)
        Me.pnlTop2.ResumeLayout(False)
        Me.grpExperimentColumns.ResumeLayout(False)
        CType(Me.dgvExperimentColumns, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom2.ResumeLayout(False)
        Me.grpDistribution.ResumeLayout(False)
        CType(Me.chtDistribution, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
