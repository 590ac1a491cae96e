<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPPanel_ViewOutputs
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
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.sptFull = New System.Windows.Forms.SplitContainer()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.grpOutputChart = New ctlDPGroupBox()
        Me.chtScatterPlot = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.dgvConfusionMatrix = New System.Windows.Forms.DataGridView()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.grpOutputSheet = New ctlDPGroupBox()
        Me.dgvOutputValues = New System.Windows.Forms.DataGridView()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull.Panel1.SuspendLayout()
        Me.sptFull.Panel2.SuspendLayout()
        Me.sptFull.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.grpOutputChart.SuspendLayout()
        CType(Me.chtScatterPlot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvConfusionMatrix, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.grpOutputSheet.SuspendLayout()
        CType(Me.dgvOutputValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.sptFull.Size = New System.Drawing.Size(760, 468)
        Me.sptFull.SplitterDistance = 236
        Me.sptFull.TabIndex = 0
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.grpOutputChart)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(760, 236)
        Me.pnlTop.TabIndex = 0
        '
        'grpOutputChart
        '
        Me.grpOutputChart.Controls.Add(Me.chtScatterPlot)
        Me.grpOutputChart.Controls.Add(Me.dgvConfusionMatrix)
        Me.grpOutputChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpOutputChart.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpOutputChart.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpOutputChart.ForeColor2 = System.Drawing.Color.Empty
        Me.grpOutputChart.Location = New System.Drawing.Point(0, 0)
        Me.grpOutputChart.Margin = New System.Windows.Forms.Padding(0)
        Me.grpOutputChart.Name = "grpOutputChart"
        Me.grpOutputChart.Padding = New System.Windows.Forms.Padding(0)
        Me.grpOutputChart.Size = New System.Drawing.Size(760, 236)
        Me.grpOutputChart.TabIndex = 1
        Me.grpOutputChart.TabStop = False
        Me.grpOutputChart.Text = "Output Visualization"
        Me.grpOutputChart.Text2 = ""
        '
        'chtScatterPlot
        '
        Me.chtScatterPlot.BorderlineColor = System.Drawing.Color.Black
        Me.chtScatterPlot.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chtScatterPlot.BorderSkin.BackColor = System.Drawing.Color.Transparent
        Me.chtScatterPlot.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea1.AxisX.LabelAutoFitStyle = CType(((System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont) _
            Or System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap), System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles)
        ChartArea1.AxisX.Title = "Desired Output"
        ChartArea1.AxisY.Title = "Model Output"
        ChartArea1.Name = "ChartArea1"
        Me.chtScatterPlot.ChartAreas.Add(ChartArea1)
        Me.chtScatterPlot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtScatterPlot.Location = New System.Drawing.Point(0, 18)
        Me.chtScatterPlot.Name = "chtScatterPlot"
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint
        Series1.Name = "Series1"
        Series1.SmartLabelStyle.IsOverlappedHidden = False
        Me.chtScatterPlot.Series.Add(Series1)
        Me.chtScatterPlot.Size = New System.Drawing.Size(760, 218)
        Me.chtScatterPlot.TabIndex = 0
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
        Me.dgvConfusionMatrix.Location = New System.Drawing.Point(0, 18)
        Me.dgvConfusionMatrix.MultiSelect = False
        Me.dgvConfusionMatrix.Name = "dgvConfusionMatrix"
        Me.dgvConfusionMatrix.ReadOnly = True
        Me.dgvConfusionMatrix.RowHeadersVisible = False
        Me.dgvConfusionMatrix.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvConfusionMatrix.Size = New System.Drawing.Size(760, 218)
        Me.dgvConfusionMatrix.TabIndex = 2
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.grpOutputSheet)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(760, 228)
        Me.pnlBottom.TabIndex = 0
        '
        'grpOutputSheet
        '
        Me.grpOutputSheet.Controls.Add(Me.dgvOutputValues)
        Me.grpOutputSheet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpOutputSheet.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpOutputSheet.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpOutputSheet.ForeColor2 = System.Drawing.Color.Empty
        Me.grpOutputSheet.Location = New System.Drawing.Point(0, 0)
        Me.grpOutputSheet.Margin = New System.Windows.Forms.Padding(0)
        Me.grpOutputSheet.Name = "grpOutputSheet"
        Me.grpOutputSheet.Padding = New System.Windows.Forms.Padding(0)
        Me.grpOutputSheet.Size = New System.Drawing.Size(760, 228)
        Me.grpOutputSheet.TabIndex = 1
        Me.grpOutputSheet.TabStop = False
        Me.grpOutputSheet.Text = "Output Values"
        Me.grpOutputSheet.Text2 = ""
        '
        'dgvOutputValues
        '
        Me.dgvOutputValues.AllowUserToAddRows = False
        Me.dgvOutputValues.AllowUserToDeleteRows = False
        Me.dgvOutputValues.AllowUserToResizeRows = False
        Me.dgvOutputValues.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dgvOutputValues.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvOutputValues.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvOutputValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvOutputValues.EnableHeadersVisualStyles = False
        Me.dgvOutputValues.Location = New System.Drawing.Point(0, 18)
        Me.dgvOutputValues.MultiSelect = False
        Me.dgvOutputValues.Name = "dgvOutputValues"
        Me.dgvOutputValues.ReadOnly = True
        Me.dgvOutputValues.RowHeadersVisible = False
        Me.dgvOutputValues.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvOutputValues.Size = New System.Drawing.Size(760, 210)
        Me.dgvOutputValues.TabIndex = 2
        Me.dgvOutputValues.VirtualMode = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(682, 474)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.ForeColor = System.Drawing.Color.Blue
        Me.lblStatus.Location = New System.Drawing.Point(-3, 471)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(79, 13)
        Me.lblStatus.TabIndex = 3
        Me.lblStatus.Text = "Status Display"
        Me.lblStatus.Visible = False
        '
        'ctlDPPanel_ViewOutputs
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.sptFull)
        Me.Name = "ctlDPPanel_ViewOutputs"
        Me.Controls.SetChildIndex(Me.sptFull, 0)
        Me.Controls.SetChildIndex(Me.btnClose, 0)
        Me.Controls.SetChildIndex(Me.lblStatus, 0)
        Me.sptFull.Panel1.ResumeLayout(False)
        Me.sptFull.Panel2.ResumeLayout(False)
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.grpOutputChart.ResumeLayout(False)
        CType(Me.chtScatterPlot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvConfusionMatrix, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.grpOutputSheet.ResumeLayout(False)
        CType(Me.dgvOutputValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents sptFull As System.Windows.Forms.SplitContainer
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents grpOutputChart As ctlDPGroupBox
    Friend WithEvents dgvOutputValues As System.Windows.Forms.DataGridView
    Friend WithEvents grpOutputSheet As ctlDPGroupBox
    Friend WithEvents chtScatterPlot As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents dgvConfusionMatrix As System.Windows.Forms.DataGridView
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents lblStatus As System.Windows.Forms.Label

End Class
