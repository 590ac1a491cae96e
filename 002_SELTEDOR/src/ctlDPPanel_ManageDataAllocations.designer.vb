<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPPanel_ManageDataAllocations
    Inherits ctlDPPanel

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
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

    'Required by the Component Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea2 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series3 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series4 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series5 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series6 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series7 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.btnDeleteSelection = New System.Windows.Forms.Button()
        Me.btnCopySelection = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.sptFull = New System.Windows.Forms.SplitContainer()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.grpAllocationGrid = New ctlDPGroupBox()
        Me.btnAdd2 = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.dgvDataAllocations = New System.Windows.Forms.DataGridView()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.grpModifyAllocation = New ctlDPGroupBox()
        Me.sptBottom = New System.Windows.Forms.SplitContainer()
        Me.pnlBottomLeft = New System.Windows.Forms.Panel()
        Me.lblSequence = New System.Windows.Forms.Label()
        Me.lblUsage = New System.Windows.Forms.Label()
        Me.lblRandomSeed = New System.Windows.Forms.Label()
        Me.cboSequence = New System.Windows.Forms.ComboBox()
        Me.cboAllocationType = New System.Windows.Forms.ComboBox()
        Me.nudRandomSeed = New System.Windows.Forms.NumericUpDown()
        Me.cboUsage = New System.Windows.Forms.ComboBox()
        Me.lblAllocationType = New System.Windows.Forms.Label()
        Me.lblTrainingPasses = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.nudTrainingPasses = New System.Windows.Forms.NumericUpDown()
        Me.pnlBottomRight = New System.Windows.Forms.Panel()
        Me.grpDataSegmentation = New ctlDPGroupBox()
        Me.grpLeaveNOut = New ctlDPGroupBox()
        Me.lblSegments = New System.Windows.Forms.Label()
        Me.nudSegments = New System.Windows.Forms.NumericUpDown()
        Me.grpDataPercentages = New ctlDPGroupBox()
        Me.lblCrossVal = New System.Windows.Forms.Label()
        Me.lblTraining = New System.Windows.Forms.Label()
        Me.lblTesting = New System.Windows.Forms.Label()
        Me.nudCrossVal = New System.Windows.Forms.NumericUpDown()
        Me.lblCrossValRows = New System.Windows.Forms.Label()
        Me.nudTraining = New System.Windows.Forms.NumericUpDown()
        Me.lblTrainingRows = New System.Windows.Forms.Label()
        Me.nudTesting = New System.Windows.Forms.NumericUpDown()
        Me.lblTestingRows = New System.Windows.Forms.Label()
        Me.chtSegmentationPieChart = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.chtLeaveNOutBarChart = New System.Windows.Forms.DataVisualization.Charting.Chart()
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull.Panel1.SuspendLayout()
        Me.sptFull.Panel2.SuspendLayout()
        Me.sptFull.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.grpAllocationGrid.SuspendLayout()
        CType(Me.dgvDataAllocations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.grpModifyAllocation.SuspendLayout()
        CType(Me.sptBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptBottom.Panel1.SuspendLayout()
        Me.sptBottom.Panel2.SuspendLayout()
        Me.sptBottom.SuspendLayout()
        Me.pnlBottomLeft.SuspendLayout()
        CType(Me.nudRandomSeed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTrainingPasses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottomRight.SuspendLayout()
        Me.grpDataSegmentation.SuspendLayout()
        Me.grpLeaveNOut.SuspendLayout()
        CType(Me.nudSegments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDataPercentages.SuspendLayout()
        CType(Me.nudCrossVal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTraining, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTesting, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chtSegmentationPieChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chtLeaveNOutBarChart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnDeleteSelection
        '
        Me.btnDeleteSelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteSelection.Location = New System.Drawing.Point(159, 474)
        Me.btnDeleteSelection.Name = "btnDeleteSelection"
        Me.btnDeleteSelection.Size = New System.Drawing.Size(150, 23)
        Me.btnDeleteSelection.TabIndex = 4
        Me.btnDeleteSelection.Text = "Delete Selection"
        Me.btnDeleteSelection.UseVisualStyleBackColor = True
        '
        'btnCopySelection
        '
        Me.btnCopySelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCopySelection.Location = New System.Drawing.Point(3, 474)
        Me.btnCopySelection.Name = "btnCopySelection"
        Me.btnCopySelection.Size = New System.Drawing.Size(150, 23)
        Me.btnCopySelection.TabIndex = 3
        Me.btnCopySelection.Text = "Copy/Modify Selection"
        Me.btnCopySelection.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(678, 474)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'sptFull
        '
        Me.sptFull.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sptFull.BackColor = System.Drawing.Color.Transparent
        Me.sptFull.ForeColor = System.Drawing.SystemColors.ControlText
        Me.sptFull.Location = New System.Drawing.Point(0, 0)
        Me.sptFull.Name = "sptFull"
        Me.sptFull.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptFull.Panel1
        '
        Me.sptFull.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.sptFull.Panel1.Controls.Add(Me.pnlTop)
        Me.sptFull.Panel1.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'sptFull.Panel2
        '
        Me.sptFull.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.sptFull.Panel2.Controls.Add(Me.pnlBottom)
        Me.sptFull.Size = New System.Drawing.Size(756, 468)
        Me.sptFull.SplitterDistance = 227
        Me.sptFull.TabIndex = 0
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.grpAllocationGrid)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(756, 227)
        Me.pnlTop.TabIndex = 0
        '
        'grpAllocationGrid
        '
        Me.grpAllocationGrid.BackColor = System.Drawing.Color.Transparent
        Me.grpAllocationGrid.Controls.Add(Me.btnAdd2)
        Me.grpAllocationGrid.Controls.Add(Me.btnAdd)
        Me.grpAllocationGrid.Controls.Add(Me.dgvDataAllocations)
        Me.grpAllocationGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpAllocationGrid.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAllocationGrid.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpAllocationGrid.ForeColor2 = System.Drawing.Color.Empty
        Me.grpAllocationGrid.Location = New System.Drawing.Point(0, 0)
        Me.grpAllocationGrid.Name = "grpAllocationGrid"
        Me.grpAllocationGrid.Size = New System.Drawing.Size(756, 227)
        Me.grpAllocationGrid.TabIndex = 0
        Me.grpAllocationGrid.TabStop = False
        Me.grpAllocationGrid.Text = "Current Data Allocation Definitions"
        Me.grpAllocationGrid.Text2 = ""
        '
        'btnAdd2
        '
        Me.btnAdd2.Image = Global.My.Resources.Resources.grayNew
        Me.btnAdd2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd2.Location = New System.Drawing.Point(6, 24)
        Me.btnAdd2.Name = "btnAdd2"
        Me.btnAdd2.Size = New System.Drawing.Size(40, 32)
        Me.btnAdd2.TabIndex = 3
        Me.btnAdd2.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnAdd.Location = New System.Drawing.Point(46, 24)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(704, 32)
        Me.btnAdd.TabIndex = 1
        Me.btnAdd.Text = "Create New Data Allocation..."
        Me.btnAdd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'dgvDataAllocations
        '
        Me.dgvDataAllocations.AllowUserToAddRows = False
        Me.dgvDataAllocations.AllowUserToDeleteRows = False
        Me.dgvDataAllocations.AllowUserToResizeRows = False
        Me.dgvDataAllocations.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvDataAllocations.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvDataAllocations.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvDataAllocations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDataAllocations.EnableHeadersVisualStyles = False
        Me.dgvDataAllocations.Location = New System.Drawing.Point(6, 58)
        Me.dgvDataAllocations.MultiSelect = False
        Me.dgvDataAllocations.Name = "dgvDataAllocations"
        Me.dgvDataAllocations.ReadOnly = True
        Me.dgvDataAllocations.RowHeadersVisible = False
        Me.dgvDataAllocations.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvDataAllocations.Size = New System.Drawing.Size(744, 163)
        Me.dgvDataAllocations.TabIndex = 0
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.grpModifyAllocation)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(756, 237)
        Me.pnlBottom.TabIndex = 0
        '
        'grpModifyAllocation
        '
        Me.grpModifyAllocation.Controls.Add(Me.sptBottom)
        Me.grpModifyAllocation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpModifyAllocation.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpModifyAllocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpModifyAllocation.ForeColor2 = System.Drawing.Color.Empty
        Me.grpModifyAllocation.Location = New System.Drawing.Point(0, 0)
        Me.grpModifyAllocation.Name = "grpModifyAllocation"
        Me.grpModifyAllocation.Size = New System.Drawing.Size(756, 237)
        Me.grpModifyAllocation.TabIndex = 0
        Me.grpModifyAllocation.TabStop = False
        Me.grpModifyAllocation.Text = "Selected Data Allocation"
        Me.grpModifyAllocation.Text2 = ""
        '
        'sptBottom
        '
        Me.sptBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptBottom.Location = New System.Drawing.Point(3, 21)
        Me.sptBottom.Name = "sptBottom"
        '
        'sptBottom.Panel1
        '
        Me.sptBottom.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.sptBottom.Panel1.Controls.Add(Me.pnlBottomLeft)
        Me.sptBottom.Panel1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sptBottom.Panel1.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'sptBottom.Panel2
        '
        Me.sptBottom.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.sptBottom.Panel2.Controls.Add(Me.pnlBottomRight)
        Me.sptBottom.Panel2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.sptBottom.Size = New System.Drawing.Size(750, 213)
        Me.sptBottom.SplitterDistance = 368
        Me.sptBottom.TabIndex = 0
        '
        'pnlBottomLeft
        '
        Me.pnlBottomLeft.Controls.Add(Me.lblSequence)
        Me.pnlBottomLeft.Controls.Add(Me.lblUsage)
        Me.pnlBottomLeft.Controls.Add(Me.lblRandomSeed)
        Me.pnlBottomLeft.Controls.Add(Me.cboSequence)
        Me.pnlBottomLeft.Controls.Add(Me.cboAllocationType)
        Me.pnlBottomLeft.Controls.Add(Me.nudRandomSeed)
        Me.pnlBottomLeft.Controls.Add(Me.cboUsage)
        Me.pnlBottomLeft.Controls.Add(Me.lblAllocationType)
        Me.pnlBottomLeft.Controls.Add(Me.lblTrainingPasses)
        Me.pnlBottomLeft.Controls.Add(Me.txtName)
        Me.pnlBottomLeft.Controls.Add(Me.lblName)
        Me.pnlBottomLeft.Controls.Add(Me.nudTrainingPasses)
        Me.pnlBottomLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomLeft.Name = "pnlBottomLeft"
        Me.pnlBottomLeft.Size = New System.Drawing.Size(368, 213)
        Me.pnlBottomLeft.TabIndex = 0
        '
        'lblSequence
        '
        Me.lblSequence.AutoSize = True
        Me.lblSequence.Location = New System.Drawing.Point(3, 97)
        Me.lblSequence.Name = "lblSequence"
        Me.lblSequence.Size = New System.Drawing.Size(87, 13)
        Me.lblSequence.TabIndex = 10
        Me.lblSequence.Text = "Data Sequence:"
        '
        'lblUsage
        '
        Me.lblUsage.AutoSize = True
        Me.lblUsage.Location = New System.Drawing.Point(3, 39)
        Me.lblUsage.Name = "lblUsage"
        Me.lblUsage.Size = New System.Drawing.Size(97, 13)
        Me.lblUsage.TabIndex = 15
        Me.lblUsage.Text = "Allocation Usage:"
        '
        'lblRandomSeed
        '
        Me.lblRandomSeed.AutoSize = True
        Me.lblRandomSeed.Location = New System.Drawing.Point(199, 125)
        Me.lblRandomSeed.Name = "lblRandomSeed"
        Me.lblRandomSeed.Size = New System.Drawing.Size(35, 13)
        Me.lblRandomSeed.TabIndex = 6
        Me.lblRandomSeed.Text = "Seed:"
        '
        'cboSequence
        '
        Me.cboSequence.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSequence.FormattingEnabled = True
        Me.cboSequence.Location = New System.Drawing.Point(109, 94)
        Me.cboSequence.Name = "cboSequence"
        Me.cboSequence.Size = New System.Drawing.Size(256, 21)
        Me.cboSequence.TabIndex = 11
        '
        'cboAllocationType
        '
        Me.cboAllocationType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAllocationType.FormattingEnabled = True
        Me.cboAllocationType.Location = New System.Drawing.Point(109, 65)
        Me.cboAllocationType.Name = "cboAllocationType"
        Me.cboAllocationType.Size = New System.Drawing.Size(256, 21)
        Me.cboAllocationType.TabIndex = 3
        '
        'nudRandomSeed
        '
        Me.nudRandomSeed.Location = New System.Drawing.Point(240, 123)
        Me.nudRandomSeed.Name = "nudRandomSeed"
        Me.nudRandomSeed.Size = New System.Drawing.Size(48, 22)
        Me.nudRandomSeed.TabIndex = 7
        '
        'cboUsage
        '
        Me.cboUsage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUsage.FormattingEnabled = True
        Me.cboUsage.Location = New System.Drawing.Point(109, 36)
        Me.cboUsage.Name = "cboUsage"
        Me.cboUsage.Size = New System.Drawing.Size(256, 21)
        Me.cboUsage.TabIndex = 16
        '
        'lblAllocationType
        '
        Me.lblAllocationType.AutoSize = True
        Me.lblAllocationType.Location = New System.Drawing.Point(3, 68)
        Me.lblAllocationType.Name = "lblAllocationType"
        Me.lblAllocationType.Size = New System.Drawing.Size(88, 13)
        Me.lblAllocationType.TabIndex = 2
        Me.lblAllocationType.Text = "Allocation Type:"
        '
        'lblTrainingPasses
        '
        Me.lblTrainingPasses.AutoSize = True
        Me.lblTrainingPasses.Location = New System.Drawing.Point(3, 125)
        Me.lblTrainingPasses.Name = "lblTrainingPasses"
        Me.lblTrainingPasses.Size = New System.Drawing.Size(88, 13)
        Me.lblTrainingPasses.TabIndex = 8
        Me.lblTrainingPasses.Text = "Training Passes:"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(109, 7)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(256, 22)
        Me.txtName.TabIndex = 1
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(3, 10)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(94, 13)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Allocation Name:"
        '
        'nudTrainingPasses
        '
        Me.nudTrainingPasses.Location = New System.Drawing.Point(109, 123)
        Me.nudTrainingPasses.Name = "nudTrainingPasses"
        Me.nudTrainingPasses.Size = New System.Drawing.Size(48, 22)
        Me.nudTrainingPasses.TabIndex = 9
        '
        'pnlBottomRight
        '
        Me.pnlBottomRight.Controls.Add(Me.grpDataSegmentation)
        Me.pnlBottomRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomRight.Name = "pnlBottomRight"
        Me.pnlBottomRight.Size = New System.Drawing.Size(378, 213)
        Me.pnlBottomRight.TabIndex = 0
        '
        'grpDataSegmentation
        '
        Me.grpDataSegmentation.Controls.Add(Me.grpLeaveNOut)
        Me.grpDataSegmentation.Controls.Add(Me.grpDataPercentages)
        Me.grpDataSegmentation.Controls.Add(Me.chtSegmentationPieChart)
        Me.grpDataSegmentation.Controls.Add(Me.chtLeaveNOutBarChart)
        Me.grpDataSegmentation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDataSegmentation.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDataSegmentation.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDataSegmentation.Location = New System.Drawing.Point(0, 0)
        Me.grpDataSegmentation.Name = "grpDataSegmentation"
        Me.grpDataSegmentation.Size = New System.Drawing.Size(378, 213)
        Me.grpDataSegmentation.TabIndex = 4
        Me.grpDataSegmentation.TabStop = False
        Me.grpDataSegmentation.Text = "Data Segmentation"
        Me.grpDataSegmentation.Text2 = ""
        '
        'grpLeaveNOut
        '
        Me.grpLeaveNOut.Controls.Add(Me.lblSegments)
        Me.grpLeaveNOut.Controls.Add(Me.nudSegments)
        Me.grpLeaveNOut.ForeColor2 = System.Drawing.Color.Empty
        Me.grpLeaveNOut.Location = New System.Drawing.Point(179, 141)
        Me.grpLeaveNOut.Name = "grpLeaveNOut"
        Me.grpLeaveNOut.Size = New System.Drawing.Size(193, 57)
        Me.grpLeaveNOut.TabIndex = 14
        Me.grpLeaveNOut.TabStop = False
        Me.grpLeaveNOut.Text = "Leave-N-Out"
        Me.grpLeaveNOut.Text2 = ""
        '
        'lblSegments
        '
        Me.lblSegments.AutoSize = True
        Me.lblSegments.Location = New System.Drawing.Point(6, 27)
        Me.lblSegments.Name = "lblSegments"
        Me.lblSegments.Size = New System.Drawing.Size(60, 13)
        Me.lblSegments.TabIndex = 6
        Me.lblSegments.Text = "Segments:"
        '
        'nudSegments
        '
        Me.nudSegments.Location = New System.Drawing.Point(73, 25)
        Me.nudSegments.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.nudSegments.Name = "nudSegments"
        Me.nudSegments.Size = New System.Drawing.Size(44, 22)
        Me.nudSegments.TabIndex = 7
        Me.nudSegments.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'grpDataPercentages
        '
        Me.grpDataPercentages.Controls.Add(Me.lblCrossVal)
        Me.grpDataPercentages.Controls.Add(Me.lblTraining)
        Me.grpDataPercentages.Controls.Add(Me.lblTesting)
        Me.grpDataPercentages.Controls.Add(Me.nudCrossVal)
        Me.grpDataPercentages.Controls.Add(Me.lblCrossValRows)
        Me.grpDataPercentages.Controls.Add(Me.nudTraining)
        Me.grpDataPercentages.Controls.Add(Me.lblTrainingRows)
        Me.grpDataPercentages.Controls.Add(Me.nudTesting)
        Me.grpDataPercentages.Controls.Add(Me.lblTestingRows)
        Me.grpDataPercentages.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDataPercentages.Location = New System.Drawing.Point(179, 21)
        Me.grpDataPercentages.Name = "grpDataPercentages"
        Me.grpDataPercentages.Size = New System.Drawing.Size(193, 114)
        Me.grpDataPercentages.TabIndex = 13
        Me.grpDataPercentages.TabStop = False
        Me.grpDataPercentages.Text = "Percentages"
        Me.grpDataPercentages.Text2 = ""
        '
        'lblCrossVal
        '
        Me.lblCrossVal.AutoSize = True
        Me.lblCrossVal.Location = New System.Drawing.Point(6, 53)
        Me.lblCrossVal.Name = "lblCrossVal"
        Me.lblCrossVal.Size = New System.Drawing.Size(60, 13)
        Me.lblCrossVal.TabIndex = 1
        Me.lblCrossVal.Text = "Cross Val.:"
        '
        'lblTraining
        '
        Me.lblTraining.AutoSize = True
        Me.lblTraining.Location = New System.Drawing.Point(6, 24)
        Me.lblTraining.Name = "lblTraining"
        Me.lblTraining.Size = New System.Drawing.Size(52, 13)
        Me.lblTraining.TabIndex = 0
        Me.lblTraining.Text = "Training:"
        '
        'lblTesting
        '
        Me.lblTesting.AutoSize = True
        Me.lblTesting.Location = New System.Drawing.Point(6, 82)
        Me.lblTesting.Name = "lblTesting"
        Me.lblTesting.Size = New System.Drawing.Size(47, 13)
        Me.lblTesting.TabIndex = 2
        Me.lblTesting.Text = "Testing:"
        '
        'nudCrossVal
        '
        Me.nudCrossVal.DecimalPlaces = 1
        Me.nudCrossVal.Location = New System.Drawing.Point(73, 51)
        Me.nudCrossVal.Name = "nudCrossVal"
        Me.nudCrossVal.Size = New System.Drawing.Size(44, 22)
        Me.nudCrossVal.TabIndex = 3
        '
        'lblCrossValRows
        '
        Me.lblCrossValRows.Location = New System.Drawing.Point(114, 53)
        Me.lblCrossValRows.Name = "lblCrossValRows"
        Me.lblCrossValRows.Size = New System.Drawing.Size(76, 15)
        Me.lblCrossValRows.TabIndex = 8
        Me.lblCrossValRows.Text = "1000 rows"
        Me.lblCrossValRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'nudTraining
        '
        Me.nudTraining.DecimalPlaces = 1
        Me.nudTraining.Location = New System.Drawing.Point(73, 22)
        Me.nudTraining.Name = "nudTraining"
        Me.nudTraining.Size = New System.Drawing.Size(44, 22)
        Me.nudTraining.TabIndex = 4
        '
        'lblTrainingRows
        '
        Me.lblTrainingRows.Location = New System.Drawing.Point(114, 24)
        Me.lblTrainingRows.Name = "lblTrainingRows"
        Me.lblTrainingRows.Size = New System.Drawing.Size(76, 15)
        Me.lblTrainingRows.TabIndex = 7
        Me.lblTrainingRows.Text = "1000 rows"
        Me.lblTrainingRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'nudTesting
        '
        Me.nudTesting.DecimalPlaces = 1
        Me.nudTesting.Location = New System.Drawing.Point(73, 80)
        Me.nudTesting.Name = "nudTesting"
        Me.nudTesting.Size = New System.Drawing.Size(44, 22)
        Me.nudTesting.TabIndex = 5
        '
        'lblTestingRows
        '
        Me.lblTestingRows.Location = New System.Drawing.Point(114, 82)
        Me.lblTestingRows.Name = "lblTestingRows"
        Me.lblTestingRows.Size = New System.Drawing.Size(76, 15)
        Me.lblTestingRows.TabIndex = 9
        Me.lblTestingRows.Text = "1000 rows"
        Me.lblTestingRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'chtSegmentationPieChart
        '
        Me.chtSegmentationPieChart.BorderlineColor = System.Drawing.Color.Black
        Me.chtSegmentationPieChart.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtSegmentationPieChart.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea1.Name = "ChartArea1"
        Me.chtSegmentationPieChart.ChartAreas.Add(ChartArea1)
        Me.chtSegmentationPieChart.Location = New System.Drawing.Point(7, 21)
        Me.chtSegmentationPieChart.Name = "chtSegmentationPieChart"
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie
        Series1.Name = "Series1"
        Me.chtSegmentationPieChart.Series.Add(Series1)
        Me.chtSegmentationPieChart.Size = New System.Drawing.Size(166, 177)
        Me.chtSegmentationPieChart.TabIndex = 3
        Me.chtSegmentationPieChart.Text = "Chart1"
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(522, 474)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(150, 23)
        Me.btnSave.TabIndex = 10
        Me.btnSave.Text = "Create Allocation"
        Me.btnSave.UseVisualStyleBackColor = True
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
        Me.chtLeaveNOutBarChart.Location = New System.Drawing.Point(7, 21)
        Me.chtLeaveNOutBarChart.Name = "chtLeaveNOutBarChart"
        Series2.ChartArea = "ChartArea1"
        Series2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series2.Color = System.Drawing.Color.FromArgb(CType(CType(65, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(240, Byte), Integer))
        Series2.CustomProperties = "PieStartAngle=180"
        Series2.Name = "Series_Train1"
        Series3.ChartArea = "ChartArea1"
        Series3.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series3.Color = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(65, Byte), Integer))
        Series3.Name = "Series_CV1"
        Series4.ChartArea = "ChartArea1"
        Series4.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series4.Color = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(10, Byte), Integer))
        Series4.Name = "Series_Test1"
        Series5.ChartArea = "ChartArea1"
        Series5.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series5.Color = System.Drawing.Color.FromArgb(CType(CType(65, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(240, Byte), Integer))
        Series5.Name = "Series_Train2"
        Series6.ChartArea = "ChartArea1"
        Series6.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series6.Color = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(65, Byte), Integer))
        Series6.Name = "Series_CV2"
        Series7.ChartArea = "ChartArea1"
        Series7.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
        Series7.Color = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(10, Byte), Integer))
        Series7.Name = "Series_Test2"
        Me.chtLeaveNOutBarChart.Series.Add(Series2)
        Me.chtLeaveNOutBarChart.Series.Add(Series3)
        Me.chtLeaveNOutBarChart.Series.Add(Series4)
        Me.chtLeaveNOutBarChart.Series.Add(Series5)
        Me.chtLeaveNOutBarChart.Series.Add(Series6)
        Me.chtLeaveNOutBarChart.Series.Add(Series7)
        Me.chtLeaveNOutBarChart.Size = New System.Drawing.Size(166, 177)
        Me.chtLeaveNOutBarChart.TabIndex = 40
        Me.chtLeaveNOutBarChart.Text = "Chart1"
        '
        'ctlDPPanel_ManageDataAllocations
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.btnDeleteSelection)
        Me.Controls.Add(Me.btnCopySelection)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.sptFull)
        Me.Controls.Add(Me.btnSave)
        Me.Name = "ctlDPPanel_ManageDataAllocations"
        Me.Controls.SetChildIndex(Me.btnSave, 0)
        Me.Controls.SetChildIndex(Me.sptFull, 0)
        Me.Controls.SetChildIndex(Me.btnClose, 0)
        Me.Controls.SetChildIndex(Me.btnCopySelection, 0)
        Me.Controls.SetChildIndex(Me.btnDeleteSelection, 0)
        Me.sptFull.Panel1.ResumeLayout(False)
        Me.sptFull.Panel2.ResumeLayout(False)
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.grpAllocationGrid.ResumeLayout(False)
        CType(Me.dgvDataAllocations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.grpModifyAllocation.ResumeLayout(False)
        Me.sptBottom.Panel1.ResumeLayout(False)
        Me.sptBottom.Panel2.ResumeLayout(False)
        CType(Me.sptBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptBottom.ResumeLayout(False)
        Me.pnlBottomLeft.ResumeLayout(False)
        Me.pnlBottomLeft.PerformLayout()
        CType(Me.nudRandomSeed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTrainingPasses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottomRight.ResumeLayout(False)
        Me.grpDataSegmentation.ResumeLayout(False)
        Me.grpLeaveNOut.ResumeLayout(False)
        Me.grpLeaveNOut.PerformLayout()
        CType(Me.nudSegments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDataPercentages.ResumeLayout(False)
        Me.grpDataPercentages.PerformLayout()
        CType(Me.nudCrossVal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTraining, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTesting, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chtSegmentationPieChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chtLeaveNOutBarChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents sptFull As System.Windows.Forms.SplitContainer
    Friend WithEvents sptBottom As System.Windows.Forms.SplitContainer
    Friend WithEvents grpAllocationGrid As ctlDPGroupBox
    Friend WithEvents dgvDataAllocations As System.Windows.Forms.DataGridView
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnAdd2 As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents grpModifyAllocation As ctlDPGroupBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents nudTrainingPasses As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTrainingPasses As System.Windows.Forms.Label
    Friend WithEvents nudRandomSeed As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblRandomSeed As System.Windows.Forms.Label
    Friend WithEvents grpDataSegmentation As ctlDPGroupBox
    Friend WithEvents cboSequence As System.Windows.Forms.ComboBox
    Friend WithEvents lblSequence As System.Windows.Forms.Label
    Friend WithEvents lblTestingRows As System.Windows.Forms.Label
    Friend WithEvents lblCrossValRows As System.Windows.Forms.Label
    Friend WithEvents lblTrainingRows As System.Windows.Forms.Label
    Friend WithEvents nudTesting As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudTraining As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCrossVal As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTesting As System.Windows.Forms.Label
    Friend WithEvents lblCrossVal As System.Windows.Forms.Label
    Friend WithEvents lblTraining As System.Windows.Forms.Label
    Friend WithEvents cboAllocationType As System.Windows.Forms.ComboBox
    Friend WithEvents lblAllocationType As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents btnCopySelection As System.Windows.Forms.Button
    Friend WithEvents btnDeleteSelection As System.Windows.Forms.Button
    Friend WithEvents cboUsage As System.Windows.Forms.ComboBox
    Friend WithEvents lblUsage As System.Windows.Forms.Label
    Friend WithEvents chtSegmentationPieChart As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents grpLeaveNOut As ctlDPGroupBox
    Friend WithEvents lblSegments As System.Windows.Forms.Label
    Friend WithEvents nudSegments As System.Windows.Forms.NumericUpDown
    Friend WithEvents grpDataPercentages As ctlDPGroupBox
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomRight As System.Windows.Forms.Panel
    Friend WithEvents chtLeaveNOutBarChart As System.Windows.Forms.DataVisualization.Charting.Chart
End Class
