<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDPExportProduction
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDPExportProduction))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.grpExportSelection = New ctlDPGroupBox()
        Me.lblExportName = New System.Windows.Forms.Label()
        Me.lblDatabaseName = New System.Windows.Forms.Label()
        Me.cboDatabaseName = New System.Windows.Forms.ComboBox()
        Me.txtExportName = New System.Windows.Forms.TextBox()
        Me.btnFileSelection = New System.Windows.Forms.Button()
        Me.rdoDatabase = New System.Windows.Forms.RadioButton()
        Me.rdoCSVFile = New System.Windows.Forms.RadioButton()
        Me.rdoExcel = New System.Windows.Forms.RadioButton()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.chkIncludeInputs = New System.Windows.Forms.CheckBox()
        Me.grpExportSelection.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(394, 149)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnExport
        '
        Me.btnExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExport.Location = New System.Drawing.Point(313, 149)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(75, 23)
        Me.btnExport.TabIndex = 2
        Me.btnExport.Text = "Export"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'grpExportSelection
        '
        Me.grpExportSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grpExportSelection.Controls.Add(Me.lblExportName)
        Me.grpExportSelection.Controls.Add(Me.lblDatabaseName)
        Me.grpExportSelection.Controls.Add(Me.cboDatabaseName)
        Me.grpExportSelection.Controls.Add(Me.txtExportName)
        Me.grpExportSelection.Controls.Add(Me.btnFileSelection)
        Me.grpExportSelection.Controls.Add(Me.rdoDatabase)
        Me.grpExportSelection.Controls.Add(Me.rdoCSVFile)
        Me.grpExportSelection.Controls.Add(Me.rdoExcel)
        Me.grpExportSelection.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpExportSelection.ForeColor2 = System.Drawing.Color.Empty
        Me.grpExportSelection.Location = New System.Drawing.Point(12, 38)
        Me.grpExportSelection.Name = "grpExportSelection"
        Me.grpExportSelection.Size = New System.Drawing.Size(457, 105)
        Me.grpExportSelection.TabIndex = 2
        Me.grpExportSelection.TabStop = False
        Me.grpExportSelection.Text = "Select export location:"
        Me.grpExportSelection.Text2 = ""
        '
        'lblExportName
        '
        Me.lblExportName.AutoSize = True
        Me.lblExportName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportName.Location = New System.Drawing.Point(149, 62)
        Me.lblExportName.Name = "lblExportName"
        Me.lblExportName.Size = New System.Drawing.Size(69, 13)
        Me.lblExportName.TabIndex = 17
        Me.lblExportName.Text = "Table Name:"
        '
        'lblDatabaseName
        '
        Me.lblDatabaseName.AutoSize = True
        Me.lblDatabaseName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseName.Location = New System.Drawing.Point(149, 30)
        Me.lblDatabaseName.Name = "lblDatabaseName"
        Me.lblDatabaseName.Size = New System.Drawing.Size(58, 13)
        Me.lblDatabaseName.TabIndex = 16
        Me.lblDatabaseName.Text = "Database:"
        '
        'cboDatabaseName
        '
        Me.cboDatabaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDatabaseName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDatabaseName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDatabaseName.FormattingEnabled = True
        Me.cboDatabaseName.Location = New System.Drawing.Point(224, 27)
        Me.cboDatabaseName.Name = "cboDatabaseName"
        Me.cboDatabaseName.Size = New System.Drawing.Size(227, 21)
        Me.cboDatabaseName.TabIndex = 15
        '
        'txtExportName
        '
        Me.txtExportName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExportName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExportName.Location = New System.Drawing.Point(224, 59)
        Me.txtExportName.Name = "txtExportName"
        Me.txtExportName.Size = New System.Drawing.Size(181, 22)
        Me.txtExportName.TabIndex = 13
        '
        'btnFileSelection
        '
        Me.btnFileSelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFileSelection.Image = Global.My.Resources.Resources.grayNew
        Me.btnFileSelection.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnFileSelection.Location = New System.Drawing.Point(411, 51)
        Me.btnFileSelection.Name = "btnFileSelection"
        Me.btnFileSelection.Size = New System.Drawing.Size(40, 32)
        Me.btnFileSelection.TabIndex = 14
        Me.btnFileSelection.UseVisualStyleBackColor = True
        '
        'rdoDatabase
        '
        Me.rdoDatabase.AutoSize = True
        Me.rdoDatabase.Checked = True
        Me.rdoDatabase.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoDatabase.Location = New System.Drawing.Point(6, 28)
        Me.rdoDatabase.Name = "rdoDatabase"
        Me.rdoDatabase.Size = New System.Drawing.Size(103, 17)
        Me.rdoDatabase.TabIndex = 2
        Me.rdoDatabase.TabStop = True
        Me.rdoDatabase.Text = "Database Table"
        Me.rdoDatabase.UseVisualStyleBackColor = True
        '
        'rdoCSVFile
        '
        Me.rdoCSVFile.AutoSize = True
        Me.rdoCSVFile.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoCSVFile.Location = New System.Drawing.Point(5, 74)
        Me.rdoCSVFile.Name = "rdoCSVFile"
        Me.rdoCSVFile.Size = New System.Drawing.Size(140, 17)
        Me.rdoCSVFile.TabIndex = 1
        Me.rdoCSVFile.Text = "Comma-Separated File"
        Me.rdoCSVFile.UseVisualStyleBackColor = True
        '
        'rdoExcel
        '
        Me.rdoExcel.AutoSize = True
        Me.rdoExcel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoExcel.Location = New System.Drawing.Point(6, 51)
        Me.rdoExcel.Name = "rdoExcel"
        Me.rdoExcel.Size = New System.Drawing.Size(117, 17)
        Me.rdoExcel.TabIndex = 0
        Me.rdoExcel.Text = "Excel Spreadsheet"
        Me.rdoExcel.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(7, 5)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(229, 30)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Export Production Data"
        '
        'chkIncludeInputs
        '
        Me.chkIncludeInputs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkIncludeInputs.AutoSize = True
        Me.chkIncludeInputs.Checked = True
        Me.chkIncludeInputs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkIncludeInputs.Location = New System.Drawing.Point(18, 153)
        Me.chkIncludeInputs.Name = "chkIncludeInputs"
        Me.chkIncludeInputs.Size = New System.Drawing.Size(206, 17)
        Me.chkIncludeInputs.TabIndex = 4
        Me.chkIncludeInputs.Text = "Include input and calculation data."
        Me.chkIncludeInputs.UseVisualStyleBackColor = True
        '
        'frmDPExportProduction
        '
        Me.AcceptButton = Me.btnExport
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(481, 184)
        Me.Controls.Add(Me.chkIncludeInputs)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.grpExportSelection)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDPExportProduction"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NeuroSolutions Infinity"
        Me.TopMost = True
        Me.grpExportSelection.ResumeLayout(False)
        Me.grpExportSelection.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents grpExportSelection As ctlDPGroupBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents rdoDatabase As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCSVFile As System.Windows.Forms.RadioButton
    Friend WithEvents rdoExcel As System.Windows.Forms.RadioButton
    Friend WithEvents txtExportName As System.Windows.Forms.TextBox
    Friend WithEvents btnFileSelection As System.Windows.Forms.Button
    Friend WithEvents cboDatabaseName As System.Windows.Forms.ComboBox
    Friend WithEvents chkIncludeInputs As System.Windows.Forms.CheckBox
    Friend WithEvents lblExportName As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseName As System.Windows.Forms.Label
End Class
