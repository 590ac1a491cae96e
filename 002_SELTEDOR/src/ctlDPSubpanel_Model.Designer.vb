<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPSubpanel_Model
    Inherits ctlDPSubpanel

    'UserControl overrides dispose to clean up the component list.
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
        Dim ChartArea2 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea4 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend2 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series3 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea3 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.mnuUseModel = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mitPromote = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitViewOtherLevel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitProductionList = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitNeuroSolutions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitNSExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.grpModel = New ctlDPGroupBox()
        Me.btnViewData = New System.Windows.Forms.Button()
        Me.chkAutoselectBest = New System.Windows.Forms.CheckBox()
        Me.sptModelMain = New System.Windows.Forms.SplitContainer()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.sptModelLeft = New System.Windows.Forms.SplitContainer()
        Me.pnlTopLeft = New System.Windows.Forms.Panel()
        Me.grpAnalysisTop = New ctlDPGroupBox()
        Me.chtScatterPlot = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.chtCorrect = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.pnlBottomLeft = New System.Windows.Forms.Panel()
        Me.grpAnalysisBottom = New ctlDPGroupBox()
        Me.chtDistribution = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.dgvConfusionMatrix = New System.Windows.Forms.DataGridView()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.sptModelRight = New System.Windows.Forms.SplitContainer()
        Me.pnlTopRight = New System.Windows.Forms.Panel()
        Me.grpStatistics = New ctlDPGroupBox()
        Me.pnlStatisticsPending = New System.Windows.Forms.Panel()
        Me.lblStatisticsPending = New System.Windows.Forms.Label()
        Me.lvStatistics = New System.Windows.Forms.ListView()
        Me.Description = New System.Windows.Forms.ColumnHeader()
        Me.Value = New System.Windows.Forms.ColumnHeader()
        Me.pnlBottomRight = New System.Windows.Forms.Panel()
        Me.grpInputs = New ctlDPGroupBox()
        Me.lvInputs = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.btnUseModel = New System.Windows.Forms.Button()
        Me.mnuUseModel.SuspendLayout()
        Me.grpModel.SuspendLayout()
        CType(Me.sptModelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptModelMain.Panel1.SuspendLayout()
        Me.sptModelMain.Panel2.SuspendLayout()
        Me.sptModelMain.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        CType(Me.sptModelLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptModelLeft.Panel1.SuspendLayout()
        Me.sptModelLeft.Panel2.SuspendLayout()
        Me.sptModelLeft.SuspendLayout()
        Me.pnlTopLeft.SuspendLayout()
        Me.grpAnalysisTop.SuspendLayout()
        CType(Me.chtScatterPlot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chtCorrect, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottomLeft.SuspendLayout()
        Me.grpAnalysisBottom.SuspendLayout()
        CType(Me.chtDistribution, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvConfusionMatrix, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRight.SuspendLayout()
        CType(Me.sptModelRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptModelRight.Panel1.SuspendLayout()
        Me.sptModelRight.Panel2.SuspendLayout()
        Me.sptModelRight.SuspendLayout()
        Me.pnlTopRight.SuspendLayout()
        Me.grpStatistics.SuspendLayout()
        Me.pnlStatisticsPending.SuspendLayout()
        Me.pnlBottomRight.SuspendLayout()
        Me.grpInputs.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuUseModel
        '
        Me.mnuUseModel.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.mnuUseModel.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mitPromote, Me.mitViewOtherLevel, Me.mitProductionList, Me.ToolStripSeparator1, Me.mitNeuroSolutions, Me.mitNSExcel, Me.mitExcel})
        Me.mnuUseModel.Name = "mnuUseModel"
        Me.mnuUseModel.Size = New System.Drawing.Size(292, 164)
        '
        'mitPromote
        '
        Me.mitPromote.Name = "mitPromote"
        Me.mitPromote.Size = New System.Drawing.Size(291, 22)
        Me.mitPromote.Text = "Promote Model to Project for Testing"
        '
        'mitViewOtherLevel
        '
        Me.mitViewOtherLevel.Name = "mitViewOtherLevel"
        Me.mitViewOtherLevel.Size = New System.Drawing.Size(291, 22)
        Me.mitViewOtherLevel.Text = "View Promoted Models..."
        '
        'mitProductionList
        '
        Me.mitProductionList.Name = "mitProductionList"
        Me.mitProductionList.Size = New System.Drawing.Size(291, 22)
        Me.mitProductionList.Text = "Add to Production Model List"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(288, 6)
        '
        'mitNeuroSolutions
        '
        Me.mitNeuroSolutions.Name = "mitNeuroSolutions"
        Me.mitNeuroSolutions.Size = New System.Drawing.Size(291, 22)
        Me.mitNeuroSolutions.Text = "Open Model in NeuroSolutions..."
        '
        'mitNSExcel
        '
        Me.mitNSExcel.Name = "mitNSExcel"
        Me.mitNSExcel.Size = New System.Drawing.Size(291, 22)
        Me.mitNSExcel.Text = "Open Model in NeuroSolutions for Excel..."
        '
        'mitExcel
        '
        Me.mitExcel.Name = "mitExcel"
        Me.mitExcel.Size = New System.Drawing.Size(291, 22)
        Me.mitExcel.Text = "Export Model Data or Reports to Excel..."
        '
        'grpModel
        '
        Me.grpModel.Controls.Add(Me.btnViewData)
        Me.grpModel.Controls.Add(Me.chkAutoselectBest)
        Me.grpModel.Controls.Add(Me.sptModelMain)
        Me.grpModel.Controls.Add(Me.btnUseModel)
        Me.grpModel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpModel.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpModel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpModel.ForeColor2 = System.Drawing.Color.Empty
        Me.grpModel.Location = New System.Drawing.Point(0, 0)
        Me.grpModel.Name = "grpModel"
        Me.grpModel.Size = New System.Drawing.Size(400, 250)
        Me.grpModel.TabIndex = 11
        Me.grpModel.TabStop = False
        Me.grpModel.Text = "Selected Model"
        Me.grpModel.Text2 = ""
        '
        'btnViewData
        '
        Me.btnViewData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnViewData.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewData.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnViewData.Location = New System.Drawing.Point(188, 221)
        Me.btnViewData.Name = "btnViewData"
        Me.btnViewData.Size = New System.Drawing.Size(100, 23)
        Me.btnViewData.TabIndex = 5
        Me.btnViewData.Text = "View Results"
        Me.btnViewData.UseVisualStyleBackColor = True
        '
        'chkAutoselectBest
        '
        Me.chkAutoselectBest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkAutoselectBest.AutoSize = True
        Me.chkAutoselectBest.Checked = True
        Me.chkAutoselectBest.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoselectBest.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoselectBest.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAutoselectBest.Location = New System.Drawing.Point(6, 227)
        Me.chkAutoselectBest.Name = "chkAutoselectBest"
        Me.chkAutoselectBest.Size = New System.Drawing.Size(153, 17)
        Me.chkAutoselectBest.TabIndex = 3
        Me.chkAutoselectBest.Text = "Auto-Display Best Model"
        Me.chkAutoselectBest.UseVisualStyleBackColor = True
        '
        'sptModelMain
        '
        Me.sptModelMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sptModelMain.Location = New System.Drawing.Point(3, 21)
        Me.sptModelMain.Name = "sptModelMain"
        '
        'sptModelMain.Panel1
        '
        Me.sptModelMain.Panel1.Controls.Add(Me.pnlLeft)
        '
        'sptModelMain.Panel2
        '
        Me.sptModelMain.Panel2.Controls.Add(Me.pnlRight)
        Me.sptModelMain.Size = New System.Drawing.Size(394, 194)
        Me.sptModelMain.SplitterDistance = 179
        Me.sptModelMain.TabIndex = 1
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.sptModelLeft)
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlLeft.Name = "pnlLeft"
        Me.pnlLeft.Size = New System.Drawing.Size(179, 194)
        Me.pnlLeft.TabIndex = 0
        '
        'sptModelLeft
        '
        Me.sptModelLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptModelLeft.Location = New System.Drawing.Point(0, 0)
        Me.sptModelLeft.Name = "sptModelLeft"
        Me.sptModelLeft.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptModelLeft.Panel1
        '
        Me.sptModelLeft.Panel1.Controls.Add(Me.pnlTopLeft)
        '
        'sptModelLeft.Panel2
        '
        Me.sptModelLeft.Panel2.Controls.Add(Me.pnlBottomLeft)
        Me.sptModelLeft.Size = New System.Drawing.Size(179, 194)
        Me.sptModelLeft.SplitterDistance = 91
        Me.sptModelLeft.TabIndex = 0
        '
        'pnlTopLeft
        '
        Me.pnlTopLeft.Controls.Add(Me.grpAnalysisTop)
        Me.pnlTopLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeft.Name = "pnlTopLeft"
        Me.pnlTopLeft.Size = New System.Drawing.Size(179, 91)
        Me.pnlTopLeft.TabIndex = 0
        '
        'grpAnalysisTop
        '
        Me.grpAnalysisTop.Controls.Add(Me.chtScatterPlot)
        Me.grpAnalysisTop.Controls.Add(Me.chtCorrect)
        Me.grpAnalysisTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpAnalysisTop.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAnalysisTop.ForeColor2 = System.Drawing.Color.Empty
        Me.grpAnalysisTop.Location = New System.Drawing.Point(0, 0)
        Me.grpAnalysisTop.Margin = New System.Windows.Forms.Padding(0)
        Me.grpAnalysisTop.Name = "grpAnalysisTop"
        Me.grpAnalysisTop.Padding = New System.Windows.Forms.Padding(0)
        Me.grpAnalysisTop.Size = New System.Drawing.Size(179, 91)
        Me.grpAnalysisTop.TabIndex = 0
        Me.grpAnalysisTop.TabStop = False
        Me.grpAnalysisTop.Text = "Model Analysis"
        Me.grpAnalysisTop.Text2 = ""
        '
        'chtScatterPlot
        '
        Me.chtScatterPlot.BorderlineColor = System.Drawing.Color.Black
        Me.chtScatterPlot.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtScatterPlot.BorderSkin.BackColor = System.Drawing.Color.Transparent
        Me.chtScatterPlot.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea2.AxisX.LabelAutoFitStyle = CType(((System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont) _
                    Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap), System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles)
        ChartArea2.AxisY.LabelAutoFitStyle = CType(((System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont) _
                    Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap), System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles)
        ChartArea2.Name = "ChartArea1"
        Me.chtScatterPlot.ChartAreas.Add(ChartArea2)
        Me.chtScatterPlot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtScatterPlot.Location = New System.Drawing.Point(0, 15)
        Me.chtScatterPlot.Name = "chtScatterPlot"
        Series2.ChartArea = "ChartArea1"
        Series2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint
        Series2.Name = "Series1"
        Series2.SmartLabelStyle.IsOverlappedHidden = False
        Me.chtScatterPlot.Series.Add(Series2)
        Me.chtScatterPlot.Size = New System.Drawing.Size(179, 76)
        Me.chtScatterPlot.TabIndex = 4
        '
        'chtCorrect
        '
        Me.chtCorrect.BorderlineColor = System.Drawing.Color.Black
        Me.chtCorrect.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtCorrect.BorderSkin.BackColor = System.Drawing.Color.Transparent
        Me.chtCorrect.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea4.AxisX.Interval = 1.0R
        ChartArea4.Name = "ChartArea1"
        Me.chtCorrect.ChartAreas.Add(ChartArea4)
        Me.chtCorrect.Dock = System.Windows.Forms.DockStyle.Fill
        Legend2.Name = "Legend1"
        Me.chtCorrect.Legends.Add(Legend2)
        Me.chtCorrect.Location = New System.Drawing.Point(0, 15)
        Me.chtCorrect.Name = "chtCorrect"
        Series3.ChartArea = "ChartArea1"
        Series3.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie
        Series3.CustomProperties = "PieLabelStyle=Disabled"
        Series3.Legend = "Legend1"
        Series3.Name = "Series1"
        Series3.SmartLabelStyle.IsOverlappedHidden = False
        Me.chtCorrect.Series.Add(Series3)
        Me.chtCorrect.Size = New System.Drawing.Size(179, 76)
        Me.chtCorrect.TabIndex = 3
        '
        'pnlBottomLeft
        '
        Me.pnlBottomLeft.Controls.Add(Me.grpAnalysisBottom)
        Me.pnlBottomLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomLeft.Name = "pnlBottomLeft"
        Me.pnlBottomLeft.Size = New System.Drawing.Size(179, 99)
        Me.pnlBottomLeft.TabIndex = 0
        '
        'grpAnalysisBottom
        '
        Me.grpAnalysisBottom.Controls.Add(Me.chtDistribution)
        Me.grpAnalysisBottom.Controls.Add(Me.dgvConfusionMatrix)
        Me.grpAnalysisBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpAnalysisBottom.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAnalysisBottom.ForeColor2 = System.Drawing.Color.Empty
        Me.grpAnalysisBottom.Location = New System.Drawing.Point(0, 0)
        Me.grpAnalysisBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.grpAnalysisBottom.Name = "grpAnalysisBottom"
        Me.grpAnalysisBottom.Padding = New System.Windows.Forms.Padding(0)
        Me.grpAnalysisBottom.Size = New System.Drawing.Size(179, 99)
        Me.grpAnalysisBottom.TabIndex = 0
        Me.grpAnalysisBottom.TabStop = False
        Me.grpAnalysisBottom.Text = "Model Analysis"
        Me.grpAnalysisBottom.Text2 = ""
        '
        'chtDistribution
        '
        Me.chtDistribution.BorderlineColor = System.Drawing.Color.Black
        Me.chtDistribution.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtDistribution.BorderSkin.BackColor = System.Drawing.Color.Transparent
        Me.chtDistribution.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea3.AxisX.Interval = 1.0R
        ChartArea3.AxisX.LabelAutoFitStyle = CType(((System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont) _
                    Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap), System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles)
        ChartArea3.AxisY.LabelAutoFitStyle = CType(((System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont) _
                    Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap), System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles)
        ChartArea3.Name = "ChartArea1"
        Me.chtDistribution.ChartAreas.Add(ChartArea3)
        Me.chtDistribution.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtDistribution.Location = New System.Drawing.Point(0, 15)
        Me.chtDistribution.Name = "chtDistribution"
        Series1.ChartArea = "ChartArea1"
        Series1.Name = "Series1"
        Series1.SmartLabelStyle.IsOverlappedHidden = False
        Me.chtDistribution.Series.Add(Series1)
        Me.chtDistribution.Size = New System.Drawing.Size(179, 84)
        Me.chtDistribution.TabIndex = 2
        '
        'dgvConfusionMatrix
        '
        Me.dgvConfusionMatrix.AllowUserToAddRows = False
        Me.dgvConfusionMatrix.AllowUserToDeleteRows = False
        Me.dgvConfusionMatrix.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvConfusionMatrix.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvConfusionMatrix.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvConfusionMatrix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvConfusionMatrix.EnableHeadersVisualStyles = False
        Me.dgvConfusionMatrix.Location = New System.Drawing.Point(0, 15)
        Me.dgvConfusionMatrix.MultiSelect = False
        Me.dgvConfusionMatrix.Name = "dgvConfusionMatrix"
        Me.dgvConfusionMatrix.ReadOnly = True
        Me.dgvConfusionMatrix.RowHeadersVisible = False
        Me.dgvConfusionMatrix.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvConfusionMatrix.Size = New System.Drawing.Size(179, 84)
        Me.dgvConfusionMatrix.TabIndex = 1
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.sptModelRight)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(211, 194)
        Me.pnlRight.TabIndex = 0
        '
        'sptModelRight
        '
        Me.sptModelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptModelRight.Location = New System.Drawing.Point(0, 0)
        Me.sptModelRight.Name = "sptModelRight"
        Me.sptModelRight.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptModelRight.Panel1
        '
        Me.sptModelRight.Panel1.Controls.Add(Me.pnlTopRight)
        '
        'sptModelRight.Panel2
        '
        Me.sptModelRight.Panel2.Controls.Add(Me.pnlBottomRight)
        Me.sptModelRight.Size = New System.Drawing.Size(211, 194)
        Me.sptModelRight.SplitterDistance = 115
        Me.sptModelRight.TabIndex = 0
        '
        'pnlTopRight
        '
        Me.pnlTopRight.Controls.Add(Me.grpStatistics)
        Me.pnlTopRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopRight.Name = "pnlTopRight"
        Me.pnlTopRight.Size = New System.Drawing.Size(211, 115)
        Me.pnlTopRight.TabIndex = 0
        '
        'grpStatistics
        '
        Me.grpStatistics.Controls.Add(Me.pnlStatisticsPending)
        Me.grpStatistics.Controls.Add(Me.lvStatistics)
        Me.grpStatistics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpStatistics.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpStatistics.ForeColor2 = System.Drawing.Color.Empty
        Me.grpStatistics.Location = New System.Drawing.Point(0, 0)
        Me.grpStatistics.Margin = New System.Windows.Forms.Padding(0)
        Me.grpStatistics.Name = "grpStatistics"
        Me.grpStatistics.Padding = New System.Windows.Forms.Padding(0)
        Me.grpStatistics.Size = New System.Drawing.Size(211, 115)
        Me.grpStatistics.TabIndex = 0
        Me.grpStatistics.TabStop = False
        Me.grpStatistics.Text = "Optimization Statistics"
        Me.grpStatistics.Text2 = ""
        '
        'pnlStatisticsPending
        '
        Me.pnlStatisticsPending.BackColor = System.Drawing.SystemColors.Info
        Me.pnlStatisticsPending.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pnlStatisticsPending.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlStatisticsPending.Controls.Add(Me.lblStatisticsPending)
        Me.pnlStatisticsPending.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlStatisticsPending.Location = New System.Drawing.Point(0, 15)
        Me.pnlStatisticsPending.Name = "pnlStatisticsPending"
        Me.pnlStatisticsPending.Size = New System.Drawing.Size(211, 100)
        Me.pnlStatisticsPending.TabIndex = 13
        Me.pnlStatisticsPending.Visible = False
        '
        'lblStatisticsPending
        '
        Me.lblStatisticsPending.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatisticsPending.BackColor = System.Drawing.Color.Transparent
        Me.lblStatisticsPending.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatisticsPending.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblStatisticsPending.Location = New System.Drawing.Point(3, 3)
        Me.lblStatisticsPending.Name = "lblStatisticsPending"
        Me.lblStatisticsPending.Size = New System.Drawing.Size(205, 94)
        Me.lblStatisticsPending.TabIndex = 17
        Me.lblStatisticsPending.Text = "This experiment is currently initializing."
        '
        'lvStatistics
        '
        Me.lvStatistics.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Description, Me.Value})
        Me.lvStatistics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvStatistics.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvStatistics.FullRowSelect = True
        Me.lvStatistics.GridLines = True
        Me.lvStatistics.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvStatistics.HideSelection = False
        Me.lvStatistics.Location = New System.Drawing.Point(0, 15)
        Me.lvStatistics.MultiSelect = False
        Me.lvStatistics.Name = "lvStatistics"
        Me.lvStatistics.ShowItemToolTips = True
        Me.lvStatistics.Size = New System.Drawing.Size(211, 100)
        Me.lvStatistics.TabIndex = 0
        Me.lvStatistics.UseCompatibleStateImageBehavior = False
        Me.lvStatistics.View = System.Windows.Forms.View.Details
        '
        'Description
        '
        Me.Description.Text = "Description"
        Me.Description.Width = 100
        '
        'Value
        '
        Me.Value.Text = "Value"
        Me.Value.Width = 80
        '
        'pnlBottomRight
        '
        Me.pnlBottomRight.Controls.Add(Me.grpInputs)
        Me.pnlBottomRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomRight.Name = "pnlBottomRight"
        Me.pnlBottomRight.Size = New System.Drawing.Size(211, 75)
        Me.pnlBottomRight.TabIndex = 0
        '
        'grpInputs
        '
        Me.grpInputs.Controls.Add(Me.lvInputs)
        Me.grpInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpInputs.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpInputs.ForeColor2 = System.Drawing.Color.Empty
        Me.grpInputs.Location = New System.Drawing.Point(0, 0)
        Me.grpInputs.Margin = New System.Windows.Forms.Padding(0)
        Me.grpInputs.Name = "grpInputs"
        Me.grpInputs.Padding = New System.Windows.Forms.Padding(0)
        Me.grpInputs.Size = New System.Drawing.Size(211, 75)
        Me.grpInputs.TabIndex = 0
        Me.grpInputs.TabStop = False
        Me.grpInputs.Text = "Model Inputs"
        Me.grpInputs.Text2 = ""
        '
        'lvInputs
        '
        Me.lvInputs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvInputs.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvInputs.FullRowSelect = True
        Me.lvInputs.GridLines = True
        Me.lvInputs.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvInputs.HideSelection = False
        Me.lvInputs.Location = New System.Drawing.Point(0, 15)
        Me.lvInputs.MultiSelect = False
        Me.lvInputs.Name = "lvInputs"
        Me.lvInputs.ShowItemToolTips = True
        Me.lvInputs.Size = New System.Drawing.Size(211, 60)
        Me.lvInputs.TabIndex = 1
        Me.lvInputs.UseCompatibleStateImageBehavior = False
        Me.lvInputs.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Description"
        Me.ColumnHeader1.Width = 100
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Value"
        Me.ColumnHeader2.Width = 80
        '
        'btnUseModel
        '
        Me.btnUseModel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUseModel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUseModel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnUseModel.Image = Global.My.Resources.Resources.MenuButtonUpArrow
        Me.btnUseModel.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUseModel.Location = New System.Drawing.Point(294, 221)
        Me.btnUseModel.Name = "btnUseModel"
        Me.btnUseModel.Size = New System.Drawing.Size(100, 23)
        Me.btnUseModel.TabIndex = 2
        Me.btnUseModel.Text = "Use Model"
        Me.btnUseModel.UseVisualStyleBackColor = True
        '
        'ctlDPSubpanel_Model
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.Controls.Add(Me.grpModel)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Name = "ctlDPSubpanel_Model"
        Me.mnuUseModel.ResumeLayout(False)
        Me.grpModel.ResumeLayout(False)
        Me.grpModel.PerformLayout()
        Me.sptModelMain.Panel1.ResumeLayout(False)
        Me.sptModelMain.Panel2.ResumeLayout(False)
        CType(Me.sptModelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptModelMain.ResumeLayout(False)
        Me.pnlLeft.ResumeLayout(False)
        Me.sptModelLeft.Panel1.ResumeLayout(False)
        Me.sptModelLeft.Panel2.ResumeLayout(False)
        CType(Me.sptModelLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptModelLeft.ResumeLayout(False)
        Me.pnlTopLeft.ResumeLayout(False)
        Me.grpAnalysisTop.ResumeLayout(False)
        CType(Me.chtScatterPlot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chtCorrect, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottomLeft.ResumeLayout(False)
        Me.grpAnalysisBottom.ResumeLayout(False)
        CType(Me.chtDistribution, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvConfusionMatrix, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRight.ResumeLayout(False)
        Me.sptModelRight.Panel1.ResumeLayout(False)
        Me.sptModelRight.Panel2.ResumeLayout(False)
        CType(Me.sptModelRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptModelRight.ResumeLayout(False)
        Me.pnlTopRight.ResumeLayout(False)
        Me.grpStatistics.ResumeLayout(False)
        Me.pnlStatisticsPending.ResumeLayout(False)
        Me.pnlBottomRight.ResumeLayout(False)
        Me.grpInputs.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents sptModelMain As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvConfusionMatrix As System.Windows.Forms.DataGridView
    Friend WithEvents sptModelRight As System.Windows.Forms.SplitContainer
    Friend WithEvents btnUseModel As System.Windows.Forms.Button
    Friend WithEvents chtDistribution As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents lvStatistics As System.Windows.Forms.ListView
    Friend WithEvents Description As System.Windows.Forms.ColumnHeader
    Friend WithEvents Value As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkAutoselectBest As System.Windows.Forms.CheckBox
    Friend WithEvents lvInputs As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents sptModelLeft As System.Windows.Forms.SplitContainer
    Friend WithEvents chtCorrect As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents chtScatterPlot As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents btnViewData As System.Windows.Forms.Button

    Friend WithEvents mnuUseModel As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mitPromote As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitProductionList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents grpModel As ctlDPGroupBox
    Friend WithEvents grpAnalysisTop As ctlDPGroupBox
    Friend WithEvents grpAnalysisBottom As ctlDPGroupBox
    Friend WithEvents grpStatistics As ctlDPGroupBox
    Friend WithEvents grpInputs As ctlDPGroupBox
    Friend WithEvents pnlStatisticsPending As System.Windows.Forms.Panel
    Friend WithEvents lblStatisticsPending As System.Windows.Forms.Label
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents pnlTopLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlTopRight As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomRight As System.Windows.Forms.Panel
    Friend WithEvents mitViewOtherLevel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitNeuroSolutions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitNSExcel As System.Windows.Forms.ToolStripMenuItem

End Class
