<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDPServerSelect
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDPServerSelect))
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.picTitle = New System.Windows.Forms.PictureBox()
        Me.btnClearEvaluation = New System.Windows.Forms.Button()
        Me.grpServerSelect = New ctlDPGroupBox()
        Me.lblInstallLink = New System.Windows.Forms.Label()
        Me.lblInformation = New System.Windows.Forms.Label()
        Me.grpServerSelection = New ctlDPGroupBox()
        Me.rdoLocalDB = New System.Windows.Forms.RadioButton()
        Me.lblTrialLimitations = New System.Windows.Forms.Label()
        Me.grpAuthentication = New ctlDPGroupBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtLogin = New System.Windows.Forms.TextBox()
        Me.cmbAuthentication = New System.Windows.Forms.ComboBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.lblLogin = New System.Windows.Forms.Label()
        Me.lblAuthentication = New System.Windows.Forms.Label()
        Me.lblDatabase = New System.Windows.Forms.Label()
        Me.rdoRemoteServer = New System.Windows.Forms.RadioButton()
        Me.rdoLocalServer = New System.Windows.Forms.RadioButton()
        Me.cmbServer = New System.Windows.Forms.ComboBox()
        Me.btnLocateServers = New System.Windows.Forms.Button()
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpServerSelect.SuspendLayout()
        Me.grpServerSelection.SuspendLayout()
        Me.grpAuthentication.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnConnect
        '
        Me.btnConnect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConnect.Location = New System.Drawing.Point(347, 431)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(144, 23)
        Me.btnConnect.TabIndex = 5
        Me.btnConnect.Text = "Connect To Database"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(497, 431)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.ForeColor = System.Drawing.Color.Blue
        Me.lblStatus.Location = New System.Drawing.Point(25, 436)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(48, 13)
        Me.lblStatus.TabIndex = 3
        Me.lblStatus.Text = "Status..."
        Me.lblStatus.Visible = False
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(12, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(224, 30)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Select Database Server"
        '
        'picTitle
        '
        Me.picTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picTitle.Image = My.Resources.Resources.NSI_Logo_Default
        Me.picTitle.Location = New System.Drawing.Point(372, 3)
        Me.picTitle.Name = "picTitle"
        Me.picTitle.Size = New System.Drawing.Size(200, 51)
        Me.picTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picTitle.TabIndex = 5
        Me.picTitle.TabStop = False
        '
        'btnClearEvaluation
        '
        Me.btnClearEvaluation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearEvaluation.Location = New System.Drawing.Point(212, 449)
        Me.btnClearEvaluation.Name = "btnClearEvaluation"
        Me.btnClearEvaluation.Size = New System.Drawing.Size(129, 23)
        Me.btnClearEvaluation.TabIndex = 4
        Me.btnClearEvaluation.Text = "NDMode: Clear Eval"
        Me.btnClearEvaluation.UseVisualStyleBackColor = True
        Me.btnClearEvaluation.Visible = False
        '
        'grpServerSelect
        '
        Me.grpServerSelect.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpServerSelect.Controls.Add(Me.lblInstallLink)
        Me.grpServerSelect.Controls.Add(Me.lblInformation)
        Me.grpServerSelect.Controls.Add(Me.grpServerSelection)
        Me.grpServerSelect.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpServerSelect.ForeColor2 = System.Drawing.Color.Empty
        Me.grpServerSelect.Location = New System.Drawing.Point(13, 60)
        Me.grpServerSelect.Name = "grpServerSelect"
        Me.grpServerSelect.Size = New System.Drawing.Size(560, 365)
        Me.grpServerSelect.TabIndex = 1
        Me.grpServerSelect.TabStop = False
        Me.grpServerSelect.Text2 = ""
        '
        'lblInstallLink
        '
        Me.lblInstallLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInstallLink.AutoSize = True
        Me.lblInstallLink.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstallLink.ForeColor = System.Drawing.Color.Blue
        Me.lblInstallLink.Location = New System.Drawing.Point(122, 83)
        Me.lblInstallLink.Name = "lblInstallLink"
        Me.lblInstallLink.Size = New System.Drawing.Size(432, 13)
        Me.lblInstallLink.TabIndex = 4
        Me.lblInstallLink.Text = "Click here for help choosing, installing, and configuring other SQL Server editio" & _
            "ns."
        '
        'lblInformation
        '
        Me.lblInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInformation.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInformation.Location = New System.Drawing.Point(6, 9)
        Me.lblInformation.Name = "lblInformation"
        Me.lblInformation.Size = New System.Drawing.Size(548, 65)
        Me.lblInformation.TabIndex = 2
        Me.lblInformation.Text = resources.GetString("lblInformation.Text")
        '
        'grpServerSelection
        '
        Me.grpServerSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpServerSelection.Controls.Add(Me.rdoLocalDB)
        Me.grpServerSelection.Controls.Add(Me.lblTrialLimitations)
        Me.grpServerSelection.Controls.Add(Me.grpAuthentication)
        Me.grpServerSelection.Controls.Add(Me.lblDatabase)
        Me.grpServerSelection.Controls.Add(Me.rdoRemoteServer)
        Me.grpServerSelection.Controls.Add(Me.rdoLocalServer)
        Me.grpServerSelection.Controls.Add(Me.cmbServer)
        Me.grpServerSelection.Controls.Add(Me.btnLocateServers)
        Me.grpServerSelection.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpServerSelection.ForeColor2 = System.Drawing.Color.Blue
        Me.grpServerSelection.Location = New System.Drawing.Point(6, 111)
        Me.grpServerSelection.Name = "grpServerSelection"
        Me.grpServerSelection.Size = New System.Drawing.Size(548, 248)
        Me.grpServerSelection.TabIndex = 1
        Me.grpServerSelection.TabStop = False
        Me.grpServerSelection.Text = "Select one of the following:"
        Me.grpServerSelection.Text2 = ""
        '
        'rdoLocalDB
        '
        Me.rdoLocalDB.AutoSize = True
        Me.rdoLocalDB.Checked = True
        Me.rdoLocalDB.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoLocalDB.Location = New System.Drawing.Point(6, 24)
        Me.rdoLocalDB.Name = "rdoLocalDB"
        Me.rdoLocalDB.Size = New System.Drawing.Size(455, 19)
        Me.rdoLocalDB.TabIndex = 0
        Me.rdoLocalDB.TabStop = True
        Me.rdoLocalDB.Text = "SQL Server LocalDB - Pre-installed database engine with single computer support."
        Me.rdoLocalDB.UseVisualStyleBackColor = True
        '
        'lblTrialLimitations
        '
        Me.lblTrialLimitations.AutoSize = True
        Me.lblTrialLimitations.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrialLimitations.ForeColor = System.Drawing.Color.DarkRed
        Me.lblTrialLimitations.Location = New System.Drawing.Point(6, 125)
        Me.lblTrialLimitations.Name = "lblTrialLimitations"
        Me.lblTrialLimitations.Size = New System.Drawing.Size(529, 13)
        Me.lblTrialLimitations.TabIndex = 2
        Me.lblTrialLimitations.Text = "Note: Trial version databases are limited to 2 computers and cannot interact with" & _
            " the licensed version."
        '
        'grpAuthentication
        '
        Me.grpAuthentication.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpAuthentication.Controls.Add(Me.txtPassword)
        Me.grpAuthentication.Controls.Add(Me.txtLogin)
        Me.grpAuthentication.Controls.Add(Me.cmbAuthentication)
        Me.grpAuthentication.Controls.Add(Me.lblPassword)
        Me.grpAuthentication.Controls.Add(Me.lblLogin)
        Me.grpAuthentication.Controls.Add(Me.lblAuthentication)
        Me.grpAuthentication.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAuthentication.ForeColor2 = System.Drawing.Color.Empty
        Me.grpAuthentication.Location = New System.Drawing.Point(6, 141)
        Me.grpAuthentication.Name = "grpAuthentication"
        Me.grpAuthentication.Size = New System.Drawing.Size(536, 103)
        Me.grpAuthentication.TabIndex = 6
        Me.grpAuthentication.TabStop = False
        Me.grpAuthentication.Text2 = ""
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(104, 67)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(337, 22)
        Me.txtPassword.TabIndex = 5
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'txtLogin
        '
        Me.txtLogin.Location = New System.Drawing.Point(104, 41)
        Me.txtLogin.Name = "txtLogin"
        Me.txtLogin.Size = New System.Drawing.Size(337, 22)
        Me.txtLogin.TabIndex = 3
        '
        'cmbAuthentication
        '
        Me.cmbAuthentication.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAuthentication.FormattingEnabled = True
        Me.cmbAuthentication.Location = New System.Drawing.Point(104, 14)
        Me.cmbAuthentication.Name = "cmbAuthentication"
        Me.cmbAuthentication.Size = New System.Drawing.Size(337, 21)
        Me.cmbAuthentication.TabIndex = 1
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(6, 75)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(59, 13)
        Me.lblPassword.TabIndex = 4
        Me.lblPassword.Text = "Password:"
        '
        'lblLogin
        '
        Me.lblLogin.AutoSize = True
        Me.lblLogin.Location = New System.Drawing.Point(6, 44)
        Me.lblLogin.Name = "lblLogin"
        Me.lblLogin.Size = New System.Drawing.Size(39, 13)
        Me.lblLogin.TabIndex = 2
        Me.lblLogin.Text = "Login:"
        '
        'lblAuthentication
        '
        Me.lblAuthentication.AutoSize = True
        Me.lblAuthentication.Location = New System.Drawing.Point(6, 17)
        Me.lblAuthentication.Name = "lblAuthentication"
        Me.lblAuthentication.Size = New System.Drawing.Size(87, 13)
        Me.lblAuthentication.TabIndex = 0
        Me.lblAuthentication.Text = "Authentication:"
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabase.Location = New System.Drawing.Point(24, 102)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(93, 15)
        Me.lblDatabase.TabIndex = 3
        Me.lblDatabase.Text = "Database Server:"
        '
        'rdoRemoteServer
        '
        Me.rdoRemoteServer.AutoSize = True
        Me.rdoRemoteServer.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoRemoteServer.Location = New System.Drawing.Point(6, 74)
        Me.rdoRemoteServer.Name = "rdoRemoteServer"
        Me.rdoRemoteServer.Size = New System.Drawing.Size(380, 19)
        Me.rdoRemoteServer.TabIndex = 2
        Me.rdoRemoteServer.Text = "SQL Server Express or another edition on a different local computer."
        Me.rdoRemoteServer.UseVisualStyleBackColor = True
        '
        'rdoLocalServer
        '
        Me.rdoLocalServer.AutoSize = True
        Me.rdoLocalServer.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoLocalServer.Location = New System.Drawing.Point(6, 49)
        Me.rdoLocalServer.Name = "rdoLocalServer"
        Me.rdoLocalServer.Size = New System.Drawing.Size(525, 19)
        Me.rdoLocalServer.TabIndex = 1
        Me.rdoLocalServer.Text = "SQL Server Express or another edition on this computer - Required for multi-compu" & _
            "ter support."
        Me.rdoLocalServer.UseVisualStyleBackColor = True
        '
        'cmbServer
        '
        Me.cmbServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbServer.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbServer.FormattingEnabled = True
        Me.cmbServer.Location = New System.Drawing.Point(123, 99)
        Me.cmbServer.Name = "cmbServer"
        Me.cmbServer.Size = New System.Drawing.Size(298, 23)
        Me.cmbServer.TabIndex = 4
        '
        'btnLocateServers
        '
        Me.btnLocateServers.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLocateServers.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLocateServers.Location = New System.Drawing.Point(427, 99)
        Me.btnLocateServers.Name = "btnLocateServers"
        Me.btnLocateServers.Size = New System.Drawing.Size(115, 23)
        Me.btnLocateServers.TabIndex = 5
        Me.btnLocateServers.Text = "Locate Servers"
        Me.btnLocateServers.UseVisualStyleBackColor = True
        '
        'frmDPServerSelect
        '
        Me.AcceptButton = Me.btnConnect
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(584, 466)
        Me.Controls.Add(Me.grpServerSelect)
        Me.Controls.Add(Me.picTitle)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.btnClearEvaluation)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 248)
        Me.Name = "frmDPServerSelect"
        Me.Text = "CaldeNex Infinity Server Selection"
        Me.TopMost = True
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpServerSelect.ResumeLayout(False)
        Me.grpServerSelect.PerformLayout()
        Me.grpServerSelection.ResumeLayout(False)
        Me.grpServerSelection.PerformLayout()
        Me.grpAuthentication.ResumeLayout(False)
        Me.grpAuthentication.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbServer As System.Windows.Forms.ComboBox
    Friend WithEvents btnLocateServers As System.Windows.Forms.Button
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents picTitle As System.Windows.Forms.PictureBox
    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Friend WithEvents btnClearEvaluation As System.Windows.Forms.Button
    Friend WithEvents grpServerSelection As ctlDPGroupBox
    Friend WithEvents grpAuthentication As ctlDPGroupBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtLogin As System.Windows.Forms.TextBox
    Friend WithEvents cmbAuthentication As System.Windows.Forms.ComboBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblLogin As System.Windows.Forms.Label
    Friend WithEvents lblAuthentication As System.Windows.Forms.Label
    Friend WithEvents rdoRemoteServer As System.Windows.Forms.RadioButton
    Friend WithEvents rdoLocalServer As System.Windows.Forms.RadioButton
    Friend WithEvents lblTrialLimitations As System.Windows.Forms.Label
    Friend WithEvents rdoLocalDB As System.Windows.Forms.RadioButton
    Friend WithEvents grpServerSelect As ctlDPGroupBox
    Friend WithEvents lblInformation As System.Windows.Forms.Label
    Friend WithEvents lblInstallLink As System.Windows.Forms.Label
End Class
