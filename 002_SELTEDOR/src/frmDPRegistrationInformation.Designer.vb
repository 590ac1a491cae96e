<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDPRegistrationInformation
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDPRegistrationInformation))
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.picTitle = New System.Windows.Forms.PictureBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.CtlDPGroupBox1 = New ctlDPGroupBox()
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.btnManageRegistration = New System.Windows.Forms.Button()
        Me.grpClose = New ctlDPGroupBox()
        Me.lstLicenses = New System.Windows.Forms.ListBox()
        Me.btnActivateLicenses = New System.Windows.Forms.Button()
        Me.btnPurchase = New System.Windows.Forms.Button()
        Me.lblIssuesEncountered = New System.Windows.Forms.Label()
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CtlDPGroupBox1.SuspendLayout()
        Me.grpClose.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(7, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(202, 30)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Product Registration"
        '
        'picTitle
        '
        Me.picTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picTitle.Image = Global.My.Resources.Resources.NSI_Logo_Default
        Me.picTitle.Location = New System.Drawing.Point(222, 3)
        Me.picTitle.Name = "picTitle"
        Me.picTitle.Size = New System.Drawing.Size(200, 51)
        Me.picTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picTitle.TabIndex = 7
        Me.picTitle.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(322, 331)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "OK"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'CtlDPGroupBox1
        '
        Me.CtlDPGroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlDPGroupBox1.Controls.Add(Me.lblCompany)
        Me.CtlDPGroupBox1.Controls.Add(Me.lblEmail)
        Me.CtlDPGroupBox1.Controls.Add(Me.lblName)
        Me.CtlDPGroupBox1.Controls.Add(Me.btnManageRegistration)
        Me.CtlDPGroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtlDPGroupBox1.ForeColor2 = System.Drawing.Color.Empty
        Me.CtlDPGroupBox1.Location = New System.Drawing.Point(12, 58)
        Me.CtlDPGroupBox1.Name = "CtlDPGroupBox1"
        Me.CtlDPGroupBox1.Size = New System.Drawing.Size(410, 105)
        Me.CtlDPGroupBox1.TabIndex = 8
        Me.CtlDPGroupBox1.TabStop = False
        Me.CtlDPGroupBox1.Text = "This Product is Registered to:"
        Me.CtlDPGroupBox1.Text2 = ""
        '
        'lblCompany
        '
        Me.lblCompany.AutoSize = True
        Me.lblCompany.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompany.Location = New System.Drawing.Point(6, 19)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(57, 15)
        Me.lblCompany.TabIndex = 3
        Me.lblCompany.Text = "company"
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmail.Location = New System.Drawing.Point(6, 53)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(38, 15)
        Me.lblEmail.TabIndex = 2
        Me.lblEmail.Text = "email"
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.Location = New System.Drawing.Point(6, 36)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(39, 15)
        Me.lblName.TabIndex = 1
        Me.lblName.Text = "name"
        '
        'btnManageRegistration
        '
        Me.btnManageRegistration.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnManageRegistration.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnManageRegistration.Location = New System.Drawing.Point(6, 76)
        Me.btnManageRegistration.Name = "btnManageRegistration"
        Me.btnManageRegistration.Size = New System.Drawing.Size(398, 23)
        Me.btnManageRegistration.TabIndex = 0
        Me.btnManageRegistration.Text = "Manage Registration..."
        Me.btnManageRegistration.UseVisualStyleBackColor = True
        '
        'grpClose
        '
        Me.grpClose.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpClose.Controls.Add(Me.lstLicenses)
        Me.grpClose.Controls.Add(Me.btnActivateLicenses)
        Me.grpClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpClose.ForeColor2 = System.Drawing.Color.Empty
        Me.grpClose.Location = New System.Drawing.Point(12, 169)
        Me.grpClose.Name = "grpClose"
        Me.grpClose.Size = New System.Drawing.Size(410, 142)
        Me.grpClose.TabIndex = 1
        Me.grpClose.TabStop = False
        Me.grpClose.Text = "Active Licenses on this Computer:"
        Me.grpClose.Text2 = ""
        '
        'lstLicenses
        '
        Me.lstLicenses.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstLicenses.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstLicenses.FormattingEnabled = True
        Me.lstLicenses.ItemHeight = 15
        Me.lstLicenses.Location = New System.Drawing.Point(6, 22)
        Me.lstLicenses.Name = "lstLicenses"
        Me.lstLicenses.Size = New System.Drawing.Size(398, 79)
        Me.lstLicenses.TabIndex = 2
        '
        'btnActivateLicenses
        '
        Me.btnActivateLicenses.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnActivateLicenses.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnActivateLicenses.Location = New System.Drawing.Point(6, 113)
        Me.btnActivateLicenses.Name = "btnActivateLicenses"
        Me.btnActivateLicenses.Size = New System.Drawing.Size(398, 23)
        Me.btnActivateLicenses.TabIndex = 1
        Me.btnActivateLicenses.Text = "Activate/Deactivate Licenses..."
        Me.btnActivateLicenses.UseVisualStyleBackColor = True
        '
        'btnPurchase
        '
        Me.btnPurchase.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPurchase.Location = New System.Drawing.Point(12, 331)
        Me.btnPurchase.Name = "btnPurchase"
        Me.btnPurchase.Size = New System.Drawing.Size(200, 23)
        Me.btnPurchase.TabIndex = 9
        Me.btnPurchase.Text = "Purchase Additional Licenses..."
        Me.btnPurchase.UseVisualStyleBackColor = True
        '
        'lblIssuesEncountered
        '
        Me.lblIssuesEncountered.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblIssuesEncountered.AutoSize = True
        Me.lblIssuesEncountered.ForeColor = System.Drawing.Color.Red
        Me.lblIssuesEncountered.Location = New System.Drawing.Point(12, 314)
        Me.lblIssuesEncountered.Name = "lblIssuesEncountered"
        Me.lblIssuesEncountered.Size = New System.Drawing.Size(382, 13)
        Me.lblIssuesEncountered.TabIndex = 12
        Me.lblIssuesEncountered.Text = "Issues were encountered processing your available licenses.  Contact suppport."
        Me.lblIssuesEncountered.Visible = False
        '
        'frmDPRegistrationInformation
        '
        Me.AcceptButton = Me.btnCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(434, 366)
        Me.Controls.Add(Me.lblIssuesEncountered)
        Me.Controls.Add(Me.btnPurchase)
        Me.Controls.Add(Me.CtlDPGroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.picTitle)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.grpClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDPRegistrationInformation"
        Me.Text = "NeuroSolutions Infinity"
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CtlDPGroupBox1.ResumeLayout(False)
        Me.CtlDPGroupBox1.PerformLayout()
        Me.grpClose.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents grpClose As ctlDPGroupBox
    Friend WithEvents picTitle As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lstLicenses As System.Windows.Forms.ListBox
    Friend WithEvents btnActivateLicenses As System.Windows.Forms.Button
    Friend WithEvents CtlDPGroupBox1 As ctlDPGroupBox
    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents btnManageRegistration As System.Windows.Forms.Button
    Friend WithEvents btnPurchase As System.Windows.Forms.Button
    Friend WithEvents lblIssuesEncountered As System.Windows.Forms.Label
End Class
