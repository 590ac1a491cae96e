<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDPRegistrationNeeded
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDPRegistrationNeeded))
        Me.lblMainDisplay = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnRegister = New System.Windows.Forms.Button()
        Me.btnActivate = New System.Windows.Forms.Button()
        Me.btnPurchase = New System.Windows.Forms.Button()
        Me.btnSupport = New System.Windows.Forms.Button()
        Me.picTitle = New System.Windows.Forms.PictureBox()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.btnClearEvaluation = New System.Windows.Forms.Button()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.btnDebugRun = New System.Windows.Forms.Button()
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblMainDisplay
        '
        Me.lblMainDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMainDisplay.BackColor = System.Drawing.SystemColors.HighlightText
        Me.lblMainDisplay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMainDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMainDisplay.Location = New System.Drawing.Point(12, 69)
        Me.lblMainDisplay.Name = "lblMainDisplay"
        Me.lblMainDisplay.Padding = New System.Windows.Forms.Padding(3)
        Me.lblMainDisplay.Size = New System.Drawing.Size(578, 83)
        Me.lblMainDisplay.TabIndex = 0
        Me.lblMainDisplay.Text = "CaldeNex Infinity: Automatic Data Modeling, Classification, and Prediction S" & _
    "oftware" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This computer is not curre" & _
    "ntly registered. Please select from the following options."
        Me.lblMainDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 15.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(7, 15)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(344, 30)
        Me.lblTitle.TabIndex = 8
        Me.lblTitle.Text = "Welcome to CaldeNex Infinity"
        '
        'btnRegister
        '
        Me.btnRegister.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRegister.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRegister.Location = New System.Drawing.Point(12, 165)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.Size = New System.Drawing.Size(140, 70)
        Me.btnRegister.TabIndex = 12
        Me.btnRegister.Text = "Register" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "For Free Trial"
        Me.btnRegister.UseVisualStyleBackColor = True
        '
        'btnActivate
        '
        Me.btnActivate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnActivate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnActivate.Location = New System.Drawing.Point(158, 165)
        Me.btnActivate.Name = "btnActivate"
        Me.btnActivate.Size = New System.Drawing.Size(140, 70)
        Me.btnActivate.TabIndex = 13
        Me.btnActivate.Text = "Activate License" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "or Free Trial"
        Me.btnActivate.UseVisualStyleBackColor = True
        '
        'btnPurchase
        '
        Me.btnPurchase.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPurchase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPurchase.Location = New System.Drawing.Point(304, 165)
        Me.btnPurchase.Name = "btnPurchase"
        Me.btnPurchase.Size = New System.Drawing.Size(140, 70)
        Me.btnPurchase.TabIndex = 14
        Me.btnPurchase.Text = "Purchase Client" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "or Agent License"
        Me.btnPurchase.UseVisualStyleBackColor = True
        '
        'btnSupport
        '
        Me.btnSupport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSupport.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSupport.Location = New System.Drawing.Point(450, 165)
        Me.btnSupport.Name = "btnSupport"
        Me.btnSupport.Size = New System.Drawing.Size(140, 70)
        Me.btnSupport.TabIndex = 15
        Me.btnSupport.Text = "Contact" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Technical Support"
        Me.btnSupport.UseVisualStyleBackColor = True
        '
        'picTitle
        '
        Me.picTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picTitle.Image = Global.My.Resources.Resources.NSI_Logo_Default
        Me.picTitle.Location = New System.Drawing.Point(390, 3)
        Me.picTitle.Name = "picTitle"
        Me.picTitle.Size = New System.Drawing.Size(200, 51)
        Me.picTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picTitle.TabIndex = 6
        Me.picTitle.TabStop = False
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnExit.FlatAppearance.BorderSize = 0
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.Image = Global.My.Resources.Resources.ChromeX
        Me.btnExit.Location = New System.Drawing.Point(589, 245)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(12, 12)
        Me.btnExit.TabIndex = 16
        Me.btnExit.UseVisualStyleBackColor = True
        Me.btnExit.Visible = False
        '
        'btnClearEvaluation
        '
        Me.btnClearEvaluation.Location = New System.Drawing.Point(450, 236)
        Me.btnClearEvaluation.Name = "btnClearEvaluation"
        Me.btnClearEvaluation.Size = New System.Drawing.Size(140, 23)
        Me.btnClearEvaluation.TabIndex = 17
        Me.btnClearEvaluation.Text = "NDMode: Clear Eval"
        Me.btnClearEvaluation.UseVisualStyleBackColor = True
        Me.btnClearEvaluation.Visible = False
        '
        'lblVersion
        '
        Me.lblVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVersion.AutoSize = True
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Location = New System.Drawing.Point(12, 241)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(42, 13)
        Me.lblVersion.TabIndex = 18
        Me.lblVersion.Text = "Version"
        Me.lblVersion.Visible = False
        '
        'btnDebugRun
        '
        Me.btnDebugRun.Location = New System.Drawing.Point(304, 236)
        Me.btnDebugRun.Name = "btnDebugRun"
        Me.btnDebugRun.Size = New System.Drawing.Size(140, 23)
        Me.btnDebugRun.TabIndex = 19
        Me.btnDebugRun.Text = "DEBUG: Run Licensed"
        Me.btnDebugRun.UseVisualStyleBackColor = True
        Me.btnDebugRun.Visible = False
        '
        'frmDPRegistrationNeeded
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.CancelButton = Me.btnExit
        Me.ClientSize = New System.Drawing.Size(602, 259)
        Me.Controls.Add(Me.btnDebugRun)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.btnSupport)
        Me.Controls.Add(Me.btnPurchase)
        Me.Controls.Add(Me.btnActivate)
        Me.Controls.Add(Me.btnRegister)
        Me.Controls.Add(Me.lblMainDisplay)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.picTitle)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnClearEvaluation)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDPRegistrationNeeded"
        Me.Text = "CaldeNex Infinity"
        Me.TopMost = True
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picTitle As System.Windows.Forms.PictureBox
    Friend WithEvents lblMainDisplay As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents btnActivate As System.Windows.Forms.Button
    Friend WithEvents btnPurchase As System.Windows.Forms.Button
    Friend WithEvents btnSupport As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents btnClearEvaluation As System.Windows.Forms.Button
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents btnDebugRun As System.Windows.Forms.Button
End Class
