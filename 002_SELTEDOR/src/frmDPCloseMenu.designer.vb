<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDPCloseMenu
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDPCloseMenu))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.grpClose = New ctlDPGroupBox()
        Me.chkPerformMaintenance = New System.Windows.Forms.CheckBox()
        Me.rdoStopProcessing = New System.Windows.Forms.RadioButton()
        Me.rdoDeferUntilIdle = New System.Windows.Forms.RadioButton()
        Me.rdoContinueProcessing = New System.Windows.Forms.RadioButton()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.grpClose.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(317, 187)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(236, 187)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'grpClose
        '
        Me.grpClose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grpClose.Controls.Add(Me.chkPerformMaintenance)
        Me.grpClose.Controls.Add(Me.rdoStopProcessing)
        Me.grpClose.Controls.Add(Me.rdoDeferUntilIdle)
        Me.grpClose.Controls.Add(Me.rdoContinueProcessing)
        Me.grpClose.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpClose.ForeColor2 = System.Drawing.Color.Empty
        Me.grpClose.Location = New System.Drawing.Point(12, 44)
        Me.grpClose.Name = "grpClose"
        Me.grpClose.Size = New System.Drawing.Size(380, 132)
        Me.grpClose.TabIndex = 0
        Me.grpClose.TabStop = False
        Me.grpClose.Text = "What would you like to do?"
        Me.grpClose.Text2 = ""
        '
        'chkPerformMaintenance
        '
        Me.chkPerformMaintenance.AutoSize = True
        Me.chkPerformMaintenance.Enabled = False
        Me.chkPerformMaintenance.Location = New System.Drawing.Point(60, 101)
        Me.chkPerformMaintenance.Name = "chkPerformMaintenance"
        Me.chkPerformMaintenance.Size = New System.Drawing.Size(304, 19)
        Me.chkPerformMaintenance.TabIndex = 3
        Me.chkPerformMaintenance.Text = "Run database maintenance to improve performance."
        Me.chkPerformMaintenance.UseVisualStyleBackColor = True
        '
        'rdoStopProcessing
        '
        Me.rdoStopProcessing.AutoSize = True
        Me.rdoStopProcessing.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoStopProcessing.Location = New System.Drawing.Point(40, 78)
        Me.rdoStopProcessing.Name = "rdoStopProcessing"
        Me.rdoStopProcessing.Size = New System.Drawing.Size(202, 17)
        Me.rdoStopProcessing.TabIndex = 2
        Me.rdoStopProcessing.Text = "Stop processing on this computer."
        Me.rdoStopProcessing.UseVisualStyleBackColor = True
        '
        'rdoDeferUntilIdle
        '
        Me.rdoDeferUntilIdle.AutoSize = True
        Me.rdoDeferUntilIdle.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoDeferUntilIdle.Location = New System.Drawing.Point(40, 54)
        Me.rdoDeferUntilIdle.Name = "rdoDeferUntilIdle"
        Me.rdoDeferUntilIdle.Size = New System.Drawing.Size(247, 17)
        Me.rdoDeferUntilIdle.TabIndex = 1
        Me.rdoDeferUntilIdle.Text = "Defer processing until the computer is idle."
        Me.rdoDeferUntilIdle.UseVisualStyleBackColor = True
        '
        'rdoContinueProcessing
        '
        Me.rdoContinueProcessing.AutoSize = True
        Me.rdoContinueProcessing.Checked = True
        Me.rdoContinueProcessing.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoContinueProcessing.Location = New System.Drawing.Point(40, 30)
        Me.rdoContinueProcessing.Name = "rdoContinueProcessing"
        Me.rdoContinueProcessing.Size = New System.Drawing.Size(234, 17)
        Me.rdoContinueProcessing.TabIndex = 0
        Me.rdoContinueProcessing.TabStop = True
        Me.rdoContinueProcessing.Text = "Continue processing in the background."
        Me.rdoContinueProcessing.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(7, 6)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(380, 30)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Closing Interface"
        '
        'frmDPCloseMenu
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(404, 222)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.grpClose)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDPCloseMenu"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NeuroSolutions Infinity"
        Me.TopMost = True
        Me.grpClose.ResumeLayout(False)
        Me.grpClose.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents grpClose As ctlDPGroupBox
    Friend WithEvents rdoStopProcessing As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDeferUntilIdle As System.Windows.Forms.RadioButton
    Friend WithEvents rdoContinueProcessing As System.Windows.Forms.RadioButton
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents chkPerformMaintenance As System.Windows.Forms.CheckBox
End Class
