<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDPModifyAction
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDPModifyAction))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.grpClose = New ctlDPGroupBox()
        Me.lblTargetUnits = New System.Windows.Forms.Label()
        Me.chkRepeatNotification = New System.Windows.Forms.CheckBox()
        Me.nudTargetValue = New System.Windows.Forms.NumericUpDown()
        Me.lblTargetComparison = New System.Windows.Forms.Label()
        Me.cboTargetType = New System.Windows.Forms.ComboBox()
        Me.lblTargetType = New System.Windows.Forms.Label()
        Me.cboActionType = New System.Windows.Forms.ComboBox()
        Me.lblActionType = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.GroupBox1 = New ctlDPGroupBox()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.grpClose.SuspendLayout()
        CType(Me.nudTargetValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(297, 147)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(216, 147)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'grpClose
        '
        Me.grpClose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpClose.Controls.Add(Me.lblTargetUnits)
        Me.grpClose.Controls.Add(Me.chkRepeatNotification)
        Me.grpClose.Controls.Add(Me.nudTargetValue)
        Me.grpClose.Controls.Add(Me.lblTargetComparison)
        Me.grpClose.Controls.Add(Me.cboTargetType)
        Me.grpClose.Controls.Add(Me.lblTargetType)
        Me.grpClose.Controls.Add(Me.cboActionType)
        Me.grpClose.Controls.Add(Me.lblActionType)
        Me.grpClose.ForeColor2 = System.Drawing.Color.Empty
        Me.grpClose.Location = New System.Drawing.Point(12, 64)
        Me.grpClose.Name = "grpClose"
        Me.grpClose.Size = New System.Drawing.Size(360, 75)
        Me.grpClose.TabIndex = 0
        Me.grpClose.TabStop = False
        Me.grpClose.Text2 = ""
        '
        'lblTargetUnits
        '
        Me.lblTargetUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTargetUnits.AutoSize = True
        Me.lblTargetUnits.Location = New System.Drawing.Point(338, 47)
        Me.lblTargetUnits.Name = "lblTargetUnits"
        Me.lblTargetUnits.Size = New System.Drawing.Size(16, 13)
        Me.lblTargetUnits.TabIndex = 7
        Me.lblTargetUnits.Text = "%"
        Me.lblTargetUnits.Visible = False
        '
        'chkRepeatNotification
        '
        Me.chkRepeatNotification.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkRepeatNotification.AutoSize = True
        Me.chkRepeatNotification.Location = New System.Drawing.Point(226, 19)
        Me.chkRepeatNotification.Name = "chkRepeatNotification"
        Me.chkRepeatNotification.Size = New System.Drawing.Size(128, 17)
        Me.chkRepeatNotification.TabIndex = 6
        Me.chkRepeatNotification.Text = "Repeat notification."
        Me.chkRepeatNotification.UseVisualStyleBackColor = True
        '
        'nudTargetValue
        '
        Me.nudTargetValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudTargetValue.Location = New System.Drawing.Point(285, 45)
        Me.nudTargetValue.Name = "nudTargetValue"
        Me.nudTargetValue.Size = New System.Drawing.Size(47, 22)
        Me.nudTargetValue.TabIndex = 5
        '
        'lblTargetComparison
        '
        Me.lblTargetComparison.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTargetComparison.AutoSize = True
        Me.lblTargetComparison.Location = New System.Drawing.Point(264, 47)
        Me.lblTargetComparison.Name = "lblTargetComparison"
        Me.lblTargetComparison.Size = New System.Drawing.Size(15, 13)
        Me.lblTargetComparison.TabIndex = 4
        Me.lblTargetComparison.Text = ">"
        '
        'cboTargetType
        '
        Me.cboTargetType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboTargetType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTargetType.FormattingEnabled = True
        Me.cboTargetType.Location = New System.Drawing.Point(59, 44)
        Me.cboTargetType.Name = "cboTargetType"
        Me.cboTargetType.Size = New System.Drawing.Size(199, 21)
        Me.cboTargetType.TabIndex = 3
        '
        'lblTargetType
        '
        Me.lblTargetType.AutoSize = True
        Me.lblTargetType.Location = New System.Drawing.Point(7, 47)
        Me.lblTargetType.Name = "lblTargetType"
        Me.lblTargetType.Size = New System.Drawing.Size(46, 13)
        Me.lblTargetType.TabIndex = 2
        Me.lblTargetType.Text = "Trigger:"
        '
        'cboActionType
        '
        Me.cboActionType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboActionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboActionType.FormattingEnabled = True
        Me.cboActionType.Location = New System.Drawing.Point(59, 17)
        Me.cboActionType.Name = "cboActionType"
        Me.cboActionType.Size = New System.Drawing.Size(161, 21)
        Me.cboActionType.TabIndex = 1
        '
        'lblActionType
        '
        Me.lblActionType.AutoSize = True
        Me.lblActionType.Location = New System.Drawing.Point(6, 20)
        Me.lblActionType.Name = "lblActionType"
        Me.lblActionType.Size = New System.Drawing.Size(43, 13)
        Me.lblActionType.TabIndex = 0
        Me.lblActionType.Text = "Action:"
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(12, 5)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(117, 30)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Add Action"
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(7, 11)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(234, 13)
        Me.lblDescription.TabIndex = 8
        Me.lblDescription.Text = "Notify me 5 minutes after best model found."
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblDescription)
        Me.GroupBox1.ForeColor2 = System.Drawing.Color.Empty
        Me.GroupBox1.Location = New System.Drawing.Point(12, 38)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(360, 35)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text2 = ""
        '
        'chkEnabled
        '
        Me.chkEnabled.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkEnabled.AutoSize = True
        Me.chkEnabled.Location = New System.Drawing.Point(22, 151)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(68, 17)
        Me.chkEnabled.TabIndex = 10
        Me.chkEnabled.Text = "Enabled"
        Me.chkEnabled.UseVisualStyleBackColor = True
        '
        'frmDPModifyAction
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(384, 182)
        Me.Controls.Add(Me.chkEnabled)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.grpClose)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDPModifyAction"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NeuroSolutions Infinity"
        Me.TopMost = True
        Me.grpClose.ResumeLayout(False)
        Me.grpClose.PerformLayout()
        CType(Me.nudTargetValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents grpClose As ctlDPGroupBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents chkRepeatNotification As System.Windows.Forms.CheckBox
    Friend WithEvents nudTargetValue As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTargetComparison As System.Windows.Forms.Label
    Friend WithEvents cboTargetType As System.Windows.Forms.ComboBox
    Friend WithEvents lblTargetType As System.Windows.Forms.Label
    Friend WithEvents cboActionType As System.Windows.Forms.ComboBox
    Friend WithEvents lblActionType As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As ctlDPGroupBox
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents lblTargetUnits As System.Windows.Forms.Label
End Class
