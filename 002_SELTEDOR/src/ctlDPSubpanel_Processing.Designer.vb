<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPSubpanel_Processing
    Inherits ctlDPSubpanel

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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.grpProcessing = New ctlDPGroupBox()
        Me.dgvProcessing = New System.Windows.Forms.DataGridView()
        Me.pnlProcessing = New System.Windows.Forms.Panel()
        Me.btnProcPlus = New System.Windows.Forms.Button()
        Me.btnProcMinus = New System.Windows.Forms.Button()
        Me.lblProcessingStatus = New System.Windows.Forms.Label()
        Me.lblWorkersCount = New System.Windows.Forms.Label()
        Me.btnPausePlay = New System.Windows.Forms.Button()
        Me.lblWorkersUnits = New System.Windows.Forms.Label()
        Me.grpProcessing.SuspendLayout()
        CType(Me.dgvProcessing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlProcessing.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpProcessing
        '
        Me.grpProcessing.Controls.Add(Me.dgvProcessing)
        Me.grpProcessing.Controls.Add(Me.pnlProcessing)
        Me.grpProcessing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProcessing.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProcessing.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpProcessing.ForeColor2 = System.Drawing.Color.Empty
        Me.grpProcessing.Location = New System.Drawing.Point(0, 0)
        Me.grpProcessing.Margin = New System.Windows.Forms.Padding(0)
        Me.grpProcessing.Name = "grpProcessing"
        Me.grpProcessing.Padding = New System.Windows.Forms.Padding(0)
        Me.grpProcessing.Size = New System.Drawing.Size(400, 250)
        Me.grpProcessing.TabIndex = 11
        Me.grpProcessing.TabStop = False
        Me.grpProcessing.Text = "Current Processing"
        Me.grpProcessing.Text2 = ""
        '
        'dgvProcessing
        '
        Me.dgvProcessing.AllowUserToAddRows = False
        Me.dgvProcessing.AllowUserToDeleteRows = False
        Me.dgvProcessing.AllowUserToResizeColumns = False
        Me.dgvProcessing.AllowUserToResizeRows = False
        Me.dgvProcessing.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvProcessing.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvProcessing.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvProcessing.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvProcessing.Location = New System.Drawing.Point(0, 57)
        Me.dgvProcessing.MultiSelect = False
        Me.dgvProcessing.Name = "dgvProcessing"
        Me.dgvProcessing.ReadOnly = True
        Me.dgvProcessing.RowHeadersVisible = False
        Me.dgvProcessing.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvProcessing.Size = New System.Drawing.Size(400, 193)
        Me.dgvProcessing.TabIndex = 10
        '
        'pnlProcessing
        '
        Me.pnlProcessing.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlProcessing.Controls.Add(Me.btnProcPlus)
        Me.pnlProcessing.Controls.Add(Me.btnProcMinus)
        Me.pnlProcessing.Controls.Add(Me.lblProcessingStatus)
        Me.pnlProcessing.Controls.Add(Me.lblWorkersCount)
        Me.pnlProcessing.Controls.Add(Me.btnPausePlay)
        Me.pnlProcessing.Controls.Add(Me.lblWorkersUnits)
        Me.pnlProcessing.Location = New System.Drawing.Point(1, 19)
        Me.pnlProcessing.MinimumSize = New System.Drawing.Size(300, 38)
        Me.pnlProcessing.Name = "pnlProcessing"
        Me.pnlProcessing.Size = New System.Drawing.Size(398, 38)
        Me.pnlProcessing.TabIndex = 11
        '
        'btnProcPlus
        '
        Me.btnProcPlus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProcPlus.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProcPlus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnProcPlus.Location = New System.Drawing.Point(375, 4)
        Me.btnProcPlus.Name = "btnProcPlus"
        Me.btnProcPlus.Size = New System.Drawing.Size(20, 30)
        Me.btnProcPlus.TabIndex = 9
        Me.btnProcPlus.Text = ">"
        Me.btnProcPlus.UseVisualStyleBackColor = True
        '
        'btnProcMinus
        '
        Me.btnProcMinus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProcMinus.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProcMinus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnProcMinus.Location = New System.Drawing.Point(293, 4)
        Me.btnProcMinus.Name = "btnProcMinus"
        Me.btnProcMinus.Size = New System.Drawing.Size(20, 30)
        Me.btnProcMinus.TabIndex = 8
        Me.btnProcMinus.Text = "<"
        Me.btnProcMinus.UseVisualStyleBackColor = True
        '
        'lblProcessingStatus
        '
        Me.lblProcessingStatus.AutoSize = True
        Me.lblProcessingStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblProcessingStatus.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProcessingStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProcessingStatus.Location = New System.Drawing.Point(37, 8)
        Me.lblProcessingStatus.Name = "lblProcessingStatus"
        Me.lblProcessingStatus.Size = New System.Drawing.Size(122, 19)
        Me.lblProcessingStatus.TabIndex = 5
        Me.lblProcessingStatus.Text = "Processing Paused"
        '
        'lblWorkersCount
        '
        Me.lblWorkersCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWorkersCount.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWorkersCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWorkersCount.Location = New System.Drawing.Point(316, 3)
        Me.lblWorkersCount.Margin = New System.Windows.Forms.Padding(0)
        Me.lblWorkersCount.Name = "lblWorkersCount"
        Me.lblWorkersCount.Size = New System.Drawing.Size(56, 21)
        Me.lblWorkersCount.TabIndex = 7
        Me.lblWorkersCount.Text = "8/8"
        Me.lblWorkersCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnPausePlay
        '
        Me.btnPausePlay.Image = Global.My.Resources.Resources.grayPlay
        Me.btnPausePlay.Location = New System.Drawing.Point(6, 6)
        Me.btnPausePlay.Name = "btnPausePlay"
        Me.btnPausePlay.Size = New System.Drawing.Size(30, 24)
        Me.btnPausePlay.TabIndex = 4
        Me.btnPausePlay.UseVisualStyleBackColor = True
        '
        'lblWorkersUnits
        '
        Me.lblWorkersUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWorkersUnits.Font = New System.Drawing.Font("Segoe UI", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWorkersUnits.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWorkersUnits.Location = New System.Drawing.Point(318, 21)
        Me.lblWorkersUnits.Margin = New System.Windows.Forms.Padding(0)
        Me.lblWorkersUnits.Name = "lblWorkersUnits"
        Me.lblWorkersUnits.Size = New System.Drawing.Size(51, 12)
        Me.lblWorkersUnits.TabIndex = 6
        Me.lblWorkersUnits.Text = "Processors"
        Me.lblWorkersUnits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ctlDPSubpanel_Processing
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.Controls.Add(Me.grpProcessing)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Name = "ctlDPSubpanel_Processing"
        Me.grpProcessing.ResumeLayout(False)
        CType(Me.dgvProcessing, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlProcessing.ResumeLayout(False)
        Me.pnlProcessing.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblProcessingStatus As System.Windows.Forms.Label
    Friend WithEvents btnPausePlay As System.Windows.Forms.Button
    Friend WithEvents btnProcPlus As System.Windows.Forms.Button
    Friend WithEvents btnProcMinus As System.Windows.Forms.Button
    Friend WithEvents lblWorkersCount As System.Windows.Forms.Label
    Friend WithEvents lblWorkersUnits As System.Windows.Forms.Label
    Friend WithEvents grpProcessing As ctlDPGroupBox
    Friend WithEvents dgvProcessing As System.Windows.Forms.DataGridView
    Friend WithEvents pnlProcessing As System.Windows.Forms.Panel
End Class
