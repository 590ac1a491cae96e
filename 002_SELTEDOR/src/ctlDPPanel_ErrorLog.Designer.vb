<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPPanel_ErrorLog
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
        Me.components = New System.ComponentModel.Container()
        Me.btnCopyLog = New System.Windows.Forms.Button()
        Me.btnClearLog = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.grpErrorLog = New ctlDPGroupBox()
        Me.dgvErrorLog = New System.Windows.Forms.DataGridView()
        Me.btnCopySelection = New System.Windows.Forms.Button()
        Me.mnuErrorLog = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuErrorLog_CopySelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuErrorLog_CopyLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuErrorLog_ClearLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.grpErrorLog.SuspendLayout()
        CType(Me.dgvErrorLog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuErrorLog.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCopyLog
        '
        Me.btnCopyLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCopyLog.Location = New System.Drawing.Point(184, 474)
        Me.btnCopyLog.Name = "btnCopyLog"
        Me.btnCopyLog.Size = New System.Drawing.Size(175, 23)
        Me.btnCopyLog.TabIndex = 4
        Me.btnCopyLog.Text = "Copy Entire Log to Clipboard"
        Me.btnCopyLog.UseVisualStyleBackColor = True
        '
        'btnClearLog
        '
        Me.btnClearLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClearLog.Location = New System.Drawing.Point(365, 474)
        Me.btnClearLog.Name = "btnClearLog"
        Me.btnClearLog.Size = New System.Drawing.Size(75, 23)
        Me.btnClearLog.TabIndex = 2
        Me.btnClearLog.Text = "Clear Log"
        Me.btnClearLog.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(682, 474)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'grpErrorLog
        '
        Me.grpErrorLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpErrorLog.Controls.Add(Me.dgvErrorLog)
        Me.grpErrorLog.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpErrorLog.ForeColor2 = System.Drawing.Color.Empty
        Me.grpErrorLog.Location = New System.Drawing.Point(0, 0)
        Me.grpErrorLog.Margin = New System.Windows.Forms.Padding(0)
        Me.grpErrorLog.Name = "grpErrorLog"
        Me.grpErrorLog.Padding = New System.Windows.Forms.Padding(0)
        Me.grpErrorLog.Size = New System.Drawing.Size(760, 468)
        Me.grpErrorLog.TabIndex = 3
        Me.grpErrorLog.TabStop = False
        Me.grpErrorLog.Text = "Error Log"
        Me.grpErrorLog.Text2 = ""
        '
        'dgvErrorLog
        '
        Me.dgvErrorLog.AllowUserToAddRows = False
        Me.dgvErrorLog.AllowUserToDeleteRows = False
        Me.dgvErrorLog.AllowUserToResizeRows = False
        Me.dgvErrorLog.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvErrorLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvErrorLog.EnableHeadersVisualStyles = False
        Me.dgvErrorLog.Location = New System.Drawing.Point(0, 18)
        Me.dgvErrorLog.Name = "dgvErrorLog"
        Me.dgvErrorLog.ReadOnly = True
        Me.dgvErrorLog.RowHeadersVisible = False
        Me.dgvErrorLog.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvErrorLog.Size = New System.Drawing.Size(760, 450)
        Me.dgvErrorLog.TabIndex = 0
        '
        'btnCopySelection
        '
        Me.btnCopySelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCopySelection.Location = New System.Drawing.Point(3, 474)
        Me.btnCopySelection.Name = "btnCopySelection"
        Me.btnCopySelection.Size = New System.Drawing.Size(175, 23)
        Me.btnCopySelection.TabIndex = 5
        Me.btnCopySelection.Text = "Copy Selection to Clipboard"
        Me.btnCopySelection.UseVisualStyleBackColor = True
        '
        'mnuErrorLog
        '
        Me.mnuErrorLog.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuErrorLog_CopySelection, Me.mnuErrorLog_CopyLog, Me.mnuErrorLog_ClearLog})
        Me.mnuErrorLog.Name = "mnuErrorLog"
        Me.mnuErrorLog.Size = New System.Drawing.Size(231, 70)
        '
        'mnuErrorLog_CopySelection
        '
        Me.mnuErrorLog_CopySelection.Name = "mnuErrorLog_CopySelection"
        Me.mnuErrorLog_CopySelection.Size = New System.Drawing.Size(230, 22)
        Me.mnuErrorLog_CopySelection.Text = "Copy Selection To Clipboard"
        '
        'mnuErrorLog_CopyLog
        '
        Me.mnuErrorLog_CopyLog.Name = "mnuErrorLog_CopyLog"
        Me.mnuErrorLog_CopyLog.Size = New System.Drawing.Size(230, 22)
        Me.mnuErrorLog_CopyLog.Text = "Copy Entire Log To Clipboard"
        '
        'mnuErrorLog_ClearLog
        '
        Me.mnuErrorLog_ClearLog.Name = "mnuErrorLog_ClearLog"
        Me.mnuErrorLog_ClearLog.Size = New System.Drawing.Size(230, 22)
        Me.mnuErrorLog_ClearLog.Text = "Clear Log"
        '
        'ctlDPPanel_ErrorLog
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.btnCopySelection)
        Me.Controls.Add(Me.btnCopyLog)
        Me.Controls.Add(Me.grpErrorLog)
        Me.Controls.Add(Me.btnClearLog)
        Me.Controls.Add(Me.btnClose)
        Me.Name = "ctlDPPanel_ErrorLog"
        Me.Controls.SetChildIndex(Me.btnClose, 0)
        Me.Controls.SetChildIndex(Me.btnClearLog, 0)
        Me.Controls.SetChildIndex(Me.grpErrorLog, 0)
        Me.Controls.SetChildIndex(Me.btnCopyLog, 0)
        Me.Controls.SetChildIndex(Me.btnCopySelection, 0)
        Me.grpErrorLog.ResumeLayout(False)
        CType(Me.dgvErrorLog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuErrorLog.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClearLog As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents grpErrorLog As ctlDPGroupBox
    Friend WithEvents dgvErrorLog As System.Windows.Forms.DataGridView
    Friend WithEvents btnCopyLog As System.Windows.Forms.Button
    Friend WithEvents btnCopySelection As System.Windows.Forms.Button
    Friend WithEvents mnuErrorLog As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuErrorLog_CopySelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuErrorLog_CopyLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuErrorLog_ClearLog As System.Windows.Forms.ToolStripMenuItem
End Class
