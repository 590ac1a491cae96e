<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDPRegistrationSelect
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDPRegistrationSelect))
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblInformation = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.picTitle = New System.Windows.Forms.PictureBox()
        Me.btnPurchase = New System.Windows.Forms.Button()
        Me.lblIssuesEncountered = New System.Windows.Forms.Label()
        Me.btnChangeEmail = New System.Windows.Forms.Button()
        Me.grpClose = New ctlDPGroupBox()
        Me.clbProducts = New System.Windows.Forms.CheckedListBox()
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.lblTitle.Size = New System.Drawing.Size(176, 30)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Select Activations"
        '
        'lblInformation
        '
        Me.lblInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInformation.Location = New System.Drawing.Point(12, 319)
        Me.lblInformation.Name = "lblInformation"
        Me.lblInformation.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblInformation.Size = New System.Drawing.Size(410, 35)
        Me.lblInformation.TabIndex = 2
        Me.lblInformation.Text = "This panel lists all of the licenses associated with your registered email address" & _
            ". " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "It can be used to activate or deactivate these licenses on this c" & _
            "omputer."
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.Location = New System.Drawing.Point(324, 372)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(98, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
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
        'btnPurchase
        '
        Me.btnPurchase.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPurchase.Location = New System.Drawing.Point(12, 372)
        Me.btnPurchase.Name = "btnPurchase"
        Me.btnPurchase.Size = New System.Drawing.Size(180, 23)
        Me.btnPurchase.TabIndex = 10
        Me.btnPurchase.Text = "Purchase Additional Licenses..."
        Me.btnPurchase.UseVisualStyleBackColor = True
        '
        'lblIssuesEncountered
        '
        Me.lblIssuesEncountered.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblIssuesEncountered.AutoSize = True
        Me.lblIssuesEncountered.ForeColor = System.Drawing.Color.Red
        Me.lblIssuesEncountered.Location = New System.Drawing.Point(12, 353)
        Me.lblIssuesEncountered.Name = "lblIssuesEncountered"
        Me.lblIssuesEncountered.Size = New System.Drawing.Size(382, 13)
        Me.lblIssuesEncountered.TabIndex = 11
        Me.lblIssuesEncountered.Text = "Issues were encountered processing your available licenses.  Contact suppport."
        Me.lblIssuesEncountered.Visible = False
        '
        'btnChangeEmail
        '
        Me.btnChangeEmail.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnChangeEmail.Location = New System.Drawing.Point(198, 372)
        Me.btnChangeEmail.Name = "btnChangeEmail"
        Me.btnChangeEmail.Size = New System.Drawing.Size(120, 23)
        Me.btnChangeEmail.TabIndex = 12
        Me.btnChangeEmail.Text = "Change Email..."
        Me.btnChangeEmail.UseVisualStyleBackColor = True
        '
        'grpClose
        '
        Me.grpClose.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpClose.Controls.Add(Me.clbProducts)
        Me.grpClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpClose.ForeColor2 = System.Drawing.Color.Empty
        Me.grpClose.Location = New System.Drawing.Point(12, 58)
        Me.grpClose.Name = "grpClose"
        Me.grpClose.Size = New System.Drawing.Size(410, 258)
        Me.grpClose.TabIndex = 1
        Me.grpClose.TabStop = False
        Me.grpClose.Text = "Select Licenses To Activate On This Computer"
        Me.grpClose.Text2 = ""
        '
        'clbProducts
        '
        Me.clbProducts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clbProducts.CheckOnClick = True
        Me.clbProducts.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.clbProducts.FormattingEnabled = True
        Me.clbProducts.IntegralHeight = False
        Me.clbProducts.Location = New System.Drawing.Point(6, 22)
        Me.clbProducts.Name = "clbProducts"
        Me.clbProducts.Size = New System.Drawing.Size(398, 230)
        Me.clbProducts.TabIndex = 0
        '
        'frmDPRegistrationSelect
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(434, 407)
        Me.Controls.Add(Me.btnChangeEmail)
        Me.Controls.Add(Me.lblIssuesEncountered)
        Me.Controls.Add(Me.btnPurchase)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblInformation)
        Me.Controls.Add(Me.picTitle)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.grpClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDPRegistrationSelect"
        Me.Text = "NeuroSolutions Infinity"
        Me.TopMost = True
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpClose.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents grpClose As ctlDPGroupBox
    Friend WithEvents picTitle As System.Windows.Forms.PictureBox
    Friend WithEvents lblInformation As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents clbProducts As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnPurchase As System.Windows.Forms.Button
    Friend WithEvents lblIssuesEncountered As System.Windows.Forms.Label
    Friend WithEvents btnChangeEmail As System.Windows.Forms.Button
End Class
