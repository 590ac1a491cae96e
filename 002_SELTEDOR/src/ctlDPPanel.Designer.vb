<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDPPanel
	Inherits System.Windows.Forms.UserControl

	'UserControl overrides dispose to clean up the component list.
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
		Me.lbl64BitReminder = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'lbl64BitReminder
		'
		Me.lbl64BitReminder.AutoSize = True
		Me.lbl64BitReminder.Font = New System.Drawing.Font("Segoe UI", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lbl64BitReminder.ForeColor = System.Drawing.Color.DarkGray
		Me.lbl64BitReminder.Location = New System.Drawing.Point(510, 488)
		Me.lbl64BitReminder.Name = "lbl64BitReminder"
		Me.lbl64BitReminder.Size = New System.Drawing.Size(247, 12)
		Me.lbl64BitReminder.TabIndex = 0
		Me.lbl64BitReminder.Text = "      If subclasses fail in designer, switch to Debug build."
		Me.lbl64BitReminder.Visible = False
		'
		'ctlDPPanel
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.BackColor = System.Drawing.Color.Transparent
		Me.Controls.Add(Me.lbl64BitReminder)
		Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Name = "ctlDPPanel"
		Me.Size = New System.Drawing.Size(760, 500)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents lbl64BitReminder As System.Windows.Forms.Label

End Class
