Partial Class ctlDPPanel_ExperimentDashboard
    Inherits ctlDPPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlDPPanel_ExperimentDashboard))
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim BestLine As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim FullModels As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim PartialModels As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea2 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim BestLine1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim FullModels1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea3 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim BestLine2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim FullModels2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea4 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim BestLine3 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim FullModels3 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea5 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim BestLine4 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim FullModels4 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea6 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim BestLine5 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim FullModels5 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea7 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series_Train1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series_CV1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series_Test1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series_Train2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series_CV2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series_Test2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea8 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.mnuOverviewInputs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOverviewInputs_BestContribution = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOverviewInputs_PotentialInputs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOverviewInputs_WorkHistory = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOverviewInputs_SearchTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOverviewModels = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOverviewModels_PotentialModels = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOverviewModels_WorkHistory = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOverviewModels_SearchTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuModelsTab = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuModelsTab_CopyRankingString = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuModelsTab_WorkHistory = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuModelsTab_SearchTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInputsTab = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuInputsTab_CopyRankingString = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInputsTab_BestContribution = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInputsTab_WorkQueue = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInputsTab_WorkHistory = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInputsTab_SearchTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWorkQueueTab = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuWorkQueueTab_CopyRankingString = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWorkQueueTab_SearchTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWorkQueueTab_Excel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWorkHistoryTab = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuWorkHistoryTab_CopyRankingString = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWorkHistoryTab_SearchTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSearchTree = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSearchTree_WorkList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSearchTree_PotentialList = New System.Windows.Forms.ToolStripMenuItem()
        Me.sptFull = New System.Windows.Forms.SplitContainer()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.tctExperimentTabs = New System.Windows.Forms.TabControl()
        Me.tabOverview = New System.Windows.Forms.TabPage()
        Me.sptOverview = New System.Windows.Forms.SplitContainer()
        Me.pnlTopLeft = New System.Windows.Forms.Panel()
        Me.sptOverviewLeft = New System.Windows.Forms.SplitContainer()
        Me.pnlTopLeftTop = New System.Windows.Forms.Panel()
        Me.grpOverviewInputs = New ctlDPGroupBox()
        Me.dgvOverviewInputs = New System.Windows.Forms.DataGridView()
        Me.pnlTopLeftBottom = New System.Windows.Forms.Panel()
        Me.grpOverviewModels = New ctlDPGroupBox()
        Me.pnlModelsPending = New System.Windows.Forms.Panel()
        Me.lblModelsPending = New System.Windows.Forms.Label()
        Me.dgvOverviewModels = New System.Windows.Forms.DataGridView()
        Me.btnPausePlay = New System.Windows.Forms.Button()
        Me.btnHandlePlateau = New System.Windows.Forms.Button()
        Me.lblExperimentStatus = New System.Windows.Forms.Label()
        Me.pnlTopRight = New System.Windows.Forms.Panel()
        Me.grpBestOverTime = New ctlDPGroupBox()
        Me.prgBigCleaningStatus = New System.Windows.Forms.ProgressBar()
        Me.tctBestOverTime = New System.Windows.Forms.TabControl()
        Me.tabScore = New System.Windows.Forms.TabPage()
        Me.chtRanking = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.tabPercentCorrect = New System.Windows.Forms.TabPage()
        Me.chtPercentCorrect = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.tabAreaUnderROC = New System.Windows.Forms.TabPage()
        Me.chtAreaUnderROC = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.tabCorrelation = New System.Windows.Forms.TabPage()
        Me.chtCorrelation = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.tabNRMSE = New System.Windows.Forms.TabPage()
        Me.chtNRMSE = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.tabNMAE = New System.Windows.Forms.TabPage()
        Me.chtNMAE = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.tabHalt = New System.Windows.Forms.TabPage()
        Me.rtbHaltMessage = New ctlDPLinkedTextBox()
        Me.lblHaltStatus = New System.Windows.Forms.Label()
        Me.tabModels = New System.Windows.Forms.TabPage()
        Me.pnlModelGrid = New System.Windows.Forms.Panel()
        Me.dgvModelGrid = New System.Windows.Forms.DataGridView()
        Me.pnlPartialModelControls = New System.Windows.Forms.Panel()
        Me.cmbPartialModelSelection = New System.Windows.Forms.ComboBox()
        Me.lblPartialModelSelection = New System.Windows.Forms.Label()
        Me.tabInputs = New System.Windows.Forms.TabPage()
        Me.dgvInputs = New System.Windows.Forms.DataGridView()
        Me.tabWorkQueue = New System.Windows.Forms.TabPage()
        Me.dgvWorkQueue = New System.Windows.Forms.DataGridView()
        Me.tabWorkHistory = New System.Windows.Forms.TabPage()
        Me.dgvWorkHistory = New System.Windows.Forms.DataGridView()
        Me.tabSearchTree = New System.Windows.Forms.TabPage()
        Me.prgUpdateSearchTree = New System.Windows.Forms.ProgressBar()
        Me.lblSearchTreeStatus = New System.Windows.Forms.Label()
        Me.btnUpdateSearchTree = New System.Windows.Forms.Button()
        Me.tvSearchTree = New System.Windows.Forms.TreeView()
        Me.tabSettings = New System.Windows.Forms.TabPage()
        Me.sptSettings = New System.Windows.Forms.SplitContainer()
        Me.pnlSettingsRight = New System.Windows.Forms.Panel()
        Me.grpActions = New ctlDPExpandableGroupBox()
        Me.cboAdjustExperiment = New System.Windows.Forms.ComboBox()
        Me.lblHaltExperiment = New System.Windows.Forms.Label()
        Me.cboHaltExperiment = New System.Windows.Forms.ComboBox()
        Me.lblAdjustExperiment = New System.Windows.Forms.Label()
        Me.lblProcessingListLabel = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.lblProcessingList = New ctlNDRolloverLabel()
        Me.grpPriorities = New ctlDPExpandableGroupBox()
        Me.cboEvolveTopologyPriority = New System.Windows.Forms.ComboBox()
        Me.lblEvolveParametersPriority = New System.Windows.Forms.Label()
        Me.cboEvolveParametersPriority = New System.Windows.Forms.ComboBox()
        Me.lblEvolveTopologyPriority = New System.Windows.Forms.Label()
        Me.txtExperimentName = New System.Windows.Forms.TextBox()
        Me.btnViewRawInputs = New System.Windows.Forms.Button()
        Me.grpNotes = New ctlDPExpandableGroupBox()
        Me.rtbNotes = New System.Windows.Forms.RichTextBox()
        Me.btnDeleteExperiment = New System.Windows.Forms.Button()
        Me.pnlSettingsLeft = New System.Windows.Forms.Panel()
        Me.grpDataAllocationDisplay = New ctlDPGroupBox()
        Me.lblAllocationType = New System.Windows.Forms.Label()
        Me.lblDataAllocationPending = New System.Windows.Forms.Label()
        Me.lblDataSequence = New System.Windows.Forms.Label()
        Me.lblProjectTotalRows = New System.Windows.Forms.Label()
        Me.lblSetAsideRows = New System.Windows.Forms.Label()
        Me.lblProjectTotal = New System.Windows.Forms.Label()
        Me.lblSetAside = New System.Windows.Forms.Label()
        Me.lblExperimentTotal = New System.Windows.Forms.Label()
        Me.lblTotalRows = New System.Windows.Forms.Label()
        Me.lblAllocationInfo = New System.Windows.Forms.Label()
        Me.lblTestingPercent = New System.Windows.Forms.Label()
        Me.lblCrossValPercent = New System.Windows.Forms.Label()
        Me.lblTrainingPercent = New System.Windows.Forms.Label()
        Me.lblCrossVal = New System.Windows.Forms.Label()
        Me.lblTraining = New System.Windows.Forms.Label()
        Me.lblTesting = New System.Windows.Forms.Label()
        Me.lblCrossValRows = New System.Windows.Forms.Label()
        Me.lblTrainingRows = New System.Windows.Forms.Label()
        Me.lblTestingRows = New System.Windows.Forms.Label()
        Me.lblUnderline = New System.Windows.Forms.Label()
        Me.lblUnderline2 = New System.Windows.Forms.Label()
        Me.chtLeaveNOutBarChart = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.chtSegmentationPieChart = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.sptBottom = New System.Windows.Forms.SplitContainer()
        Me.pnlBottomRight = New System.Windows.Forms.Panel()
        Me.sptBottomRight = New System.Windows.Forms.SplitContainer()
        Me.pnlBottomRightBottom = New System.Windows.Forms.Panel()
        Me.grpExperimentStatus = New ctlDPGroupBox()
        Me.pnlExperimentStatusText = New System.Windows.Forms.Panel()
        Me.prgPreModelStatus = New System.Windows.Forms.ProgressBar()
        Me.rtbExperimentStatus = New ctlDPLinkedTextBox()
        Me.lvExperimentStatistics = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.tipToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.mnuOverviewInputs.SuspendLayout()
        Me.mnuOverviewModels.SuspendLayout()
        Me.mnuModelsTab.SuspendLayout()
        Me.mnuInputsTab.SuspendLayout()
        Me.mnuWorkQueueTab.SuspendLayout()
        Me.mnuWorkHistoryTab.SuspendLayout()
        Me.mnuSearchTree.SuspendLayout()
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull.Panel1.SuspendLayout()
        Me.sptFull.Panel2.SuspendLayout()
        Me.sptFull.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.tctExperimentTabs.SuspendLayout()
        Me.tabOverview.SuspendLayout()
        CType(Me.sptOverview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptOverview.Panel1.SuspendLayout()
        Me.sptOverview.Panel2.SuspendLayout()
        Me.sptOverview.SuspendLayout()
        Me.pnlTopLeft.SuspendLayout()
        CType(Me.sptOverviewLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptOverviewLeft.Panel1.SuspendLayout()
        Me.sptOverviewLeft.Panel2.SuspendLayout()
        Me.sptOverviewLeft.SuspendLayout()
        Me.pnlTopLeftTop.SuspendLayout()
        Me.grpOverviewInputs.SuspendLayout()
        CType(Me.dgvOverviewInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopLeftBottom.SuspendLayout()
        Me.grpOverviewModels.SuspendLayout()
        Me.pnlModelsPending.SuspendLayout()
        CType(Me.dgvOverviewModels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopRight.SuspendLayout()
        Me.grpBestOverTime.SuspendLayout()
        Me.tctBestOverTime.SuspendLayout()
        Me.tabScore.SuspendLayout()
        CType(Me.chtRanking, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPercentCorrect.SuspendLayout()
        CType(Me.chtPercentCorrect, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabAreaUnderROC.SuspendLayout()
        CType(Me.chtAreaUnderROC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabCorrelation.SuspendLayout()
        CType(Me.chtCorrelation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabNRMSE.SuspendLayout()
        CType(Me.chtNRMSE, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabNMAE.SuspendLayout()
        CType(Me.chtNMAE, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabHalt.SuspendLayout()
        Me.tabModels.SuspendLayout()
        Me.pnlModelGrid.SuspendLayout()
        CType(Me.dgvModelGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPartialModelControls.SuspendLayout()
        Me.tabInputs.SuspendLayout()
        CType(Me.dgvInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabWorkQueue.SuspendLayout()
        CType(Me.dgvWorkQueue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabWorkHistory.SuspendLayout()
        CType(Me.dgvWorkHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSearchTree.SuspendLayout()
        Me.tabSettings.SuspendLayout()
        CType(Me.sptSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptSettings.Panel1.SuspendLayout()
        Me.sptSettings.Panel2.SuspendLayout()
        Me.sptSettings.SuspendLayout()
        Me.pnlSettingsRight.SuspendLayout()
        Me.grpActions.SuspendLayout()
        Me.grpPriorities.SuspendLayout()
        Me.grpNotes.SuspendLayout()
        Me.pnlSettingsLeft.SuspendLayout()
        Me.grpDataAllocationDisplay.SuspendLayout()
        CType(Me.chtLeaveNOutBarChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chtSegmentationPieChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sptBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptBottom.Panel2.SuspendLayout()
        Me.sptBottom.SuspendLayout()
        Me.pnlBottomRight.SuspendLayout()
        CType(Me.sptBottomRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptBottomRight.Panel2.SuspendLayout()
        Me.sptBottomRight.SuspendLayout()
        Me.pnlBottomRightBottom.SuspendLayout()
        Me.grpExperimentStatus.SuspendLayout()
        Me.pnlExperimentStatusText.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuOverviewInputs
        '
        Me.mnuOverviewInputs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOverviewInputs_BestContribution, Me.mnuOverviewInputs_PotentialInputs, Me.mnuOverviewInputs_WorkHistory, Me.mnuOverviewInputs_SearchTree})
        Me.mnuOverviewInputs.Name = "mnuContextMenu"
        Me.mnuOverviewInputs.Size = New System.Drawing.Size(209, 92)
        '
        'mnuOverviewInputs_BestContribution
        '
        Me.mnuOverviewInputs_BestContribution.Name = "mnuOverviewInputs_BestContribution"
        Me.mnuOverviewInputs_BestContribution.Size = New System.Drawing.Size(208, 22)
        Me.mnuOverviewInputs_BestContribution.Text = "Locate Best Contribution"
        '
        'mnuOverviewInputs_PotentialInputs
        '
        Me.mnuOverviewInputs_PotentialInputs.Name = "mnuOverviewInputs_PotentialInputs"
        Me.mnuOverviewInputs_PotentialInputs.Size = New System.Drawing.Size(208, 22)
        Me.mnuOverviewInputs_PotentialInputs.Text = "Locate in Potential Inputs"
        '
        'mnuOverviewInputs_WorkHistory
        '
        Me.mnuOverviewInputs_WorkHistory.Name = "mnuOverviewInputs_WorkHistory"
        Me.mnuOverviewInputs_WorkHistory.Size = New System.Drawing.Size(208, 22)
        Me.mnuOverviewInputs_WorkHistory.Text = "Locate in Work History"
        '
        'mnuOverviewInputs_SearchTree
        '
        Me.mnuOverviewInputs_SearchTree.Name = "mnuOverviewInputs_SearchTree"
        Me.mnuOverviewInputs_SearchTree.Size = New System.Drawing.Size(208, 22)
        Me.mnuOverviewInputs_SearchTree.Text = "Locate in Search Tree"
        '
        'mnuOverviewModels
        '
        Me.mnuOverviewModels.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOverviewModels_PotentialModels, Me.mnuOverviewModels_WorkHistory, Me.mnuOverviewModels_SearchTree})
        Me.mnuOverviewModels.Name = "mnuOverviewModels"
        Me.mnuOverviewModels.Size = New System.Drawing.Size(215, 70)
        '
        'mnuOverviewModels_PotentialModels
        '
        Me.mnuOverviewModels_PotentialModels.Name = "mnuOverviewModels_PotentialModels"
        Me.mnuOverviewModels_PotentialModels.Size = New System.Drawing.Size(214, 22)
        Me.mnuOverviewModels_PotentialModels.Text = "Locate in Potential Models"
        '
        'mnuOverviewModels_WorkHistory
        '
        Me.mnuOverviewModels_WorkHistory.Name = "mnuOverviewModels_WorkHistory"
        Me.mnuOverviewModels_WorkHistory.Size = New System.Drawing.Size(214, 22)
        Me.mnuOverviewModels_WorkHistory.Text = "Locate in Work History"
        '
        'mnuOverviewModels_SearchTree
        '
        Me.mnuOverviewModels_SearchTree.Name = "mnuOverviewModels_SearchTree"
        Me.mnuOverviewModels_SearchTree.Size = New System.Drawing.Size(214, 22)
        Me.mnuOverviewModels_SearchTree.Text = "Locate in Search Tree"
        '
        'mnuModelsTab
        '
        Me.mnuModelsTab.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuModelsTab_CopyRankingString, Me.mnuModelsTab_WorkHistory, Me.mnuModelsTab_SearchTree})
        Me.mnuModelsTab.Name = "mnuModelsTab"
        Me.mnuModelsTab.Size = New System.Drawing.Size(252, 70)
        '
        'mnuModelsTab_CopyRankingString
        '
        Me.mnuModelsTab_CopyRankingString.Name = "mnuModelsTab_CopyRankingString"
        Me.mnuModelsTab_CopyRankingString.Size = New System.Drawing.Size(251, 22)
        Me.mnuModelsTab_CopyRankingString.Text = "Copy Ranking String to Clipboard"
        '
        'mnuModelsTab_WorkHistory
        '
        Me.mnuModelsTab_WorkHistory.Name = "mnuModelsTab_WorkHistory"
        Me.mnuModelsTab_WorkHistory.Size = New System.Drawing.Size(251, 22)
        Me.mnuModelsTab_WorkHistory.Text = "Locate in Work History"
        '
        'mnuModelsTab_SearchTree
        '
        Me.mnuModelsTab_SearchTree.Name = "mnuModelsTab_SearchTree"
        Me.mnuModelsTab_SearchTree.Size = New System.Drawing.Size(251, 22)
        Me.mnuModelsTab_SearchTree.Text = "Locate in Search Tree"
        '
        'mnuInputsTab
        '
        Me.mnuInputsTab.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuInputsTab_CopyRankingString, Me.mnuInputsTab_BestContribution, Me.mnuInputsTab_WorkQueue, Me.mnuInputsTab_WorkHistory, Me.mnuInputsTab_SearchTree})
        Me.mnuInputsTab.Name = "mnuInputsTab"
        Me.mnuInputsTab.Size = New System.Drawing.Size(273, 114)
        '
        'mnuInputsTab_CopyRankingString
        '
        Me.mnuInputsTab_CopyRankingString.Name = "mnuInputsTab_CopyRankingString"
        Me.mnuInputsTab_CopyRankingString.Size = New System.Drawing.Size(272, 22)
        Me.mnuInputsTab_CopyRankingString.Text = "Copy Ranking String to Clipboard"
        '
        'mnuInputsTab_BestContribution
        '
        Me.mnuInputsTab_BestContribution.Name = "mnuInputsTab_BestContribution"
        Me.mnuInputsTab_BestContribution.Size = New System.Drawing.Size(272, 22)
        Me.mnuInputsTab_BestContribution.Text = "Locate Model for Best Contribution"
        '
        'mnuInputsTab_WorkQueue
        '
        Me.mnuInputsTab_WorkQueue.Name = "mnuInputsTab_WorkQueue"
        Me.mnuInputsTab_WorkQueue.Size = New System.Drawing.Size(272, 22)
        Me.mnuInputsTab_WorkQueue.Text = "Locate Highest Model in Work Queue"
        '
        'mnuInputsTab_WorkHistory
        '
        Me.mnuInputsTab_WorkHistory.Name = "mnuInputsTab_WorkHistory"
        Me.mnuInputsTab_WorkHistory.Size = New System.Drawing.Size(272, 22)
        Me.mnuInputsTab_WorkHistory.Text = "Locate in Work History"
        '
        'mnuInputsTab_SearchTree
        '
        Me.mnuInputsTab_SearchTree.Name = "mnuInputsTab_SearchTree"
        Me.mnuInputsTab_SearchTree.Size = New System.Drawing.Size(272, 22)
        Me.mnuInputsTab_SearchTree.Text = "Locate in Search Tree"
        '
        'mnuWorkQueueTab
        '
        Me.mnuWorkQueueTab.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuWorkQueueTab_CopyRankingString, Me.mnuWorkQueueTab_SearchTree, Me.mnuWorkQueueTab_Excel})
        Me.mnuWorkQueueTab.Name = "mnuWorkQueueTab"
        Me.mnuWorkQueueTab.Size = New System.Drawing.Size(252, 70)
        '
        'mnuWorkQueueTab_CopyRankingString
        '
        Me.mnuWorkQueueTab_CopyRankingString.Name = "mnuWorkQueueTab_CopyRankingString"
        Me.mnuWorkQueueTab_CopyRankingString.Size = New System.Drawing.Size(251, 22)
        Me.mnuWorkQueueTab_CopyRankingString.Text = "Copy Ranking String to Clipboard"
        '
        'mnuWorkQueueTab_SearchTree
        '
        Me.mnuWorkQueueTab_SearchTree.Name = "mnuWorkQueueTab_SearchTree"
        Me.mnuWorkQueueTab_SearchTree.Size = New System.Drawing.Size(251, 22)
        Me.mnuWorkQueueTab_SearchTree.Text = "Locate in Search Tree"
        '
        'mnuWorkQueueTab_Excel
        '
        Me.mnuWorkQueueTab_Excel.Name = "mnuWorkQueueTab_Excel"
        Me.mnuWorkQueueTab_Excel.Size = New System.Drawing.Size(251, 22)
        Me.mnuWorkQueueTab_Excel.Text = "Export Input Data to Excel"
        '
        'mnuWorkHistoryTab
        '
        Me.mnuWorkHistoryTab.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuWorkHistoryTab_CopyRankingString, Me.mnuWorkHistoryTab_SearchTree})
        Me.mnuWorkHistoryTab.Name = "mnuWorkHistoryTab"
        Me.mnuWorkHistoryTab.Size = New System.Drawing.Size(252, 48)
        '
        'mnuWorkHistoryTab_CopyRankingString
        '
        Me.mnuWorkHistoryTab_CopyRankingString.Name = "mnuWorkHistoryTab_CopyRankingString"
        Me.mnuWorkHistoryTab_CopyRankingString.Size = New System.Drawing.Size(251, 22)
        Me.mnuWorkHistoryTab_CopyRankingString.Text = "Copy Ranking String to Clipboard"
        '
        'mnuWorkHistoryTab_SearchTree
        '
        Me.mnuWorkHistoryTab_SearchTree.Name = "mnuWorkHistoryTab_SearchTree"
        Me.mnuWorkHistoryTab_SearchTree.Size = New System.Drawing.Size(251, 22)
        Me.mnuWorkHistoryTab_SearchTree.Text = "Locate in Search Tree"
        '
        'mnuSearchTree
        '
        Me.mnuSearchTree.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSearchTree_WorkList, Me.mnuSearchTree_PotentialList})
        Me.mnuSearchTree.Name = "mnuSearchTree"
        Me.mnuSearchTree.Size = New System.Drawing.Size(253, 48)
        '
        'mnuSearchTree_WorkList
        '
        Me.mnuSearchTree_WorkList.Name = "mnuSearchTree_WorkList"
        Me.mnuSearchTree_WorkList.Size = New System.Drawing.Size(252, 22)
        Me.mnuSearchTree_WorkList.Text = "Locate in Work Queue/History"
        '
        'mnuSearchTree_PotentialList
        '
        Me.mnuSearchTree_PotentialList.Name = "mnuSearchTree_PotentialList"
        Me.mnuSearchTree_PotentialList.Size = New System.Drawing.Size(252, 22)
        Me.mnuSearchTree_PotentialList.Text = "Locate in Potential Models/Inputs"
        '
        'sptFull
        '
        Me.sptFull.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sptFull.Location = New System.Drawing.Point(0, 0)
        Me.sptFull.Name = "sptFull"
        Me.sptFull.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptFull.Panel1
        '
        Me.sptFull.Panel1.Controls.Add(Me.pnlTop)
        '
        'sptFull.Panel2
        '
        Me.sptFull.Panel2.Controls.Add(Me.sptBottom)
        Me.sptFull.Size = New System.Drawing.Size(760, 500)
        Me.sptFull.SplitterDistance = 253
        Me.sptFull.TabIndex = 0
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.tctExperimentTabs)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(760, 253)
        Me.pnlTop.TabIndex = 0
        '
        'tctExperimentTabs
        '
        Me.tctExperimentTabs.Controls.Add(Me.tabOverview)
        Me.tctExperimentTabs.Controls.Add(Me.tabModels)
        Me.tctExperimentTabs.Controls.Add(Me.tabInputs)
        Me.tctExperimentTabs.Controls.Add(Me.tabWorkQueue)
        Me.tctExperimentTabs.Controls.Add(Me.tabWorkHistory)
        Me.tctExperimentTabs.Controls.Add(Me.tabSearchTree)
        Me.tctExperimentTabs.Controls.Add(Me.tabSettings)
        Me.tctExperimentTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tctExperimentTabs.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tctExperimentTabs.Location = New System.Drawing.Point(0, 0)
        Me.tctExperimentTabs.Name = "tctExperimentTabs"
        Me.tctExperimentTabs.SelectedIndex = 0
        Me.tctExperimentTabs.Size = New System.Drawing.Size(760, 253)
        Me.tctExperimentTabs.TabIndex = 0
        '
        'tabOverview
        '
        Me.tabOverview.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tabOverview.Controls.Add(Me.sptOverview)
        Me.tabOverview.Location = New System.Drawing.Point(4, 26)
        Me.tabOverview.Name = "tabOverview"
        Me.tabOverview.Padding = New System.Windows.Forms.Padding(3)
        Me.tabOverview.Size = New System.Drawing.Size(752, 223)
        Me.tabOverview.TabIndex = 3
        Me.tabOverview.Text = "Overview"
        '
        'sptOverview
        '
        Me.sptOverview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptOverview.Location = New System.Drawing.Point(3, 3)
        Me.sptOverview.Name = "sptOverview"
        '
        'sptOverview.Panel1
        '
        Me.sptOverview.Panel1.Controls.Add(Me.pnlTopLeft)
        '
        'sptOverview.Panel2
        '
        Me.sptOverview.Panel2.Controls.Add(Me.pnlTopRight)
        Me.sptOverview.Size = New System.Drawing.Size(746, 217)
        Me.sptOverview.SplitterDistance = 359
        Me.sptOverview.TabIndex = 0
        '
        'pnlTopLeft
        '
        Me.pnlTopLeft.Controls.Add(Me.sptOverviewLeft)
        Me.pnlTopLeft.Controls.Add(Me.btnPausePlay)
        Me.pnlTopLeft.Controls.Add(Me.btnHandlePlateau)
        Me.pnlTopLeft.Controls.Add(Me.lblExperimentStatus)
        Me.pnlTopLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeft.Name = "pnlTopLeft"
        Me.pnlTopLeft.Size = New System.Drawing.Size(359, 217)
        Me.pnlTopLeft.TabIndex = 0
        '
        'sptOverviewLeft
        '
        Me.sptOverviewLeft.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sptOverviewLeft.Location = New System.Drawing.Point(3, 33)
        Me.sptOverviewLeft.Name = "sptOverviewLeft"
        Me.sptOverviewLeft.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptOverviewLeft.Panel1
        '
        Me.sptOverviewLeft.Panel1.Controls.Add(Me.pnlTopLeftTop)
        '
        'sptOverviewLeft.Panel2
        '
        Me.sptOverviewLeft.Panel2.Controls.Add(Me.pnlTopLeftBottom)
        Me.sptOverviewLeft.Size = New System.Drawing.Size(353, 181)
        Me.sptOverviewLeft.SplitterDistance = 88
        Me.sptOverviewLeft.TabIndex = 6
        '
        'pnlTopLeftTop
        '
        Me.pnlTopLeftTop.Controls.Add(Me.grpOverviewInputs)
        Me.pnlTopLeftTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeftTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeftTop.Name = "pnlTopLeftTop"
        Me.pnlTopLeftTop.Size = New System.Drawing.Size(353, 88)
        Me.pnlTopLeftTop.TabIndex = 0
        '
        'grpOverviewInputs
        '
        Me.grpOverviewInputs.Controls.Add(Me.dgvOverviewInputs)
        Me.grpOverviewInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpOverviewInputs.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpOverviewInputs.ForeColor2 = System.Drawing.Color.Empty
        Me.grpOverviewInputs.Location = New System.Drawing.Point(0, 0)
        Me.grpOverviewInputs.Margin = New System.Windows.Forms.Padding(0)
        Me.grpOverviewInputs.Name = "grpOverviewInputs"
        Me.grpOverviewInputs.Padding = New System.Windows.Forms.Padding(0)
        Me.grpOverviewInputs.Size = New System.Drawing.Size(353, 88)
        Me.grpOverviewInputs.TabIndex = 8
        Me.grpOverviewInputs.TabStop = False
        Me.grpOverviewInputs.Text = "Best Inputs"
        Me.grpOverviewInputs.Text2 = ""
        '
        'dgvOverviewInputs
        '
        Me.dgvOverviewInputs.AllowUserToAddRows = False
        Me.dgvOverviewInputs.AllowUserToDeleteRows = False
        Me.dgvOverviewInputs.AllowUserToResizeRows = False
        Me.dgvOverviewInputs.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvOverviewInputs.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvOverviewInputs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvOverviewInputs.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvOverviewInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvOverviewInputs.EnableHeadersVisualStyles = False
        Me.dgvOverviewInputs.Location = New System.Drawing.Point(0, 15)
        Me.dgvOverviewInputs.MultiSelect = False
        Me.dgvOverviewInputs.Name = "dgvOverviewInputs"
        Me.dgvOverviewInputs.ReadOnly = True
        Me.dgvOverviewInputs.RowHeadersVisible = False
        Me.dgvOverviewInputs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvOverviewInputs.Size = New System.Drawing.Size(353, 73)
        Me.dgvOverviewInputs.TabIndex = 1
        '
        'pnlTopLeftBottom
        '
        Me.pnlTopLeftBottom.Controls.Add(Me.grpOverviewModels)
        Me.pnlTopLeftBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeftBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeftBottom.Name = "pnlTopLeftBottom"
        Me.pnlTopLeftBottom.Size = New System.Drawing.Size(353, 89)
        Me.pnlTopLeftBottom.TabIndex = 0
        '
        'grpOverviewModels
        '
        Me.grpOverviewModels.Controls.Add(Me.pnlModelsPending)
        Me.grpOverviewModels.Controls.Add(Me.dgvOverviewModels)
        Me.grpOverviewModels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpOverviewModels.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpOverviewModels.ForeColor2 = System.Drawing.Color.Empty
        Me.grpOverviewModels.Location = New System.Drawing.Point(0, 0)
        Me.grpOverviewModels.Margin = New System.Windows.Forms.Padding(0)
        Me.grpOverviewModels.Name = "grpOverviewModels"
        Me.grpOverviewModels.Padding = New System.Windows.Forms.Padding(0)
        Me.grpOverviewModels.Size = New System.Drawing.Size(353, 89)
        Me.grpOverviewModels.TabIndex = 7
        Me.grpOverviewModels.TabStop = False
        Me.grpOverviewModels.Text = "Best Models"
        Me.grpOverviewModels.Text2 = ""
        '
        'pnlModelsPending
        '
        Me.pnlModelsPending.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlModelsPending.BackColor = System.Drawing.SystemColors.Info
        Me.pnlModelsPending.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pnlModelsPending.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlModelsPending.Controls.Add(Me.lblModelsPending)
        Me.pnlModelsPending.Location = New System.Drawing.Point(3, 18)
        Me.pnlModelsPending.Name = "pnlModelsPending"
        Me.pnlModelsPending.Size = New System.Drawing.Size(347, 68)
        Me.pnlModelsPending.TabIndex = 12
        Me.pnlModelsPending.Visible = False
        '
        'lblModelsPending
        '
        Me.lblModelsPending.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblModelsPending.BackColor = System.Drawing.Color.Transparent
        Me.lblModelsPending.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelsPending.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblModelsPending.Location = New System.Drawing.Point(3, 3)
        Me.lblModelsPending.Name = "lblModelsPending"
        Me.lblModelsPending.Size = New System.Drawing.Size(339, 59)
        Me.lblModelsPending.TabIndex = 17
        Me.lblModelsPending.Text = "This experiment is currently initializing." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "4"
        '
        'dgvOverviewModels
        '
        Me.dgvOverviewModels.AllowUserToAddRows = False
        Me.dgvOverviewModels.AllowUserToDeleteRows = False
        Me.dgvOverviewModels.AllowUserToResizeRows = False
        Me.dgvOverviewModels.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvOverviewModels.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvOverviewModels.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvOverviewModels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvOverviewModels.EnableHeadersVisualStyles = False
        Me.dgvOverviewModels.Location = New System.Drawing.Point(0, 15)
        Me.dgvOverviewModels.MultiSelect = False
        Me.dgvOverviewModels.Name = "dgvOverviewModels"
        Me.dgvOverviewModels.ReadOnly = True
        Me.dgvOverviewModels.RowHeadersVisible = False
        Me.dgvOverviewModels.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvOverviewModels.Size = New System.Drawing.Size(353, 74)
        Me.dgvOverviewModels.TabIndex = 1
        '
        'btnPausePlay
        '
        Me.btnPausePlay.Image = Global.My.Resources.Resources.grayPlay
        Me.btnPausePlay.Location = New System.Drawing.Point(3, 3)
        Me.btnPausePlay.Name = "btnPausePlay"
        Me.btnPausePlay.Size = New System.Drawing.Size(30, 24)
        Me.btnPausePlay.TabIndex = 5
        Me.btnPausePlay.UseVisualStyleBackColor = True
        '
        'btnHandlePlateau
        '
        Me.btnHandlePlateau.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHandlePlateau.AutoSize = True
        Me.btnHandlePlateau.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.btnHandlePlateau.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHandlePlateau.Location = New System.Drawing.Point(246, 5)
        Me.btnHandlePlateau.Name = "btnHandlePlateau"
        Me.btnHandlePlateau.Size = New System.Drawing.Size(110, 23)
        Me.btnHandlePlateau.TabIndex = 7
        Me.btnHandlePlateau.Text = "Handle Plateau"
        Me.tipToolTip.SetToolTip(Me.btnHandlePlateau, resources.GetString("btnHandlePlateau.ToolTip"))
        Me.btnHandlePlateau.UseVisualStyleBackColor = True
        '
        'lblExperimentStatus
        '
        Me.lblExperimentStatus.AutoSize = True
        Me.lblExperimentStatus.Location = New System.Drawing.Point(39, 6)
        Me.lblExperimentStatus.Name = "lblExperimentStatus"
        Me.lblExperimentStatus.Size = New System.Drawing.Size(74, 19)
        Me.lblExperimentStatus.TabIndex = 4
        Me.lblExperimentStatus.Text = "Processing"
        '
        'pnlTopRight
        '
        Me.pnlTopRight.Controls.Add(Me.grpBestOverTime)
        Me.pnlTopRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopRight.Name = "pnlTopRight"
        Me.pnlTopRight.Size = New System.Drawing.Size(383, 217)
        Me.pnlTopRight.TabIndex = 0
        '
        'grpBestOverTime
        '
        Me.grpBestOverTime.Controls.Add(Me.prgBigCleaningStatus)
        Me.grpBestOverTime.Controls.Add(Me.tctBestOverTime)
        Me.grpBestOverTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpBestOverTime.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpBestOverTime.ForeColor2 = System.Drawing.Color.Empty
        Me.grpBestOverTime.Location = New System.Drawing.Point(0, 0)
        Me.grpBestOverTime.Margin = New System.Windows.Forms.Padding(0)
        Me.grpBestOverTime.Name = "grpBestOverTime"
        Me.grpBestOverTime.Padding = New System.Windows.Forms.Padding(0)
        Me.grpBestOverTime.Size = New System.Drawing.Size(383, 217)
        Me.grpBestOverTime.TabIndex = 0
        Me.grpBestOverTime.TabStop = False
        Me.grpBestOverTime.Text = "Best Model Over Time"
        Me.grpBestOverTime.Text2 = ""
        '
        'prgBigCleaningStatus
        '
        Me.prgBigCleaningStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prgBigCleaningStatus.Location = New System.Drawing.Point(282, 1)
        Me.prgBigCleaningStatus.Name = "prgBigCleaningStatus"
        Me.prgBigCleaningStatus.Size = New System.Drawing.Size(98, 14)
        Me.prgBigCleaningStatus.TabIndex = 14
        Me.prgBigCleaningStatus.Visible = False
        '
        'tctBestOverTime
        '
        Me.tctBestOverTime.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.tctBestOverTime.Controls.Add(Me.tabScore)
        Me.tctBestOverTime.Controls.Add(Me.tabPercentCorrect)
        Me.tctBestOverTime.Controls.Add(Me.tabAreaUnderROC)
        Me.tctBestOverTime.Controls.Add(Me.tabCorrelation)
        Me.tctBestOverTime.Controls.Add(Me.tabNRMSE)
        Me.tctBestOverTime.Controls.Add(Me.tabNMAE)
        Me.tctBestOverTime.Controls.Add(Me.tabHalt)
        Me.tctBestOverTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tctBestOverTime.Location = New System.Drawing.Point(0, 15)
        Me.tctBestOverTime.Name = "tctBestOverTime"
        Me.tctBestOverTime.SelectedIndex = 0
        Me.tctBestOverTime.Size = New System.Drawing.Size(383, 202)
        Me.tctBestOverTime.TabIndex = 0
        '
        'tabScore
        '
        Me.tabScore.Controls.Add(Me.chtRanking)
        Me.tabScore.Location = New System.Drawing.Point(4, 4)
        Me.tabScore.Name = "tabScore"
        Me.tabScore.Padding = New System.Windows.Forms.Padding(3)
        Me.tabScore.Size = New System.Drawing.Size(375, 176)
        Me.tabScore.TabIndex = 0
        Me.tabScore.Text = "Exp. Score"
        Me.tabScore.UseVisualStyleBackColor = True
        '
        'chtRanking
        '
        ChartArea1.AxisX.LabelAutoFitStyle = CType(((System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont) _
                Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap), System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles)
        ChartArea1.AxisY.IsStartedFromZero = False
        ChartArea1.Name = "ChartArea1"
        Me.chtRanking.ChartAreas.Add(ChartArea1)
        Me.chtRanking.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtRanking.Location = New System.Drawing.Point(3, 3)
        Me.chtRanking.Name = "chtRanking"
        BestLine.BorderWidth = 2
        BestLine.ChartArea = "ChartArea1"
        BestLine.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        BestLine.Name = "BestLine"
        FullModels.ChartArea = "ChartArea1"
        FullModels.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint
        FullModels.Color = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        FullModels.MarkerSize = 3
        FullModels.Name = "FullModels"
        PartialModels.ChartArea = "ChartArea1"
        PartialModels.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint
        PartialModels.Color = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        PartialModels.MarkerSize = 3
        PartialModels.Name = "PartialModels"
        Me.chtRanking.Series.Add(BestLine)
        Me.chtRanking.Series.Add(FullModels)
        Me.chtRanking.Series.Add(PartialModels)
        Me.chtRanking.Size = New System.Drawing.Size(369, 170)
        Me.chtRanking.TabIndex = 4
        Me.chtRanking.Text = "Chart1"
        '
        'tabPercentCorrect
        '
        Me.tabPercentCorrect.Controls.Add(Me.chtPercentCorrect)
        Me.tabPercentCorrect.Location = New System.Drawing.Point(4, 4)
        Me.tabPercentCorrect.Name = "tabPercentCorrect"
        Me.tabPercentCorrect.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPercentCorrect.Size = New System.Drawing.Size(375, 176)
        Me.tabPercentCorrect.TabIndex = 1
        Me.tabPercentCorrect.Text = "Percent Correct"
        Me.tabPercentCorrect.UseVisualStyleBackColor = True
        '
        'chtPercentCorrect
        '
        ChartArea2.AxisX.LabelAutoFitStyle = CType(((System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont) _
                Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap), System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles)
        ChartArea2.Name = "ChartArea1"
        Me.chtPercentCorrect.ChartAreas.Add(ChartArea2)
        Me.chtPercentCorrect.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtPercentCorrect.Location = New System.Drawing.Point(3, 3)
        Me.chtPercentCorrect.Name = "chtPercentCorrect"
        BestLine1.BorderWidth = 2
        BestLine1.ChartArea = "ChartArea1"
        BestLine1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        BestLine1.Name = "BestLine"
        FullModels1.ChartArea = "ChartArea1"
        FullModels1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint
        FullModels1.Color = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        FullModels1.MarkerSize = 3
        FullModels1.Name = "FullModels"
        Me.chtPercentCorrect.Series.Add(BestLine1)
        Me.chtPercentCorrect.Series.Add(FullModels1)
        Me.chtPercentCorrect.Size = New System.Drawing.Size(369, 170)
        Me.chtPercentCorrect.TabIndex = 4
        Me.chtPercentCorrect.Text = "Chart1"
        '
        'tabAreaUnderROC
        '
        Me.tabAreaUnderROC.Controls.Add(Me.chtAreaUnderROC)
        Me.tabAreaUnderROC.Location = New System.Drawing.Point(4, 4)
        Me.tabAreaUnderROC.Name = "tabAreaUnderROC"
        Me.tabAreaUnderROC.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAreaUnderROC.Size = New System.Drawing.Size(375, 176)
        Me.tabAreaUnderROC.TabIndex = 2
        Me.tabAreaUnderROC.Text = "Area Under ROC"
        Me.tabAreaUnderROC.UseVisualStyleBackColor = True
        '
        'chtAreaUnderROC
        '
        ChartArea3.AxisX.LabelAutoFitStyle = CType(((System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont) _
                Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap), System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles)
        ChartArea3.Name = "ChartArea1"
        Me.chtAreaUnderROC.ChartAreas.Add(ChartArea3)
        Me.chtAreaUnderROC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtAreaUnderROC.Location = New System.Drawing.Point(3, 3)
        Me.chtAreaUnderROC.Name = "chtAreaUnderROC"
        BestLine2.BorderWidth = 2
        BestLine2.ChartArea = "ChartArea1"
        BestLine2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        BestLine2.Name = "BestLine"
        FullModels2.ChartArea = "ChartArea1"
        FullModels2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint
        FullModels2.Color = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        FullModels2.MarkerSize = 3
        FullModels2.Name = "FullModels"
        Me.chtAreaUnderROC.Series.Add(BestLine2)
        Me.chtAreaUnderROC.Series.Add(FullModels2)
        Me.chtAreaUnderROC.Size = New System.Drawing.Size(369, 170)
        Me.chtAreaUnderROC.TabIndex = 5
        Me.chtAreaUnderROC.Text = "Chart1"
        '
        'tabCorrelation
        '
        Me.tabCorrelation.Controls.Add(Me.chtCorrelation)
        Me.tabCorrelation.Location = New System.Drawing.Point(4, 4)
        Me.tabCorrelation.Name = "tabCorrelation"
        Me.tabCorrelation.Padding = New System.Windows.Forms.Padding(3)
        Me.tabCorrelation.Size = New System.Drawing.Size(375, 176)
        Me.tabCorrelation.TabIndex = 3
        Me.tabCorrelation.Text = "Correlation"
        Me.tabCorrelation.UseVisualStyleBackColor = True
        '
        'chtCorrelation
        '
        ChartArea4.AxisX.LabelAutoFitStyle = CType(((System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont) _
                Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap), System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles)
        ChartArea4.AxisY.IsStartedFromZero = False
        ChartArea4.Name = "ChartArea1"
        Me.chtCorrelation.ChartAreas.Add(ChartArea4)
        Me.chtCorrelation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtCorrelation.Location = New System.Drawing.Point(3, 3)
        Me.chtCorrelation.Name = "chtCorrelation"
        BestLine3.BorderWidth = 2
        BestLine3.ChartArea = "ChartArea1"
        BestLine3.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        BestLine3.Name = "BestLine"
        FullModels3.ChartArea = "ChartArea1"
        FullModels3.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint
        FullModels3.Color = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        FullModels3.MarkerSize = 3
        FullModels3.Name = "FullModels"
        Me.chtCorrelation.Series.Add(BestLine3)
        Me.chtCorrelation.Series.Add(FullModels3)
        Me.chtCorrelation.Size = New System.Drawing.Size(369, 170)
        Me.chtCorrelation.TabIndex = 5
        Me.chtCorrelation.Text = "Chart4"
        '
        'tabNRMSE
        '
        Me.tabNRMSE.Controls.Add(Me.chtNRMSE)
        Me.tabNRMSE.Location = New System.Drawing.Point(4, 4)
        Me.tabNRMSE.Name = "tabNRMSE"
        Me.tabNRMSE.Padding = New System.Windows.Forms.Padding(3)
        Me.tabNRMSE.Size = New System.Drawing.Size(375, 176)
        Me.tabNRMSE.TabIndex = 4
        Me.tabNRMSE.Text = "NRMSE"
        Me.tabNRMSE.UseVisualStyleBackColor = True
        '
        'chtNRMSE
        '
        ChartArea5.AxisX.LabelAutoFitStyle = CType(((System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont) _
                Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap), System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles)
        ChartArea5.Name = "ChartArea1"
        Me.chtNRMSE.ChartAreas.Add(ChartArea5)
        Me.chtNRMSE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtNRMSE.Location = New System.Drawing.Point(3, 3)
        Me.chtNRMSE.Name = "chtNRMSE"
        BestLine4.BorderWidth = 2
        BestLine4.ChartArea = "ChartArea1"
        BestLine4.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        BestLine4.Name = "BestLine"
        FullModels4.ChartArea = "ChartArea1"
        FullModels4.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint
        FullModels4.Color = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        FullModels4.MarkerSize = 3
        FullModels4.Name = "FullModels"
        Me.chtNRMSE.Series.Add(BestLine4)
        Me.chtNRMSE.Series.Add(FullModels4)
        Me.chtNRMSE.Size = New System.Drawing.Size(369, 170)
        Me.chtNRMSE.TabIndex = 5
        Me.chtNRMSE.Text = "Chart5"
        '
        'tabNMAE
        '
        Me.tabNMAE.Controls.Add(Me.chtNMAE)
        Me.tabNMAE.Location = New System.Drawing.Point(4, 4)
        Me.tabNMAE.Name = "tabNMAE"
        Me.tabNMAE.Padding = New System.Windows.Forms.Padding(3)
        Me.tabNMAE.Size = New System.Drawing.Size(375, 176)
        Me.tabNMAE.TabIndex = 5
        Me.tabNMAE.Text = "NMAE"
        Me.tabNMAE.UseVisualStyleBackColor = True
        '
        'chtNMAE
        '
        ChartArea6.AxisX.LabelAutoFitStyle = CType(((System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont) _
                Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap), System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles)
        ChartArea6.Name = "ChartArea1"
        Me.chtNMAE.ChartAreas.Add(ChartArea6)
        Me.chtNMAE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtNMAE.Location = New System.Drawing.Point(3, 3)
        Me.chtNMAE.Name = "chtNMAE"
        BestLine5.BorderWidth = 2
        BestLine5.ChartArea = "ChartArea1"
        BestLine5.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        BestLine5.Name = "BestLine"
        FullModels5.ChartArea = "ChartArea1"
        FullModels5.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint
        FullModels5.Color = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        FullModels5.MarkerSize = 3
        FullModels5.Name = "FullModels"
        Me.chtNMAE.Series.Add(BestLine5)
        Me.chtNMAE.Series.Add(FullModels5)
        Me.chtNMAE.Size = New System.Drawing.Size(369, 170)
        Me.chtNMAE.TabIndex = 5
        Me.chtNMAE.Text = "Chart6"
        '
        'tabHalt
        '
        Me.tabHalt.BackColor = System.Drawing.SystemColors.Info
        Me.tabHalt.Controls.Add(Me.rtbHaltMessage)
        Me.tabHalt.Controls.Add(Me.lblHaltStatus)
        Me.tabHalt.Location = New System.Drawing.Point(4, 4)
        Me.tabHalt.Name = "tabHalt"
        Me.tabHalt.Padding = New System.Windows.Forms.Padding(3)
        Me.tabHalt.Size = New System.Drawing.Size(375, 176)
        Me.tabHalt.TabIndex = 6
        Me.tabHalt.Text = "Status"
        '
        'rtbHaltMessage
        '
        Me.rtbHaltMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbHaltMessage.BackColor = System.Drawing.SystemColors.Info
        Me.rtbHaltMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbHaltMessage.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.rtbHaltMessage.HideLinksUntilMouseover = False
        Me.rtbHaltMessage.Location = New System.Drawing.Point(7, 45)
        Me.rtbHaltMessage.Name = "rtbHaltMessage"
        Me.rtbHaltMessage.ReadOnly = True
        Me.rtbHaltMessage.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbHaltMessage.Size = New System.Drawing.Size(362, 125)
        Me.rtbHaltMessage.TabIndex = 5
        Me.rtbHaltMessage.Text = "Information updating..."
        Me.rtbHaltMessage.Visible = False
        '
        'lblHaltStatus
        '
        Me.lblHaltStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHaltStatus.AutoSize = True
        Me.lblHaltStatus.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHaltStatus.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblHaltStatus.Location = New System.Drawing.Point(0, 3)
        Me.lblHaltStatus.Name = "lblHaltStatus"
        Me.lblHaltStatus.Size = New System.Drawing.Size(264, 30)
        Me.lblHaltStatus.TabIndex = 4
        Me.lblHaltStatus.Text = "The experiment has halted."
        '
        'tabModels
        '
        Me.tabModels.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tabModels.Controls.Add(Me.pnlModelGrid)
        Me.tabModels.Controls.Add(Me.pnlPartialModelControls)
        Me.tabModels.Location = New System.Drawing.Point(4, 26)
        Me.tabModels.Name = "tabModels"
        Me.tabModels.Padding = New System.Windows.Forms.Padding(3)
        Me.tabModels.Size = New System.Drawing.Size(752, 223)
        Me.tabModels.TabIndex = 2
        Me.tabModels.Text = "Potential Models"
        '
        'pnlModelGrid
        '
        Me.pnlModelGrid.Controls.Add(Me.dgvModelGrid)
        Me.pnlModelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlModelGrid.Location = New System.Drawing.Point(3, 33)
        Me.pnlModelGrid.Name = "pnlModelGrid"
        Me.pnlModelGrid.Size = New System.Drawing.Size(746, 187)
        Me.pnlModelGrid.TabIndex = 1
        '
        'dgvModelGrid
        '
        Me.dgvModelGrid.AllowUserToAddRows = False
        Me.dgvModelGrid.AllowUserToDeleteRows = False
        Me.dgvModelGrid.AllowUserToResizeRows = False
        Me.dgvModelGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvModelGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvModelGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvModelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvModelGrid.EnableHeadersVisualStyles = False
        Me.dgvModelGrid.Location = New System.Drawing.Point(0, 0)
        Me.dgvModelGrid.MultiSelect = False
        Me.dgvModelGrid.Name = "dgvModelGrid"
        Me.dgvModelGrid.ReadOnly = True
        Me.dgvModelGrid.RowHeadersVisible = False
        Me.dgvModelGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvModelGrid.Size = New System.Drawing.Size(746, 187)
        Me.dgvModelGrid.TabIndex = 0
        '
        'pnlPartialModelControls
        '
        Me.pnlPartialModelControls.Controls.Add(Me.cmbPartialModelSelection)
        Me.pnlPartialModelControls.Controls.Add(Me.lblPartialModelSelection)
        Me.pnlPartialModelControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPartialModelControls.Location = New System.Drawing.Point(3, 3)
        Me.pnlPartialModelControls.MaximumSize = New System.Drawing.Size(0, 30)
        Me.pnlPartialModelControls.Name = "pnlPartialModelControls"
        Me.pnlPartialModelControls.Size = New System.Drawing.Size(746, 30)
        Me.pnlPartialModelControls.TabIndex = 0
        '
        'cmbPartialModelSelection
        '
        Me.cmbPartialModelSelection.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPartialModelSelection.FormattingEnabled = True
        Me.cmbPartialModelSelection.Location = New System.Drawing.Point(137, 3)
        Me.cmbPartialModelSelection.Name = "cmbPartialModelSelection"
        Me.cmbPartialModelSelection.Size = New System.Drawing.Size(150, LISTVIEW_MARGIN)
        Me.cmbPartialModelSelection.TabIndex = 2
        '
        'lblPartialModelSelection
        '
        Me.lblPartialModelSelection.AutoSize = True
        Me.lblPartialModelSelection.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPartialModelSelection.Location = New System.Drawing.Point(3, 6)
        Me.lblPartialModelSelection.Name = "lblPartialModelSelection"
        Me.lblPartialModelSelection.Size = New System.Drawing.Size(128, 13)
        Me.lblPartialModelSelection.TabIndex = 1
        Me.lblPartialModelSelection.Text = "Partial Model Selection:"
        '
        'tabInputs
        '
        Me.tabInputs.Controls.Add(Me.dgvInputs)
        Me.tabInputs.Location = New System.Drawing.Point(4, 26)
        Me.tabInputs.Name = "tabInputs"
        Me.tabInputs.Padding = New System.Windows.Forms.Padding(3)
        Me.tabInputs.Size = New System.Drawing.Size(752, 223)
        Me.tabInputs.TabIndex = 0
        Me.tabInputs.Text = "Potential Inputs"
        Me.tabInputs.UseVisualStyleBackColor = True
        '
        'dgvInputs
        '
        Me.dgvInputs.AllowUserToAddRows = False
        Me.dgvInputs.AllowUserToDeleteRows = False
        Me.dgvInputs.AllowUserToResizeRows = False
        Me.dgvInputs.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvInputs.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvInputs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvInputs.EnableHeadersVisualStyles = False
        Me.dgvInputs.Location = New System.Drawing.Point(3, 3)
        Me.dgvInputs.MultiSelect = False
        Me.dgvInputs.Name = "dgvInputs"
        Me.dgvInputs.ReadOnly = True
        Me.dgvInputs.RowHeadersVisible = False
        Me.dgvInputs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvInputs.Size = New System.Drawing.Size(746, 217)
        Me.dgvInputs.TabIndex = 1
        '
        'tabWorkQueue
        '
        Me.tabWorkQueue.Controls.Add(Me.dgvWorkQueue)
        Me.tabWorkQueue.Location = New System.Drawing.Point(4, 26)
        Me.tabWorkQueue.Name = "tabWorkQueue"
        Me.tabWorkQueue.Padding = New System.Windows.Forms.Padding(3)
        Me.tabWorkQueue.Size = New System.Drawing.Size(752, 223)
        Me.tabWorkQueue.TabIndex = 1
        Me.tabWorkQueue.Text = "Work Queue"
        Me.tabWorkQueue.UseVisualStyleBackColor = True
        '
        'dgvWorkQueue
        '
        Me.dgvWorkQueue.AllowUserToAddRows = False
        Me.dgvWorkQueue.AllowUserToDeleteRows = False
        Me.dgvWorkQueue.AllowUserToResizeRows = False
        Me.dgvWorkQueue.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvWorkQueue.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvWorkQueue.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvWorkQueue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWorkQueue.EnableHeadersVisualStyles = False
        Me.dgvWorkQueue.Location = New System.Drawing.Point(3, 3)
        Me.dgvWorkQueue.MultiSelect = False
        Me.dgvWorkQueue.Name = "dgvWorkQueue"
        Me.dgvWorkQueue.ReadOnly = True
        Me.dgvWorkQueue.RowHeadersVisible = False
        Me.dgvWorkQueue.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvWorkQueue.Size = New System.Drawing.Size(746, 217)
        Me.dgvWorkQueue.TabIndex = 2
        '
        'tabWorkHistory
        '
        Me.tabWorkHistory.Controls.Add(Me.dgvWorkHistory)
        Me.tabWorkHistory.Location = New System.Drawing.Point(4, 26)
        Me.tabWorkHistory.Name = "tabWorkHistory"
        Me.tabWorkHistory.Padding = New System.Windows.Forms.Padding(3)
        Me.tabWorkHistory.Size = New System.Drawing.Size(752, 223)
        Me.tabWorkHistory.TabIndex = 5
        Me.tabWorkHistory.Text = "Work History"
        Me.tabWorkHistory.UseVisualStyleBackColor = True
        '
        'dgvWorkHistory
        '
        Me.dgvWorkHistory.AllowUserToAddRows = False
        Me.dgvWorkHistory.AllowUserToDeleteRows = False
        Me.dgvWorkHistory.AllowUserToResizeRows = False
        Me.dgvWorkHistory.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvWorkHistory.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvWorkHistory.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvWorkHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWorkHistory.EnableHeadersVisualStyles = False
        Me.dgvWorkHistory.Location = New System.Drawing.Point(3, 3)
        Me.dgvWorkHistory.MultiSelect = False
        Me.dgvWorkHistory.Name = "dgvWorkHistory"
        Me.dgvWorkHistory.ReadOnly = True
        Me.dgvWorkHistory.RowHeadersVisible = False
        Me.dgvWorkHistory.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvWorkHistory.Size = New System.Drawing.Size(746, 217)
        Me.dgvWorkHistory.TabIndex = 3
        '
        'tabSearchTree
        '
        Me.tabSearchTree.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tabSearchTree.Controls.Add(Me.prgUpdateSearchTree)
        Me.tabSearchTree.Controls.Add(Me.lblSearchTreeStatus)
        Me.tabSearchTree.Controls.Add(Me.btnUpdateSearchTree)
        Me.tabSearchTree.Controls.Add(Me.tvSearchTree)
        Me.tabSearchTree.Location = New System.Drawing.Point(4, 26)
        Me.tabSearchTree.Name = "tabSearchTree"
        Me.tabSearchTree.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSearchTree.Size = New System.Drawing.Size(752, 223)
        Me.tabSearchTree.TabIndex = 6
        Me.tabSearchTree.Text = "Search Tree"
        '
        'prgUpdateSearchTree
        '
        Me.prgUpdateSearchTree.Location = New System.Drawing.Point(6, 48)
        Me.prgUpdateSearchTree.Name = "prgUpdateSearchTree"
        Me.prgUpdateSearchTree.Size = New System.Drawing.Size(136, 14)
        Me.prgUpdateSearchTree.TabIndex = 14
        Me.prgUpdateSearchTree.Visible = False
        '
        'lblSearchTreeStatus
        '
        Me.lblSearchTreeStatus.AutoSize = True
        Me.lblSearchTreeStatus.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearchTreeStatus.ForeColor = System.Drawing.Color.Blue
        Me.lblSearchTreeStatus.Location = New System.Drawing.Point(3, 32)
        Me.lblSearchTreeStatus.Name = "lblSearchTreeStatus"
        Me.lblSearchTreeStatus.Size = New System.Drawing.Size(65, 13)
        Me.lblSearchTreeStatus.TabIndex = 2
        Me.lblSearchTreeStatus.Text = "Updating..."
        '
        'btnUpdateSearchTree
        '
        Me.btnUpdateSearchTree.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUpdateSearchTree.Location = New System.Drawing.Point(6, 6)
        Me.btnUpdateSearchTree.Name = "btnUpdateSearchTree"
        Me.btnUpdateSearchTree.Size = New System.Drawing.Size(136, 23)
        Me.btnUpdateSearchTree.TabIndex = 1
        Me.btnUpdateSearchTree.Text = "Update Tree"
        Me.btnUpdateSearchTree.UseVisualStyleBackColor = True
        '
        'tvSearchTree
        '
        Me.tvSearchTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvSearchTree.ContextMenuStrip = Me.mnuSearchTree
        Me.tvSearchTree.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvSearchTree.Location = New System.Drawing.Point(148, 6)
        Me.tvSearchTree.Name = "tvSearchTree"
        Me.tvSearchTree.Size = New System.Drawing.Size(598, 211)
        Me.tvSearchTree.TabIndex = 0
        '
        'tabSettings
        '
        Me.tabSettings.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tabSettings.Controls.Add(Me.sptSettings)
        Me.tabSettings.Location = New System.Drawing.Point(4, 26)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSettings.Size = New System.Drawing.Size(752, 223)
        Me.tabSettings.TabIndex = 4
        Me.tabSettings.Text = "Settings"
        '
        'sptSettings
        '
        Me.sptSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptSettings.Location = New System.Drawing.Point(3, 3)
        Me.sptSettings.Name = "sptSettings"
        '
        'sptSettings.Panel1
        '
        Me.sptSettings.Panel1.Controls.Add(Me.pnlSettingsRight)
        '
        'sptSettings.Panel2
        '
        Me.sptSettings.Panel2.Controls.Add(Me.pnlSettingsLeft)
        Me.sptSettings.Size = New System.Drawing.Size(746, 217)
        Me.sptSettings.SplitterDistance = 377
        Me.sptSettings.TabIndex = 0
        '
        'pnlSettingsRight
        '
        Me.pnlSettingsRight.Controls.Add(Me.grpActions)
        Me.pnlSettingsRight.Controls.Add(Me.grpPriorities)
        Me.pnlSettingsRight.Controls.Add(Me.txtExperimentName)
        Me.pnlSettingsRight.Controls.Add(Me.btnViewRawInputs)
        Me.pnlSettingsRight.Controls.Add(Me.grpNotes)
        Me.pnlSettingsRight.Controls.Add(Me.btnDeleteExperiment)
        Me.pnlSettingsRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSettingsRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlSettingsRight.Name = "pnlSettingsRight"
        Me.pnlSettingsRight.Size = New System.Drawing.Size(377, 217)
        Me.pnlSettingsRight.TabIndex = 0
        '
        'grpActions
        '
        Me.grpActions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpActions.Controls.Add(Me.cboAdjustExperiment)
        Me.grpActions.Controls.Add(Me.lblHaltExperiment)
        Me.grpActions.Controls.Add(Me.cboHaltExperiment)
        Me.grpActions.Controls.Add(Me.lblAdjustExperiment)
        Me.grpActions.Controls.Add(Me.lblProcessingListLabel)
        Me.grpActions.Controls.Add(Me.lblEmail)
        Me.grpActions.Controls.Add(Me.txtEmail)
        Me.grpActions.Controls.Add(Me.lblProcessingList)
        Me.grpActions.ExpansionHeight = 38
        Me.grpActions.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
        Me.grpActions.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpActions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpActions.ForeColor2 = System.Drawing.Color.Empty
        Me.grpActions.Location = New System.Drawing.Point(3, 31)
        Me.grpActions.Name = "grpActions"
        Me.grpActions.Size = New System.Drawing.Size(371, 16)
        Me.grpActions.TabIndex = 8
        Me.grpActions.TabStop = False
        Me.grpActions.Text = "Search Characteristics"
        Me.grpActions.Text2 = ""
        '
        'cboAdjustExperiment
        '
        Me.cboAdjustExperiment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAdjustExperiment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdjustExperiment.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAdjustExperiment.FormattingEnabled = True
        Me.cboAdjustExperiment.Location = New System.Drawing.Point(178, 42)
        Me.cboAdjustExperiment.Name = "cboAdjustExperiment"
        Me.cboAdjustExperiment.Size = New System.Drawing.Size(187, LISTVIEW_MARGIN)
        Me.cboAdjustExperiment.TabIndex = 35
        '
        'lblHaltExperiment
        '
        Me.lblHaltExperiment.AutoSize = True
        Me.lblHaltExperiment.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHaltExperiment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHaltExperiment.Location = New System.Drawing.Point(6, 72)
        Me.lblHaltExperiment.Name = "lblHaltExperiment"
        Me.lblHaltExperiment.Size = New System.Drawing.Size(161, 13)
        Me.lblHaltExperiment.TabIndex = 34
        Me.lblHaltExperiment.Text = "Halt Search On Potential Best:"
        '
        'cboHaltExperiment
        '
        Me.cboHaltExperiment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboHaltExperiment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHaltExperiment.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboHaltExperiment.FormattingEnabled = True
        Me.cboHaltExperiment.Location = New System.Drawing.Point(178, 69)
        Me.cboHaltExperiment.Name = "cboHaltExperiment"
        Me.cboHaltExperiment.Size = New System.Drawing.Size(187, LISTVIEW_MARGIN)
        Me.cboHaltExperiment.TabIndex = 33
        '
        'lblAdjustExperiment
        '
        Me.lblAdjustExperiment.AutoSize = True
        Me.lblAdjustExperiment.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdjustExperiment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAdjustExperiment.Location = New System.Drawing.Point(6, 45)
        Me.lblAdjustExperiment.Name = "lblAdjustExperiment"
        Me.lblAdjustExperiment.Size = New System.Drawing.Size(160, 13)
        Me.lblAdjustExperiment.TabIndex = 32
        Me.lblAdjustExperiment.Text = "Adjust Search During Plateau:"
        '
        'lblProcessingListLabel
        '
        Me.lblProcessingListLabel.AutoSize = True
        Me.lblProcessingListLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProcessingListLabel.Location = New System.Drawing.Point(6, 18)
        Me.lblProcessingListLabel.Name = "lblProcessingListLabel"
        Me.lblProcessingListLabel.Size = New System.Drawing.Size(85, 13)
        Me.lblProcessingListLabel.TabIndex = 13
        Me.lblProcessingListLabel.Text = "Processing List:"
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEmail.Location = New System.Drawing.Point(6, 99)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(105, 13)
        Me.lblEmail.TabIndex = 31
        Me.lblEmail.Text = "Notification E-mail:"
        '
        'txtEmail
        '
        Me.txtEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEmail.Location = New System.Drawing.Point(117, 96)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(248, 22)
        Me.txtEmail.TabIndex = 30
        '
        'lblProcessingList
        '
        Me.lblProcessingList.AutoSize = True
        Me.lblProcessingList.ChangeColorOnRollover = False
        Me.lblProcessingList.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProcessingList.ForeColor = System.Drawing.Color.Blue
        Me.lblProcessingList.ForeColorRollover = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.lblProcessingList.Location = New System.Drawing.Point(114, 18)
        Me.lblProcessingList.Name = "lblProcessingList"
        Me.lblProcessingList.Size = New System.Drawing.Size(128, 13)
        Me.lblProcessingList.TabIndex = 12
        Me.lblProcessingList.Text = "Selected Processing List"
        '
        'grpPriorities
        '
        Me.grpPriorities.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpPriorities.Controls.Add(Me.cboEvolveTopologyPriority)
        Me.grpPriorities.Controls.Add(Me.lblEvolveParametersPriority)
        Me.grpPriorities.Controls.Add(Me.cboEvolveParametersPriority)
        Me.grpPriorities.Controls.Add(Me.lblEvolveTopologyPriority)
        Me.grpPriorities.ExpansionHeight = 52
        Me.grpPriorities.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
        Me.grpPriorities.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpPriorities.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpPriorities.ForeColor2 = System.Drawing.Color.Empty
        Me.grpPriorities.Location = New System.Drawing.Point(3, 53)
        Me.grpPriorities.Name = "grpPriorities"
        Me.grpPriorities.Size = New System.Drawing.Size(371, 16)
        Me.grpPriorities.TabIndex = 12
        Me.grpPriorities.TabStop = False
        Me.grpPriorities.Text = "Adjust Priorities"
        Me.grpPriorities.Text2 = ""
        '
        'cboEvolveTopologyPriority
        '
        Me.cboEvolveTopologyPriority.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboEvolveTopologyPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEvolveTopologyPriority.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboEvolveTopologyPriority.FormattingEnabled = True
        Me.cboEvolveTopologyPriority.Location = New System.Drawing.Point(178, LISTVIEW_MARGIN)
        Me.cboEvolveTopologyPriority.Name = "cboEvolveTopologyPriority"
        Me.cboEvolveTopologyPriority.Size = New System.Drawing.Size(187, LISTVIEW_MARGIN)
        Me.cboEvolveTopologyPriority.TabIndex = 35
        '
        'lblEvolveParametersPriority
        '
        Me.lblEvolveParametersPriority.AutoSize = True
        Me.lblEvolveParametersPriority.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvolveParametersPriority.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEvolveParametersPriority.Location = New System.Drawing.Point(7, 51)
        Me.lblEvolveParametersPriority.Name = "lblEvolveParametersPriority"
        Me.lblEvolveParametersPriority.Size = New System.Drawing.Size(138, 13)
        Me.lblEvolveParametersPriority.TabIndex = 34
        Me.lblEvolveParametersPriority.Text = "Evolve Neural Parameters:"
        '
        'cboEvolveParametersPriority
        '
        Me.cboEvolveParametersPriority.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboEvolveParametersPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEvolveParametersPriority.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboEvolveParametersPriority.FormattingEnabled = True
        Me.cboEvolveParametersPriority.Location = New System.Drawing.Point(178, 48)
        Me.cboEvolveParametersPriority.Name = "cboEvolveParametersPriority"
        Me.cboEvolveParametersPriority.Size = New System.Drawing.Size(187, LISTVIEW_MARGIN)
        Me.cboEvolveParametersPriority.TabIndex = 33
        '
        'lblEvolveTopologyPriority
        '
        Me.lblEvolveTopologyPriority.AutoSize = True
        Me.lblEvolveTopologyPriority.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvolveTopologyPriority.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEvolveTopologyPriority.Location = New System.Drawing.Point(7, 24)
        Me.lblEvolveTopologyPriority.Name = "lblEvolveTopologyPriority"
        Me.lblEvolveTopologyPriority.Size = New System.Drawing.Size(139, 13)
        Me.lblEvolveTopologyPriority.TabIndex = 32
        Me.lblEvolveTopologyPriority.Text = "Evolve Neural Topologies:"
        '
        'txtExperimentName
        '
        Me.txtExperimentName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExperimentName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExperimentName.Location = New System.Drawing.Point(3, 3)
        Me.txtExperimentName.Name = "txtExperimentName"
        Me.txtExperimentName.Size = New System.Drawing.Size(371, 22)
        Me.txtExperimentName.TabIndex = 10
        Me.txtExperimentName.Text = "Experiment Name"
        '
        'btnViewRawInputs
        '
        Me.btnViewRawInputs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnViewRawInputs.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewRawInputs.Location = New System.Drawing.Point(3, 191)
        Me.btnViewRawInputs.Name = "btnViewRawInputs"
        Me.btnViewRawInputs.Size = New System.Drawing.Size(150, 23)
        Me.btnViewRawInputs.TabIndex = 9
        Me.btnViewRawInputs.Text = "View Raw Inputs..."
        Me.btnViewRawInputs.UseVisualStyleBackColor = True
        '
        'grpNotes
        '
        Me.grpNotes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpNotes.Controls.Add(Me.rtbNotes)
        Me.grpNotes.ExpansionHeight = 55
        Me.grpNotes.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
        Me.grpNotes.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpNotes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpNotes.ForeColor2 = System.Drawing.Color.Empty
        Me.grpNotes.Location = New System.Drawing.Point(3, 75)
        Me.grpNotes.Name = "grpNotes"
        Me.grpNotes.Size = New System.Drawing.Size(371, 16)
        Me.grpNotes.TabIndex = 11
        Me.grpNotes.TabStop = False
        Me.grpNotes.Text = "Notes"
        Me.grpNotes.Text2 = ""
        '
        'rtbNotes
        '
        Me.rtbNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbNotes.Location = New System.Drawing.Point(3, 18)
        Me.rtbNotes.Name = "rtbNotes"
        Me.rtbNotes.Size = New System.Drawing.Size(365, 0)
        Me.rtbNotes.TabIndex = 30
        Me.rtbNotes.Text = ""
        '
        'btnDeleteExperiment
        '
        Me.btnDeleteExperiment.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteExperiment.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeleteExperiment.Location = New System.Drawing.Point(159, 191)
        Me.btnDeleteExperiment.Name = "btnDeleteExperiment"
        Me.btnDeleteExperiment.Size = New System.Drawing.Size(150, 23)
        Me.btnDeleteExperiment.TabIndex = 10
        Me.btnDeleteExperiment.Text = "Delete Experiment"
        Me.btnDeleteExperiment.UseVisualStyleBackColor = True
        '
        'pnlSettingsLeft
        '
        Me.pnlSettingsLeft.Controls.Add(Me.grpDataAllocationDisplay)
        Me.pnlSettingsLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSettingsLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlSettingsLeft.Name = "pnlSettingsLeft"
        Me.pnlSettingsLeft.Size = New System.Drawing.Size(365, 217)
        Me.pnlSettingsLeft.TabIndex = 0
        '
        'grpDataAllocationDisplay
        '
        Me.grpDataAllocationDisplay.BackColor = System.Drawing.Color.Transparent
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblAllocationType)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblDataAllocationPending)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblDataSequence)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblProjectTotalRows)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblSetAsideRows)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblProjectTotal)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblSetAside)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblExperimentTotal)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblTotalRows)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblAllocationInfo)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblTestingPercent)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblCrossValPercent)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblTrainingPercent)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblCrossVal)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblTraining)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblTesting)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblCrossValRows)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblTrainingRows)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblTestingRows)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblUnderline)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblUnderline2)
        Me.grpDataAllocationDisplay.Controls.Add(Me.chtLeaveNOutBarChart)
        Me.grpDataAllocationDisplay.Controls.Add(Me.chtSegmentationPieChart)
        Me.grpDataAllocationDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDataAllocationDisplay.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDataAllocationDisplay.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDataAllocationDisplay.Location = New System.Drawing.Point(0, 0)
        Me.grpDataAllocationDisplay.Name = "grpDataAllocationDisplay"
        Me.grpDataAllocationDisplay.Size = New System.Drawing.Size(365, 217)
        Me.grpDataAllocationDisplay.TabIndex = 27
        Me.grpDataAllocationDisplay.TabStop = False
        Me.grpDataAllocationDisplay.Text = "Data Allocation"
        Me.grpDataAllocationDisplay.Text2 = ""
        '
        'lblAllocationType
        '
        Me.lblAllocationType.AutoSize = True
        Me.lblAllocationType.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllocationType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAllocationType.Location = New System.Drawing.Point(175, 22)
        Me.lblAllocationType.Name = "lblAllocationType"
        Me.lblAllocationType.Size = New System.Drawing.Size(117, 19)
        Me.lblAllocationType.TabIndex = 40
        Me.lblAllocationType.Text = "Standard Training"
        '
        'lblDataAllocationPending
        '
        Me.lblDataAllocationPending.AutoSize = True
        Me.lblDataAllocationPending.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.lblDataAllocationPending.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDataAllocationPending.ForeColor = System.Drawing.Color.OrangeRed
        Me.lblDataAllocationPending.Location = New System.Drawing.Point(175, 184)
        Me.lblDataAllocationPending.Name = "lblDataAllocationPending"
        Me.lblDataAllocationPending.Size = New System.Drawing.Size(174, 13)
        Me.lblDataAllocationPending.TabIndex = 38
        Me.lblDataAllocationPending.Text = "Statistics Pending Data Cleaning"
        Me.lblDataAllocationPending.Visible = False
        '
        'lblDataSequence
        '
        Me.lblDataSequence.AutoSize = True
        Me.lblDataSequence.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDataSequence.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDataSequence.Location = New System.Drawing.Point(175, 56)
        Me.lblDataSequence.Name = "lblDataSequence"
        Me.lblDataSequence.Size = New System.Drawing.Size(144, 13)
        Me.lblDataSequence.TabIndex = 37
        Me.lblDataSequence.Text = "Data sequence description"
        '
        'lblProjectTotalRows
        '
        Me.lblProjectTotalRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProjectTotalRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProjectTotalRows.Location = New System.Drawing.Point(283, 156)
        Me.lblProjectTotalRows.Name = "lblProjectTotalRows"
        Me.lblProjectTotalRows.Size = New System.Drawing.Size(76, 15)
        Me.lblProjectTotalRows.TabIndex = 33
        Me.lblProjectTotalRows.Text = "1000 rows"
        Me.lblProjectTotalRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSetAsideRows
        '
        Me.lblSetAsideRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSetAsideRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSetAsideRows.Location = New System.Drawing.Point(283, 137)
        Me.lblSetAsideRows.Name = "lblSetAsideRows"
        Me.lblSetAsideRows.Size = New System.Drawing.Size(76, 15)
        Me.lblSetAsideRows.TabIndex = 32
        Me.lblSetAsideRows.Text = "1000 rows"
        Me.lblSetAsideRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblProjectTotal
        '
        Me.lblProjectTotal.AutoSize = True
        Me.lblProjectTotal.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProjectTotal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProjectTotal.Location = New System.Drawing.Point(175, 156)
        Me.lblProjectTotal.Name = "lblProjectTotal"
        Me.lblProjectTotal.Size = New System.Drawing.Size(73, 13)
        Me.lblProjectTotal.TabIndex = 31
        Me.lblProjectTotal.Text = "Project Total:"
        '
        'lblSetAside
        '
        Me.lblSetAside.AutoSize = True
        Me.lblSetAside.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSetAside.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSetAside.Location = New System.Drawing.Point(175, 137)
        Me.lblSetAside.Name = "lblSetAside"
        Me.lblSetAside.Size = New System.Drawing.Size(96, 13)
        Me.lblSetAside.TabIndex = 29
        Me.lblSetAside.Text = "Project Set-Aside:"
        '
        'lblExperimentTotal
        '
        Me.lblExperimentTotal.AutoSize = True
        Me.lblExperimentTotal.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExperimentTotal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExperimentTotal.Location = New System.Drawing.Point(175, 122)
        Me.lblExperimentTotal.Name = "lblExperimentTotal"
        Me.lblExperimentTotal.Size = New System.Drawing.Size(95, 13)
        Me.lblExperimentTotal.TabIndex = 17
        Me.lblExperimentTotal.Text = "Experiment Total:"
        '
        'lblTotalRows
        '
        Me.lblTotalRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTotalRows.Location = New System.Drawing.Point(283, 122)
        Me.lblTotalRows.Name = "lblTotalRows"
        Me.lblTotalRows.Size = New System.Drawing.Size(76, 15)
        Me.lblTotalRows.TabIndex = 15
        Me.lblTotalRows.Text = "1000 rows"
        Me.lblTotalRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAllocationInfo
        '
        Me.lblAllocationInfo.AutoSize = True
        Me.lblAllocationInfo.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllocationInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAllocationInfo.Location = New System.Drawing.Point(175, 43)
        Me.lblAllocationInfo.Name = "lblAllocationInfo"
        Me.lblAllocationInfo.Size = New System.Drawing.Size(146, 13)
        Me.lblAllocationInfo.TabIndex = 14
        Me.lblAllocationInfo.Text = "Data allocation description"
        '
        'lblTestingPercent
        '
        Me.lblTestingPercent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTestingPercent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTestingPercent.Location = New System.Drawing.Point(241, 103)
        Me.lblTestingPercent.Name = "lblTestingPercent"
        Me.lblTestingPercent.Size = New System.Drawing.Size(40, 15)
        Me.lblTestingPercent.TabIndex = 12
        Me.lblTestingPercent.Text = "33.3%"
        Me.lblTestingPercent.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCrossValPercent
        '
        Me.lblCrossValPercent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCrossValPercent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCrossValPercent.Location = New System.Drawing.Point(241, 88)
        Me.lblCrossValPercent.Name = "lblCrossValPercent"
        Me.lblCrossValPercent.Size = New System.Drawing.Size(40, 15)
        Me.lblCrossValPercent.TabIndex = 11
        Me.lblCrossValPercent.Text = "33.3%"
        Me.lblCrossValPercent.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTrainingPercent
        '
        Me.lblTrainingPercent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrainingPercent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTrainingPercent.Location = New System.Drawing.Point(241, 73)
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
        Me.lblCrossVal.Location = New System.Drawing.Point(175, 88)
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
        Me.lblTraining.Location = New System.Drawing.Point(175, 73)
        Me.lblTraining.Name = "lblTraining"
        Me.lblTraining.Size = New System.Drawing.Size(52, 13)
        Me.lblTraining.TabIndex = 0
        Me.lblTraining.Text = "Training:"
        '
        'lblTesting
        '
        Me.lblTesting.AutoSize = True
        Me.lblTesting.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTesting.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTesting.Location = New System.Drawing.Point(175, 103)
        Me.lblTesting.Name = "lblTesting"
        Me.lblTesting.Size = New System.Drawing.Size(53, 13)
        Me.lblTesting.TabIndex = 2
        Me.lblTesting.Text = "Evaluate:"
        '
        'lblCrossValRows
        '
        Me.lblCrossValRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCrossValRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCrossValRows.Location = New System.Drawing.Point(283, 88)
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
        Me.lblTrainingRows.Location = New System.Drawing.Point(283, 73)
        Me.lblTrainingRows.Name = "lblTrainingRows"
        Me.lblTrainingRows.Size = New System.Drawing.Size(76, 15)
        Me.lblTrainingRows.TabIndex = 7
        Me.lblTrainingRows.Text = "1000 rows"
        Me.lblTrainingRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTestingRows
        '
        Me.lblTestingRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTestingRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTestingRows.Location = New System.Drawing.Point(283, 103)
        Me.lblTestingRows.Name = "lblTestingRows"
        Me.lblTestingRows.Size = New System.Drawing.Size(76, 15)
        Me.lblTestingRows.TabIndex = 9
        Me.lblTestingRows.Text = "1000 rows"
        Me.lblTestingRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblUnderline
        '
        Me.lblUnderline.AutoSize = True
        Me.lblUnderline.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnderline.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblUnderline.Location = New System.Drawing.Point(176, 107)
        Me.lblUnderline.Name = "lblUnderline"
        Me.lblUnderline.Size = New System.Drawing.Size(184, 13)
        Me.lblUnderline.TabIndex = 28
        Me.lblUnderline.Text = "                                                           "
        '
        'lblUnderline2
        '
        Me.lblUnderline2.AutoSize = True
        Me.lblUnderline2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnderline2.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblUnderline2.Location = New System.Drawing.Point(175, 141)
        Me.lblUnderline2.Name = "lblUnderline2"
        Me.lblUnderline2.Size = New System.Drawing.Size(184, 13)
        Me.lblUnderline2.TabIndex = 30
        Me.lblUnderline2.Text = "                                                           "
        '
        'chtLeaveNOutBarChart
        '
        Me.chtLeaveNOutBarChart.BorderlineColor = System.Drawing.Color.Black
        Me.chtLeaveNOutBarChart.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtLeaveNOutBarChart.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea7.Area3DStyle.PointDepth = 50
        ChartArea7.Area3DStyle.WallWidth = 0
        ChartArea7.AxisX.Enabled = System.Windows.Forms.DataVisualization.Charting.AxisEnabled.[False]
        ChartArea7.AxisY.Enabled = System.Windows.Forms.DataVisualization.Charting.AxisEnabled.[False]
        ChartArea7.Name = "ChartArea1"
        Me.chtLeaveNOutBarChart.ChartAreas.Add(ChartArea7)
        Me.chtLeaveNOutBarChart.Location = New System.Drawing.Point(6, 22)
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
        Me.chtLeaveNOutBarChart.Size = New System.Drawing.Size(163, 188)
        Me.chtLeaveNOutBarChart.TabIndex = 39
        Me.chtLeaveNOutBarChart.Text = "Chart1"
        '
        'chtSegmentationPieChart
        '
        Me.chtSegmentationPieChart.BorderlineColor = System.Drawing.Color.Black
        Me.chtSegmentationPieChart.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtSegmentationPieChart.BorderSkin.BorderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtSegmentationPieChart.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea8.Name = "ChartArea1"
        Me.chtSegmentationPieChart.ChartAreas.Add(ChartArea8)
        Me.chtSegmentationPieChart.Location = New System.Drawing.Point(6, 22)
        Me.chtSegmentationPieChart.Name = "chtSegmentationPieChart"
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie
        Series1.Name = "Series1"
        Me.chtSegmentationPieChart.Series.Add(Series1)
        Me.chtSegmentationPieChart.Size = New System.Drawing.Size(163, 188)
        Me.chtSegmentationPieChart.TabIndex = 5
        Me.chtSegmentationPieChart.Text = "Chart1"
        '
        'sptBottom
        '
        Me.sptBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptBottom.Location = New System.Drawing.Point(0, 0)
        Me.sptBottom.Name = "sptBottom"
        '
        'sptBottom.Panel1
        '
        Me.sptBottom.Panel1.BackColor = System.Drawing.SystemColors.InactiveBorder
        '
        'sptBottom.Panel2
        '
        Me.sptBottom.Panel2.Controls.Add(Me.pnlBottomRight)
        Me.sptBottom.Size = New System.Drawing.Size(760, 243)
        Me.sptBottom.SplitterDistance = 445
        Me.sptBottom.TabIndex = 0
        '
        'pnlBottomRight
        '
        Me.pnlBottomRight.Controls.Add(Me.sptBottomRight)
        Me.pnlBottomRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomRight.Name = "pnlBottomRight"
        Me.pnlBottomRight.Size = New System.Drawing.Size(311, 243)
        Me.pnlBottomRight.TabIndex = 0
        '
        'sptBottomRight
        '
        Me.sptBottomRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptBottomRight.Location = New System.Drawing.Point(0, 0)
        Me.sptBottomRight.Name = "sptBottomRight"
        Me.sptBottomRight.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptBottomRight.Panel2
        '
        Me.sptBottomRight.Panel2.Controls.Add(Me.pnlBottomRightBottom)
        Me.sptBottomRight.Size = New System.Drawing.Size(311, 243)
        Me.sptBottomRight.SplitterDistance = 120
        Me.sptBottomRight.TabIndex = 0
        '
        'pnlBottomRightBottom
        '
        Me.pnlBottomRightBottom.Controls.Add(Me.grpExperimentStatus)
        Me.pnlBottomRightBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomRightBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomRightBottom.Name = "pnlBottomRightBottom"
        Me.pnlBottomRightBottom.Size = New System.Drawing.Size(311, 119)
        Me.pnlBottomRightBottom.TabIndex = 0
        '
        'grpExperimentStatus
        '
        Me.grpExperimentStatus.Controls.Add(Me.pnlExperimentStatusText)
        Me.grpExperimentStatus.Controls.Add(Me.lvExperimentStatistics)
        Me.grpExperimentStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpExperimentStatus.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpExperimentStatus.ForeColor2 = System.Drawing.Color.Empty
        Me.grpExperimentStatus.Location = New System.Drawing.Point(0, 0)
        Me.grpExperimentStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.grpExperimentStatus.Name = "grpExperimentStatus"
        Me.grpExperimentStatus.Padding = New System.Windows.Forms.Padding(0)
        Me.grpExperimentStatus.Size = New System.Drawing.Size(311, 119)
        Me.grpExperimentStatus.TabIndex = 9
        Me.grpExperimentStatus.TabStop = False
        Me.grpExperimentStatus.Text = "Experiment Status"
        Me.grpExperimentStatus.Text2 = ""
        '
        'pnlExperimentStatusText
        '
        Me.pnlExperimentStatusText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlExperimentStatusText.BackColor = System.Drawing.SystemColors.Info
        Me.pnlExperimentStatusText.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pnlExperimentStatusText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlExperimentStatusText.Controls.Add(Me.prgPreModelStatus)
        Me.pnlExperimentStatusText.Controls.Add(Me.rtbExperimentStatus)
        Me.pnlExperimentStatusText.Location = New System.Drawing.Point(0, 58)
        Me.pnlExperimentStatusText.Name = "pnlExperimentStatusText"
        Me.pnlExperimentStatusText.Size = New System.Drawing.Size(311, 61)
        Me.pnlExperimentStatusText.TabIndex = 13
        '
        'prgPreModelStatus
        '
        Me.prgPreModelStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prgPreModelStatus.Location = New System.Drawing.Point(211, 45)
        Me.prgPreModelStatus.Name = "prgPreModelStatus"
        Me.prgPreModelStatus.Size = New System.Drawing.Size(98, 14)
        Me.prgPreModelStatus.TabIndex = 13
        Me.prgPreModelStatus.Visible = False
        '
        'rtbExperimentStatus
        '
        Me.rtbExperimentStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbExperimentStatus.BackColor = System.Drawing.SystemColors.Info
        Me.rtbExperimentStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbExperimentStatus.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.rtbExperimentStatus.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbExperimentStatus.HideLinksUntilMouseover = True
        Me.rtbExperimentStatus.Location = New System.Drawing.Point(3, 3)
        Me.rtbExperimentStatus.Name = "rtbExperimentStatus"
        Me.rtbExperimentStatus.ReadOnly = True
        Me.rtbExperimentStatus.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbExperimentStatus.Size = New System.Drawing.Size(304, 54)
        Me.rtbExperimentStatus.TabIndex = 14
        Me.rtbExperimentStatus.Text = "Information updating..."
        '
        'lvExperimentStatistics
        '
        Me.lvExperimentStatistics.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvExperimentStatistics.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvExperimentStatistics.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvExperimentStatistics.FullRowSelect = True
        Me.lvExperimentStatistics.GridLines = True
        Me.lvExperimentStatistics.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvExperimentStatistics.HideSelection = False
        Me.lvExperimentStatistics.Location = New System.Drawing.Point(0, 18)
        Me.lvExperimentStatistics.MultiSelect = False
        Me.lvExperimentStatistics.Name = "lvExperimentStatistics"
        Me.lvExperimentStatistics.ShowItemToolTips = True
        Me.lvExperimentStatistics.Size = New System.Drawing.Size(311, 41)
        Me.lvExperimentStatistics.TabIndex = 2
        Me.lvExperimentStatistics.UseCompatibleStateImageBehavior = False
        Me.lvExperimentStatistics.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Description"
        Me.ColumnHeader1.Width = 200
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Value"
        Me.ColumnHeader2.Width = 80
        '
        'tipToolTip
        '
        Me.tipToolTip.AutoPopDelay = 10000
        Me.tipToolTip.InitialDelay = 500
        Me.tipToolTip.IsBalloon = True
        Me.tipToolTip.ReshowDelay = 100
        Me.tipToolTip.ShowAlways = True
        '
        'ctlDPPanel_ExperimentDashboard
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.sptFull)
        Me.Name = "ctlDPPanel_ExperimentDashboard"
        Me.Controls.SetChildIndex(Me.sptFull, 0)
        Me.mnuOverviewInputs.ResumeLayout(False)
        Me.mnuOverviewModels.ResumeLayout(False)
        Me.mnuModelsTab.ResumeLayout(False)
        Me.mnuInputsTab.ResumeLayout(False)
        Me.mnuWorkQueueTab.ResumeLayout(False)
        Me.mnuWorkHistoryTab.ResumeLayout(False)
        Me.mnuSearchTree.ResumeLayout(False)
        Me.sptFull.Panel1.ResumeLayout(False)
        Me.sptFull.Panel2.ResumeLayout(False)
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.tctExperimentTabs.ResumeLayout(False)
        Me.tabOverview.ResumeLayout(False)
        Me.sptOverview.Panel1.ResumeLayout(False)
        Me.sptOverview.Panel2.ResumeLayout(False)
        CType(Me.sptOverview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptOverview.ResumeLayout(False)
        Me.pnlTopLeft.ResumeLayout(False)
        Me.pnlTopLeft.PerformLayout()
        Me.sptOverviewLeft.Panel1.ResumeLayout(False)
        Me.sptOverviewLeft.Panel2.ResumeLayout(False)
        CType(Me.sptOverviewLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptOverviewLeft.ResumeLayout(False)
        Me.pnlTopLeftTop.ResumeLayout(False)
        Me.grpOverviewInputs.ResumeLayout(False)
        CType(Me.dgvOverviewInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopLeftBottom.ResumeLayout(False)
        Me.grpOverviewModels.ResumeLayout(False)
        Me.pnlModelsPending.ResumeLayout(False)
        CType(Me.dgvOverviewModels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopRight.ResumeLayout(False)
        Me.grpBestOverTime.ResumeLayout(False)
        Me.tctBestOverTime.ResumeLayout(False)
        Me.tabScore.ResumeLayout(False)
        CType(Me.chtRanking, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPercentCorrect.ResumeLayout(False)
        CType(Me.chtPercentCorrect, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabAreaUnderROC.ResumeLayout(False)
        CType(Me.chtAreaUnderROC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabCorrelation.ResumeLayout(False)
        CType(Me.chtCorrelation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabNRMSE.ResumeLayout(False)
        CType(Me.chtNRMSE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabNMAE.ResumeLayout(False)
        CType(Me.chtNMAE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabHalt.ResumeLayout(False)
        Me.tabHalt.PerformLayout()
        Me.tabModels.ResumeLayout(False)
        Me.pnlModelGrid.ResumeLayout(False)
        CType(Me.dgvModelGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPartialModelControls.ResumeLayout(False)
        Me.pnlPartialModelControls.PerformLayout()
        Me.tabInputs.ResumeLayout(False)
        CType(Me.dgvInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabWorkQueue.ResumeLayout(False)
        CType(Me.dgvWorkQueue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabWorkHistory.ResumeLayout(False)
        CType(Me.dgvWorkHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSearchTree.ResumeLayout(False)
        Me.tabSearchTree.PerformLayout()
        Me.tabSettings.ResumeLayout(False)
        Me.sptSettings.Panel1.ResumeLayout(False)
        Me.sptSettings.Panel2.ResumeLayout(False)
        CType(Me.sptSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptSettings.ResumeLayout(False)
        Me.pnlSettingsRight.ResumeLayout(False)
        Me.pnlSettingsRight.PerformLayout()
        Me.grpActions.ResumeLayout(False)
        Me.grpActions.PerformLayout()
        Me.grpPriorities.ResumeLayout(False)
        Me.grpPriorities.PerformLayout()
        Me.grpNotes.ResumeLayout(False)
        Me.pnlSettingsLeft.ResumeLayout(False)
        Me.grpDataAllocationDisplay.ResumeLayout(False)
        Me.grpDataAllocationDisplay.PerformLayout()
        CType(Me.chtLeaveNOutBarChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chtSegmentationPieChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptBottom.Panel2.ResumeLayout(False)
        CType(Me.sptBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptBottom.ResumeLayout(False)
        Me.pnlBottomRight.ResumeLayout(False)
        Me.sptBottomRight.Panel2.ResumeLayout(False)
        CType(Me.sptBottomRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptBottomRight.ResumeLayout(False)
        Me.pnlBottomRightBottom.ResumeLayout(False)
        Me.grpExperimentStatus.ResumeLayout(False)
        Me.pnlExperimentStatusText.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
