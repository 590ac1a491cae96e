<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPPanel_RunProduction
    Inherits ctlDPPanel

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
        Me.sptFull = New System.Windows.Forms.SplitContainer()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.grpExternalData = New ctlDPGroupBox()
        Me.btnDataSettings = New System.Windows.Forms.Button()
        Me.dgvExternalData = New System.Windows.Forms.DataGridView()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnAdd2 = New System.Windows.Forms.Button()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.grpProductionData = New ctlDPGroupBox()
        Me.tctProductionData = New System.Windows.Forms.TabControl()
        Me.tabInputData = New System.Windows.Forms.TabPage()
        Me.dgvInputData = New System.Windows.Forms.DataGridView()
        Me.tabOutputData = New System.Windows.Forms.TabPage()
        Me.dgvOutputData = New System.Windows.Forms.DataGridView()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnProductionAction = New System.Windows.Forms.Button()
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull.Panel1.SuspendLayout()
        Me.sptFull.Panel2.SuspendLayout()
        Me.sptFull.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.grpExternalData.SuspendLayout()
        CType(Me.dgvExternalData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.grpProductionData.SuspendLayout()
        Me.tctProductionData.SuspendLayout()
        Me.tabInputData.SuspendLayout()
        CType(Me.dgvInputData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabOutputData.SuspendLayout()
        CType(Me.dgvOutputData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sptFull
        '
        Me.sptFull.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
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
        Me.sptFull.SplitterDistance = 172
        Me.sptFull.TabIndex = 0
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.grpExternalData)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(760, 172)
        Me.pnlTop.TabIndex = 0
        '
        'grpExternalData
        '
        Me.grpExternalData.BackColor = System.Drawing.Color.Transparent
        Me.grpExternalData.Controls.Add(Me.btnDataSettings)
        Me.grpExternalData.Controls.Add(Me.dgvExternalData)
        Me.grpExternalData.Controls.Add(Me.btnAdd)
        Me.grpExternalData.Controls.Add(Me.btnAdd2)
        Me.grpExternalData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpExternalData.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpExternalData.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpExternalData.ForeColor2 = System.Drawing.Color.Empty
        Me.grpExternalData.Location = New System.Drawing.Point(0, 0)
        Me.grpExternalData.Name = "grpExternalData"
        Me.grpExternalData.Size = New System.Drawing.Size(760, 172)
        Me.grpExternalData.TabIndex = 0
        Me.grpExternalData.TabStop = False
        Me.grpExternalData.Text = "Select Data for Production"
        Me.grpExternalData.Text2 = ""
        '
        'btnDataSettings
        '
        Me.btnDataSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDataSettings.Image = Global.My.Resources.Resources.graySettings
        Me.btnDataSettings.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDataSettings.Location = New System.Drawing.Point(714, 22)
        Me.btnDataSettings.Name = "btnDataSettings"
        Me.btnDataSettings.Size = New System.Drawing.Size(40, 32)
        Me.btnDataSettings.TabIndex = 9
        Me.btnDataSettings.UseVisualStyleBackColor = True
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
        Me.dgvExternalData.EnableHeadersVisualStyles = False
        Me.dgvExternalData.Location = New System.Drawing.Point(6, 60)
        Me.dgvExternalData.MultiSelect = False
        Me.dgvExternalData.Name = "dgvExternalData"
        Me.dgvExternalData.ReadOnly = True
        Me.dgvExternalData.RowHeadersVisible = False
        Me.dgvExternalData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvExternalData.Size = New System.Drawing.Size(748, 106)
        Me.dgvExternalData.TabIndex = 0
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnAdd.Location = New System.Drawing.Point(52, 22)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(656, 32)
        Me.btnAdd.TabIndex = 1
        Me.btnAdd.Text = "Import New Data..."
        Me.btnAdd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnAdd2
        '
        Me.btnAdd2.Image = Global.My.Resources.Resources.grayNew
        Me.btnAdd2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd2.Location = New System.Drawing.Point(6, 22)
        Me.btnAdd2.Name = "btnAdd2"
        Me.btnAdd2.Size = New System.Drawing.Size(40, 32)
        Me.btnAdd2.TabIndex = 3
        Me.btnAdd2.UseVisualStyleBackColor = True
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.grpProductionData)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(760, 292)
        Me.pnlBottom.TabIndex = 0
        '
        'grpProductionData
        '
        Me.grpProductionData.Controls.Add(Me.tctProductionData)
        Me.grpProductionData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProductionData.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProductionData.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpProductionData.ForeColor2 = System.Drawing.Color.Empty
        Me.grpProductionData.Location = New System.Drawing.Point(0, 0)
        Me.grpProductionData.Name = "grpProductionData"
        Me.grpProductionData.Size = New System.Drawing.Size(760, 292)
        Me.grpProductionData.TabIndex = 0
        Me.grpProductionData.TabStop = False
        Me.grpProductionData.Text = "Selected Data"
        Me.grpProductionData.Text2 = ""
        '
        'tctProductionData
        '
        Me.tctProductionData.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.tctProductionData.Controls.Add(Me.tabInputData)
        Me.tctProductionData.Controls.Add(Me.tabOutputData)
        Me.tctProductionData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tctProductionData.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tctProductionData.Location = New System.Drawing.Point(3, 21)
        Me.tctProductionData.Name = "tctProductionData"
        Me.tctProductionData.SelectedIndex = 0
        Me.tctProductionData.Size = New System.Drawing.Size(754, 268)
        Me.tctProductionData.TabIndex = 22
        '
        'tabInputData
        '
        Me.tabInputData.Controls.Add(Me.dgvInputData)
        Me.tabInputData.Location = New System.Drawing.Point(4, 4)
        Me.tabInputData.Name = "tabInputData"
        Me.tabInputData.Padding = New System.Windows.Forms.Padding(3)
        Me.tabInputData.Size = New System.Drawing.Size(746, 242)
        Me.tabInputData.TabIndex = 0
        Me.tabInputData.Text = "Input Data"
        Me.tabInputData.UseVisualStyleBackColor = True
        '
        'dgvInputData
        '
        Me.dgvInputData.AllowUserToAddRows = False
        Me.dgvInputData.AllowUserToDeleteRows = False
        Me.dgvInputData.AllowUserToResizeRows = False
        Me.dgvInputData.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvInputData.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvInputData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvInputData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvInputData.EnableHeadersVisualStyles = False
        Me.dgvInputData.Location = New System.Drawing.Point(3, 3)
        Me.dgvInputData.MultiSelect = False
        Me.dgvInputData.Name = "dgvInputData"
        Me.dgvInputData.ReadOnly = True
        Me.dgvInputData.RowHeadersVisible = False
        Me.dgvInputData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvInputData.Size = New System.Drawing.Size(740, 236)
        Me.dgvInputData.TabIndex = 1
        '
        'tabOutputData
        '
        Me.tabOutputData.Controls.Add(Me.dgvOutputData)
        Me.tabOutputData.Location = New System.Drawing.Point(4, 4)
        Me.tabOutputData.Name = "tabOutputData"
        Me.tabOutputData.Padding = New System.Windows.Forms.Padding(3)
        Me.tabOutputData.Size = New System.Drawing.Size(746, 242)
        Me.tabOutputData.TabIndex = 1
        Me.tabOutputData.Text = "Results"
        Me.tabOutputData.UseVisualStyleBackColor = True
        '
        'dgvOutputData
        '
        Me.dgvOutputData.AllowUserToAddRows = False
        Me.dgvOutputData.AllowUserToDeleteRows = False
        Me.dgvOutputData.AllowUserToResizeRows = False
        Me.dgvOutputData.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvOutputData.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvOutputData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvOutputData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvOutputData.EnableHeadersVisualStyles = False
        Me.dgvOutputData.Location = New System.Drawing.Point(3, 3)
        Me.dgvOutputData.MultiSelect = False
        Me.dgvOutputData.Name = "dgvOutputData"
        Me.dgvOutputData.ReadOnly = True
        Me.dgvOutputData.RowHeadersVisible = False
        Me.dgvOutputData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvOutputData.Size = New System.Drawing.Size(740, 236)
        Me.dgvOutputData.TabIndex = 3
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(660, 474)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 23)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnProductionAction
        '
        Me.btnProductionAction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProductionAction.Location = New System.Drawing.Point(554, 474)
        Me.btnProductionAction.Name = "btnProductionAction"
        Me.btnProductionAction.Size = New System.Drawing.Size(100, 23)
        Me.btnProductionAction.TabIndex = 3
        Me.btnProductionAction.Text = "Run Data"
        Me.btnProductionAction.UseVisualStyleBackColor = True
        '
        'ctlDPPanel_RunProduction
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.btnProductionAction)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.sptFull)
        Me.Name = "ctlDPPanel_RunProduction"
        Me.Controls.SetChildIndex(Me.sptFull, 0)
        Me.Controls.SetChildIndex(Me.btnClose, 0)
        Me.Controls.SetChildIndex(Me.btnProductionAction, 0)
        Me.sptFull.Panel1.ResumeLayout(False)
        Me.sptFull.Panel2.ResumeLayout(False)
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.grpExternalData.ResumeLayout(False)
        CType(Me.dgvExternalData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.grpProductionData.ResumeLayout(False)
        Me.tctProductionData.ResumeLayout(False)
        Me.tabInputData.ResumeLayout(False)
        CType(Me.dgvInputData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabOutputData.ResumeLayout(False)
        CType(Me.dgvOutputData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents sptFull As System.Windows.Forms.SplitContainer
    Friend WithEvents grpExternalData As ctlDPGroupBox
    Friend WithEvents dgvExternalData As System.Windows.Forms.DataGridView
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnAdd2 As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents grpProductionData As ctlDPGroupBox
    Friend WithEvents dgvInputData As System.Windows.Forms.DataGridView
    Friend WithEvents btnProductionAction As System.Windows.Forms.Button
    Friend WithEvents btnDataSettings As System.Windows.Forms.Button
    Friend WithEvents dgvOutputData As System.Windows.Forms.DataGridView
    Friend WithEvents tctProductionData As System.Windows.Forms.TabControl
    Friend WithEvents tabInputData As System.Windows.Forms.TabPage
    Friend WithEvents tabOutputData As System.Windows.Forms.TabPage
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel

End Class
