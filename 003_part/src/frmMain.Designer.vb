<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnLoadDefinition = New System.Windows.Forms.Button()
        Me.btnLoadInputFile = New System.Windows.Forms.Button()
        Me.dgvInputData = New System.Windows.Forms.DataGridView()
        Me.grpInputData = New System.Windows.Forms.GroupBox()
        Me.btnNextRow = New System.Windows.Forms.Button()
        Me.grpOutputRow = New System.Windows.Forms.GroupBox()
        Me.dgvOutputRow = New System.Windows.Forms.DataGridView()
        Me.cmbInputSelection = New System.Windows.Forms.ComboBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.grpDefinition = New System.Windows.Forms.GroupBox()
        Me.lblDefinitionFile = New System.Windows.Forms.Label()
        Me.grpData = New System.Windows.Forms.GroupBox()
        Me.btnRestartFile = New System.Windows.Forms.Button()
        Me.lblInputFile = New System.Windows.Forms.Label()
        Me.lblLastError = New System.Windows.Forms.Label()
        Me.grpInputs = New System.Windows.Forms.GroupBox()
        Me.lstInputs = New System.Windows.Forms.ListBox()
        Me.grpOutputs = New System.Windows.Forms.GroupBox()
        Me.cmbOutputSelection = New System.Windows.Forms.ComboBox()
        Me.lstOutputs = New System.Windows.Forms.ListBox()
        Me.grpInputArray = New System.Windows.Forms.GroupBox()
        Me.dgvInputArray = New System.Windows.Forms.DataGridView()
        Me.sptTop = New System.Windows.Forms.SplitContainer()
        CType(Me.dgvInputData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpInputData.SuspendLayout()
        Me.grpOutputRow.SuspendLayout()
        CType(Me.dgvOutputRow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDefinition.SuspendLayout()
        Me.grpData.SuspendLayout()
        Me.grpInputs.SuspendLayout()
        Me.grpOutputs.SuspendLayout()
        Me.grpInputArray.SuspendLayout()
        CType(Me.dgvInputArray, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sptTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptTop.Panel1.SuspendLayout()
        Me.sptTop.Panel2.SuspendLayout()
        Me.sptTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnLoadDefinition
        '
        Me.btnLoadDefinition.Location = New System.Drawing.Point(6, 19)
        Me.btnLoadDefinition.Name = "btnLoadDefinition"
        Me.btnLoadDefinition.Size = New System.Drawing.Size(129, 23)
        Me.btnLoadDefinition.TabIndex = 0
        Me.btnLoadDefinition.Text = "Load Definition File..."
        Me.btnLoadDefinition.UseVisualStyleBackColor = True
        '
        'btnLoadInputFile
        '
        Me.btnLoadInputFile.Location = New System.Drawing.Point(6, 19)
        Me.btnLoadInputFile.Name = "btnLoadInputFile"
        Me.btnLoadInputFile.Size = New System.Drawing.Size(129, 23)
        Me.btnLoadInputFile.TabIndex = 1
        Me.btnLoadInputFile.Text = "Load Input File..."
        Me.btnLoadInputFile.UseVisualStyleBackColor = True
        '
        'dgvInputData
        '
        Me.dgvInputData.AllowUserToAddRows = False
        Me.dgvInputData.AllowUserToDeleteRows = False
        Me.dgvInputData.AllowUserToResizeRows = False
        Me.dgvInputData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvInputData.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvInputData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvInputData.Location = New System.Drawing.Point(6, 19)
        Me.dgvInputData.MinimumSize = New System.Drawing.Size(735, 60)
        Me.dgvInputData.Name = "dgvInputData"
        Me.dgvInputData.ReadOnly = True
        Me.dgvInputData.RowHeadersVisible = False
        Me.dgvInputData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvInputData.Size = New System.Drawing.Size(748, 60)
        Me.dgvInputData.TabIndex = 2
        '
        'grpInputData
        '
        Me.grpInputData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpInputData.Controls.Add(Me.dgvInputData)
        Me.grpInputData.Location = New System.Drawing.Point(12, 269)
        Me.grpInputData.Name = "grpInputData"
        Me.grpInputData.Size = New System.Drawing.Size(760, 80)
        Me.grpInputData.TabIndex = 3
        Me.grpInputData.TabStop = False
        Me.grpInputData.Text = "Input Data File Current Line"
        '
        'btnNextRow
        '
        Me.btnNextRow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNextRow.Location = New System.Drawing.Point(240, 19)
        Me.btnNextRow.Name = "btnNextRow"
        Me.btnNextRow.Size = New System.Drawing.Size(129, 23)
        Me.btnNextRow.TabIndex = 4
        Me.btnNextRow.Text = "Advance to Next Row"
        Me.btnNextRow.UseVisualStyleBackColor = True
        '
        'grpOutputRow
        '
        Me.grpOutputRow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpOutputRow.Controls.Add(Me.dgvOutputRow)
        Me.grpOutputRow.Location = New System.Drawing.Point(12, 441)
        Me.grpOutputRow.Name = "grpOutputRow"
        Me.grpOutputRow.Size = New System.Drawing.Size(760, 80)
        Me.grpOutputRow.TabIndex = 5
        Me.grpOutputRow.TabStop = False
        Me.grpOutputRow.Text = "Output from Production"
        '
        'dgvOutputRow
        '
        Me.dgvOutputRow.AllowUserToAddRows = False
        Me.dgvOutputRow.AllowUserToDeleteRows = False
        Me.dgvOutputRow.AllowUserToResizeRows = False
        Me.dgvOutputRow.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvOutputRow.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvOutputRow.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvOutputRow.Location = New System.Drawing.Point(6, 19)
        Me.dgvOutputRow.MinimumSize = New System.Drawing.Size(735, 60)
        Me.dgvOutputRow.Name = "dgvOutputRow"
        Me.dgvOutputRow.ReadOnly = True
        Me.dgvOutputRow.RowHeadersVisible = False
        Me.dgvOutputRow.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvOutputRow.Size = New System.Drawing.Size(748, 60)
        Me.dgvOutputRow.TabIndex = 2
        '
        'cmbInputSelection
        '
        Me.cmbInputSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbInputSelection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInputSelection.FormattingEnabled = True
        Me.cmbInputSelection.Location = New System.Drawing.Point(6, 19)
        Me.cmbInputSelection.Name = "cmbInputSelection"
        Me.cmbInputSelection.Size = New System.Drawing.Size(357, 21)
        Me.cmbInputSelection.TabIndex = 6
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(697, 527)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'grpDefinition
        '
        Me.grpDefinition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpDefinition.Controls.Add(Me.lblDefinitionFile)
        Me.grpDefinition.Controls.Add(Me.btnLoadDefinition)
        Me.grpDefinition.Location = New System.Drawing.Point(6, 3)
        Me.grpDefinition.Name = "grpDefinition"
        Me.grpDefinition.Size = New System.Drawing.Size(369, 70)
        Me.grpDefinition.TabIndex = 8
        Me.grpDefinition.TabStop = False
        Me.grpDefinition.Text = "Infinity Definition File to Test"
        '
        'lblDefinitionFile
        '
        Me.lblDefinitionFile.AutoSize = True
        Me.lblDefinitionFile.Location = New System.Drawing.Point(6, 48)
        Me.lblDefinitionFile.Name = "lblDefinitionFile"
        Me.lblDefinitionFile.Size = New System.Drawing.Size(75, 13)
        Me.lblDefinitionFile.TabIndex = 7
        Me.lblDefinitionFile.Text = "No file loaded."
        '
        'grpData
        '
        Me.grpData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpData.Controls.Add(Me.btnRestartFile)
        Me.grpData.Controls.Add(Me.lblInputFile)
        Me.grpData.Controls.Add(Me.btnLoadInputFile)
        Me.grpData.Controls.Add(Me.btnNextRow)
        Me.grpData.Location = New System.Drawing.Point(6, 3)
        Me.grpData.Name = "grpData"
        Me.grpData.Size = New System.Drawing.Size(375, 70)
        Me.grpData.TabIndex = 9
        Me.grpData.TabStop = False
        Me.grpData.Text = "Input Data to Test"
        '
        'btnRestartFile
        '
        Me.btnRestartFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRestartFile.Location = New System.Drawing.Point(148, 19)
        Me.btnRestartFile.Name = "btnRestartFile"
        Me.btnRestartFile.Size = New System.Drawing.Size(86, 23)
        Me.btnRestartFile.TabIndex = 9
        Me.btnRestartFile.Text = "Restart File"
        Me.btnRestartFile.UseVisualStyleBackColor = True
        '
        'lblInputFile
        '
        Me.lblInputFile.AutoSize = True
        Me.lblInputFile.Location = New System.Drawing.Point(6, 48)
        Me.lblInputFile.Name = "lblInputFile"
        Me.lblInputFile.Size = New System.Drawing.Size(75, 13)
        Me.lblInputFile.TabIndex = 8
        Me.lblInputFile.Text = "No file loaded."
        '
        'lblLastError
        '
        Me.lblLastError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLastError.ForeColor = System.Drawing.Color.Red
        Me.lblLastError.Location = New System.Drawing.Point(12, 528)
        Me.lblLastError.Name = "lblLastError"
        Me.lblLastError.Size = New System.Drawing.Size(679, 29)
        Me.lblLastError.TabIndex = 10
        Me.lblLastError.Text = "Last error message."
        Me.lblLastError.Visible = False
        '
        'grpInputs
        '
        Me.grpInputs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpInputs.Controls.Add(Me.lstInputs)
        Me.grpInputs.Controls.Add(Me.cmbInputSelection)
        Me.grpInputs.Location = New System.Drawing.Point(6, 79)
        Me.grpInputs.Name = "grpInputs"
        Me.grpInputs.Size = New System.Drawing.Size(369, 169)
        Me.grpInputs.TabIndex = 11
        Me.grpInputs.TabStop = False
        Me.grpInputs.Text = "List of Expected Inputs"
        '
        'lstInputs
        '
        Me.lstInputs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstInputs.FormattingEnabled = True
        Me.lstInputs.IntegralHeight = False
        Me.lstInputs.Location = New System.Drawing.Point(6, 46)
        Me.lstInputs.Name = "lstInputs"
        Me.lstInputs.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lstInputs.Size = New System.Drawing.Size(357, 117)
        Me.lstInputs.TabIndex = 7
        '
        'grpOutputs
        '
        Me.grpOutputs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpOutputs.Controls.Add(Me.cmbOutputSelection)
        Me.grpOutputs.Controls.Add(Me.lstOutputs)
        Me.grpOutputs.Location = New System.Drawing.Point(6, 79)
        Me.grpOutputs.Name = "grpOutputs"
        Me.grpOutputs.Size = New System.Drawing.Size(375, 169)
        Me.grpOutputs.TabIndex = 12
        Me.grpOutputs.TabStop = False
        Me.grpOutputs.Text = "List of Outputs Returned"
        '
        'cmbOutputSelection
        '
        Me.cmbOutputSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOutputSelection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOutputSelection.FormattingEnabled = True
        Me.cmbOutputSelection.Location = New System.Drawing.Point(6, 19)
        Me.cmbOutputSelection.Name = "cmbOutputSelection"
        Me.cmbOutputSelection.Size = New System.Drawing.Size(363, 21)
        Me.cmbOutputSelection.TabIndex = 8
        '
        'lstOutputs
        '
        Me.lstOutputs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstOutputs.FormattingEnabled = True
        Me.lstOutputs.IntegralHeight = False
        Me.lstOutputs.Location = New System.Drawing.Point(6, 46)
        Me.lstOutputs.Name = "lstOutputs"
        Me.lstOutputs.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lstOutputs.Size = New System.Drawing.Size(363, 117)
        Me.lstOutputs.TabIndex = 7
        '
        'grpInputArray
        '
        Me.grpInputArray.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpInputArray.Controls.Add(Me.dgvInputArray)
        Me.grpInputArray.Location = New System.Drawing.Point(12, 355)
        Me.grpInputArray.Name = "grpInputArray"
        Me.grpInputArray.Size = New System.Drawing.Size(760, 80)
        Me.grpInputArray.TabIndex = 13
        Me.grpInputArray.TabStop = False
        Me.grpInputArray.Text = "Input Data Being Sent to Production"
        '
        'dgvInputArray
        '
        Me.dgvInputArray.AllowUserToAddRows = False
        Me.dgvInputArray.AllowUserToDeleteRows = False
        Me.dgvInputArray.AllowUserToResizeRows = False
        Me.dgvInputArray.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvInputArray.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvInputArray.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvInputArray.Location = New System.Drawing.Point(6, 19)
        Me.dgvInputArray.MinimumSize = New System.Drawing.Size(735, 60)
        Me.dgvInputArray.Name = "dgvInputArray"
        Me.dgvInputArray.ReadOnly = True
        Me.dgvInputArray.RowHeadersVisible = False
        Me.dgvInputArray.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvInputArray.Size = New System.Drawing.Size(748, 60)
        Me.dgvInputArray.TabIndex = 2
        '
        'sptTop
        '
        Me.sptTop.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sptTop.Location = New System.Drawing.Point(6, 12)
        Me.sptTop.Name = "sptTop"
        '
        'sptTop.Panel1
        '
        Me.sptTop.Panel1.Controls.Add(Me.grpDefinition)
        Me.sptTop.Panel1.Controls.Add(Me.grpInputs)
        Me.sptTop.Panel1MinSize = 370
        '
        'sptTop.Panel2
        '
        Me.sptTop.Panel2.Controls.Add(Me.grpData)
        Me.sptTop.Panel2.Controls.Add(Me.grpOutputs)
        Me.sptTop.Panel2MinSize = 370
        Me.sptTop.Size = New System.Drawing.Size(772, 251)
        Me.sptTop.SplitterDistance = 381
        Me.sptTop.TabIndex = 14
        '
        'frmMain
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.sptTop)
        Me.Controls.Add(Me.grpOutputRow)
        Me.Controls.Add(Me.grpInputArray)
        Me.Controls.Add(Me.lblLastError)
        Me.Controls.Add(Me.grpInputData)
        Me.Controls.Add(Me.btnClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(800, 600)
        Me.Name = "frmMain"
        Me.Text = "NeuroSolutions Infinity QuickDeploy Inspector"
        CType(Me.dgvInputData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpInputData.ResumeLayout(False)
        Me.grpOutputRow.ResumeLayout(False)
        CType(Me.dgvOutputRow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDefinition.ResumeLayout(False)
        Me.grpDefinition.PerformLayout()
        Me.grpData.ResumeLayout(False)
        Me.grpData.PerformLayout()
        Me.grpInputs.ResumeLayout(False)
        Me.grpOutputs.ResumeLayout(False)
        Me.grpInputArray.ResumeLayout(False)
        CType(Me.dgvInputArray, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptTop.Panel1.ResumeLayout(False)
        Me.sptTop.Panel2.ResumeLayout(False)
        CType(Me.sptTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnLoadDefinition As System.Windows.Forms.Button
    Friend WithEvents btnLoadInputFile As System.Windows.Forms.Button
    Friend WithEvents dgvInputData As System.Windows.Forms.DataGridView
    Friend WithEvents grpInputData As System.Windows.Forms.GroupBox
    Friend WithEvents btnNextRow As System.Windows.Forms.Button
    Friend WithEvents grpOutputRow As System.Windows.Forms.GroupBox
    Friend WithEvents dgvOutputRow As System.Windows.Forms.DataGridView
    Friend WithEvents cmbInputSelection As System.Windows.Forms.ComboBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents grpDefinition As System.Windows.Forms.GroupBox
    Friend WithEvents lblDefinitionFile As System.Windows.Forms.Label
    Friend WithEvents grpData As System.Windows.Forms.GroupBox
    Friend WithEvents lblInputFile As System.Windows.Forms.Label
    Friend WithEvents lblLastError As System.Windows.Forms.Label
    Friend WithEvents grpInputs As System.Windows.Forms.GroupBox
    Friend WithEvents lstInputs As System.Windows.Forms.ListBox
    Friend WithEvents grpOutputs As System.Windows.Forms.GroupBox
    Friend WithEvents lstOutputs As System.Windows.Forms.ListBox
    Friend WithEvents cmbOutputSelection As System.Windows.Forms.ComboBox
    Friend WithEvents grpInputArray As System.Windows.Forms.GroupBox
    Friend WithEvents dgvInputArray As System.Windows.Forms.DataGridView
    Friend WithEvents sptTop As System.Windows.Forms.SplitContainer
    Friend WithEvents btnRestartFile As System.Windows.Forms.Button

End Class
