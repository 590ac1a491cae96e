<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPPanel_ManageExternalData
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
    Me.sptFull = New System.Windows.Forms.SplitContainer()
    Me.grpExternalData = New ctlDPGroupBox()
    Me.dgvExternalData = New System.Windows.Forms.DataGridView()
    Me.btnAdd = New System.Windows.Forms.Button()
    Me.btnAdd2 = New System.Windows.Forms.Button()
    Me.grpSelectedData = New ctlDPGroupBox()
    Me.btnChangeName = New System.Windows.Forms.Button()
    Me.txtDataName = New System.Windows.Forms.TextBox()
    Me.lblDataName = New System.Windows.Forms.Label()
    Me.chkSequential = New System.Windows.Forms.CheckBox()
    Me.dgvSelectedData = New System.Windows.Forms.DataGridView()
    Me.btnClose = New System.Windows.Forms.Button()
    Me.btnReimport = New System.Windows.Forms.Button()
    Me.btnDelete = New System.Windows.Forms.Button()
    Me.pnlTop = New System.Windows.Forms.Panel()
    Me.pnlBottom = New System.Windows.Forms.Panel()
    CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.sptFull.Panel1.SuspendLayout()
    Me.sptFull.Panel2.SuspendLayout()
    Me.sptFull.SuspendLayout()
    Me.grpExternalData.SuspendLayout()
    CType(Me.dgvExternalData, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.grpSelectedData.SuspendLayout()
    CType(Me.dgvSelectedData, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.pnlTop.SuspendLayout()
    Me.pnlBottom.SuspendLayout()
    Me.SuspendLayout()
    '
    'sptFull
    '
    Me.sptFull.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
                Or System.Windows.Forms.AnchorStyles.Left)  _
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
    Me.sptFull.SplitterDistance = 236
    Me.sptFull.TabIndex = 0
    '
    'grpExternalData
    '
    Me.grpExternalData.BackColor = System.Drawing.Color.Transparent
    Me.grpExternalData.Controls.Add(Me.dgvExternalData)
    Me.grpExternalData.Controls.Add(Me.btnAdd)
    Me.grpExternalData.Controls.Add(Me.btnAdd2)
    Me.grpExternalData.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grpExternalData.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.grpExternalData.ForeColor = System.Drawing.SystemColors.ControlText
    Me.grpExternalData.ForeColor2 = System.Drawing.Color.Empty
    Me.grpExternalData.Location = New System.Drawing.Point(0, 0)
    Me.grpExternalData.Name = "grpExternalData"
    Me.grpExternalData.Size = New System.Drawing.Size(760, 236)
    Me.grpExternalData.TabIndex = 0
    Me.grpExternalData.TabStop = False
    Me.grpExternalData.Text = "Available External Data"
    Me.grpExternalData.Text2 = ""
    '
    'dgvExternalData
    '
    Me.dgvExternalData.AllowUserToAddRows = False
    Me.dgvExternalData.AllowUserToDeleteRows = False
    Me.dgvExternalData.AllowUserToResizeRows = False
    Me.dgvExternalData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
                Or System.Windows.Forms.AnchorStyles.Left)  _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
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
    Me.dgvExternalData.Size = New System.Drawing.Size(748, 170)
    Me.dgvExternalData.TabIndex = 0
    '
    'btnAdd
    '
    Me.btnAdd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnAdd.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnAdd.ForeColor = System.Drawing.SystemColors.ControlText
    Me.btnAdd.Location = New System.Drawing.Point(52, 22)
    Me.btnAdd.Name = "btnAdd"
    Me.btnAdd.Size = New System.Drawing.Size(702, 32)
    Me.btnAdd.TabIndex = 1
    Me.btnAdd.Text = "Import New Data..."
    Me.btnAdd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.btnAdd.UseVisualStyleBackColor = True
    '
    'btnAdd2
    '
    Me.btnAdd2.Image = My.Resources.Resources.grayNew
    Me.btnAdd2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.btnAdd2.Location = New System.Drawing.Point(6, 22)
    Me.btnAdd2.Name = "btnAdd2"
    Me.btnAdd2.Size = New System.Drawing.Size(40, 32)
    Me.btnAdd2.TabIndex = 3
    Me.btnAdd2.UseVisualStyleBackColor = True
    '
    'grpSelectedData
    '
    Me.grpSelectedData.Controls.Add(Me.btnChangeName)
    Me.grpSelectedData.Controls.Add(Me.txtDataName)
    Me.grpSelectedData.Controls.Add(Me.lblDataName)
    Me.grpSelectedData.Controls.Add(Me.chkSequential)
    Me.grpSelectedData.Controls.Add(Me.dgvSelectedData)
    Me.grpSelectedData.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grpSelectedData.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.grpSelectedData.ForeColor = System.Drawing.SystemColors.ControlText
    Me.grpSelectedData.ForeColor2 = System.Drawing.Color.Empty
    Me.grpSelectedData.Location = New System.Drawing.Point(0, 0)
    Me.grpSelectedData.Name = "grpSelectedData"
    Me.grpSelectedData.Size = New System.Drawing.Size(760, 228)
    Me.grpSelectedData.TabIndex = 0
    Me.grpSelectedData.TabStop = False
    Me.grpSelectedData.Text = "Selected Data"
    Me.grpSelectedData.Text2 = ""
    '
    'btnChangeName
    '
    Me.btnChangeName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnChangeName.Enabled = False
    Me.btnChangeName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnChangeName.ForeColor = System.Drawing.SystemColors.ControlText
    Me.btnChangeName.Location = New System.Drawing.Point(644, 199)
    Me.btnChangeName.Name = "btnChangeName"
    Me.btnChangeName.Size = New System.Drawing.Size(110, 23)
    Me.btnChangeName.TabIndex = 5
    Me.btnChangeName.Text = "Change Name"
    Me.btnChangeName.UseVisualStyleBackColor = True
    '
    'txtDataName
    '
    Me.txtDataName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)  _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtDataName.Enabled = False
    Me.txtDataName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtDataName.Location = New System.Drawing.Point(216, 201)
    Me.txtDataName.Name = "txtDataName"
    Me.txtDataName.Size = New System.Drawing.Size(422, 22)
    Me.txtDataName.TabIndex = 4
    '
    'lblDataName
    '
    Me.lblDataName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblDataName.AutoSize = True
    Me.lblDataName.Enabled = False
    Me.lblDataName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblDataName.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblDataName.Location = New System.Drawing.Point(144, 204)
    Me.lblDataName.Name = "lblDataName"
    Me.lblDataName.Size = New System.Drawing.Size(66, 13)
    Me.lblDataName.TabIndex = 3
    Me.lblDataName.Text = "Data Name:"
    '
    'chkSequential
    '
    Me.chkSequential.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.chkSequential.AutoSize = True
    Me.chkSequential.Enabled = False
    Me.chkSequential.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkSequential.ForeColor = System.Drawing.SystemColors.ControlText
    Me.chkSequential.Location = New System.Drawing.Point(6, 203)
    Me.chkSequential.Name = "chkSequential"
    Me.chkSequential.Size = New System.Drawing.Size(121, 17)
    Me.chkSequential.TabIndex = 2
    Me.chkSequential.Text = "Data is sequential."
    Me.chkSequential.UseVisualStyleBackColor = True
    '
    'dgvSelectedData
    '
    Me.dgvSelectedData.AllowUserToAddRows = False
    Me.dgvSelectedData.AllowUserToDeleteRows = False
    Me.dgvSelectedData.AllowUserToResizeRows = False
    Me.dgvSelectedData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
                Or System.Windows.Forms.AnchorStyles.Left)  _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.dgvSelectedData.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
    Me.dgvSelectedData.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
    Me.dgvSelectedData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.dgvSelectedData.EnableHeadersVisualStyles = False
    Me.dgvSelectedData.Location = New System.Drawing.Point(6, 21)
    Me.dgvSelectedData.MultiSelect = False
    Me.dgvSelectedData.Name = "dgvSelectedData"
    Me.dgvSelectedData.ReadOnly = True
    Me.dgvSelectedData.RowHeadersVisible = False
    Me.dgvSelectedData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
    Me.dgvSelectedData.Size = New System.Drawing.Size(748, 168)
    Me.dgvSelectedData.TabIndex = 1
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
    'btnReimport
    '
    Me.btnReimport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnReimport.Enabled = False
    Me.btnReimport.Location = New System.Drawing.Point(162, 474)
    Me.btnReimport.Name = "btnReimport"
    Me.btnReimport.Size = New System.Drawing.Size(150, 23)
    Me.btnReimport.TabIndex = 4
    Me.btnReimport.Text = "Re-import Selection"
    Me.btnReimport.UseVisualStyleBackColor = True
    Me.btnReimport.Visible = False
    '
    'btnDelete
    '
    Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnDelete.Location = New System.Drawing.Point(6, 474)
    Me.btnDelete.Name = "btnDelete"
    Me.btnDelete.Size = New System.Drawing.Size(150, 23)
    Me.btnDelete.TabIndex = 5
    Me.btnDelete.Text = "Delete Selection"
    Me.btnDelete.UseVisualStyleBackColor = True
    '
    'pnlTop
    '
    Me.pnlTop.Controls.Add(Me.grpExternalData)
    Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlTop.Location = New System.Drawing.Point(0, 0)
    Me.pnlTop.Name = "pnlTop"
    Me.pnlTop.Size = New System.Drawing.Size(760, 236)
    Me.pnlTop.TabIndex = 0
    '
    'pnlBottom
    '
    Me.pnlBottom.Controls.Add(Me.grpSelectedData)
    Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlBottom.Location = New System.Drawing.Point(0, 0)
    Me.pnlBottom.Name = "pnlBottom"
    Me.pnlBottom.Size = New System.Drawing.Size(760, 228)
    Me.pnlBottom.TabIndex = 0
    '
    'ctlDPPanel_ManageExternalData
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
    Me.BackColor = System.Drawing.Color.Transparent
    Me.Controls.Add(Me.btnDelete)
    Me.Controls.Add(Me.btnReimport)
    Me.Controls.Add(Me.btnClose)
    Me.Controls.Add(Me.sptFull)
    Me.Name = "ctlDPPanel_ManageExternalData"
    Me.Controls.SetChildIndex(Me.sptFull, 0)
    Me.Controls.SetChildIndex(Me.btnClose, 0)
    Me.Controls.SetChildIndex(Me.btnReimport, 0)
    Me.Controls.SetChildIndex(Me.btnDelete, 0)
    Me.sptFull.Panel1.ResumeLayout(False)
    Me.sptFull.Panel2.ResumeLayout(False)
    CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
    Me.sptFull.ResumeLayout(False)
    Me.grpExternalData.ResumeLayout(False)
    CType(Me.dgvExternalData, System.ComponentModel.ISupportInitialize).EndInit()
    Me.grpSelectedData.ResumeLayout(False)
    Me.grpSelectedData.PerformLayout()
    CType(Me.dgvSelectedData, System.ComponentModel.ISupportInitialize).EndInit()
    Me.pnlTop.ResumeLayout(False)
    Me.pnlBottom.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents sptFull As System.Windows.Forms.SplitContainer
  Friend WithEvents grpExternalData As ctlDPGroupBox
  Friend WithEvents dgvExternalData As System.Windows.Forms.DataGridView
  Friend WithEvents btnAdd As System.Windows.Forms.Button
  Friend WithEvents btnAdd2 As System.Windows.Forms.Button
  Friend WithEvents btnClose As System.Windows.Forms.Button
  Friend WithEvents grpSelectedData As ctlDPGroupBox
  Friend WithEvents chkSequential As System.Windows.Forms.CheckBox
  Friend WithEvents dgvSelectedData As System.Windows.Forms.DataGridView
  Friend WithEvents txtDataName As System.Windows.Forms.TextBox
  Friend WithEvents lblDataName As System.Windows.Forms.Label
  Friend WithEvents btnChangeName As System.Windows.Forms.Button
  Friend WithEvents btnReimport As System.Windows.Forms.Button
  Friend WithEvents btnDelete As System.Windows.Forms.Button
  Friend WithEvents pnlTop As System.Windows.Forms.Panel
  Friend WithEvents pnlBottom As System.Windows.Forms.Panel

End Class
