<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPPanel_ViewColumns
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
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.sptFull = New System.Windows.Forms.SplitContainer()
        Me.grpProjectColumns = New ctlDPGroupBox()
        Me.dgvColumns = New System.Windows.Forms.DataGridView()
        Me.grpDistribution = New ctlDPGroupBox()
        Me.chtDistribution = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull.Panel1.SuspendLayout()
        Me.sptFull.Panel2.SuspendLayout()
        Me.sptFull.SuspendLayout()
        Me.grpProjectColumns.SuspendLayout()
        CType(Me.dgvColumns, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDistribution.SuspendLayout()
        CType(Me.chtDistribution, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTop.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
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
        'grpProjectColumns
        '
        Me.grpProjectColumns.Controls.Add(Me.dgvColumns)
        Me.grpProjectColumns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProjectColumns.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProjectColumns.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpProjectColumns.ForeColor2 = System.Drawing.Color.Empty
        Me.grpProjectColumns.Location = New System.Drawing.Point(0, 0)
        Me.grpProjectColumns.Margin = New System.Windows.Forms.Padding(0)
        Me.grpProjectColumns.Name = "grpProjectColumns"
        Me.grpProjectColumns.Padding = New System.Windows.Forms.Padding(0)
        Me.grpProjectColumns.Size = New System.Drawing.Size(760, 236)
        Me.grpProjectColumns.TabIndex = 1
        Me.grpProjectColumns.TabStop = False
        Me.grpProjectColumns.Text = "Data Column Settings"
        Me.grpProjectColumns.Text2 = ""
        '
        'dgvColumns
        '
        Me.dgvColumns.AllowUserToAddRows = False
        Me.dgvColumns.AllowUserToDeleteRows = False
        Me.dgvColumns.AllowUserToResizeRows = False
        Me.dgvColumns.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvColumns.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvColumns.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvColumns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvColumns.EnableHeadersVisualStyles = False
        Me.dgvColumns.Location = New System.Drawing.Point(0, 18)
        Me.dgvColumns.MultiSelect = False
        Me.dgvColumns.Name = "dgvColumns"
        Me.dgvColumns.ReadOnly = True
        Me.dgvColumns.RowHeadersVisible = False
        Me.dgvColumns.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvColumns.Size = New System.Drawing.Size(760, 218)
        Me.dgvColumns.TabIndex = 2
        '
        'grpDistribution
        '
        Me.grpDistribution.Controls.Add(Me.chtDistribution)
        Me.grpDistribution.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDistribution.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDistribution.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDistribution.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDistribution.Location = New System.Drawing.Point(0, 0)
        Me.grpDistribution.Name = "grpDistribution"
        Me.grpDistribution.Size = New System.Drawing.Size(760, 228)
        Me.grpDistribution.TabIndex = 1
        Me.grpDistribution.TabStop = False
        Me.grpDistribution.Text = "Distribution of Selected Column"
        Me.grpDistribution.Text2 = ""
        '
        'chtDistribution
        '
        Me.chtDistribution.BorderSkin.BackColor = System.Drawing.Color.Transparent
        Me.chtDistribution.BorderSkin.PageColor = System.Drawing.Color.Transparent
        ChartArea1.AxisX.Interval = 1.0R
        ChartArea1.Name = "ChartArea1"
        Me.chtDistribution.ChartAreas.Add(ChartArea1)
        Me.chtDistribution.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtDistribution.Location = New System.Drawing.Point(3, 21)
        Me.chtDistribution.Name = "chtDistribution"
        Series1.ChartArea = "ChartArea1"
        Series1.Name = "Series1"
        Series1.SmartLabelStyle.IsOverlappedHidden = False
        Me.chtDistribution.Series.Add(Series1)
        Me.chtDistribution.Size = New System.Drawing.Size(754, 204)
        Me.chtDistribution.TabIndex = 0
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
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.grpProjectColumns)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(760, 236)
        Me.pnlTop.TabIndex = 0
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.grpDistribution)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(760, 228)
        Me.pnlBottom.TabIndex = 0
        '
        'ctlDPPanel_ViewColumns
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.sptFull)
        Me.Name = "ctlDPPanel_ViewColumns"
        Me.Controls.SetChildIndex(Me.sptFull, 0)
        Me.Controls.SetChildIndex(Me.btnClose, 0)
        Me.sptFull.Panel1.ResumeLayout(False)
        Me.sptFull.Panel2.ResumeLayout(False)
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull.ResumeLayout(False)
        Me.grpProjectColumns.ResumeLayout(False)
        CType(Me.dgvColumns, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDistribution.ResumeLayout(False)
        CType(Me.chtDistribution, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTop.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents sptFull As System.Windows.Forms.SplitContainer
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents grpProjectColumns As ctlDPGroupBox
    Friend WithEvents dgvColumns As System.Windows.Forms.DataGridView
    Friend WithEvents grpDistribution As ctlDPGroupBox
    Friend WithEvents chtDistribution As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel

End Class
