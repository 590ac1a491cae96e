<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDPDeployProduction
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDPDeployProduction))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnDeploy = New System.Windows.Forms.Button()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblEvaluationCount = New System.Windows.Forms.Label()
        Me.grpExportSelection = New ctlDPGroupBox()
        Me.chkGenerate32Bit = New System.Windows.Forms.CheckBox()
        Me.txtEvaluationWarning = New System.Windows.Forms.TextBox()
        Me.chkLaunchTestProgram = New System.Windows.Forms.CheckBox()
        Me.cboExternalData = New System.Windows.Forms.ComboBox()
        Me.chkIncludeData = New System.Windows.Forms.CheckBox()
        Me.txtModelName = New System.Windows.Forms.TextBox()
        Me.lblModelName = New System.Windows.Forms.Label()
        Me.lblExportName = New System.Windows.Forms.Label()
        Me.txtTargetFolder = New System.Windows.Forms.TextBox()
        Me.btnFileSelection = New System.Windows.Forms.Button()
        Me.btnResetEvaluation = New System.Windows.Forms.Button()
        Me.grpExportSelection.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(697, 253)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnDeploy
        '
        Me.btnDeploy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeploy.Location = New System.Drawing.Point(616, 253)
        Me.btnDeploy.Name = "btnDeploy"
        Me.btnDeploy.Size = New System.Drawing.Size(75, 23)
        Me.btnDeploy.TabIndex = 0
        Me.btnDeploy.Text = "Deploy"
        Me.btnDeploy.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(7, 5)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(449, 30)
        Me.lblTitle.TabIndex = 2
        Me.lblTitle.Text = "Infinity QuickDeploy: Deploy Production Model"
        '
        'lblEvaluationCount
        '
        Me.lblEvaluationCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblEvaluationCount.AutoSize = True
        Me.lblEvaluationCount.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvaluationCount.ForeColor = System.Drawing.Color.Blue
        Me.lblEvaluationCount.Location = New System.Drawing.Point(12, 258)
        Me.lblEvaluationCount.Name = "lblEvaluationCount"
        Me.lblEvaluationCount.Size = New System.Drawing.Size(211, 13)
        Me.lblEvaluationCount.TabIndex = 4
        Me.lblEvaluationCount.Text = "Time-Limited Deployments Remaining: 0"
        '
        'grpExportSelection
        '
        Me.grpExportSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.grpExportSelection.Controls.Add(Me.chkGenerate32Bit)
        Me.grpExportSelection.Controls.Add(Me.txtEvaluationWarning)
        Me.grpExportSelection.Controls.Add(Me.chkLaunchTestProgram)
        Me.grpExportSelection.Controls.Add(Me.cboExternalData)
        Me.grpExportSelection.Controls.Add(Me.chkIncludeData)
        Me.grpExportSelection.Controls.Add(Me.txtModelName)
        Me.grpExportSelection.Controls.Add(Me.lblModelName)
        Me.grpExportSelection.Controls.Add(Me.lblExportName)
        Me.grpExportSelection.Controls.Add(Me.txtTargetFolder)
        Me.grpExportSelection.Controls.Add(Me.btnFileSelection)
        Me.grpExportSelection.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpExportSelection.ForeColor2 = System.Drawing.Color.Empty
        Me.grpExportSelection.Location = New System.Drawing.Point(12, 38)
        Me.grpExportSelection.Name = "grpExportSelection"
        Me.grpExportSelection.Size = New System.Drawing.Size(760, 209)
        Me.grpExportSelection.TabIndex = 3
        Me.grpExportSelection.TabStop = False
        Me.grpExportSelection.Text = "Select Deployment Options"
        Me.grpExportSelection.Text2 = ""
        '
        'chkGenerate32Bit
        '
        Me.chkGenerate32Bit.AutoSize = True
        Me.chkGenerate32Bit.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGenerate32Bit.Location = New System.Drawing.Point(9, 111)
        Me.chkGenerate32Bit.Name = "chkGenerate32Bit"
        Me.chkGenerate32Bit.Size = New System.Drawing.Size(432, 17)
        Me.chkGenerate32Bit.TabIndex = 9
        Me.chkGenerate32Bit.Text = "Target support for 32-bit programs (including older versions of Microsoft Excel)"
        Me.chkGenerate32Bit.UseVisualStyleBackColor = True
        '
        'txtEvaluationWarning
        '
        Me.txtEvaluationWarning.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEvaluationWarning.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEvaluationWarning.Location = New System.Drawing.Point(6, 166)
        Me.txtEvaluationWarning.Multiline = True
        Me.txtEvaluationWarning.Name = "txtEvaluationWarning"
        Me.txtEvaluationWarning.ReadOnly = True
        Me.txtEvaluationWarning.Size = New System.Drawing.Size(748, 37)
        Me.txtEvaluationWarning.TabIndex = 8
        Me.txtEvaluationWarning.Text = "NeuroSolutions Infinity QuickDeploy is not currently licensed on this computer." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "A limited number of time-limited d" & _
    "eployments can be made for evaluation purposes."
        '
        'chkLaunchTestProgram
        '
        Me.chkLaunchTestProgram.AutoSize = True
        Me.chkLaunchTestProgram.Checked = True
        Me.chkLaunchTestProgram.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLaunchTestProgram.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLaunchTestProgram.Location = New System.Drawing.Point(9, 139)
        Me.chkLaunchTestProgram.Name = "chkLaunchTestProgram"
        Me.chkLaunchTestProgram.Size = New System.Drawing.Size(276, 17)
        Me.chkLaunchTestProgram.TabIndex = 7
        Me.chkLaunchTestProgram.Text = "Launch QuickDeploy Inspector to test definition."
        Me.chkLaunchTestProgram.UseVisualStyleBackColor = True
        '
        'cboExternalData
        '
        Me.cboExternalData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboExternalData.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboExternalData.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboExternalData.FormattingEnabled = True
        Me.cboExternalData.Location = New System.Drawing.Point(127, 81)
        Me.cboExternalData.Name = "cboExternalData"
        Me.cboExternalData.Size = New System.Drawing.Size(581, 21)
        Me.cboExternalData.TabIndex = 6
        '
        'chkIncludeData
        '
        Me.chkIncludeData.AutoSize = True
        Me.chkIncludeData.Checked = True
        Me.chkIncludeData.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkIncludeData.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeData.Location = New System.Drawing.Point(9, 83)
        Me.chkIncludeData.Name = "chkIncludeData"
        Me.chkIncludeData.Size = New System.Drawing.Size(112, 17)
        Me.chkIncludeData.TabIndex = 5
        Me.chkIncludeData.Text = "Export Test Data:"
        Me.chkIncludeData.UseVisualStyleBackColor = True
        '
        'txtModelName
        '
        Me.txtModelName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtModelName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtModelName.Location = New System.Drawing.Point(127, 24)
        Me.txtModelName.Name = "txtModelName"
        Me.txtModelName.ReadOnly = True
        Me.txtModelName.Size = New System.Drawing.Size(581, 22)
        Me.txtModelName.TabIndex = 1
        '
        'lblModelName
        '
        Me.lblModelName.AutoSize = True
        Me.lblModelName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelName.Location = New System.Drawing.Point(6, 27)
        Me.lblModelName.Name = "lblModelName"
        Me.lblModelName.Size = New System.Drawing.Size(103, 13)
        Me.lblModelName.TabIndex = 0
        Me.lblModelName.Text = "Production Model:"
        '
        'lblExportName
        '
        Me.lblExportName.AutoSize = True
        Me.lblExportName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportName.Location = New System.Drawing.Point(6, 55)
        Me.lblExportName.Name = "lblExportName"
        Me.lblExportName.Size = New System.Drawing.Size(78, 13)
        Me.lblExportName.TabIndex = 2
        Me.lblExportName.Text = "Target Folder:"
        '
        'txtTargetFolder
        '
        Me.txtTargetFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTargetFolder.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTargetFolder.Location = New System.Drawing.Point(127, 52)
        Me.txtTargetFolder.Name = "txtTargetFolder"
        Me.txtTargetFolder.Size = New System.Drawing.Size(581, 22)
        Me.txtTargetFolder.TabIndex = 3
        '
        'btnFileSelection
        '
        Me.btnFileSelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFileSelection.Image = Global.My.Resources.Resources.grayNew
        Me.btnFileSelection.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnFileSelection.Location = New System.Drawing.Point(714, 48)
        Me.btnFileSelection.Name = "btnFileSelection"
        Me.btnFileSelection.Size = New System.Drawing.Size(40, 32)
        Me.btnFileSelection.TabIndex = 4
        Me.btnFileSelection.UseVisualStyleBackColor = True
        '
        'btnResetEvaluation
        '
        Me.btnResetEvaluation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnResetEvaluation.Location = New System.Drawing.Point(334, 271)
        Me.btnResetEvaluation.Name = "btnResetEvaluation"
        Me.btnResetEvaluation.Size = New System.Drawing.Size(105, 23)
        Me.btnResetEvaluation.TabIndex = 5
        Me.btnResetEvaluation.Text = "ND: Reset Eval"
        Me.btnResetEvaluation.UseVisualStyleBackColor = True
        Me.btnResetEvaluation.Visible = False
        '
        'frmDPDeployProduction
        '
        Me.AcceptButton = Me.btnDeploy
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(784, 288)
        Me.Controls.Add(Me.btnResetEvaluation)
        Me.Controls.Add(Me.lblEvaluationCount)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.grpExportSelection)
        Me.Controls.Add(Me.btnDeploy)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDPDeployProduction"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NeuroSolutions Infinity"
        Me.TopMost = True
        Me.grpExportSelection.ResumeLayout(False)
        Me.grpExportSelection.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnDeploy As System.Windows.Forms.Button
    Friend WithEvents grpExportSelection As ctlDPGroupBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents txtTargetFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnFileSelection As System.Windows.Forms.Button
    Friend WithEvents lblExportName As System.Windows.Forms.Label
    Friend WithEvents chkIncludeData As System.Windows.Forms.CheckBox
    Friend WithEvents txtModelName As System.Windows.Forms.TextBox
    Friend WithEvents lblModelName As System.Windows.Forms.Label
    Friend WithEvents txtEvaluationWarning As System.Windows.Forms.TextBox
    Friend WithEvents chkLaunchTestProgram As System.Windows.Forms.CheckBox
    Friend WithEvents cboExternalData As System.Windows.Forms.ComboBox
    Friend WithEvents lblEvaluationCount As System.Windows.Forms.Label
    Friend WithEvents chkGenerate32Bit As System.Windows.Forms.CheckBox
    Friend WithEvents btnResetEvaluation As System.Windows.Forms.Button
End Class
