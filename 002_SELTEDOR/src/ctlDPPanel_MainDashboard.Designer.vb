<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPPanel_MainDashboard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlDPPanel_MainDashboard))
        Me.imlProjectTree = New System.Windows.Forms.ImageList(Me.components)
        Me.sptFull = New System.Windows.Forms.SplitContainer()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.grpProjects = New ctlDPGroupBox()
        Me.sptTop = New System.Windows.Forms.SplitContainer()
        Me.pnlTopLeft = New System.Windows.Forms.Panel()
        Me.btnDeleteProject = New System.Windows.Forms.Button()
        Me.btnOpenProject = New System.Windows.Forms.Button()
        Me.btnViewSettings = New System.Windows.Forms.Button()
        Me.btnAddProject2 = New System.Windows.Forms.Button()
        Me.btnAddProject = New System.Windows.Forms.Button()
        Me.tvProjectTree = New System.Windows.Forms.TreeView()
        Me.mnuProjectTree = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mitOpenProjectTreeObject = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitViewProjectTreeObjectSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitDeleteProjectTreeObject = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitCreateNewProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitCreateNewExperiment = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlTopRight = New System.Windows.Forms.Panel()
        Me.grpSelectedProject = New ctlDPGroupBox()
        Me.grpInformation = New ctlDPGroupBox()
        Me.lblExternalData = New ctlNDRolloverLabel()
        Me.lblInputCount = New System.Windows.Forms.Label()
        Me.lblModelCount = New System.Windows.Forms.Label()
        Me.lblInputCountLabel = New System.Windows.Forms.Label()
        Me.lblModelCountLabel = New System.Windows.Forms.Label()
        Me.lblExternalDataLabel = New System.Windows.Forms.Label()
        Me.grpNotes = New ctlDPGroupBox()
        Me.rtbNotes = New System.Windows.Forms.RichTextBox()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.sptBottom = New System.Windows.Forms.SplitContainer()
        Me.pnlBottomLeft = New System.Windows.Forms.Panel()
        Me.sptBottomLeft = New System.Windows.Forms.SplitContainer()
        Me.pnlBottomLeftTop = New System.Windows.Forms.Panel()
        Me.grpProductionModels = New ctlDPGroupBox()
        Me.pnlProduction = New System.Windows.Forms.Panel()
        Me.btnDeployProductionDefinition = New System.Windows.Forms.Button()
        Me.btnRemoveProductionDefinition = New System.Windows.Forms.Button()
        Me.btnRunProductionDefinition = New System.Windows.Forms.Button()
        Me.dgvProductionDefinitions = New System.Windows.Forms.DataGridView()
        Me.pnlBottomLeftBottom = New System.Windows.Forms.Panel()
        Me.grpNews = New ctlDPGroupBox()
        Me.lvNews = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.sptBottomRight = New System.Windows.Forms.SplitContainer()
        Me.grpUpsell = New ctlDPGroupBox()
        Me.btnUpsellInfo = New System.Windows.Forms.Button()
        Me.rtbUpsell = New ctlDPLinkedTextBox()
        Me.mnuDeployModel = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mitDeployToWindows = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitOpenInNeuroSolutions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitOpenInNSExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitExportDefinition = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitImportDefinition = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProductionMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mitRunModel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitRemoveModel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitQuickDeployToWindows2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitOpenModelInNeuroSolutions2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitOpenModelInNeuroSolutionsForExcel2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitExportProductionModelFile2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitImportProductionModelFile2 = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull.Panel1.SuspendLayout()
        Me.sptFull.Panel2.SuspendLayout()
        Me.sptFull.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.grpProjects.SuspendLayout()
        CType(Me.sptTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptTop.Panel1.SuspendLayout()
        Me.sptTop.Panel2.SuspendLayout()
        Me.sptTop.SuspendLayout()
        Me.pnlTopLeft.SuspendLayout()
        Me.mnuProjectTree.SuspendLayout()
        Me.pnlTopRight.SuspendLayout()
        Me.grpSelectedProject.SuspendLayout()
        Me.grpInformation.SuspendLayout()
        Me.grpNotes.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        CType(Me.sptBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptBottom.Panel1.SuspendLayout()
        Me.sptBottom.Panel2.SuspendLayout()
        Me.sptBottom.SuspendLayout()
        Me.pnlBottomLeft.SuspendLayout()
        CType(Me.sptBottomLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptBottomLeft.Panel1.SuspendLayout()
        Me.sptBottomLeft.Panel2.SuspendLayout()
        Me.sptBottomLeft.SuspendLayout()
        Me.pnlBottomLeftTop.SuspendLayout()
        Me.grpProductionModels.SuspendLayout()
        Me.pnlProduction.SuspendLayout()
        CType(Me.dgvProductionDefinitions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottomLeftBottom.SuspendLayout()
        Me.grpNews.SuspendLayout()
        CType(Me.sptBottomRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptBottomRight.Panel2.SuspendLayout()
        Me.sptBottomRight.SuspendLayout()
        Me.grpUpsell.SuspendLayout()
        Me.mnuDeployModel.SuspendLayout()
        Me.mnuProductionMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'imlProjectTree
        '
        Me.imlProjectTree.ImageStream = CType(resources.GetObject("imlProjectTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlProjectTree.TransparentColor = System.Drawing.Color.Transparent
        Me.imlProjectTree.Images.SetKeyName(0, "infinity.bmp")
        Me.imlProjectTree.Images.SetKeyName(1, "fn_nugget.bmp")
        '
        'sptFull
        '
        Me.sptFull.BackColor = System.Drawing.Color.Transparent
        Me.sptFull.Dock = System.Windows.Forms.DockStyle.Fill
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
        Me.sptFull.Panel1MinSize = 150
        '
        'sptFull.Panel2
        '
        Me.sptFull.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.sptFull.Panel2.Controls.Add(Me.pnlBottom)
        Me.sptFull.Panel2MinSize = 150
        Me.sptFull.Size = New System.Drawing.Size(760, 500)
        Me.sptFull.SplitterDistance = 233
        Me.sptFull.TabIndex = 0
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.grpProjects)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(760, 233)
        Me.pnlTop.TabIndex = 0
        '
        'grpProjects
        '
        Me.grpProjects.BackColor = System.Drawing.Color.Transparent
        Me.grpProjects.Controls.Add(Me.sptTop)
        Me.grpProjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProjects.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProjects.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpProjects.ForeColor2 = System.Drawing.Color.Empty
        Me.grpProjects.Location = New System.Drawing.Point(0, 0)
        Me.grpProjects.Name = "grpProjects"
        Me.grpProjects.Size = New System.Drawing.Size(760, 233)
        Me.grpProjects.TabIndex = 0
        Me.grpProjects.TabStop = False
        Me.grpProjects.Text = "Model Development: Projects and Experiments"
        Me.grpProjects.Text2 = ""
        '
        'sptTop
        '
        Me.sptTop.BackColor = System.Drawing.Color.Transparent
        Me.sptTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptTop.Location = New System.Drawing.Point(3, 21)
        Me.sptTop.Name = "sptTop"
        '
        'sptTop.Panel1
        '
        Me.sptTop.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.sptTop.Panel1.Controls.Add(Me.pnlTopLeft)
        Me.sptTop.Panel1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.sptTop.Panel1MinSize = 370
        '
        'sptTop.Panel2
        '
        Me.sptTop.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.sptTop.Panel2.Controls.Add(Me.pnlTopRight)
        Me.sptTop.Panel2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.sptTop.Panel2MinSize = 200
        Me.sptTop.Size = New System.Drawing.Size(754, 209)
        Me.sptTop.SplitterDistance = 378
        Me.sptTop.TabIndex = 0
        '
        'pnlTopLeft
        '
        Me.pnlTopLeft.Controls.Add(Me.btnDeleteProject)
        Me.pnlTopLeft.Controls.Add(Me.btnOpenProject)
        Me.pnlTopLeft.Controls.Add(Me.btnViewSettings)
        Me.pnlTopLeft.Controls.Add(Me.btnAddProject2)
        Me.pnlTopLeft.Controls.Add(Me.btnAddProject)
        Me.pnlTopLeft.Controls.Add(Me.tvProjectTree)
        Me.pnlTopLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeft.Name = "pnlTopLeft"
        Me.pnlTopLeft.Size = New System.Drawing.Size(378, 209)
        Me.pnlTopLeft.TabIndex = 0
        '
        'btnDeleteProject
        '
        Me.btnDeleteProject.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteProject.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeleteProject.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnDeleteProject.Location = New System.Drawing.Point(255, 183)
        Me.btnDeleteProject.Name = "btnDeleteProject"
        Me.btnDeleteProject.Size = New System.Drawing.Size(120, 23)
        Me.btnDeleteProject.TabIndex = 1
        Me.btnDeleteProject.Text = "Delete Project..."
        Me.btnDeleteProject.UseVisualStyleBackColor = True
        '
        'btnOpenProject
        '
        Me.btnOpenProject.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOpenProject.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenProject.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOpenProject.Location = New System.Drawing.Point(3, 183)
        Me.btnOpenProject.Name = "btnOpenProject"
        Me.btnOpenProject.Size = New System.Drawing.Size(120, 23)
        Me.btnOpenProject.TabIndex = 4
        Me.btnOpenProject.Text = "Open Project..."
        Me.btnOpenProject.UseVisualStyleBackColor = True
        '
        'btnViewSettings
        '
        Me.btnViewSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnViewSettings.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnViewSettings.Location = New System.Drawing.Point(129, 183)
        Me.btnViewSettings.Name = "btnViewSettings"
        Me.btnViewSettings.Size = New System.Drawing.Size(120, 23)
        Me.btnViewSettings.TabIndex = 5
        Me.btnViewSettings.Text = "View Settings..."
        Me.btnViewSettings.UseVisualStyleBackColor = True
        '
        'btnAddProject2
        '
        Me.btnAddProject2.Image = Global.My.Resources.Resources.grayNew
        Me.btnAddProject2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddProject2.Location = New System.Drawing.Point(3, 3)
        Me.btnAddProject2.Name = "btnAddProject2"
        Me.btnAddProject2.Size = New System.Drawing.Size(40, 32)
        Me.btnAddProject2.TabIndex = 3
        Me.btnAddProject2.UseVisualStyleBackColor = True
        '
        'btnAddProject
        '
        Me.btnAddProject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddProject.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddProject.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnAddProject.Location = New System.Drawing.Point(49, 3)
        Me.btnAddProject.Name = "btnAddProject"
        Me.btnAddProject.Size = New System.Drawing.Size(326, 32)
        Me.btnAddProject.TabIndex = 1
        Me.btnAddProject.Text = "Create New Project..."
        Me.btnAddProject.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddProject.UseVisualStyleBackColor = True
        '
        'tvProjectTree
        '
        Me.tvProjectTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvProjectTree.ContextMenuStrip = Me.mnuProjectTree
        Me.tvProjectTree.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvProjectTree.HideSelection = False
        Me.tvProjectTree.ImageIndex = 0
        Me.tvProjectTree.ImageList = Me.imlProjectTree
        Me.tvProjectTree.Location = New System.Drawing.Point(3, 41)
        Me.tvProjectTree.Name = "tvProjectTree"
        Me.tvProjectTree.SelectedImageIndex = 0
        Me.tvProjectTree.Size = New System.Drawing.Size(372, 136)
        Me.tvProjectTree.TabIndex = 4
        '
        'mnuProjectTree
        '
        Me.mnuProjectTree.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mitOpenProjectTreeObject, Me.mitViewProjectTreeObjectSettings, Me.mitDeleteProjectTreeObject, Me.ToolStripSeparator6, Me.mitCreateNewProject, Me.mitCreateNewExperiment})
        Me.mnuProjectTree.Name = "mnuProjectMenu"
        Me.mnuProjectTree.Size = New System.Drawing.Size(207, 142)
        '
        'mitOpenProjectTreeObject
        '
        Me.mitOpenProjectTreeObject.Name = "mitOpenProjectTreeObject"
        Me.mitOpenProjectTreeObject.Size = New System.Drawing.Size(206, 22)
        Me.mitOpenProjectTreeObject.Text = "Open Project..."
        '
        'mitViewProjectTreeObjectSettings
        '
        Me.mitViewProjectTreeObjectSettings.Name = "mitViewProjectTreeObjectSettings"
        Me.mitViewProjectTreeObjectSettings.Size = New System.Drawing.Size(206, 22)
        Me.mitViewProjectTreeObjectSettings.Text = "View Project Settings..."
        '
        'mitDeleteProjectTreeObject
        '
        Me.mitDeleteProjectTreeObject.Name = "mitDeleteProjectTreeObject"
        Me.mitDeleteProjectTreeObject.Size = New System.Drawing.Size(206, 22)
        Me.mitDeleteProjectTreeObject.Text = "Delete Project..."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(203, 6)
        '
        'mitCreateNewProject
        '
        Me.mitCreateNewProject.Name = "mitCreateNewProject"
        Me.mitCreateNewProject.Size = New System.Drawing.Size(206, 22)
        Me.mitCreateNewProject.Text = "Create New Project..."
        '
        'mitCreateNewExperiment
        '
        Me.mitCreateNewExperiment.Name = "mitCreateNewExperiment"
        Me.mitCreateNewExperiment.Size = New System.Drawing.Size(206, 22)
        Me.mitCreateNewExperiment.Text = "Create New Experiment..."
        '
        'pnlTopRight
        '
        Me.pnlTopRight.Controls.Add(Me.grpSelectedProject)
        Me.pnlTopRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopRight.Name = "pnlTopRight"
        Me.pnlTopRight.Size = New System.Drawing.Size(372, 209)
        Me.pnlTopRight.TabIndex = 0
        '
        'grpSelectedProject
        '
        Me.grpSelectedProject.Controls.Add(Me.grpInformation)
        Me.grpSelectedProject.Controls.Add(Me.grpNotes)
        Me.grpSelectedProject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSelectedProject.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSelectedProject.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpSelectedProject.ForeColor2 = System.Drawing.Color.Empty
        Me.grpSelectedProject.Location = New System.Drawing.Point(0, 0)
        Me.grpSelectedProject.Name = "grpSelectedProject"
        Me.grpSelectedProject.Size = New System.Drawing.Size(372, 209)
        Me.grpSelectedProject.TabIndex = 0
        Me.grpSelectedProject.TabStop = False
        Me.grpSelectedProject.Text = "Selected Project"
        Me.grpSelectedProject.Text2 = ""
        '
        'grpInformation
        '
        Me.grpInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpInformation.Controls.Add(Me.lblExternalData)
        Me.grpInformation.Controls.Add(Me.lblInputCount)
        Me.grpInformation.Controls.Add(Me.lblModelCount)
        Me.grpInformation.Controls.Add(Me.lblInputCountLabel)
        Me.grpInformation.Controls.Add(Me.lblModelCountLabel)
        Me.grpInformation.Controls.Add(Me.lblExternalDataLabel)
        Me.grpInformation.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpInformation.ForeColor2 = System.Drawing.Color.Empty
        Me.grpInformation.Location = New System.Drawing.Point(6, 22)
        Me.grpInformation.Name = "grpInformation"
        Me.grpInformation.Size = New System.Drawing.Size(360, 53)
        Me.grpInformation.TabIndex = 3
        Me.grpInformation.TabStop = False
        Me.grpInformation.Text2 = ""
        '
        'lblExternalData
        '
        Me.lblExternalData.AutoSize = True
        Me.lblExternalData.ChangeColorOnRollover = False
        Me.lblExternalData.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExternalData.ForeColor = System.Drawing.Color.Blue
        Me.lblExternalData.ForeColorRollover = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.lblExternalData.Location = New System.Drawing.Point(123, 3)
        Me.lblExternalData.Name = "lblExternalData"
        Me.lblExternalData.Size = New System.Drawing.Size(16, 13)
        Me.lblExternalData.TabIndex = 9
        Me.lblExternalData.Text = "..."
        '
        'lblInputCount
        '
        Me.lblInputCount.AutoSize = True
        Me.lblInputCount.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInputCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInputCount.Location = New System.Drawing.Point(123, 35)
        Me.lblInputCount.Name = "lblInputCount"
        Me.lblInputCount.Size = New System.Drawing.Size(16, 13)
        Me.lblInputCount.TabIndex = 8
        Me.lblInputCount.Text = "..."
        '
        'lblModelCount
        '
        Me.lblModelCount.AutoSize = True
        Me.lblModelCount.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblModelCount.Location = New System.Drawing.Point(123, 19)
        Me.lblModelCount.Name = "lblModelCount"
        Me.lblModelCount.Size = New System.Drawing.Size(16, 13)
        Me.lblModelCount.TabIndex = 7
        Me.lblModelCount.Text = "..."
        '
        'lblInputCountLabel
        '
        Me.lblInputCountLabel.AutoSize = True
        Me.lblInputCountLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInputCountLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInputCountLabel.Location = New System.Drawing.Point(6, 35)
        Me.lblInputCountLabel.Name = "lblInputCountLabel"
        Me.lblInputCountLabel.Size = New System.Drawing.Size(96, 13)
        Me.lblInputCountLabel.TabIndex = 5
        Me.lblInputCountLabel.Text = "Inputs Evaluated:"
        '
        'lblModelCountLabel
        '
        Me.lblModelCountLabel.AutoSize = True
        Me.lblModelCountLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelCountLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblModelCountLabel.Location = New System.Drawing.Point(6, 19)
        Me.lblModelCountLabel.Name = "lblModelCountLabel"
        Me.lblModelCountLabel.Size = New System.Drawing.Size(101, 13)
        Me.lblModelCountLabel.TabIndex = 4
        Me.lblModelCountLabel.Text = "Models Evaluated:"
        '
        'lblExternalDataLabel
        '
        Me.lblExternalDataLabel.AutoSize = True
        Me.lblExternalDataLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExternalDataLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExternalDataLabel.Location = New System.Drawing.Point(6, 3)
        Me.lblExternalDataLabel.Name = "lblExternalDataLabel"
        Me.lblExternalDataLabel.Size = New System.Drawing.Size(78, 13)
        Me.lblExternalDataLabel.TabIndex = 3
        Me.lblExternalDataLabel.Text = "External Data:"
        '
        'grpNotes
        '
        Me.grpNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpNotes.Controls.Add(Me.rtbNotes)
        Me.grpNotes.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpNotes.ForeColor2 = System.Drawing.Color.Empty
        Me.grpNotes.Location = New System.Drawing.Point(6, 78)
        Me.grpNotes.Margin = New System.Windows.Forms.Padding(0)
        Me.grpNotes.Name = "grpNotes"
        Me.grpNotes.Padding = New System.Windows.Forms.Padding(0)
        Me.grpNotes.Size = New System.Drawing.Size(360, 125)
        Me.grpNotes.TabIndex = 2
        Me.grpNotes.TabStop = False
        Me.grpNotes.Text = "Notes"
        Me.grpNotes.Text2 = ""
        '
        'rtbNotes
        '
        Me.rtbNotes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.rtbNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbNotes.Location = New System.Drawing.Point(0, 15)
        Me.rtbNotes.Name = "rtbNotes"
        Me.rtbNotes.Size = New System.Drawing.Size(360, 110)
        Me.rtbNotes.TabIndex = 0
        Me.rtbNotes.Text = ""
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.sptBottom)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(760, 263)
        Me.pnlBottom.TabIndex = 0
        '
        'sptBottom
        '
        Me.sptBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptBottom.Location = New System.Drawing.Point(0, 0)
        Me.sptBottom.Name = "sptBottom"
        '
        'sptBottom.Panel1
        '
        Me.sptBottom.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.sptBottom.Panel1.Controls.Add(Me.pnlBottomLeft)
        Me.sptBottom.Panel1MinSize = 300
        '
        'sptBottom.Panel2
        '
        Me.sptBottom.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.sptBottom.Panel2.Controls.Add(Me.sptBottomRight)
        Me.sptBottom.Panel2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.sptBottom.Panel2MinSize = 300
        Me.sptBottom.Size = New System.Drawing.Size(760, 263)
        Me.sptBottom.SplitterDistance = 435
        Me.sptBottom.TabIndex = 0
        '
        'pnlBottomLeft
        '
        Me.pnlBottomLeft.Controls.Add(Me.sptBottomLeft)
        Me.pnlBottomLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomLeft.Name = "pnlBottomLeft"
        Me.pnlBottomLeft.Size = New System.Drawing.Size(435, 263)
        Me.pnlBottomLeft.TabIndex = 0
        '
        'sptBottomLeft
        '
        Me.sptBottomLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptBottomLeft.Location = New System.Drawing.Point(0, 0)
        Me.sptBottomLeft.Name = "sptBottomLeft"
        Me.sptBottomLeft.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptBottomLeft.Panel1
        '
        Me.sptBottomLeft.Panel1.Controls.Add(Me.pnlBottomLeftTop)
        Me.sptBottomLeft.Panel1MinSize = 70
        '
        'sptBottomLeft.Panel2
        '
        Me.sptBottomLeft.Panel2.Controls.Add(Me.pnlBottomLeftBottom)
        Me.sptBottomLeft.Panel2MinSize = 60
        Me.sptBottomLeft.Size = New System.Drawing.Size(435, 263)
        Me.sptBottomLeft.SplitterDistance = 169
        Me.sptBottomLeft.TabIndex = 0
        '
        'pnlBottomLeftTop
        '
        Me.pnlBottomLeftTop.Controls.Add(Me.grpProductionModels)
        Me.pnlBottomLeftTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomLeftTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomLeftTop.Name = "pnlBottomLeftTop"
        Me.pnlBottomLeftTop.Size = New System.Drawing.Size(435, 169)
        Me.pnlBottomLeftTop.TabIndex = 0
        '
        'grpProductionModels
        '
        Me.grpProductionModels.Controls.Add(Me.pnlProduction)
        Me.grpProductionModels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProductionModels.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProductionModels.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpProductionModels.ForeColor2 = System.Drawing.Color.Empty
        Me.grpProductionModels.Location = New System.Drawing.Point(0, 0)
        Me.grpProductionModels.Margin = New System.Windows.Forms.Padding(0)
        Me.grpProductionModels.Name = "grpProductionModels"
        Me.grpProductionModels.Padding = New System.Windows.Forms.Padding(0)
        Me.grpProductionModels.Size = New System.Drawing.Size(435, 169)
        Me.grpProductionModels.TabIndex = 0
        Me.grpProductionModels.TabStop = False
        Me.grpProductionModels.Text = "Production Models"
        Me.grpProductionModels.Text2 = ""
        '
        'pnlProduction
        '
        Me.pnlProduction.Controls.Add(Me.btnDeployProductionDefinition)
        Me.pnlProduction.Controls.Add(Me.btnRemoveProductionDefinition)
        Me.pnlProduction.Controls.Add(Me.btnRunProductionDefinition)
        Me.pnlProduction.Controls.Add(Me.dgvProductionDefinitions)
        Me.pnlProduction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlProduction.Location = New System.Drawing.Point(0, 18)
        Me.pnlProduction.Name = "pnlProduction"
        Me.pnlProduction.Size = New System.Drawing.Size(435, 151)
        Me.pnlProduction.TabIndex = 0
        '
        'btnDeployProductionDefinition
        '
        Me.btnDeployProductionDefinition.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeployProductionDefinition.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeployProductionDefinition.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnDeployProductionDefinition.Image = Global.My.Resources.Resources.MenuButtonUpArrow
        Me.btnDeployProductionDefinition.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDeployProductionDefinition.Location = New System.Drawing.Point(129, 125)
        Me.btnDeployProductionDefinition.Name = "btnDeployProductionDefinition"
        Me.btnDeployProductionDefinition.Size = New System.Drawing.Size(120, 23)
        Me.btnDeployProductionDefinition.TabIndex = 8
        Me.btnDeployProductionDefinition.Text = "Deploy Model"
        Me.btnDeployProductionDefinition.UseVisualStyleBackColor = True
        '
        'btnRemoveProductionDefinition
        '
        Me.btnRemoveProductionDefinition.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveProductionDefinition.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveProductionDefinition.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRemoveProductionDefinition.Location = New System.Drawing.Point(255, 125)
        Me.btnRemoveProductionDefinition.Name = "btnRemoveProductionDefinition"
        Me.btnRemoveProductionDefinition.Size = New System.Drawing.Size(120, 23)
        Me.btnRemoveProductionDefinition.TabIndex = 7
        Me.btnRemoveProductionDefinition.Text = "Remove Model"
        Me.btnRemoveProductionDefinition.UseVisualStyleBackColor = True
        '
        'btnRunProductionDefinition
        '
        Me.btnRunProductionDefinition.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRunProductionDefinition.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRunProductionDefinition.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRunProductionDefinition.Location = New System.Drawing.Point(3, 125)
        Me.btnRunProductionDefinition.Name = "btnRunProductionDefinition"
        Me.btnRunProductionDefinition.Size = New System.Drawing.Size(120, 23)
        Me.btnRunProductionDefinition.TabIndex = 5
        Me.btnRunProductionDefinition.Text = "Run Model..."
        Me.btnRunProductionDefinition.UseVisualStyleBackColor = True
        '
        'dgvProductionDefinitions
        '
        Me.dgvProductionDefinitions.AllowUserToAddRows = False
        Me.dgvProductionDefinitions.AllowUserToDeleteRows = False
        Me.dgvProductionDefinitions.AllowUserToResizeRows = False
        Me.dgvProductionDefinitions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvProductionDefinitions.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvProductionDefinitions.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.dgvProductionDefinitions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvProductionDefinitions.EnableHeadersVisualStyles = False
        Me.dgvProductionDefinitions.Location = New System.Drawing.Point(0, 0)
        Me.dgvProductionDefinitions.MultiSelect = False
        Me.dgvProductionDefinitions.Name = "dgvProductionDefinitions"
        Me.dgvProductionDefinitions.ReadOnly = True
        Me.dgvProductionDefinitions.RowHeadersVisible = False
        Me.dgvProductionDefinitions.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvProductionDefinitions.Size = New System.Drawing.Size(435, 119)
        Me.dgvProductionDefinitions.TabIndex = 2
        '
        'pnlBottomLeftBottom
        '
        Me.pnlBottomLeftBottom.AutoSize = True
        Me.pnlBottomLeftBottom.Controls.Add(Me.grpNews)
        Me.pnlBottomLeftBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottomLeftBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottomLeftBottom.Name = "pnlBottomLeftBottom"
        Me.pnlBottomLeftBottom.Size = New System.Drawing.Size(435, 90)
        Me.pnlBottomLeftBottom.TabIndex = 0
        '
        'grpNews
        '
        Me.grpNews.Controls.Add(Me.lvNews)
        Me.grpNews.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpNews.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpNews.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpNews.ForeColor2 = System.Drawing.Color.Empty
        Me.grpNews.Location = New System.Drawing.Point(0, 0)
        Me.grpNews.Margin = New System.Windows.Forms.Padding(0)
        Me.grpNews.Name = "grpNews"
        Me.grpNews.Padding = New System.Windows.Forms.Padding(0)
        Me.grpNews.Size = New System.Drawing.Size(435, 90)
        Me.grpNews.TabIndex = 0
        Me.grpNews.TabStop = False
        Me.grpNews.Text = "NeuroSolutions Infinity News"
        Me.grpNews.Text2 = ""
        '
        'lvNews
        '
        Me.lvNews.AutoArrange = False
        Me.lvNews.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvNews.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvNews.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvNews.FullRowSelect = True
        Me.lvNews.GridLines = True
        Me.lvNews.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvNews.HideSelection = False
        Me.lvNews.Location = New System.Drawing.Point(0, 18)
        Me.lvNews.MultiSelect = False
        Me.lvNews.Name = "lvNews"
        Me.lvNews.ShowItemToolTips = True
        Me.lvNews.Size = New System.Drawing.Size(435, 72)
        Me.lvNews.TabIndex = 0
        Me.lvNews.UseCompatibleStateImageBehavior = False
        Me.lvNews.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 400
        '
        'sptBottomRight
        '
        Me.sptBottomRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptBottomRight.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.sptBottomRight.Location = New System.Drawing.Point(0, 0)
        Me.sptBottomRight.Name = "sptBottomRight"
        Me.sptBottomRight.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptBottomRight.Panel2
        '
        Me.sptBottomRight.Panel2.Controls.Add(Me.grpUpsell)
        Me.sptBottomRight.Size = New System.Drawing.Size(321, 263)
        Me.sptBottomRight.SplitterDistance = 138
        Me.sptBottomRight.TabIndex = 0
        '
        'grpUpsell
        '
        Me.grpUpsell.BackColor = System.Drawing.SystemColors.Info
        Me.grpUpsell.Controls.Add(Me.btnUpsellInfo)
        Me.grpUpsell.Controls.Add(Me.rtbUpsell)
        Me.grpUpsell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpUpsell.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpUpsell.ForeColor2 = System.Drawing.Color.Empty
        Me.grpUpsell.Location = New System.Drawing.Point(0, 0)
        Me.grpUpsell.Name = "grpUpsell"
        Me.grpUpsell.Size = New System.Drawing.Size(321, 121)
        Me.grpUpsell.TabIndex = 0
        Me.grpUpsell.TabStop = False
        Me.grpUpsell.Text = "Did You Know?"
        Me.grpUpsell.Text2 = "x"
        '
        'btnUpsellInfo
        '
        Me.btnUpsellInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUpsellInfo.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUpsellInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnUpsellInfo.Location = New System.Drawing.Point(195, 92)
        Me.btnUpsellInfo.Name = "btnUpsellInfo"
        Me.btnUpsellInfo.Size = New System.Drawing.Size(120, 23)
        Me.btnUpsellInfo.TabIndex = 16
        Me.btnUpsellInfo.Text = "Find Out More..."
        Me.btnUpsellInfo.UseVisualStyleBackColor = True
        '
        'rtbUpsell
        '
        Me.rtbUpsell.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbUpsell.BackColor = System.Drawing.SystemColors.Info
        Me.rtbUpsell.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbUpsell.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.rtbUpsell.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbUpsell.HideLinksUntilMouseover = True
        Me.rtbUpsell.Location = New System.Drawing.Point(6, 28)
        Me.rtbUpsell.Name = "rtbUpsell"
        Me.rtbUpsell.ReadOnly = True
        Me.rtbUpsell.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbUpsell.Size = New System.Drawing.Size(309, 58)
        Me.rtbUpsell.TabIndex = 15
        Me.rtbUpsell.Text = "Information updating..."
        '
        'mnuDeployModel
        '
        Me.mnuDeployModel.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.mnuDeployModel.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mitDeployToWindows, Me.ToolStripSeparator1, Me.mitOpenInNeuroSolutions, Me.mitOpenInNSExcel, Me.ToolStripSeparator2, Me.mitExportDefinition, Me.mitImportDefinition})
        Me.mnuDeployModel.Name = "mnuUseModel"
        Me.mnuDeployModel.Size = New System.Drawing.Size(283, 126)
        '
        'mitDeployToWindows
        '
        Me.mitDeployToWindows.Name = "mitDeployToWindows"
        Me.mitDeployToWindows.Size = New System.Drawing.Size(282, 22)
        Me.mitDeployToWindows.Text = "QuickDeploy to Windows DLL..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(279, 6)
        '
        'mitOpenInNeuroSolutions
        '
        Me.mitOpenInNeuroSolutions.Name = "mitOpenInNeuroSolutions"
        Me.mitOpenInNeuroSolutions.Size = New System.Drawing.Size(282, 22)
        Me.mitOpenInNeuroSolutions.Text = "Open Model in NeuroSolutions"
        '
        'mitOpenInNSExcel
        '
        Me.mitOpenInNSExcel.Name = "mitOpenInNSExcel"
        Me.mitOpenInNSExcel.Size = New System.Drawing.Size(282, 22)
        Me.mitOpenInNSExcel.Text = "Open Model in NeuroSolutions for Excel"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(279, 6)
        '
        'mitExportDefinition
        '
        Me.mitExportDefinition.Name = "mitExportDefinition"
        Me.mitExportDefinition.Size = New System.Drawing.Size(282, 22)
        Me.mitExportDefinition.Text = "Export Production Model File..."
        '
        'mitImportDefinition
        '
        Me.mitImportDefinition.Name = "mitImportDefinition"
        Me.mitImportDefinition.Size = New System.Drawing.Size(282, 22)
        Me.mitImportDefinition.Text = "Import Production Model File..."
        '
        'mnuProductionMenu
        '
        Me.mnuProductionMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mitRunModel, Me.mitRemoveModel, Me.ToolStripSeparator3, Me.mitQuickDeployToWindows2, Me.ToolStripSeparator4, Me.mitOpenModelInNeuroSolutions2, Me.mitOpenModelInNeuroSolutionsForExcel2, Me.ToolStripSeparator5, Me.mitExportProductionModelFile2, Me.mitImportProductionModelFile2})
        Me.mnuProductionMenu.Name = "mnuProductionMenu"
        Me.mnuProductionMenu.Size = New System.Drawing.Size(286, 176)
        '
        'mitRunModel
        '
        Me.mitRunModel.Name = "mitRunModel"
        Me.mitRunModel.Size = New System.Drawing.Size(285, 22)
        Me.mitRunModel.Text = "Run Model..."
        '
        'mitRemoveModel
        '
        Me.mitRemoveModel.Name = "mitRemoveModel"
        Me.mitRemoveModel.Size = New System.Drawing.Size(285, 22)
        Me.mitRemoveModel.Text = "Remove Model..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(282, 6)
        '
        'mitQuickDeployToWindows2
        '
        Me.mitQuickDeployToWindows2.Name = "mitQuickDeployToWindows2"
        Me.mitQuickDeployToWindows2.Size = New System.Drawing.Size(285, 22)
        Me.mitQuickDeployToWindows2.Text = "QuickDeploy to Windows DLL..."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(282, 6)
        '
        'mitOpenModelInNeuroSolutions2
        '
        Me.mitOpenModelInNeuroSolutions2.Name = "mitOpenModelInNeuroSolutions2"
        Me.mitOpenModelInNeuroSolutions2.Size = New System.Drawing.Size(285, 22)
        Me.mitOpenModelInNeuroSolutions2.Text = "Open Model in NeuroSolutions"
        '
        'mitOpenModelInNeuroSolutionsForExcel2
        '
        Me.mitOpenModelInNeuroSolutionsForExcel2.Name = "mitOpenModelInNeuroSolutionsForExcel2"
        Me.mitOpenModelInNeuroSolutionsForExcel2.Size = New System.Drawing.Size(285, 22)
        Me.mitOpenModelInNeuroSolutionsForExcel2.Text = "Open Model in NeuroSolutions for Excel"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(282, 6)
        '
        'mitExportProductionModelFile2
        '
        Me.mitExportProductionModelFile2.Name = "mitExportProductionModelFile2"
        Me.mitExportProductionModelFile2.Size = New System.Drawing.Size(285, 22)
        Me.mitExportProductionModelFile2.Text = "Export Production Model File..."
        '
        'mitImportProductionModelFile2
        '
        Me.mitImportProductionModelFile2.Name = "mitImportProductionModelFile2"
        Me.mitImportProductionModelFile2.Size = New System.Drawing.Size(285, 22)
        Me.mitImportProductionModelFile2.Text = "Import Production Model File..."
        '
        'ctlDPPanel_MainDashboard
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.sptFull)
        Me.Name = "ctlDPPanel_MainDashboard"
        Me.Controls.SetChildIndex(Me.sptFull, 0)
        Me.sptFull.Panel1.ResumeLayout(False)
        Me.sptFull.Panel2.ResumeLayout(False)
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.grpProjects.ResumeLayout(False)
        Me.sptTop.Panel1.ResumeLayout(False)
        Me.sptTop.Panel2.ResumeLayout(False)
        CType(Me.sptTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptTop.ResumeLayout(False)
        Me.pnlTopLeft.ResumeLayout(False)
        Me.mnuProjectTree.ResumeLayout(False)
        Me.pnlTopRight.ResumeLayout(False)
        Me.grpSelectedProject.ResumeLayout(False)
        Me.grpInformation.ResumeLayout(False)
        Me.grpInformation.PerformLayout()
        Me.grpNotes.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.sptBottom.Panel1.ResumeLayout(False)
        Me.sptBottom.Panel2.ResumeLayout(False)
        CType(Me.sptBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptBottom.ResumeLayout(False)
        Me.pnlBottomLeft.ResumeLayout(False)
        Me.sptBottomLeft.Panel1.ResumeLayout(False)
        Me.sptBottomLeft.Panel2.ResumeLayout(False)
        Me.sptBottomLeft.Panel2.PerformLayout()
        CType(Me.sptBottomLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptBottomLeft.ResumeLayout(False)
        Me.pnlBottomLeftTop.ResumeLayout(False)
        Me.grpProductionModels.ResumeLayout(False)
        Me.pnlProduction.ResumeLayout(False)
        CType(Me.dgvProductionDefinitions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottomLeftBottom.ResumeLayout(False)
        Me.grpNews.ResumeLayout(False)
        Me.sptBottomRight.Panel2.ResumeLayout(False)
        CType(Me.sptBottomRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptBottomRight.ResumeLayout(False)
        Me.grpUpsell.ResumeLayout(False)
        Me.mnuDeployModel.ResumeLayout(False)
        Me.mnuProductionMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents sptFull As System.Windows.Forms.SplitContainer
    Friend WithEvents sptBottom As System.Windows.Forms.SplitContainer
    Friend WithEvents sptTop As System.Windows.Forms.SplitContainer
    Friend WithEvents btnAddProject2 As System.Windows.Forms.Button
    Friend WithEvents btnDeleteProject As System.Windows.Forms.Button
    Friend WithEvents btnViewSettings As System.Windows.Forms.Button
    Friend WithEvents tvProjectTree As System.Windows.Forms.TreeView
    Friend WithEvents btnOpenProject As System.Windows.Forms.Button
    Friend WithEvents grpInformation As ctlDPGroupBox
    Friend WithEvents lblInputCountLabel As System.Windows.Forms.Label
    Friend WithEvents lblModelCountLabel As System.Windows.Forms.Label
    Friend WithEvents lblExternalDataLabel As System.Windows.Forms.Label
    Friend WithEvents rtbNotes As System.Windows.Forms.RichTextBox
    Friend WithEvents lblModelCount As System.Windows.Forms.Label
    Friend WithEvents lblInputCount As System.Windows.Forms.Label
    Friend WithEvents imlProjectTree As System.Windows.Forms.ImageList
    Friend WithEvents lblExternalData As ctlNDRolloverLabel
    Friend WithEvents sptBottomLeft As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvProductionDefinitions As System.Windows.Forms.DataGridView
    Friend WithEvents btnRemoveProductionDefinition As System.Windows.Forms.Button
    Friend WithEvents btnRunProductionDefinition As System.Windows.Forms.Button
    Friend WithEvents grpProjects As ctlDPGroupBox
    Friend WithEvents grpSelectedProject As ctlDPGroupBox
    Friend WithEvents grpNews As ctlDPGroupBox
    Friend WithEvents grpNotes As ctlDPGroupBox
    Friend WithEvents grpProductionModels As ctlDPGroupBox
    Friend WithEvents btnAddProject As System.Windows.Forms.Button
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlTopRight As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomLeftTop As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomLeftBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlTopLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlProduction As System.Windows.Forms.Panel
    Friend WithEvents lvNews As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnDeployProductionDefinition As System.Windows.Forms.Button
    Friend WithEvents mnuDeployModel As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mitExportDefinition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitDeployToWindows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mitImportDefinition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sptBottomRight As System.Windows.Forms.SplitContainer
    Friend WithEvents grpUpsell As ctlDPGroupBox
    Friend WithEvents btnUpsellInfo As System.Windows.Forms.Button
    Friend WithEvents rtbUpsell As ctlDPLinkedTextBox
    Friend WithEvents mitOpenInNeuroSolutions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitOpenInNSExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuProjectTree As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuProductionMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mitOpenProjectTreeObject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitViewProjectTreeObjectSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitDeleteProjectTreeObject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitRunModel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitRemoveModel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mitQuickDeployToWindows2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mitOpenModelInNeuroSolutions2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitOpenModelInNeuroSolutionsForExcel2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mitExportProductionModelFile2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitImportProductionModelFile2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mitCreateNewProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitCreateNewExperiment As System.Windows.Forms.ToolStripMenuItem
End Class
