Partial Class ctlDPPanel_ImportData
    Inherits ctlDPPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.sptFull = New System.Windows.Forms.SplitContainer()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.sptTopMain = New System.Windows.Forms.SplitContainer()
        Me.pnlTopLeft = New System.Windows.Forms.Panel()
        Me.grpDataType = New ctlDPGroupBox()
        Me.btnRetryImport = New System.Windows.Forms.Button()
        Me.lblStatusReason = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.rdoDatabaseTable = New System.Windows.Forms.RadioButton()
        Me.rdoExcel = New System.Windows.Forms.RadioButton()
        Me.rdoTextFile = New System.Windows.Forms.RadioButton()
        Me.pnlTopRight = New System.Windows.Forms.Panel()
        Me.grpFileImport = New ctlDPGroupBox()
        Me.lblUpdateImportDirectory = New ctlNDRolloverLabel()
        Me.grpFormat = New ctlDPGroupBox()
        Me.lblSampleDateTime = New System.Windows.Forms.Label()
        Me.lblSampleDateTimeLabel = New System.Windows.Forms.Label()
        Me.chkDateTimeFormat = New System.Windows.Forms.CheckBox()
        Me.chkCombineDateTime = New System.Windows.Forms.CheckBox()
        Me.cboTimeFormat = New System.Windows.Forms.ComboBox()
        Me.cboDateFormat = New System.Windows.Forms.ComboBox()
        Me.nudLastRow = New System.Windows.Forms.NumericUpDown()
        Me.lblFirstRow = New System.Windows.Forms.Label()
        Me.lblLastRow = New System.Windows.Forms.Label()
        Me.cboDecimalSymbol = New System.Windows.Forms.ComboBox()
        Me.nudFirstRow = New System.Windows.Forms.NumericUpDown()
        Me.lblColumnDelimiter = New System.Windows.Forms.Label()
        Me.chkFirstRowHeaders = New System.Windows.Forms.CheckBox()
        Me.lblDecimalSymbol = New System.Windows.Forms.Label()
        Me.cboColumnDelimiter = New System.Windows.Forms.ComboBox()
        Me.chkFileLocationCurrent = New System.Windows.Forms.CheckBox()
        Me.txtFileLocation = New System.Windows.Forms.TextBox()
        Me.btnFileSelection = New System.Windows.Forms.Button()
        Me.grpDatabaseImport = New ctlDPGroupBox()
        Me.chkAlternateServer = New System.Windows.Forms.CheckBox()
        Me.cboTableName = New System.Windows.Forms.ComboBox()
        Me.lblTableName = New System.Windows.Forms.Label()
        Me.cboDatabaseName = New System.Windows.Forms.ComboBox()
        Me.lblDatabaseName = New System.Windows.Forms.Label()
        Me.grpServer = New ctlDPGroupBox()
        Me.lblDatabaseServer = New System.Windows.Forms.Label()
        Me.cboDatabaseServer = New System.Windows.Forms.ComboBox()
        Me.btnLocateServers = New System.Windows.Forms.Button()
        Me.grpAuthentication = New ctlDPGroupBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtLogin = New System.Windows.Forms.TextBox()
        Me.cboAuthentication = New System.Windows.Forms.ComboBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.lblLogin = New System.Windows.Forms.Label()
        Me.lblAuthentication = New System.Windows.Forms.Label()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.grpDataView = New ctlDPGroupBox()
        Me.prgLoadData = New System.Windows.Forms.ProgressBar()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.dgvDataTable = New System.Windows.Forms.DataGridView()
        Me.chkDataIsSequential = New System.Windows.Forms.CheckBox()
        Me.txtDataName = New System.Windows.Forms.TextBox()
        Me.lblDataName = New System.Windows.Forms.Label()
        Me.btnImportData = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptFull.Panel1.SuspendLayout()
        Me.sptFull.Panel2.SuspendLayout()
        Me.sptFull.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        CType(Me.sptTopMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sptTopMain.Panel1.SuspendLayout()
        Me.sptTopMain.Panel2.SuspendLayout()
        Me.sptTopMain.SuspendLayout()
        Me.pnlTopLeft.SuspendLayout()
        Me.grpDataType.SuspendLayout()
        Me.pnlTopRight.SuspendLayout()
        Me.grpFileImport.SuspendLayout()
        Me.grpFormat.SuspendLayout()
        CType(Me.nudLastRow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudFirstRow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDatabaseImport.SuspendLayout()
        Me.grpServer.SuspendLayout()
        Me.grpAuthentication.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.grpDataView.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.dgvDataTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sptFull
        '
        Me.sptFull.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sptFull.BackColor = System.Drawing.Color.Transparent
        Me.sptFull.Location = New System.Drawing.Point(0, 0)
        Me.sptFull.Name = "sptFull"
        Me.sptFull.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'sptFull.Panel1
        '
        Me.sptFull.Panel1.Controls.Add(Me.pnlTop)
        '
        'sptFull.Panel2
        '
        Me.sptFull.Panel2.Controls.Add(Me.pnlBottom)
        Me.sptFull.Size = New System.Drawing.Size(760, 446)
        Me.sptFull.SplitterDistance = 252
        Me.sptFull.TabIndex = 5
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.sptTopMain)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(760, 252)
        Me.pnlTop.TabIndex = 0
        '
        'sptTopMain
        '
        Me.sptTopMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sptTopMain.Location = New System.Drawing.Point(0, 0)
        Me.sptTopMain.Name = "sptTopMain"
        '
        'sptTopMain.Panel1
        '
        Me.sptTopMain.Panel1.Controls.Add(Me.pnlTopLeft)
        '
        'sptTopMain.Panel2
        '
        Me.sptTopMain.Panel2.Controls.Add(Me.pnlTopRight)
        Me.sptTopMain.Size = New System.Drawing.Size(760, 252)
        Me.sptTopMain.SplitterDistance = 323
        Me.sptTopMain.TabIndex = 0
        '
        'pnlTopLeft
        '
        Me.pnlTopLeft.Controls.Add(Me.grpDataType)
        Me.pnlTopLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeft.Name = "pnlTopLeft"
        Me.pnlTopLeft.Size = New System.Drawing.Size(323, 252)
        Me.pnlTopLeft.TabIndex = 0
        '
        'grpDataType
        '
        Me.grpDataType.Controls.Add(Me.btnRetryImport)
        Me.grpDataType.Controls.Add(Me.lblStatusReason)
        Me.grpDataType.Controls.Add(Me.lblStatus)
        Me.grpDataType.Controls.Add(Me.rdoDatabaseTable)
        Me.grpDataType.Controls.Add(Me.rdoExcel)
        Me.grpDataType.Controls.Add(Me.rdoTextFile)
        Me.grpDataType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDataType.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDataType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDataType.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDataType.Location = New System.Drawing.Point(0, 0)
        Me.grpDataType.Name = "grpDataType"
        Me.grpDataType.Size = New System.Drawing.Size(323, 252)
        Me.grpDataType.TabIndex = 0
        Me.grpDataType.TabStop = False
        Me.grpDataType.Text = "1. What type of data would you like to import?"
        Me.grpDataType.Text2 = ""
        '
        'btnRetryImport
        '
        Me.btnRetryImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRetryImport.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRetryImport.Location = New System.Drawing.Point(6, 226)
        Me.btnRetryImport.Name = "btnRetryImport"
        Me.btnRetryImport.Size = New System.Drawing.Size(100, 23)
        Me.btnRetryImport.TabIndex = 5
        Me.btnRetryImport.Text = "Retry Import"
        Me.btnRetryImport.UseVisualStyleBackColor = True
        Me.btnRetryImport.Visible = False
        '
        'lblStatusReason
        '
        Me.lblStatusReason.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatusReason.BackColor = System.Drawing.Color.White
        Me.lblStatusReason.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblStatusReason.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatusReason.Location = New System.Drawing.Point(6, 163)
        Me.lblStatusReason.Name = "lblStatusReason"
        Me.lblStatusReason.Size = New System.Drawing.Size(311, 60)
        Me.lblStatusReason.TabIndex = 4
        Me.lblStatusReason.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.Color.Blue
        Me.lblStatus.Location = New System.Drawing.Point(112, 228)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(205, 24)
        Me.lblStatus.TabIndex = 3
        Me.lblStatus.Text = "(Status)"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblStatus.Visible = False
        '
        'rdoDatabaseTable
        '
        Me.rdoDatabaseTable.AutoSize = True
        Me.rdoDatabaseTable.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoDatabaseTable.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdoDatabaseTable.Location = New System.Drawing.Point(24, 77)
        Me.rdoDatabaseTable.Name = "rdoDatabaseTable"
        Me.rdoDatabaseTable.Size = New System.Drawing.Size(160, 17)
        Me.rdoDatabaseTable.TabIndex = 2
        Me.rdoDatabaseTable.Text = "SQL Server Database Table"
        Me.rdoDatabaseTable.UseVisualStyleBackColor = True
        '
        'rdoExcel
        '
        Me.rdoExcel.AutoSize = True
        Me.rdoExcel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoExcel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdoExcel.Location = New System.Drawing.Point(24, 54)
        Me.rdoExcel.Name = "rdoExcel"
        Me.rdoExcel.Size = New System.Drawing.Size(109, 17)
        Me.rdoExcel.TabIndex = 1
        Me.rdoExcel.Text = "Excel Worksheet"
        Me.rdoExcel.UseVisualStyleBackColor = True
        '
        'rdoTextFile
        '
        Me.rdoTextFile.AutoSize = True
        Me.rdoTextFile.Checked = True
        Me.rdoTextFile.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoTextFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdoTextFile.Location = New System.Drawing.Point(24, 31)
        Me.rdoTextFile.Name = "rdoTextFile"
        Me.rdoTextFile.Size = New System.Drawing.Size(214, 17)
        Me.rdoTextFile.TabIndex = 0
        Me.rdoTextFile.TabStop = True
        Me.rdoTextFile.Text = "Comma-Separated or Similar Text File"
        Me.rdoTextFile.UseVisualStyleBackColor = True
        '
        'pnlTopRight
        '
        Me.pnlTopRight.Controls.Add(Me.grpFileImport)
        Me.pnlTopRight.Controls.Add(Me.grpDatabaseImport)
        Me.pnlTopRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopRight.Name = "pnlTopRight"
        Me.pnlTopRight.Size = New System.Drawing.Size(433, 252)
        Me.pnlTopRight.TabIndex = 0
        '
        'grpFileImport
        '
        Me.grpFileImport.Controls.Add(Me.lblUpdateImportDirectory)
        Me.grpFileImport.Controls.Add(Me.grpFormat)
        Me.grpFileImport.Controls.Add(Me.chkFileLocationCurrent)
        Me.grpFileImport.Controls.Add(Me.txtFileLocation)
        Me.grpFileImport.Controls.Add(Me.btnFileSelection)
        Me.grpFileImport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpFileImport.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpFileImport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpFileImport.ForeColor2 = System.Drawing.Color.Empty
        Me.grpFileImport.Location = New System.Drawing.Point(0, 0)
        Me.grpFileImport.Name = "grpFileImport"
        Me.grpFileImport.Size = New System.Drawing.Size(433, 252)
        Me.grpFileImport.TabIndex = 0
        Me.grpFileImport.TabStop = False
        Me.grpFileImport.Text = "2. Select the file to be imported."
        Me.grpFileImport.Text2 = ""
        '
        'lblUpdateImportDirectory
        '
        Me.lblUpdateImportDirectory.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUpdateImportDirectory.AutoSize = True
        Me.lblUpdateImportDirectory.ChangeColorOnRollover = False
        Me.lblUpdateImportDirectory.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdateImportDirectory.ForeColor = System.Drawing.Color.Blue
        Me.lblUpdateImportDirectory.ForeColorRollover = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.lblUpdateImportDirectory.Location = New System.Drawing.Point(244, 55)
        Me.lblUpdateImportDirectory.Name = "lblUpdateImportDirectory"
        Me.lblUpdateImportDirectory.Size = New System.Drawing.Size(182, 13)
        Me.lblUpdateImportDirectory.TabIndex = 3
        Me.lblUpdateImportDirectory.Text = "Specify shared directory on server."
        '
        'grpFormat
        '
        Me.grpFormat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpFormat.Controls.Add(Me.lblSampleDateTime)
        Me.grpFormat.Controls.Add(Me.lblSampleDateTimeLabel)
        Me.grpFormat.Controls.Add(Me.chkDateTimeFormat)
        Me.grpFormat.Controls.Add(Me.chkCombineDateTime)
        Me.grpFormat.Controls.Add(Me.cboTimeFormat)
        Me.grpFormat.Controls.Add(Me.cboDateFormat)
        Me.grpFormat.Controls.Add(Me.nudLastRow)
        Me.grpFormat.Controls.Add(Me.lblFirstRow)
        Me.grpFormat.Controls.Add(Me.lblLastRow)
        Me.grpFormat.Controls.Add(Me.cboDecimalSymbol)
        Me.grpFormat.Controls.Add(Me.nudFirstRow)
        Me.grpFormat.Controls.Add(Me.lblColumnDelimiter)
        Me.grpFormat.Controls.Add(Me.chkFirstRowHeaders)
        Me.grpFormat.Controls.Add(Me.lblDecimalSymbol)
        Me.grpFormat.Controls.Add(Me.cboColumnDelimiter)
        Me.grpFormat.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpFormat.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpFormat.ForeColor2 = System.Drawing.Color.Empty
        Me.grpFormat.Location = New System.Drawing.Point(6, 77)
        Me.grpFormat.Name = "grpFormat"
        Me.grpFormat.Size = New System.Drawing.Size(420, 169)
        Me.grpFormat.TabIndex = 4
        Me.grpFormat.TabStop = False
        Me.grpFormat.Text2 = ""
        '
        'lblSampleDateTime
        '
        Me.lblSampleDateTime.AutoSize = True
        Me.lblSampleDateTime.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSampleDateTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSampleDateTime.Location = New System.Drawing.Point(87, 139)
        Me.lblSampleDateTime.Name = "lblSampleDateTime"
        Me.lblSampleDateTime.Size = New System.Drawing.Size(44, 13)
        Me.lblSampleDateTime.TabIndex = 13
        Me.lblSampleDateTime.Text = "Sample"
        '
        'lblSampleDateTimeLabel
        '
        Me.lblSampleDateTimeLabel.AutoSize = True
        Me.lblSampleDateTimeLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSampleDateTimeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSampleDateTimeLabel.Location = New System.Drawing.Point(34, 139)
        Me.lblSampleDateTimeLabel.Name = "lblSampleDateTimeLabel"
        Me.lblSampleDateTimeLabel.Size = New System.Drawing.Size(47, 13)
        Me.lblSampleDateTimeLabel.TabIndex = 12
        Me.lblSampleDateTimeLabel.Text = "Sample:"
        '
        'chkDateTimeFormat
        '
        Me.chkDateTimeFormat.AutoSize = True
        Me.chkDateTimeFormat.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDateTimeFormat.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDateTimeFormat.Location = New System.Drawing.Point(16, 115)
        Me.chkDateTimeFormat.Name = "chkDateTimeFormat"
        Me.chkDateTimeFormat.Size = New System.Drawing.Size(119, 17)
        Me.chkDateTimeFormat.TabIndex = 9
        Me.chkDateTimeFormat.Text = "Date/Time Format:"
        Me.chkDateTimeFormat.UseVisualStyleBackColor = True
        '
        'chkCombineDateTime
        '
        Me.chkCombineDateTime.AutoSize = True
        Me.chkCombineDateTime.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCombineDateTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkCombineDateTime.Location = New System.Drawing.Point(252, 138)
        Me.chkCombineDateTime.Name = "chkCombineDateTime"
        Me.chkCombineDateTime.Size = New System.Drawing.Size(163, 17)
        Me.chkCombineDateTime.TabIndex = 14
        Me.chkCombineDateTime.Text = "Date/Time in same column."
        Me.chkCombineDateTime.UseVisualStyleBackColor = True
        '
        'cboTimeFormat
        '
        Me.cboTimeFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTimeFormat.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboTimeFormat.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cboTimeFormat.FormattingEnabled = True
        Me.cboTimeFormat.Location = New System.Drawing.Point(247, 113)
        Me.cboTimeFormat.Name = "cboTimeFormat"
        Me.cboTimeFormat.Size = New System.Drawing.Size(100, 21)
        Me.cboTimeFormat.TabIndex = 11
        '
        'cboDateFormat
        '
        Me.cboDateFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDateFormat.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDateFormat.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cboDateFormat.FormattingEnabled = True
        Me.cboDateFormat.Location = New System.Drawing.Point(141, 113)
        Me.cboDateFormat.Name = "cboDateFormat"
        Me.cboDateFormat.Size = New System.Drawing.Size(100, 21)
        Me.cboDateFormat.TabIndex = 10
        '
        'nudLastRow
        '
        Me.nudLastRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudLastRow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.nudLastRow.Location = New System.Drawing.Point(141, 85)
        Me.nudLastRow.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.nudLastRow.Name = "nudLastRow"
        Me.nudLastRow.Size = New System.Drawing.Size(75, 22)
        Me.nudLastRow.TabIndex = 8
        '
        'lblFirstRow
        '
        Me.lblFirstRow.AutoSize = True
        Me.lblFirstRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFirstRow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFirstRow.Location = New System.Drawing.Point(13, 59)
        Me.lblFirstRow.Name = "lblFirstRow"
        Me.lblFirstRow.Size = New System.Drawing.Size(110, 13)
        Me.lblFirstRow.TabIndex = 4
        Me.lblFirstRow.Text = "First Row To Import:"
        '
        'lblLastRow
        '
        Me.lblLastRow.AutoSize = True
        Me.lblLastRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLastRow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastRow.Location = New System.Drawing.Point(13, 86)
        Me.lblLastRow.Name = "lblLastRow"
        Me.lblLastRow.Size = New System.Drawing.Size(108, 13)
        Me.lblLastRow.TabIndex = 7
        Me.lblLastRow.Text = "Last Row To Import:"
        '
        'cboDecimalSymbol
        '
        Me.cboDecimalSymbol.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDecimalSymbol.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cboDecimalSymbol.FormattingEnabled = True
        Me.cboDecimalSymbol.Location = New System.Drawing.Point(317, 30)
        Me.cboDecimalSymbol.Name = "cboDecimalSymbol"
        Me.cboDecimalSymbol.Size = New System.Drawing.Size(75, 21)
        Me.cboDecimalSymbol.TabIndex = 3
        '
        'nudFirstRow
        '
        Me.nudFirstRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudFirstRow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.nudFirstRow.Location = New System.Drawing.Point(141, 57)
        Me.nudFirstRow.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.nudFirstRow.Name = "nudFirstRow"
        Me.nudFirstRow.Size = New System.Drawing.Size(75, 22)
        Me.nudFirstRow.TabIndex = 5
        '
        'lblColumnDelimiter
        '
        Me.lblColumnDelimiter.AutoSize = True
        Me.lblColumnDelimiter.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColumnDelimiter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblColumnDelimiter.Location = New System.Drawing.Point(14, 33)
        Me.lblColumnDelimiter.Name = "lblColumnDelimiter"
        Me.lblColumnDelimiter.Size = New System.Drawing.Size(99, 13)
        Me.lblColumnDelimiter.TabIndex = 0
        Me.lblColumnDelimiter.Text = "Column Delimiter:"
        '
        'chkFirstRowHeaders
        '
        Me.chkFirstRowHeaders.AutoSize = True
        Me.chkFirstRowHeaders.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFirstRowHeaders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkFirstRowHeaders.Location = New System.Drawing.Point(225, 58)
        Me.chkFirstRowHeaders.Name = "chkFirstRowHeaders"
        Me.chkFirstRowHeaders.Size = New System.Drawing.Size(172, 17)
        Me.chkFirstRowHeaders.TabIndex = 6
        Me.chkFirstRowHeaders.Text = "First row has column names."
        Me.chkFirstRowHeaders.UseVisualStyleBackColor = True
        '
        'lblDecimalSymbol
        '
        Me.lblDecimalSymbol.AutoSize = True
        Me.lblDecimalSymbol.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDecimalSymbol.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDecimalSymbol.Location = New System.Drawing.Point(221, 33)
        Me.lblDecimalSymbol.Name = "lblDecimalSymbol"
        Me.lblDecimalSymbol.Size = New System.Drawing.Size(90, 13)
        Me.lblDecimalSymbol.TabIndex = 2
        Me.lblDecimalSymbol.Text = "Decimal Symbol:"
        '
        'cboColumnDelimiter
        '
        Me.cboColumnDelimiter.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboColumnDelimiter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cboColumnDelimiter.FormattingEnabled = True
        Me.cboColumnDelimiter.Location = New System.Drawing.Point(141, 30)
        Me.cboColumnDelimiter.Name = "cboColumnDelimiter"
        Me.cboColumnDelimiter.Size = New System.Drawing.Size(75, 21)
        Me.cboColumnDelimiter.TabIndex = 1
        '
        'chkFileLocationCurrent
        '
        Me.chkFileLocationCurrent.AutoSize = True
        Me.chkFileLocationCurrent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFileLocationCurrent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkFileLocationCurrent.Location = New System.Drawing.Point(53, 55)
        Me.chkFileLocationCurrent.Name = "chkFileLocationCurrent"
        Me.chkFileLocationCurrent.Size = New System.Drawing.Size(173, 17)
        Me.chkFileLocationCurrent.TabIndex = 2
        Me.chkFileLocationCurrent.Text = "Use current Excel worksheet."
        Me.chkFileLocationCurrent.UseVisualStyleBackColor = True
        Me.chkFileLocationCurrent.Visible = False
        '
        'txtFileLocation
        '
        Me.txtFileLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFileLocation.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFileLocation.Location = New System.Drawing.Point(53, 26)
        Me.txtFileLocation.Name = "txtFileLocation"
        Me.txtFileLocation.Size = New System.Drawing.Size(373, 22)
        Me.txtFileLocation.TabIndex = 0
        '
        'btnFileSelection
        '
        Me.btnFileSelection.Image = Global.My.Resources.Resources.grayNew
        Me.btnFileSelection.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnFileSelection.Location = New System.Drawing.Point(6, 25)
        Me.btnFileSelection.Name = "btnFileSelection"
        Me.btnFileSelection.Size = New System.Drawing.Size(40, 32)
        Me.btnFileSelection.TabIndex = 1
        Me.btnFileSelection.UseVisualStyleBackColor = True
        '
        'grpDatabaseImport
        '
        Me.grpDatabaseImport.Controls.Add(Me.chkAlternateServer)
        Me.grpDatabaseImport.Controls.Add(Me.cboTableName)
        Me.grpDatabaseImport.Controls.Add(Me.lblTableName)
        Me.grpDatabaseImport.Controls.Add(Me.cboDatabaseName)
        Me.grpDatabaseImport.Controls.Add(Me.lblDatabaseName)
        Me.grpDatabaseImport.Controls.Add(Me.grpServer)
        Me.grpDatabaseImport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDatabaseImport.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDatabaseImport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDatabaseImport.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDatabaseImport.Location = New System.Drawing.Point(0, 0)
        Me.grpDatabaseImport.Name = "grpDatabaseImport"
        Me.grpDatabaseImport.Size = New System.Drawing.Size(433, 252)
        Me.grpDatabaseImport.TabIndex = 0
        Me.grpDatabaseImport.TabStop = False
        Me.grpDatabaseImport.Text = "2. Which database table should be imported?"
        Me.grpDatabaseImport.Text2 = ""
        '
        'chkAlternateServer
        '
        Me.chkAlternateServer.AutoSize = True
        Me.chkAlternateServer.BackColor = System.Drawing.Color.Transparent
        Me.chkAlternateServer.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAlternateServer.Location = New System.Drawing.Point(9, 90)
        Me.chkAlternateServer.Name = "chkAlternateServer"
        Me.chkAlternateServer.Size = New System.Drawing.Size(256, 17)
        Me.chkAlternateServer.TabIndex = 0
        Me.chkAlternateServer.Text = "Data is on a different SQL Server installation."
        Me.chkAlternateServer.UseVisualStyleBackColor = False
        '
        'cboTableName
        '
        Me.cboTableName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboTableName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTableName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboTableName.FormattingEnabled = True
        Me.cboTableName.Location = New System.Drawing.Point(102, 53)
        Me.cboTableName.Name = "cboTableName"
        Me.cboTableName.Size = New System.Drawing.Size(325, 21)
        Me.cboTableName.TabIndex = 1
        '
        'lblTableName
        '
        Me.lblTableName.AutoSize = True
        Me.lblTableName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTableName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTableName.Location = New System.Drawing.Point(6, 56)
        Me.lblTableName.Name = "lblTableName"
        Me.lblTableName.Size = New System.Drawing.Size(69, 13)
        Me.lblTableName.TabIndex = 2
        Me.lblTableName.Text = "Table Name:"
        '
        'cboDatabaseName
        '
        Me.cboDatabaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDatabaseName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDatabaseName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDatabaseName.FormattingEnabled = True
        Me.cboDatabaseName.Location = New System.Drawing.Point(102, 26)
        Me.cboDatabaseName.Name = "cboDatabaseName"
        Me.cboDatabaseName.Size = New System.Drawing.Size(325, 21)
        Me.cboDatabaseName.TabIndex = 0
        '
        'lblDatabaseName
        '
        Me.lblDatabaseName.AutoSize = True
        Me.lblDatabaseName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatabaseName.Location = New System.Drawing.Point(6, 28)
        Me.lblDatabaseName.Name = "lblDatabaseName"
        Me.lblDatabaseName.Size = New System.Drawing.Size(90, 13)
        Me.lblDatabaseName.TabIndex = 0
        Me.lblDatabaseName.Text = "Database Name:"
        '
        'grpServer
        '
        Me.grpServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpServer.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpServer.Controls.Add(Me.lblDatabaseServer)
        Me.grpServer.Controls.Add(Me.cboDatabaseServer)
        Me.grpServer.Controls.Add(Me.btnLocateServers)
        Me.grpServer.Controls.Add(Me.grpAuthentication)
        Me.grpServer.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpServer.ForeColor2 = System.Drawing.Color.Empty
        Me.grpServer.Location = New System.Drawing.Point(6, 113)
        Me.grpServer.Name = "grpServer"
        Me.grpServer.Size = New System.Drawing.Size(421, 133)
        Me.grpServer.TabIndex = 1
        Me.grpServer.TabStop = False
        Me.grpServer.Text2 = ""
        '
        'lblDatabaseServer
        '
        Me.lblDatabaseServer.AutoSize = True
        Me.lblDatabaseServer.Location = New System.Drawing.Point(6, 10)
        Me.lblDatabaseServer.Name = "lblDatabaseServer"
        Me.lblDatabaseServer.Size = New System.Drawing.Size(92, 13)
        Me.lblDatabaseServer.TabIndex = 1
        Me.lblDatabaseServer.Text = "Database Server:"
        '
        'cboDatabaseServer
        '
        Me.cboDatabaseServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDatabaseServer.FormattingEnabled = True
        Me.cboDatabaseServer.Location = New System.Drawing.Point(111, 7)
        Me.cboDatabaseServer.Name = "cboDatabaseServer"
        Me.cboDatabaseServer.Size = New System.Drawing.Size(183, 21)
        Me.cboDatabaseServer.TabIndex = 1
        '
        'btnLocateServers
        '
        Me.btnLocateServers.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLocateServers.Location = New System.Drawing.Point(300, 6)
        Me.btnLocateServers.Name = "btnLocateServers"
        Me.btnLocateServers.Size = New System.Drawing.Size(115, 23)
        Me.btnLocateServers.TabIndex = 2
        Me.btnLocateServers.Text = "Locate Servers"
        Me.btnLocateServers.UseVisualStyleBackColor = True
        '
        'grpAuthentication
        '
        Me.grpAuthentication.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpAuthentication.Controls.Add(Me.txtPassword)
        Me.grpAuthentication.Controls.Add(Me.txtLogin)
        Me.grpAuthentication.Controls.Add(Me.cboAuthentication)
        Me.grpAuthentication.Controls.Add(Me.lblPassword)
        Me.grpAuthentication.Controls.Add(Me.lblLogin)
        Me.grpAuthentication.Controls.Add(Me.lblAuthentication)
        Me.grpAuthentication.ForeColor2 = System.Drawing.Color.Empty
        Me.grpAuthentication.Location = New System.Drawing.Point(6, 36)
        Me.grpAuthentication.Name = "grpAuthentication"
        Me.grpAuthentication.Size = New System.Drawing.Size(408, 92)
        Me.grpAuthentication.TabIndex = 4
        Me.grpAuthentication.TabStop = False
        Me.grpAuthentication.Text2 = ""
        '
        'txtPassword
        '
        Me.txtPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPassword.Location = New System.Drawing.Point(104, 61)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(298, 22)
        Me.txtPassword.TabIndex = 4
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'txtLogin
        '
        Me.txtLogin.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogin.Location = New System.Drawing.Point(104, 35)
        Me.txtLogin.Name = "txtLogin"
        Me.txtLogin.Size = New System.Drawing.Size(298, 22)
        Me.txtLogin.TabIndex = 3
        '
        'cboAuthentication
        '
        Me.cboAuthentication.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAuthentication.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAuthentication.FormattingEnabled = True
        Me.cboAuthentication.Location = New System.Drawing.Point(104, 8)
        Me.cboAuthentication.Name = "cboAuthentication"
        Me.cboAuthentication.Size = New System.Drawing.Size(298, 21)
        Me.cboAuthentication.TabIndex = 1
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(6, 69)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(59, 13)
        Me.lblPassword.TabIndex = 5
        Me.lblPassword.Text = "Password:"
        '
        'lblLogin
        '
        Me.lblLogin.AutoSize = True
        Me.lblLogin.Location = New System.Drawing.Point(6, 38)
        Me.lblLogin.Name = "lblLogin"
        Me.lblLogin.Size = New System.Drawing.Size(39, 13)
        Me.lblLogin.TabIndex = 2
        Me.lblLogin.Text = "Login:"
        '
        'lblAuthentication
        '
        Me.lblAuthentication.AutoSize = True
        Me.lblAuthentication.Location = New System.Drawing.Point(6, 11)
        Me.lblAuthentication.Name = "lblAuthentication"
        Me.lblAuthentication.Size = New System.Drawing.Size(87, 13)
        Me.lblAuthentication.TabIndex = 0
        Me.lblAuthentication.Text = "Authentication:"
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.grpDataView)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(760, 190)
        Me.pnlBottom.TabIndex = 0
        '
        'grpDataView
        '
        Me.grpDataView.Controls.Add(Me.prgLoadData)
        Me.grpDataView.Controls.Add(Me.Panel1)
        Me.grpDataView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDataView.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDataView.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDataView.ForeColor2 = System.Drawing.Color.Empty
        Me.grpDataView.Location = New System.Drawing.Point(0, 0)
        Me.grpDataView.Margin = New System.Windows.Forms.Padding(0)
        Me.grpDataView.Name = "grpDataView"
        Me.grpDataView.Padding = New System.Windows.Forms.Padding(0)
        Me.grpDataView.Size = New System.Drawing.Size(760, 190)
        Me.grpDataView.TabIndex = 0
        Me.grpDataView.TabStop = False
        Me.grpDataView.Text = "3. Inspect the data to be imported."
        Me.grpDataView.Text2 = ""
        '
        'prgLoadData
        '
        Me.prgLoadData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prgLoadData.Location = New System.Drawing.Point(566, 2)
        Me.prgLoadData.Name = "prgLoadData"
        Me.prgLoadData.Size = New System.Drawing.Size(191, 15)
        Me.prgLoadData.Step = 1
        Me.prgLoadData.TabIndex = 0
        Me.prgLoadData.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.dgvDataTable)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Panel1.Location = New System.Drawing.Point(0, 18)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(760, 172)
        Me.Panel1.TabIndex = 0
        '
        'dgvDataTable
        '
        Me.dgvDataTable.AllowUserToAddRows = False
        Me.dgvDataTable.AllowUserToDeleteRows = False
        Me.dgvDataTable.AllowUserToResizeRows = False
        Me.dgvDataTable.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvDataTable.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDataTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDataTable.EnableHeadersVisualStyles = False
        Me.dgvDataTable.Location = New System.Drawing.Point(0, 0)
        Me.dgvDataTable.MultiSelect = False
        Me.dgvDataTable.Name = "dgvDataTable"
        Me.dgvDataTable.ReadOnly = True
        Me.dgvDataTable.RowHeadersVisible = False
        Me.dgvDataTable.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvDataTable.Size = New System.Drawing.Size(760, 172)
        Me.dgvDataTable.TabIndex = 0
        '
        'chkDataIsSequential
        '
        Me.chkDataIsSequential.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkDataIsSequential.AutoSize = True
        Me.chkDataIsSequential.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDataIsSequential.Location = New System.Drawing.Point(7, 452)
        Me.chkDataIsSequential.Name = "chkDataIsSequential"
        Me.chkDataIsSequential.Size = New System.Drawing.Size(482, 17)
        Me.chkDataIsSequential.TabIndex = 0
        Me.chkDataIsSequential.Text = "Check here if this data is ordered sequentially and relationships may exist betwe" & _
    "en rows."
        Me.chkDataIsSequential.UseVisualStyleBackColor = True
        '
        'txtDataName
        '
        Me.txtDataName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDataName.Location = New System.Drawing.Point(90, 475)
        Me.txtDataName.Name = "txtDataName"
        Me.txtDataName.Size = New System.Drawing.Size(470, 22)
        Me.txtDataName.TabIndex = 2
        '
        'lblDataName
        '
        Me.lblDataName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDataName.AutoSize = True
        Me.lblDataName.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDataName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDataName.Location = New System.Drawing.Point(3, 476)
        Me.lblDataName.Name = "lblDataName"
        Me.lblDataName.Size = New System.Drawing.Size(81, 19)
        Me.lblDataName.TabIndex = 1
        Me.lblDataName.Text = "Data Name:"
        '
        'btnImportData
        '
        Me.btnImportData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportData.Location = New System.Drawing.Point(566, 474)
        Me.btnImportData.Name = "btnImportData"
        Me.btnImportData.Size = New System.Drawing.Size(110, 23)
        Me.btnImportData.TabIndex = 3
        Me.btnImportData.Text = "Import Data"
        Me.btnImportData.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(682, 474)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ctlDPPanel_ImportData
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.sptFull)
        Me.Controls.Add(Me.chkDataIsSequential)
        Me.Controls.Add(Me.txtDataName)
        Me.Controls.Add(Me.lblDataName)
        Me.Controls.Add(Me.btnImportData)
        Me.Controls.Add(Me.btnCancel)
        Me.Name = "ctlDPPanel_ImportData"
        Me.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.Controls.SetChildIndex(Me.btnImportData, 0)
        Me.Controls.SetChildIndex(Me.lblDataName, 0)
        Me.Controls.SetChildIndex(Me.txtDataName, 0)
        Me.Controls.SetChildIndex(Me.chkDataIsSequential, 0)
        Me.Controls.SetChildIndex(Me.sptFull, 0)
        Me.sptFull.Panel1.ResumeLayout(False)
        Me.sptFull.Panel2.ResumeLayout(False)
        CType(Me.sptFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptFull.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.sptTopMain.Panel1.ResumeLayout(False)
        Me.sptTopMain.Panel2.ResumeLayout(False)
        CType(Me.sptTopMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sptTopMain.ResumeLayout(False)
        Me.pnlTopLeft.ResumeLayout(False)
        Me.grpDataType.ResumeLayout(False)
        Me.grpDataType.PerformLayout()
        Me.pnlTopRight.ResumeLayout(False)
        Me.grpFileImport.ResumeLayout(False)
        Me.grpFileImport.PerformLayout()
        Me.grpFormat.ResumeLayout(False)
        Me.grpFormat.PerformLayout()
        CType(Me.nudLastRow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudFirstRow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDatabaseImport.ResumeLayout(False)
        Me.grpDatabaseImport.PerformLayout()
        Me.grpServer.ResumeLayout(False)
        Me.grpServer.PerformLayout()
        Me.grpAuthentication.ResumeLayout(False)
        Me.grpAuthentication.PerformLayout()
        Me.pnlBottom.ResumeLayout(False)
        Me.grpDataView.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.dgvDataTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
