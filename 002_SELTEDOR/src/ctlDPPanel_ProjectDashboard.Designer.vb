<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPPanel_ProjectDashboard
    Inherits ctlDPPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        Me.components = New System.ComponentModel.Container()
        Dim ChartArea3 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim ChartArea4 As System.Windows.Forms.DataVisualization.Charting.ChartArea
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series3 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series4 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series5 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series6 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        ChartArea4 = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series7 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.sptFull = New System.Windows.Forms.SplitContainer()
        Me.tctProjectTabs = New System.Windows.Forms.TabControl()
        Me.tabOverview = New System.Windows.Forms.TabPage()
        Me.sptOverview = New System.Windows.Forms.SplitContainer()
        Me.pnlTopLeft = New System.Windows.Forms.Panel()
        Me.sptOverviewLeft = New System.Windows.Forms.SplitContainer()
        Me.pnlTopLeftTop = New System.Windows.Forms.Panel()
        Me.dgvOverviewExperiments = New System.Windows.Forms.DataGridView()
        Me.btnAddExperiment2 = New System.Windows.Forms.Button()
        Me.btnViewSettings = New System.Windows.Forms.Button()
        Me.btnDeleteExperiment = New System.Windows.Forms.Button()
        Me.btnAddExperiment = New System.Windows.Forms.Button()
        Me.btnOpenExperiment = New System.Windows.Forms.Button()
        Me.pnlTopLeftBottom = New System.Windows.Forms.Panel()
        Me.grpOverviewModels = New ctlDPGroupBox()
        Me.dgvOverviewModels = New System.Windows.Forms.DataGridView()
        Me.pnlTopRight = New System.Windows.Forms.Panel()
        Me.grpSelectedExperiment = New ctlDPGroupBox()
        Me.grpInformation = New ctlDPGroupBox()
        Me.lblInputCount = New System.Windows.Forms.Label()
        Me.lblProcessingList = New ctlNDRolloverLabel()
        Me.lblModelCount = New System.Windows.Forms.Label()
        Me.lblInputCountLabel = New System.Windows.Forms.Label()
        Me.lblModelCountLabel = New System.Windows.Forms.Label()
        Me.lblProcessingListLabel = New System.Windows.Forms.Label()
        Me.grpExperimentNotes = New ctlDPGroupBox()
        Me.rtbExperimentNotes = New System.Windows.Forms.RichTextBox()
        Me.tabModels = New System.Windows.Forms.TabPage()
        Me.dgvModels = New System.Windows.Forms.DataGridView()
        Me.tabSettings = New System.Windows.Forms.TabPage()
        Me.sptSettingsTop = New System.Windows.Forms.SplitContainer()
        Me.lblPredictionOffset = New System.Windows.Forms.Label()
        Me.grpProjectNotes = New ctlDPGroupBox()
        Me.rtbProjectNotes = New System.Windows.Forms.RichTextBox()
        Me.lblExternalData = New ctlNDRolloverLabel()
        Me.lblExternalDataLabel = New System.Windows.Forms.Label()
        Me.btnDeleteProject = New System.Windows.Forms.Button()
        Me.txtProjectName = New System.Windows.Forms.TextBox()
        Me.btnViewRawInputs = New System.Windows.Forms.Button()
        Me.grpDataAllocationDisplay = New ctlDPGroupBox()
        Me.lblAllocationType = New System.Windows.Forms.Label()
        Me.lblDataSequence = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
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
        Me.chtLeaveNOutBarChart = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.chtSegmentationPieChart = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.sptBottom = New System.Windows.Forms.SplitContainer()
        Me.mnuExperimentList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mitOpenExperiment = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitViewExperimentSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitDeleteExperiment = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitCreateNewExperiment = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOverviewModels = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mitViewResults = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitOpenExperimentForModel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitAddToProductionModelList = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitOpenModelInNeuroSolutions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitOpenModelInNeuroSolutionsForExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitExportModelDataOrReportsToExcel = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull.Panel1.SuspendLayout()
        Me.sptFull.Panel2.SuspendLayout()
        Me.sptFull.SuspendLayout()
        Me.tctProjectTabs.SuspendLayout()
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
        CType(Me.dgvOverviewExperiments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopLeftBottom.SuspendLayout()
        Me.grpOverviewModels.SuspendLayout()
        CType(Me.dgvOverviewModels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopRight.SuspendLayout()
        Me.grpSelectedExperiment.SuspendLayout()
        Me.grpInformation.SuspendLayout()
        Me.grpExperimentNotes.SuspendLayout()
        Me.tabModels.SuspendLayout()
        CType(Me.dgvModels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSettings.SuspendLayout()
        CType(Me.sptSettingsTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptSettingsTop.Panel1.SuspendLayout()
        Me.sptSettingsTop.Panel2.SuspendLayout()
        Me.sptSettingsTop.SuspendLayout()
        Me.grpProjectNotes.SuspendLayout()
        Me.grpDataAllocationDisplay.SuspendLayout()
        CType(Me.chtLeaveNOutBarChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chtSegmentationPieChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sptBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptBottom.SuspendLayout()
        Me.mnuExperimentList.SuspendLayout()
        Me.mnuOverviewModels.SuspendLayout()
        Me.SuspendLayout()
        '
        'sptFull
        '
        Me.sptFull.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.sptFull.Location = New System.Drawing.Point(0, 0)
        Me.sptFull.Name = "sptFull"
        Me.sptFull.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptFull.Panel1
        '
        Me.sptFull.Panel1.Controls.Add(Me.tctProjectTabs)
        '
        'sptFull.Panel2
        '
        Me.sptFull.Panel2.Controls.Add(Me.sptBottom)
        Me.sptFull.Size = New System.Drawing.Size(760, 500)
        Me.sptFull.SplitterDistance = 253
        Me.sptFull.TabIndex = 0
        '
        'tctProjectTabs
        '
        Me.tctProjectTabs.Controls.Add(Me.tabOverview)
        Me.tctProjectTabs.Controls.Add(Me.tabModels)
        Me.tctProjectTabs.Controls.Add(Me.tabSettings)
        Me.tctProjectTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tctProjectTabs.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tctProjectTabs.Location = New System.Drawing.Point(0, 0)
        Me.tctProjectTabs.Multiline = True
        Me.tctProjectTabs.Name = "tctProjectTabs"
        Me.tctProjectTabs.SelectedIndex = 0
        Me.tctProjectTabs.Size = New System.Drawing.Size(760, 253)
        Me.tctProjectTabs.TabIndex = 0
        '
        'tabOverview
        '
        Me.tabOverview.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tabOverview.Controls.Add(Me.sptOverview)
        Me.tabOverview.Location = New System.Drawing.Point(4, 26)
        Me.tabOverview.Name = "tabOverview"
        Me.tabOverview.Padding = New System.Windows.Forms.Padding(3)
        Me.tabOverview.Size = New System.Drawing.Size(752, 223)
        Me.tabOverview.TabIndex = 2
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
        Me.sptOverview.SplitterDistance = 379
        Me.sptOverview.TabIndex = 0
        '
        'pnlTopLeft
        '
        Me.pnlTopLeft.Controls.Add(Me.sptOverviewLeft)
        Me.pnlTopLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeft.Name = "pnlTopLeft"
        Me.pnlTopLeft.Size = New System.Drawing.Size(379, 217)
        Me.pnlTopLeft.TabIndex = 0
        '
        'sptOverviewLeft
        '
        Me.sptOverviewLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptOverviewLeft.Location = New System.Drawing.Point(0, 0)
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
        Me.sptOverviewLeft.Size = New System.Drawing.Size(379, 217)
        Me.sptOverviewLeft.SplitterDistance = 121
        Me.sptOverviewLeft.TabIndex = 0
        '
        'pnlTopLeftTop
        '
        Me.pnlTopLeftTop.Controls.Add(Me.dgvOverviewExperiments)
        Me.pnlTopLeftTop.Controls.Add(Me.btnAddExperiment2)
        Me.pnlTopLeftTop.Controls.Add(Me.btnViewSettings)
        Me.pnlTopLeftTop.Controls.Add(Me.btnDeleteExperiment)
        Me.pnlTopLeftTop.Controls.Add(Me.btnAddExperiment)
        Me.pnlTopLeftTop.Controls.Add(Me.btnOpenExperiment)
        Me.pnlTopLeftTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeftTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeftTop.Name = "pnlTopLeftTop"
        Me.pnlTopLeftTop.Size = New System.Drawing.Size(379, 121)
        Me.pnlTopLeftTop.TabIndex = 0
        '
        'dgvOverviewExperiments
        '
        Me.dgvOverviewExperiments.AllowUserToAddRows = False
        Me.dgvOverviewExperiments.AllowUserToDeleteRows = False
        Me.dgvOverviewExperiments.AllowUserToResizeRows = False
        Me.dgvOverviewExperiments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgvOverviewExperiments.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvOverviewExperiments.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvOverviewExperiments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvOverviewExperiments.ColumnHeadersVisible = False
        Me.dgvOverviewExperiments.EnableHeadersVisualStyles = False
        Me.dgvOverviewExperiments.Location = New System.Drawing.Point(3, 42)
        Me.dgvOverviewExperiments.MultiSelect = False
        Me.dgvOverviewExperiments.Name = "dgvOverviewExperiments"
        Me.dgvOverviewExperiments.ReadOnly = True
        Me.dgvOverviewExperiments.RowHeadersVisible = False
        Me.dgvOverviewExperiments.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvOverviewExperiments.Size = New System.Drawing.Size(372, 44)
        Me.dgvOverviewExperiments.TabIndex = 11
        '
        'btnAddExperiment2
        '
        Me.btnAddExperiment2.Image = Global.My.Resources.Resources.grayNew
        Me.btnAddExperiment2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddExperiment2.Location = New System.Drawing.Point(3, 4)
        Me.btnAddExperiment2.Name = "btnAddExperiment2"
        Me.btnAddExperiment2.Size = New System.Drawing.Size(40, 32)
        Me.btnAddExperiment2.TabIndex = 6
        Me.btnAddExperiment2.UseVisualStyleBackColor = True
        '
        'btnViewSettings
        '
        Me.btnViewSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnViewSettings.Enabled = False
        Me.btnViewSettings.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewSettings.Location = New System.Drawing.Point(129, 92)
        Me.btnViewSettings.Name = "btnViewSettings"
        Me.btnViewSettings.Size = New System.Drawing.Size(120, 23)
        Me.btnViewSettings.TabIndex = 10
        Me.btnViewSettings.Text = "View Settings..."
        Me.btnViewSettings.UseVisualStyleBackColor = True
        '
        'btnDeleteExperiment
        '
        Me.btnDeleteExperiment.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteExperiment.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeleteExperiment.Location = New System.Drawing.Point(255, 92)
        Me.btnDeleteExperiment.Name = "btnDeleteExperiment"
        Me.btnDeleteExperiment.Size = New System.Drawing.Size(120, 23)
        Me.btnDeleteExperiment.TabIndex = 8
        Me.btnDeleteExperiment.Text = "Delete Experiment"
        Me.btnDeleteExperiment.UseVisualStyleBackColor = True
        '
        'btnAddExperiment
        '
        Me.btnAddExperiment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddExperiment.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddExperiment.Location = New System.Drawing.Point(49, 4)
        Me.btnAddExperiment.Name = "btnAddExperiment"
        Me.btnAddExperiment.Size = New System.Drawing.Size(327, 32)
        Me.btnAddExperiment.TabIndex = 5
        Me.btnAddExperiment.Text = "Create New Experiment..."
        Me.btnAddExperiment.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddExperiment.UseVisualStyleBackColor = True
        '
        'btnOpenExperiment
        '
        Me.btnOpenExperiment.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOpenExperiment.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenExperiment.Location = New System.Drawing.Point(3, 92)
        Me.btnOpenExperiment.Name = "btnOpenExperiment"
        Me.btnOpenExperiment.Size = New System.Drawing.Size(120, 23)
        Me.btnOpenExperiment.TabIndex = 9
        Me.btnOpenExperiment.Text = "Open Experiment"
        Me.btnOpenExperiment.UseVisualStyleBackColor = True
        '
        'pnlTopLeftBottom
        '
        Me.pnlTopLeftBottom.Controls.Add(Me.grpOverviewModels)
        Me.pnlTopLeftBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeftBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeftBottom.Name = "pnlTopLeftBottom"
        Me.pnlTopLeftBottom.Size = New System.Drawing.Size(379, 92)
        Me.pnlTopLeftBottom.TabIndex = 0
        '
        'grpOverviewModels
        '
        Me.grpOverviewModels.Controls.Add(Me.dgvOverviewModels)
        Me.grpOverviewModels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpOverviewModels.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpOverviewModels.ForeColor2 = System.Drawing.Color.Empty
        Me.grpOverviewModels.Location = New System.Drawing.Point(0, 0)
        Me.grpOverviewModels.Margin = New System.Windows.Forms.Padding(0)
        Me.grpOverviewModels.Name = "grpOverviewModels"
        Me.grpOverviewModels.Padding = New System.Windows.Forms.Padding(0)
        Me.grpOverviewModels.Size = New System.Drawing.Size(379, 92)
        Me.grpOverviewModels.TabIndex = 10
        Me.grpOverviewModels.TabStop = False
        Me.grpOverviewModels.Text = "Best Promoted Models"
        Me.grpOverviewModels.Text2 = ""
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
        Me.dgvOverviewModels.Size = New System.Drawing.Size(379, 77)
        Me.dgvOverviewModels.TabIndex = 2
        '
        'pnlTopRight
        '
        Me.pnlTopRight.Controls.Add(Me.grpSelectedExperiment)
        Me.pnlTopRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopRight.Name = "pnlTopRight"
        Me.pnlTopRight.Size = New System.Drawing.Size(363, 217)
        Me.pnlTopRight.TabIndex = 0
        '
        'grpSelectedExperiment
        '
        Me.grpSelectedExperiment.Controls.Add(Me.grpInformation)
        Me.grpSelectedExperiment.Controls.Add(Me.grpExperimentNotes)
        Me.grpSelectedExperiment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSelectedExperiment.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSelectedExperiment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpSelectedExperiment.ForeColor2 = System.Drawing.Color.Empty
        Me.grpSelectedExperiment.Location = New System.Drawing.Point(0, 0)
        Me.grpSelectedExperiment.Name = "grpSelectedExperiment"
        Me.grpSelectedExperiment.Size = New System.Drawing.Size(363, 217)
        Me.grpSelectedExperiment.TabIndex = 1
        Me.grpSelectedExperiment.TabStop = False
        Me.grpSelectedExperiment.Text = "Selected Experiment"
        Me.grpSelectedExperiment.Text2 = ""
        '
        'grpInformation
        '
        Me.grpInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpInformation.Controls.Add(Me.lblInputCount)
        Me.grpInformation.Controls.Add(Me.lblProcessingList)
        Me.grpInformation.Controls.Add(Me.lblModelCount)
        Me.grpInformation.Controls.Add(Me.lblInputCountLabel)
        Me.grpInformation.Controls.Add(Me.lblModelCountLabel)
        Me.grpInformation.Controls.Add(Me.lblProcessingListLabel)
        Me.grpInformation.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpInformation.ForeColor2 = System.Drawing.Color.Empty
        Me.grpInformation.Location = New System.Drawing.Point(6, 22)
        Me.grpInformation.Name = "grpInformation"
        Me.grpInformation.Size = New System.Drawing.Size(351, 55)
        Me.grpInformation.TabIndex = 3
        Me.grpInformation.TabStop = False
        Me.grpInformation.Text2 = ""
        '
        'lblInputCount
        '
        Me.lblInputCount.AutoSize = True
        Me.lblInputCount.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInputCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInputCount.Location = New System.Drawing.Point(113, 36)
        Me.lblInputCount.Name = "lblInputCount"
        Me.lblInputCount.Size = New System.Drawing.Size(16, 13)
        Me.lblInputCount.TabIndex = 8
        Me.lblInputCount.Text = "..."
        '
        'lblProcessingList
        '
        Me.lblProcessingList.AutoSize = True
        Me.lblProcessingList.ChangeColorOnRollover = False
        Me.lblProcessingList.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProcessingList.ForeColor = System.Drawing.Color.Blue
        Me.lblProcessingList.ForeColorRollover = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.lblProcessingList.Location = New System.Drawing.Point(113, 4)
        Me.lblProcessingList.Name = "lblProcessingList"
        Me.lblProcessingList.Size = New System.Drawing.Size(16, 13)
        Me.lblProcessingList.TabIndex = 7
        Me.lblProcessingList.Text = "..."
        '
        'lblModelCount
        '
        Me.lblModelCount.AutoSize = True
        Me.lblModelCount.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblModelCount.Location = New System.Drawing.Point(113, 20)
        Me.lblModelCount.Name = "lblModelCount"
        Me.lblModelCount.Size = New System.Drawing.Size(16, 13)
        Me.lblModelCount.TabIndex = 6
        Me.lblModelCount.Text = "..."
        '
        'lblInputCountLabel
        '
        Me.lblInputCountLabel.AutoSize = True
        Me.lblInputCountLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInputCountLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInputCountLabel.Location = New System.Drawing.Point(6, 36)
        Me.lblInputCountLabel.Name = "lblInputCountLabel"
        Me.lblInputCountLabel.Size = New System.Drawing.Size(96, 13)
        Me.lblInputCountLabel.TabIndex = 5
        Me.lblInputCountLabel.Text = "Inputs Evaluated:"
        '
        'lblModelCountLabel
        '
        Me.lblModelCountLabel.AutoSize = True
        Me.lblModelCountLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelCountLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblModelCountLabel.Location = New System.Drawing.Point(6, 20)
        Me.lblModelCountLabel.Name = "lblModelCountLabel"
        Me.lblModelCountLabel.Size = New System.Drawing.Size(101, 13)
        Me.lblModelCountLabel.TabIndex = 4
        Me.lblModelCountLabel.Text = "Models Evaluated:"
        '
        'lblProcessingListLabel
        '
        Me.lblProcessingListLabel.AutoSize = True
        Me.lblProcessingListLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProcessingListLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProcessingListLabel.Location = New System.Drawing.Point(6, 4)
        Me.lblProcessingListLabel.Name = "lblProcessingListLabel"
        Me.lblProcessingListLabel.Size = New System.Drawing.Size(85, 13)
        Me.lblProcessingListLabel.TabIndex = 3
        Me.lblProcessingListLabel.Text = "Processing List:"
        '
        'grpExperimentNotes
        '
        Me.grpExperimentNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpExperimentNotes.Controls.Add(Me.rtbExperimentNotes)
        Me.grpExperimentNotes.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpExperimentNotes.ForeColor2 = System.Drawing.Color.Empty
        Me.grpExperimentNotes.Location = New System.Drawing.Point(6, 80)
        Me.grpExperimentNotes.Margin = New System.Windows.Forms.Padding(0)
        Me.grpExperimentNotes.Name = "grpExperimentNotes"
        Me.grpExperimentNotes.Padding = New System.Windows.Forms.Padding(0)
        Me.grpExperimentNotes.Size = New System.Drawing.Size(351, 131)
        Me.grpExperimentNotes.TabIndex = 2
        Me.grpExperimentNotes.TabStop = False
        Me.grpExperimentNotes.Text = "Notes"
        Me.grpExperimentNotes.Text2 = ""
        '
        'rtbExperimentNotes
        '
        Me.rtbExperimentNotes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.rtbExperimentNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbExperimentNotes.Location = New System.Drawing.Point(0, 15)
        Me.rtbExperimentNotes.Name = "rtbExperimentNotes"
        Me.rtbExperimentNotes.Size = New System.Drawing.Size(351, 116)
        Me.rtbExperimentNotes.TabIndex = 0
        Me.rtbExperimentNotes.Text = ""
        '
        'tabModels
        '
        Me.tabModels.Controls.Add(Me.dgvModels)
        Me.tabModels.Location = New System.Drawing.Point(4, 26)
        Me.tabModels.Name = "tabModels"
        Me.tabModels.Padding = New System.Windows.Forms.Padding(3)
        Me.tabModels.Size = New System.Drawing.Size(752, 223)
        Me.tabModels.TabIndex = 1
        Me.tabModels.Text = "Promoted Models"
        Me.tabModels.UseVisualStyleBackColor = True
        '
        'dgvModels
        '
        Me.dgvModels.AllowUserToAddRows = False
        Me.dgvModels.AllowUserToDeleteRows = False
        Me.dgvModels.AllowUserToResizeRows = False
        Me.dgvModels.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvModels.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvModels.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvModels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvModels.EnableHeadersVisualStyles = False
        Me.dgvModels.Location = New System.Drawing.Point(3, 3)
        Me.dgvModels.MultiSelect = False
        Me.dgvModels.Name = "dgvModels"
        Me.dgvModels.ReadOnly = True
        Me.dgvModels.RowHeadersVisible = False
        Me.dgvModels.Size = New System.Drawing.Size(746, 217)
        Me.dgvModels.TabIndex = 1
        '
        'tabSettings
        '
        Me.tabSettings.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.tabSettings.Controls.Add(Me.sptSettingsTop)
        Me.tabSettings.Location = New System.Drawing.Point(4, 26)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSettings.Size = New System.Drawing.Size(752, 223)
        Me.tabSettings.TabIndex = 3
        Me.tabSettings.Text = "Settings"
        '
        'sptSettingsTop
        '
        Me.sptSettingsTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptSettingsTop.Location = New System.Drawing.Point(3, 3)
        Me.sptSettingsTop.Name = "sptSettingsTop"
        '
        'sptSettingsTop.Panel1
        '
        Me.sptSettingsTop.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.sptSettingsTop.Panel1.Controls.Add(Me.lblPredictionOffset)
        Me.sptSettingsTop.Panel1.Controls.Add(Me.grpProjectNotes)
        Me.sptSettingsTop.Panel1.Controls.Add(Me.lblExternalData)
        Me.sptSettingsTop.Panel1.Controls.Add(Me.lblExternalDataLabel)
        Me.sptSettingsTop.Panel1.Controls.Add(Me.btnDeleteProject)
        Me.sptSettingsTop.Panel1.Controls.Add(Me.txtProjectName)
        Me.sptSettingsTop.Panel1.Controls.Add(Me.btnViewRawInputs)
        '
        'sptSettingsTop.Panel2
        '
        Me.sptSettingsTop.Panel2.Controls.Add(Me.grpDataAllocationDisplay)
        Me.sptSettingsTop.Size = New System.Drawing.Size(746, 217)
        Me.sptSettingsTop.SplitterDistance = 359
        Me.sptSettingsTop.TabIndex = 0
        '
        'lblPredictionOffset
        '
        Me.lblPredictionOffset.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPredictionOffset.Location = New System.Drawing.Point(235, 28)
        Me.lblPredictionOffset.Name = "lblPredictionOffset"
        Me.lblPredictionOffset.Size = New System.Drawing.Size(118, 13)
        Me.lblPredictionOffset.TabIndex = 18
        Me.lblPredictionOffset.Text = "n Rows in Advance"
        Me.lblPredictionOffset.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblPredictionOffset.Visible = False
        '
        'grpProjectNotes
        '
        Me.grpProjectNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpProjectNotes.Controls.Add(Me.rtbProjectNotes)
        Me.grpProjectNotes.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProjectNotes.ForeColor2 = System.Drawing.Color.Empty
        Me.grpProjectNotes.Location = New System.Drawing.Point(6, 44)
        Me.grpProjectNotes.Margin = New System.Windows.Forms.Padding(0)
        Me.grpProjectNotes.Name = "grpProjectNotes"
        Me.grpProjectNotes.Padding = New System.Windows.Forms.Padding(0)
        Me.grpProjectNotes.Size = New System.Drawing.Size(350, 138)
        Me.grpProjectNotes.TabIndex = 17
        Me.grpProjectNotes.TabStop = False
        Me.grpProjectNotes.Text = "Notes"
        Me.grpProjectNotes.Text2 = ""
        '
        'rtbProjectNotes
        '
        Me.rtbProjectNotes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.rtbProjectNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbProjectNotes.Location = New System.Drawing.Point(0, 15)
        Me.rtbProjectNotes.Name = "rtbProjectNotes"
        Me.rtbProjectNotes.Size = New System.Drawing.Size(350, 123)
        Me.rtbProjectNotes.TabIndex = 0
        Me.rtbProjectNotes.Text = ""
        '
        'lblExternalData
        '
        Me.lblExternalData.AutoSize = True
        Me.lblExternalData.ChangeColorOnRollover = False
        Me.lblExternalData.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExternalData.ForeColor = System.Drawing.Color.Blue
        Me.lblExternalData.ForeColorRollover = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.lblExternalData.Location = New System.Drawing.Point(87, 28)
        Me.lblExternalData.Name = "lblExternalData"
        Me.lblExternalData.Size = New System.Drawing.Size(63, 13)
        Me.lblExternalData.TabIndex = 16
        Me.lblExternalData.Text = "Data Name"
        '
        'lblExternalDataLabel
        '
        Me.lblExternalDataLabel.AutoSize = True
        Me.lblExternalDataLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExternalDataLabel.Location = New System.Drawing.Point(3, 28)
        Me.lblExternalDataLabel.Name = "lblExternalDataLabel"
        Me.lblExternalDataLabel.Size = New System.Drawing.Size(78, 13)
        Me.lblExternalDataLabel.TabIndex = 15
        Me.lblExternalDataLabel.Text = "External Data:"
        '
        'btnDeleteProject
        '
        Me.btnDeleteProject.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteProject.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeleteProject.Location = New System.Drawing.Point(162, 188)
        Me.btnDeleteProject.Name = "btnDeleteProject"
        Me.btnDeleteProject.Size = New System.Drawing.Size(150, 23)
        Me.btnDeleteProject.TabIndex = 13
        Me.btnDeleteProject.Text = "Delete Project"
        Me.btnDeleteProject.UseVisualStyleBackColor = True
        '
        'txtProjectName
        '
        Me.txtProjectName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProjectName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProjectName.Location = New System.Drawing.Point(3, 3)
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.Size = New System.Drawing.Size(353, 22)
        Me.txtProjectName.TabIndex = 14
        Me.txtProjectName.Text = "Project Name"
        '
        'btnViewRawInputs
        '
        Me.btnViewRawInputs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnViewRawInputs.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewRawInputs.Location = New System.Drawing.Point(6, 188)
        Me.btnViewRawInputs.Name = "btnViewRawInputs"
        Me.btnViewRawInputs.Size = New System.Drawing.Size(150, 23)
        Me.btnViewRawInputs.TabIndex = 12
        Me.btnViewRawInputs.Text = "View Raw Inputs..."
        Me.btnViewRawInputs.UseVisualStyleBackColor = True
        '
        'grpDataAllocationDisplay
        '
        Me.grpDataAllocationDisplay.BackColor = System.Drawing.Color.Transparent
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblAllocationType)
        Me.grpDataAllocationDisplay.Controls.Add(Me.lblDataSequence)
        Me.grpDataAllocationDisplay.Controls.Add(Me.Label2)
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
        Me.grpDataAllocationDisplay.Controls.Add(Me.chtLeaveNOutBarChart)
        Me.grpDataAllocationDisplay.Controls.Add(Me.chtSegmentationPieChart)
        Me.grpDataAllocationDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDataAllocationDisplay.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDataAllocationDisplay.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDataAllocationDisplay.Location = New System.Drawing.Point(0, 0)
        Me.grpDataAllocationDisplay.Name = "grpDataAllocationDisplay"
        Me.grpDataAllocationDisplay.Size = New System.Drawing.Size(383, 217)
        Me.grpDataAllocationDisplay.TabIndex = 25
        Me.grpDataAllocationDisplay.TabStop = False
        Me.grpDataAllocationDisplay.Text = "Data Allocation"
        Me.grpDataAllocationDisplay.Text2 = ""
        '
        'lblAllocationType
        '
        Me.lblAllocationType.AutoSize = True
        Me.lblAllocationType.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAllocationType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAllocationType.Location = New System.Drawing.Point(194, 22)
        Me.lblAllocationType.Name = "lblAllocationType"
        Me.lblAllocationType.Size = New System.Drawing.Size(139, 19)
        Me.lblAllocationType.TabIndex = 41
        Me.lblAllocationType.Text = "Set-Aside Verification"
        '
        'lblDataSequence
        '
        Me.lblDataSequence.AutoSize = True
        Me.lblDataSequence.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDataSequence.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDataSequence.Location = New System.Drawing.Point(193, 62)
        Me.lblDataSequence.Name = "lblDataSequence"
        Me.lblDataSequence.Size = New System.Drawing.Size(144, 13)
        Me.lblDataSequence.TabIndex = 35
        Me.lblDataSequence.Text = "Data sequence description"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(193, 137)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Total:"
        '
        'lblTotalRows
        '
        Me.lblTotalRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTotalRows.Location = New System.Drawing.Point(301, 137)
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
        Me.lblAllocationInfo.Location = New System.Drawing.Point(193, 49)
        Me.lblAllocationInfo.Name = "lblAllocationInfo"
        Me.lblAllocationInfo.Size = New System.Drawing.Size(146, 13)
        Me.lblAllocationInfo.TabIndex = 14
        Me.lblAllocationInfo.Text = "Data allocation description"
        '
        'lblTestingPercent
        '
        Me.lblTestingPercent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTestingPercent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTestingPercent.Location = New System.Drawing.Point(259, 119)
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
        Me.lblCrossValPercent.Location = New System.Drawing.Point(259, 104)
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
        Me.lblTrainingPercent.Location = New System.Drawing.Point(259, 89)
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
        Me.lblCrossVal.Location = New System.Drawing.Point(193, 104)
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
        Me.lblTraining.Location = New System.Drawing.Point(193, 89)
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
        Me.lblTesting.Location = New System.Drawing.Point(193, 119)
        Me.lblTesting.Name = "lblTesting"
        Me.lblTesting.Size = New System.Drawing.Size(53, 13)
        Me.lblTesting.TabIndex = 2
        Me.lblTesting.Text = "Evaluate:"
        '
        'lblCrossValRows
        '
        Me.lblCrossValRows.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCrossValRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCrossValRows.Location = New System.Drawing.Point(301, 104)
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
        Me.lblTrainingRows.Location = New System.Drawing.Point(301, 89)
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
        Me.lblTestingRows.Location = New System.Drawing.Point(301, 119)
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
        Me.lblUnderline.Location = New System.Drawing.Point(193, 122)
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
        ChartArea3.Area3DStyle.PointDepth = 50
        ChartArea3.Area3DStyle.WallWidth = 0
        ChartArea3.AxisX.Enabled = System.Windows.Forms.DataVisualization.Charting.AxisEnabled.[False]
        ChartArea3.AxisY.Enabled = System.Windows.Forms.DataVisualization.Charting.AxisEnabled.[False]
        ChartArea3.Name = "ChartArea1"
        Me.chtLeaveNOutBarChart.ChartAreas.Add(ChartArea3)
        Me.chtLeaveNOutBarChart.Location = New System.Drawing.Point(6, 22)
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
        Me.chtLeaveNOutBarChart.Size = New System.Drawing.Size(182, 189)
        Me.chtLeaveNOutBarChart.TabIndex = 40
        Me.chtLeaveNOutBarChart.Text = "Chart1"
        '
        'chtSegmentationPieChart
        '
        Me.chtSegmentationPieChart.BorderlineColor = System.Drawing.Color.Black
        Me.chtSegmentationPieChart.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtSegmentationPieChart.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea4.Name = "ChartArea1"
        Me.chtSegmentationPieChart.ChartAreas.Add(ChartArea4)
        Me.chtSegmentationPieChart.Location = New System.Drawing.Point(6, 22)
        Me.chtSegmentationPieChart.Name = "chtSegmentationPieChart"
        Series7.ChartArea = "ChartArea1"
        Series7.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie
        Series7.CustomProperties = "PieStartAngle=180"
        Series7.Name = "Series1"
        Me.chtSegmentationPieChart.Series.Add(Series7)
        Me.chtSegmentationPieChart.Size = New System.Drawing.Size(182, 189)
        Me.chtSegmentationPieChart.TabIndex = 5
        Me.chtSegmentationPieChart.Text = "Chart1"
        '
        'sptBottom
        '
        Me.sptBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptBottom.Location = New System.Drawing.Point(0, 0)
        Me.sptBottom.Name = "sptBottom"
        Me.sptBottom.Size = New System.Drawing.Size(760, 243)
        Me.sptBottom.SplitterDistance = 444
        Me.sptBottom.TabIndex = 0
        '
        'mnuExperimentList
        '
        Me.mnuExperimentList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mitOpenExperiment, Me.mitViewExperimentSettings, Me.mitDeleteExperiment, Me.ToolStripSeparator1, Me.mitCreateNewExperiment})
        Me.mnuExperimentList.Name = "mnuExperimentList"
        Me.mnuExperimentList.Size = New System.Drawing.Size(216, 98)
        '
        'mitOpenExperiment
        '
        Me.mitOpenExperiment.Name = "mitOpenExperiment"
        Me.mitOpenExperiment.Size = New System.Drawing.Size(215, 22)
        Me.mitOpenExperiment.Text = "Open Experiment..."
        '
        'mitViewExperimentSettings
        '
        Me.mitViewExperimentSettings.Name = "mitViewExperimentSettings"
        Me.mitViewExperimentSettings.Size = New System.Drawing.Size(215, 22)
        Me.mitViewExperimentSettings.Text = "View Experiment Settings..."
        '
        'mitDeleteExperiment
        '
        Me.mitDeleteExperiment.Name = "mitDeleteExperiment"
        Me.mitDeleteExperiment.Size = New System.Drawing.Size(215, 22)
        Me.mitDeleteExperiment.Text = "Delete Experiment..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(212, 6)
        '
        'mitCreateNewExperiment
        '
        Me.mitCreateNewExperiment.Name = "mitCreateNewExperiment"
        Me.mitCreateNewExperiment.Size = New System.Drawing.Size(215, 22)
        Me.mitCreateNewExperiment.Text = "Create New Experiment..."
        '
        'mnuOverviewModels
        '
        Me.mnuOverviewModels.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mitViewResults, Me.mitOpenExperimentForModel, Me.mitAddToProductionModelList, Me.ToolStripSeparator2, Me.mitOpenModelInNeuroSolutions, Me.mitOpenModelInNeuroSolutionsForExcel, Me.mitExportModelDataOrReportsToExcel})
        Me.mnuOverviewModels.Name = "mnuOverviewModels"
        Me.mnuOverviewModels.Size = New System.Drawing.Size(295, 142)
        '
        'mitViewResults
        '
        Me.mitViewResults.Name = "mitViewResults"
        Me.mitViewResults.Size = New System.Drawing.Size(294, 22)
        Me.mitViewResults.Text = "View Results..."
        '
        'mitOpenExperimentForModel
        '
        Me.mitOpenExperimentForModel.Name = "mitOpenExperimentForModel"
        Me.mitOpenExperimentForModel.Size = New System.Drawing.Size(294, 22)
        Me.mitOpenExperimentForModel.Text = "Open Experiment..."
        '
        'mitAddToProductionModelList
        '
        Me.mitAddToProductionModelList.Name = "mitAddToProductionModelList"
        Me.mitAddToProductionModelList.Size = New System.Drawing.Size(294, 22)
        Me.mitAddToProductionModelList.Text = "Add to Production Model List"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(291, 6)
        '
        'mitOpenModelInNeuroSolutions
        '
        Me.mitOpenModelInNeuroSolutions.Name = "mitOpenModelInNeuroSolutions"
        Me.mitOpenModelInNeuroSolutions.Size = New System.Drawing.Size(294, 22)
        Me.mitOpenModelInNeuroSolutions.Text = "Open Model in NeuroSolutions..."
        '
        'mitOpenModelInNeuroSolutionsForExcel
        '
        Me.mitOpenModelInNeuroSolutionsForExcel.Name = "mitOpenModelInNeuroSolutionsForExcel"
        Me.mitOpenModelInNeuroSolutionsForExcel.Size = New System.Drawing.Size(294, 22)
        Me.mitOpenModelInNeuroSolutionsForExcel.Text = "Open Model in NeuroSolutions for Excel..."
        '
        'mitExportModelDataOrReportsToExcel
        '
        Me.mitExportModelDataOrReportsToExcel.Name = "mitExportModelDataOrReportsToExcel"
        Me.mitExportModelDataOrReportsToExcel.Size = New System.Drawing.Size(294, 22)
        Me.mitExportModelDataOrReportsToExcel.Text = "Export Model Data or Reports to Excel..."
        '
        'ctlDPPanel_ProjectDashboard
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.sptFull)
        Me.Name = "ctlDPPanel_ProjectDashboard"
        Me.Controls.SetChildIndex(Me.sptFull, 0)
        Me.sptFull.Panel1.ResumeLayout(False)
        Me.sptFull.Panel2.ResumeLayout(False)
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull.ResumeLayout(False)
        Me.tctProjectTabs.ResumeLayout(False)
        Me.tabOverview.ResumeLayout(False)
        Me.sptOverview.Panel1.ResumeLayout(False)
        Me.sptOverview.Panel2.ResumeLayout(False)
        CType(Me.sptOverview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptOverview.ResumeLayout(False)
        Me.pnlTopLeft.ResumeLayout(False)
        Me.sptOverviewLeft.Panel1.ResumeLayout(False)
        Me.sptOverviewLeft.Panel2.ResumeLayout(False)
        CType(Me.sptOverviewLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptOverviewLeft.ResumeLayout(False)
        Me.pnlTopLeftTop.ResumeLayout(False)
        CType(Me.dgvOverviewExperiments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopLeftBottom.ResumeLayout(False)
        Me.grpOverviewModels.ResumeLayout(False)
        CType(Me.dgvOverviewModels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopRight.ResumeLayout(False)
        Me.grpSelectedExperiment.ResumeLayout(False)
        Me.grpInformation.ResumeLayout(False)
        Me.grpInformation.PerformLayout()
        Me.grpExperimentNotes.ResumeLayout(False)
        Me.tabModels.ResumeLayout(False)
        CType(Me.dgvModels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSettings.ResumeLayout(False)
        Me.sptSettingsTop.Panel1.ResumeLayout(False)
        Me.sptSettingsTop.Panel1.PerformLayout()
        Me.sptSettingsTop.Panel2.ResumeLayout(False)
        CType(Me.sptSettingsTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptSettingsTop.ResumeLayout(False)
        Me.grpProjectNotes.ResumeLayout(False)
        Me.grpDataAllocationDisplay.ResumeLayout(False)
        Me.grpDataAllocationDisplay.PerformLayout()
        CType(Me.chtLeaveNOutBarChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chtSegmentationPieChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sptBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptBottom.ResumeLayout(False)
        Me.mnuExperimentList.ResumeLayout(False)
        Me.mnuOverviewModels.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents sptFull As System.Windows.Forms.SplitContainer
    Friend WithEvents sptBottom As System.Windows.Forms.SplitContainer
    Friend WithEvents tctProjectTabs As System.Windows.Forms.TabControl
    Friend WithEvents tabOverview As System.Windows.Forms.TabPage
    Friend WithEvents sptOverview As System.Windows.Forms.SplitContainer
    Friend WithEvents btnViewSettings As System.Windows.Forms.Button
    Friend WithEvents btnDeleteExperiment As System.Windows.Forms.Button
    Friend WithEvents btnOpenExperiment As System.Windows.Forms.Button
    Friend WithEvents btnAddExperiment2 As System.Windows.Forms.Button
    Friend WithEvents btnAddExperiment As System.Windows.Forms.Button
    Friend WithEvents tabModels As System.Windows.Forms.TabPage
    Friend WithEvents dgvModels As System.Windows.Forms.DataGridView
    Friend WithEvents tabSettings As System.Windows.Forms.TabPage
    Friend WithEvents sptSettingsTop As System.Windows.Forms.SplitContainer
    Friend WithEvents grpProjectNotes As ctlDPGroupBox
    Friend WithEvents rtbProjectNotes As System.Windows.Forms.RichTextBox
    Friend WithEvents lblExternalData As ctlNDRolloverLabel
    Friend WithEvents lblExternalDataLabel As System.Windows.Forms.Label
    Friend WithEvents btnDeleteProject As System.Windows.Forms.Button
    Friend WithEvents txtProjectName As System.Windows.Forms.TextBox
    Friend WithEvents btnViewRawInputs As System.Windows.Forms.Button
    Friend WithEvents grpDataAllocationDisplay As ctlDPGroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblTotalRows As System.Windows.Forms.Label
    Friend WithEvents lblAllocationInfo As System.Windows.Forms.Label
    Friend WithEvents lblTestingPercent As System.Windows.Forms.Label
    Friend WithEvents lblCrossValPercent As System.Windows.Forms.Label
    Friend WithEvents lblTrainingPercent As System.Windows.Forms.Label
    Friend WithEvents chtSegmentationPieChart As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents lblCrossVal As System.Windows.Forms.Label
    Friend WithEvents lblTraining As System.Windows.Forms.Label
    Friend WithEvents lblTesting As System.Windows.Forms.Label
    Friend WithEvents lblCrossValRows As System.Windows.Forms.Label
    Friend WithEvents lblTrainingRows As System.Windows.Forms.Label
    Friend WithEvents lblTestingRows As System.Windows.Forms.Label
    Friend WithEvents lblUnderline As System.Windows.Forms.Label
    Friend WithEvents sptOverviewLeft As System.Windows.Forms.SplitContainer
    Friend WithEvents grpOverviewModels As ctlDPGroupBox
    Friend WithEvents grpSelectedExperiment As ctlDPGroupBox
    Friend WithEvents grpInformation As ctlDPGroupBox
    Friend WithEvents lblInputCountLabel As System.Windows.Forms.Label
    Friend WithEvents lblModelCountLabel As System.Windows.Forms.Label
    Friend WithEvents lblProcessingListLabel As System.Windows.Forms.Label
    Friend WithEvents grpExperimentNotes As ctlDPGroupBox
    Friend WithEvents rtbExperimentNotes As System.Windows.Forms.RichTextBox
    Friend WithEvents lblProcessingList As ctlNDRolloverLabel
    Friend WithEvents lblModelCount As System.Windows.Forms.Label
    Friend WithEvents lblInputCount As System.Windows.Forms.Label
    Friend WithEvents dgvOverviewModels As System.Windows.Forms.DataGridView
    Friend WithEvents lblPredictionOffset As System.Windows.Forms.Label
    Friend WithEvents dgvOverviewExperiments As System.Windows.Forms.DataGridView
    Friend WithEvents lblDataSequence As System.Windows.Forms.Label
    Friend WithEvents pnlTopLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlTopLeftTop As System.Windows.Forms.Panel
    Friend WithEvents pnlTopLeftBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlTopRight As System.Windows.Forms.Panel
    Friend WithEvents chtLeaveNOutBarChart As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents lblAllocationType As System.Windows.Forms.Label
    Friend WithEvents mnuExperimentList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mitOpenExperiment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitDeleteExperiment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitViewExperimentSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mitCreateNewExperiment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOverviewModels As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mitOpenExperimentForModel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitViewResults As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitAddToProductionModelList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mitOpenModelInNeuroSolutions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitOpenModelInNeuroSolutionsForExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitExportModelDataOrReportsToExcel As System.Windows.Forms.ToolStripMenuItem

End Class
