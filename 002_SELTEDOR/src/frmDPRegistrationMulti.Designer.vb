<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDPRegistrationMulti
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDPRegistrationMulti))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.grpClose = New ctlDPGroupBox()
        Me.nudSelectVariableNumber = New System.Windows.Forms.NumericUpDown()
        Me.rdoSelectZero = New System.Windows.Forms.RadioButton()
        Me.rdoSelectVariable = New System.Windows.Forms.RadioButton()
        Me.rdoSelectMaximum = New System.Windows.Forms.RadioButton()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblMinimumNotAvailable = New System.Windows.Forms.Label()
        Me.grpClose.SuspendLayout()
        CType(Me.nudSelectVariableNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(322, 166)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(241, 166)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'grpClose
        '
        Me.grpClose.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpClose.Controls.Add(Me.nudSelectVariableNumber)
        Me.grpClose.Controls.Add(Me.rdoSelectZero)
        Me.grpClose.Controls.Add(Me.rdoSelectVariable)
        Me.grpClose.Controls.Add(Me.rdoSelectMaximum)
        Me.grpClose.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpClose.ForeColor2 = System.Drawing.Color.Empty
        Me.grpClose.Location = New System.Drawing.Point(12, 44)
        Me.grpClose.Name = "grpClose"
        Me.grpClose.Size = New System.Drawing.Size(385, 111)
        Me.grpClose.TabIndex = 0
        Me.grpClose.TabStop = False
        Me.grpClose.Text = "How many processors should be activated on this computer?"
        Me.grpClose.Text2 = ""
        '
        'nudSelectVariableNumber
        '
        Me.nudSelectVariableNumber.Location = New System.Drawing.Point(273, 53)
        Me.nudSelectVariableNumber.Name = "nudSelectVariableNumber"
        Me.nudSelectVariableNumber.Size = New System.Drawing.Size(47, 23)
        Me.nudSelectVariableNumber.TabIndex = 3
        '
        'rdoSelectZero
        '
        Me.rdoSelectZero.AutoSize = True
        Me.rdoSelectZero.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoSelectZero.Location = New System.Drawing.Point(60, 78)
        Me.rdoSelectZero.Name = "rdoSelectZero"
        Me.rdoSelectZero.Size = New System.Drawing.Size(241, 17)
        Me.rdoSelectZero.TabIndex = 2
        Me.rdoSelectZero.Text = "Release all processors from this computer."
        Me.rdoSelectZero.UseVisualStyleBackColor = True
        '
        'rdoSelectVariable
        '
        Me.rdoSelectVariable.AutoSize = True
        Me.rdoSelectVariable.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoSelectVariable.Location = New System.Drawing.Point(60, 54)
        Me.rdoSelectVariable.Name = "rdoSelectVariable"
        Me.rdoSelectVariable.Size = New System.Drawing.Size(207, 17)
        Me.rdoSelectVariable.TabIndex = 1
        Me.rdoSelectVariable.Text = "Use reduced number of processors:"
        Me.rdoSelectVariable.UseVisualStyleBackColor = True
        '
        'rdoSelectMaximum
        '
        Me.rdoSelectMaximum.AutoSize = True
        Me.rdoSelectMaximum.Checked = True
        Me.rdoSelectMaximum.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoSelectMaximum.Location = New System.Drawing.Point(60, 30)
        Me.rdoSelectMaximum.Name = "rdoSelectMaximum"
        Me.rdoSelectMaximum.Size = New System.Drawing.Size(261, 17)
        Me.rdoSelectMaximum.TabIndex = 0
        Me.rdoSelectMaximum.TabStop = True
        Me.rdoSelectMaximum.Text = "Use maximum number of processors available."
        Me.rdoSelectMaximum.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(12, 5)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(385, 30)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Select Processors to Activate"
        '
        'lblMinimumNotAvailable
        '
        Me.lblMinimumNotAvailable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMinimumNotAvailable.AutoSize = True
        Me.lblMinimumNotAvailable.ForeColor = System.Drawing.Color.Red
        Me.lblMinimumNotAvailable.Location = New System.Drawing.Point(12, 171)
        Me.lblMinimumNotAvailable.Name = "lblMinimumNotAvailable"
        Me.lblMinimumNotAvailable.Size = New System.Drawing.Size(171, 13)
        Me.lblMinimumNotAvailable.TabIndex = 4
        Me.lblMinimumNotAvailable.Text = "Minimum two licenses required."
        Me.lblMinimumNotAvailable.Visible = False
        '
        'frmDPRegistrationMulti
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(409, 201)
        Me.Controls.Add(Me.lblMinimumNotAvailable)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.grpClose)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDPRegistrationMulti"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NeuroSolutions Infinity"
        Me.TopMost = True
        Me.grpClose.ResumeLayout(False)
        Me.grpClose.PerformLayout()
        CType(Me.nudSelectVariableNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents grpClose As ctlDPGroupBox
    Friend WithEvents rdoSelectZero As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSelectVariable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSelectMaximum As System.Windows.Forms.RadioButton
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents nudSelectVariableNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMinimumNotAvailable As System.Windows.Forms.Label
End Class
