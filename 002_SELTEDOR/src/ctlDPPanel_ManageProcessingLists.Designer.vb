<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPPanel_ManageProcessingLists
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlDPPanel_ManageProcessingLists))
        Me.imlTreeImages = New System.Windows.Forms.ImageList(Me.components)
        Me.btnDeleteSelection = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnCopySelection = New System.Windows.Forms.Button()
        Me.sptFull = New System.Windows.Forms.SplitContainer()
        Me.grpProcessingGroups = New ctlDPGroupBox()
        Me.btnAdd2 = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.dgvProcessingLists = New System.Windows.Forms.DataGridView()
        Me.grpModifyList = New ctlDPGroupBox()
        Me.btnTreeDelete = New System.Windows.Forms.Button()
        Me.tvListTree = New System.Windows.Forms.TreeView()
        Me.btnTreeModify = New System.Windows.Forms.Button()
        Me.btnTreeAdd = New System.Windows.Forms.Button()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull.Panel1.SuspendLayout()
        Me.sptFull.Panel2.SuspendLayout()
        Me.sptFull.SuspendLayout()
        Me.grpProcessingGroups.SuspendLayout()
        CType(Me.dgvProcessingLists, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpModifyList.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'imlTreeImages
        '
        Me.imlTreeImages.ImageStream = CType(resources.GetObject("imlTreeImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlTreeImages.TransparentColor = System.Drawing.Color.White
        Me.imlTreeImages.Images.SetKeyName(0, "Win7Folder.bmp")
        Me.imlTreeImages.Images.SetKeyName(1, "fn_low.bmp")
        Me.imlTreeImages.Images.SetKeyName(2, "fn_regular.bmp")
        Me.imlTreeImages.Images.SetKeyName(3, "fn_high.bmp")
        Me.imlTreeImages.Images.SetKeyName(4, "nn_low.bmp")
        Me.imlTreeImages.Images.SetKeyName(5, "nn_regular.bmp")
        Me.imlTreeImages.Images.SetKeyName(6, "nn_high.bmp")
        Me.imlTreeImages.Images.SetKeyName(7, "parm_static.bmp")
        Me.imlTreeImages.Images.SetKeyName(8, "parm_low.bmp")
        Me.imlTreeImages.Images.SetKeyName(9, "parm_regular.bmp")
        Me.imlTreeImages.Images.SetKeyName(10, "parm_high.bmp")
        '
        'btnDeleteSelection
        '
        Me.btnDeleteSelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteSelection.Location = New System.Drawing.Point(184, 474)
        Me.btnDeleteSelection.Name = "btnDeleteSelection"
        Me.btnDeleteSelection.Size = New System.Drawing.Size(175, 23)
        Me.btnDeleteSelection.TabIndex = 6
        Me.btnDeleteSelection.Text = "Delete Selected List"
        Me.btnDeleteSelection.UseVisualStyleBackColor = True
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
        'btnCopySelection
        '
        Me.btnCopySelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCopySelection.Location = New System.Drawing.Point(3, 474)
        Me.btnCopySelection.Name = "btnCopySelection"
        Me.btnCopySelection.Size = New System.Drawing.Size(175, 23)
        Me.btnCopySelection.TabIndex = 5
        Me.btnCopySelection.Text = "Copy/Modify Selected List"
        Me.btnCopySelection.UseVisualStyleBackColor = True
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
        'grpProcessingGroups
        '
        Me.grpProcessingGroups.BackColor = System.Drawing.Color.Transparent
        Me.grpProcessingGroups.Controls.Add(Me.btnAdd2)
        Me.grpProcessingGroups.Controls.Add(Me.btnAdd)
        Me.grpProcessingGroups.Controls.Add(Me.dgvProcessingLists)
        Me.grpProcessingGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProcessingGroups.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProcessingGroups.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpProcessingGroups.ForeColor2 = System.Drawing.Color.Empty
        Me.grpProcessingGroups.Location = New System.Drawing.Point(0, 0)
        Me.grpProcessingGroups.Name = "grpProcessingGroups"
        Me.grpProcessingGroups.Size = New System.Drawing.Size(760, 236)
        Me.grpProcessingGroups.TabIndex = 0
        Me.grpProcessingGroups.TabStop = False
        Me.grpProcessingGroups.Text = "Current Processing List Definitions"
        Me.grpProcessingGroups.Text2 = ""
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
        'btnAdd
        '
        Me.btnAdd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnAdd.Location = New System.Drawing.Point(52, 22)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(702, 32)
        Me.btnAdd.TabIndex = 1
        Me.btnAdd.Text = "Create New Processing List..."
        Me.btnAdd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'dgvProcessingLists
        '
        Me.dgvProcessingLists.AllowUserToAddRows = False
        Me.dgvProcessingLists.AllowUserToDeleteRows = False
        Me.dgvProcessingLists.AllowUserToResizeRows = False
        Me.dgvProcessingLists.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvProcessingLists.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvProcessingLists.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvProcessingLists.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvProcessingLists.EnableHeadersVisualStyles = False
        Me.dgvProcessingLists.Location = New System.Drawing.Point(6, 60)
        Me.dgvProcessingLists.MultiSelect = False
        Me.dgvProcessingLists.Name = "dgvProcessingLists"
        Me.dgvProcessingLists.ReadOnly = True
        Me.dgvProcessingLists.RowHeadersVisible = False
        Me.dgvProcessingLists.Size = New System.Drawing.Size(748, 170)
        Me.dgvProcessingLists.TabIndex = 0
        '
        'grpModifyList
        '
        Me.grpModifyList.Controls.Add(Me.btnTreeDelete)
        Me.grpModifyList.Controls.Add(Me.tvListTree)
        Me.grpModifyList.Controls.Add(Me.btnTreeModify)
        Me.grpModifyList.Controls.Add(Me.btnTreeAdd)
        Me.grpModifyList.Controls.Add(Me.txtName)
        Me.grpModifyList.Controls.Add(Me.lblName)
        Me.grpModifyList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpModifyList.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpModifyList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpModifyList.ForeColor2 = System.Drawing.Color.Empty
        Me.grpModifyList.Location = New System.Drawing.Point(0, 0)
        Me.grpModifyList.Name = "grpModifyList"
        Me.grpModifyList.Size = New System.Drawing.Size(760, 228)
        Me.grpModifyList.TabIndex = 0
        Me.grpModifyList.TabStop = False
        Me.grpModifyList.Text = "Selected Processing List"
        Me.grpModifyList.Text2 = ""
        '
        'btnTreeDelete
        '
        Me.btnTreeDelete.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTreeDelete.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnTreeDelete.Location = New System.Drawing.Point(6, 107)
        Me.btnTreeDelete.Name = "btnTreeDelete"
        Me.btnTreeDelete.Size = New System.Drawing.Size(125, 23)
        Me.btnTreeDelete.TabIndex = 3
        Me.btnTreeDelete.Text = "Delete Processing"
        Me.btnTreeDelete.UseVisualStyleBackColor = True
        '
        'tvListTree
        '
        Me.tvListTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvListTree.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvListTree.ImageIndex = 0
        Me.tvListTree.ImageList = Me.imlTreeImages
        Me.tvListTree.Location = New System.Drawing.Point(137, 49)
        Me.tvListTree.Name = "tvListTree"
        Me.tvListTree.SelectedImageIndex = 0
        Me.tvListTree.Size = New System.Drawing.Size(617, 173)
        Me.tvListTree.TabIndex = 4
        '
        'btnTreeModify
        '
        Me.btnTreeModify.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTreeModify.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnTreeModify.Location = New System.Drawing.Point(6, 78)
        Me.btnTreeModify.Name = "btnTreeModify"
        Me.btnTreeModify.Size = New System.Drawing.Size(125, 23)
        Me.btnTreeModify.TabIndex = 2
        Me.btnTreeModify.Text = "Modify Parameters..."
        Me.btnTreeModify.UseVisualStyleBackColor = True
        '
        'btnTreeAdd
        '
        Me.btnTreeAdd.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTreeAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnTreeAdd.Location = New System.Drawing.Point(6, 49)
        Me.btnTreeAdd.Name = "btnTreeAdd"
        Me.btnTreeAdd.Size = New System.Drawing.Size(125, 23)
        Me.btnTreeAdd.TabIndex = 1
        Me.btnTreeAdd.Text = "Add Processing..."
        Me.btnTreeAdd.UseVisualStyleBackColor = True
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtName.Location = New System.Drawing.Point(89, 21)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(665, 22)
        Me.txtName.TabIndex = 16
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblName.Location = New System.Drawing.Point(6, 24)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(59, 13)
        Me.lblName.TabIndex = 15
        Me.lblName.Text = "List Name:"
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(526, 474)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(150, 23)
        Me.btnSave.TabIndex = 17
        Me.btnSave.Text = "Create Processing List"
        Me.btnSave.UseVisualStyleBackColor = True
        Me.btnSave.Visible = False
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.grpProcessingGroups)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(760, 236)
        Me.pnlTop.TabIndex = 0
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.grpModifyList)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(760, 228)
        Me.pnlBottom.TabIndex = 0
        '
        'ctlDPPanel_ManageProcessingLists
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.btnDeleteSelection)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnCopySelection)
        Me.Controls.Add(Me.sptFull)
        Me.Controls.Add(Me.btnSave)
        Me.Name = "ctlDPPanel_ManageProcessingLists"
        Me.Controls.SetChildIndex(Me.btnSave, 0)
        Me.Controls.SetChildIndex(Me.sptFull, 0)
        Me.Controls.SetChildIndex(Me.btnCopySelection, 0)
        Me.Controls.SetChildIndex(Me.btnClose, 0)
        Me.Controls.SetChildIndex(Me.btnDeleteSelection, 0)
        Me.sptFull.Panel1.ResumeLayout(False)
        Me.sptFull.Panel2.ResumeLayout(False)
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull.ResumeLayout(False)
        Me.grpProcessingGroups.ResumeLayout(False)
        CType(Me.dgvProcessingLists, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpModifyList.ResumeLayout(False)
        Me.grpModifyList.PerformLayout()
        Me.pnlTop.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents sptFull As System.Windows.Forms.SplitContainer
    Friend WithEvents grpProcessingGroups As ctlDPGroupBox
    Friend WithEvents dgvProcessingLists As System.Windows.Forms.DataGridView
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnAdd2 As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents grpModifyList As ctlDPGroupBox
    Friend WithEvents btnDeleteSelection As System.Windows.Forms.Button
    Friend WithEvents btnCopySelection As System.Windows.Forms.Button
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents tvListTree As System.Windows.Forms.TreeView
    Friend WithEvents btnTreeDelete As System.Windows.Forms.Button
    Friend WithEvents btnTreeModify As System.Windows.Forms.Button
    Friend WithEvents btnTreeAdd As System.Windows.Forms.Button
    Friend WithEvents imlTreeImages As System.Windows.Forms.ImageList
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel

End Class
