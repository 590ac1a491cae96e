<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDPMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDPMain))
        Me.lblBreadcrumb1 = New System.Windows.Forms.Label()
        Me.lblBreadcrumb2 = New System.Windows.Forms.Label()
        Me.lblBreadcrumb3 = New System.Windows.Forms.Label()
        Me.pnlFrame = New System.Windows.Forms.Panel()
        Me.pnlInfo = New System.Windows.Forms.Panel()
        Me.pbxMascot = New System.Windows.Forms.PictureBox()
        Me.btnCloseInfo = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.pnlMainMenu = New System.Windows.Forms.Panel()
        Me.lstMainMenu = New System.Windows.Forms.ListBox()
        Me.lblMenu = New System.Windows.Forms.Label()
        Me.pnlBreadcrumb1 = New System.Windows.Forms.Panel()
        Me.pnlBreadcrumbSplitter = New System.Windows.Forms.Panel()
        Me.tmrMain = New System.Windows.Forms.Timer(Me.components)
        Me.icnNotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.mnuSystemTray = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.lblGeneralStatus = New System.Windows.Forms.Label()
        Me.pbxLogo = New System.Windows.Forms.PictureBox()
        Me.btnHome = New System.Windows.Forms.Button()
        Me.btnMenu = New System.Windows.Forms.Button()
        Me.pnlInfo.SuspendLayout()
        CType(Me.pbxMascot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMainMenu.SuspendLayout()
        Me.pnlBreadcrumb1.SuspendLayout()
        Me.pnlBreadcrumbSplitter.SuspendLayout()
        CType(Me.pbxLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblBreadcrumb1
        '
        Me.lblBreadcrumb1.AutoSize = True
        Me.lblBreadcrumb1.BackColor = System.Drawing.Color.Transparent
        Me.lblBreadcrumb1.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblBreadcrumb1.Font = New System.Drawing.Font("Segoe UI", 15.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBreadcrumb1.Location = New System.Drawing.Point(0, 0)
        Me.lblBreadcrumb1.Name = "lblBreadcrumb1"
        Me.lblBreadcrumb1.Size = New System.Drawing.Size(136, 30)
        Me.lblBreadcrumb1.TabIndex = 0
        Me.lblBreadcrumb1.Text = "Breadcrumb1"
        Me.lblBreadcrumb1.Visible = False
        '
        'lblBreadcrumb2
        '
        Me.lblBreadcrumb2.AutoSize = True
        Me.lblBreadcrumb2.BackColor = System.Drawing.Color.Transparent
        Me.lblBreadcrumb2.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblBreadcrumb2.Font = New System.Drawing.Font("Segoe UI", 15.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBreadcrumb2.Location = New System.Drawing.Point(0, 0)
        Me.lblBreadcrumb2.Name = "lblBreadcrumb2"
        Me.lblBreadcrumb2.Size = New System.Drawing.Size(136, 30)
        Me.lblBreadcrumb2.TabIndex = 1
        Me.lblBreadcrumb2.Text = "Breadcrumb2"
        Me.lblBreadcrumb2.Visible = False
        '
        'lblBreadcrumb3
        '
        Me.lblBreadcrumb3.AutoSize = True
        Me.lblBreadcrumb3.BackColor = System.Drawing.Color.Transparent
        Me.lblBreadcrumb3.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblBreadcrumb3.Font = New System.Drawing.Font("Segoe UI", 15.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBreadcrumb3.Location = New System.Drawing.Point(136, 0)
        Me.lblBreadcrumb3.Name = "lblBreadcrumb3"
        Me.lblBreadcrumb3.Size = New System.Drawing.Size(136, 30)
        Me.lblBreadcrumb3.TabIndex = 2
        Me.lblBreadcrumb3.Text = "Breadcrumb3"
        Me.lblBreadcrumb3.Visible = False
        '
        'pnlFrame
        '
        Me.pnlFrame.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlFrame.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlFrame.Location = New System.Drawing.Point(12, 55)
        Me.pnlFrame.Name = "pnlFrame"
        Me.pnlFrame.Size = New System.Drawing.Size(760, 495)
        Me.pnlFrame.TabIndex = 8
        '
        'pnlInfo
        '
        Me.pnlInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlInfo.BackColor = System.Drawing.SystemColors.Info
        Me.pnlInfo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pnlInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlInfo.Controls.Add(Me.pbxMascot)
        Me.pnlInfo.Controls.Add(Me.btnCloseInfo)
        Me.pnlInfo.Controls.Add(Me.lblInfo)
        Me.pnlInfo.Location = New System.Drawing.Point(227, 0)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(339, 53)
        Me.pnlInfo.TabIndex = 11
        Me.pnlInfo.Visible = False
        '
        'pbxMascot
        '
        Me.pbxMascot.Image = Global.My.Resources.Resources.Vertical_40i
        Me.pbxMascot.Location = New System.Drawing.Point(3, 6)
        Me.pbxMascot.Name = "pbxMascot"
        Me.pbxMascot.Size = New System.Drawing.Size(24, 40)
        Me.pbxMascot.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbxMascot.TabIndex = 16
        Me.pbxMascot.TabStop = False
        '
        'btnCloseInfo
        '
        Me.btnCloseInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCloseInfo.FlatAppearance.BorderSize = 0
        Me.btnCloseInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCloseInfo.Image = Global.My.Resources.Resources.ChromeX
        Me.btnCloseInfo.Location = New System.Drawing.Point(322, 35)
        Me.btnCloseInfo.Name = "btnCloseInfo"
        Me.btnCloseInfo.Size = New System.Drawing.Size(12, 12)
        Me.btnCloseInfo.TabIndex = 10
        Me.btnCloseInfo.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblInfo.Location = New System.Drawing.Point(33, 3)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(301, 46)
        Me.lblInfo.TabIndex = 17
        Me.lblInfo.Text = "Welcome to NeuroSolutions Infinity!"
        '
        'pnlMainMenu
        '
        Me.pnlMainMenu.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMainMenu.BackColor = System.Drawing.SystemColors.Window
        Me.pnlMainMenu.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlMainMenu.Controls.Add(Me.lstMainMenu)
        Me.pnlMainMenu.Controls.Add(Me.lblMenu)
        Me.pnlMainMenu.Location = New System.Drawing.Point(534, 54)
        Me.pnlMainMenu.MinimumSize = New System.Drawing.Size(250, 400)
        Me.pnlMainMenu.Name = "pnlMainMenu"
        Me.pnlMainMenu.Size = New System.Drawing.Size(250, 470)
        Me.pnlMainMenu.TabIndex = 10
        Me.pnlMainMenu.Visible = False
        '
        'lstMainMenu
        '
        Me.lstMainMenu.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstMainMenu.BackColor = System.Drawing.SystemColors.Window
        Me.lstMainMenu.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstMainMenu.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstMainMenu.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lstMainMenu.FormattingEnabled = True
        Me.lstMainMenu.ItemHeight = 17
        Me.lstMainMenu.Location = New System.Drawing.Point(18, 55)
        Me.lstMainMenu.Name = "lstMainMenu"
        Me.lstMainMenu.Size = New System.Drawing.Size(212, 323)
        Me.lstMainMenu.TabIndex = 1
        '
        'lblMenu
        '
        Me.lblMenu.AutoSize = True
        Me.lblMenu.Font = New System.Drawing.Font("Segoe UI", 15.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMenu.Location = New System.Drawing.Point(3, 2)
        Me.lblMenu.Name = "lblMenu"
        Me.lblMenu.Size = New System.Drawing.Size(67, 30)
        Me.lblMenu.TabIndex = 0
        Me.lblMenu.Text = "Menu"
        '
        'pnlBreadcrumb1
        '
        Me.pnlBreadcrumb1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBreadcrumb1.BackColor = System.Drawing.Color.Transparent
        Me.pnlBreadcrumb1.Controls.Add(Me.pnlBreadcrumbSplitter)
        Me.pnlBreadcrumb1.Controls.Add(Me.lblBreadcrumb1)
        Me.pnlBreadcrumb1.Location = New System.Drawing.Point(57, 11)
        Me.pnlBreadcrumb1.Name = "pnlBreadcrumb1"
        Me.pnlBreadcrumb1.Size = New System.Drawing.Size(622, 42)
        Me.pnlBreadcrumb1.TabIndex = 11
        '
        'pnlBreadcrumbSplitter
        '
        Me.pnlBreadcrumbSplitter.Controls.Add(Me.lblBreadcrumb3)
        Me.pnlBreadcrumbSplitter.Controls.Add(Me.lblBreadcrumb2)
        Me.pnlBreadcrumbSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBreadcrumbSplitter.Location = New System.Drawing.Point(136, 0)
        Me.pnlBreadcrumbSplitter.Name = "pnlBreadcrumbSplitter"
        Me.pnlBreadcrumbSplitter.Size = New System.Drawing.Size(486, 42)
        Me.pnlBreadcrumbSplitter.TabIndex = 1
        '
        'tmrMain
        '
        Me.tmrMain.Interval = 500
        '
        'icnNotifyIcon
        '
        Me.icnNotifyIcon.ContextMenuStrip = Me.mnuSystemTray
        Me.icnNotifyIcon.Icon = CType(resources.GetObject("icnNotifyIcon.Icon"), System.Drawing.Icon)
        Me.icnNotifyIcon.Text = "NeuroSolutions Infinity"
        '
        'mnuSystemTray
        '
        Me.mnuSystemTray.Name = "mnuSystemTray"
        Me.mnuSystemTray.Size = New System.Drawing.Size(61, 4)
        '
        'lblGeneralStatus
        '
        Me.lblGeneralStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblGeneralStatus.AutoSize = True
        Me.lblGeneralStatus.ForeColor = System.Drawing.Color.Blue
        Me.lblGeneralStatus.Location = New System.Drawing.Point(12, 550)
        Me.lblGeneralStatus.Name = "lblGeneralStatus"
        Me.lblGeneralStatus.Size = New System.Drawing.Size(39, 13)
        Me.lblGeneralStatus.TabIndex = 16
        Me.lblGeneralStatus.Text = "Status"
        Me.lblGeneralStatus.Visible = False
        '
        'pbxLogo
        '
        Me.pbxLogo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxLogo.Image = Global.My.Resources.Resources.NSI_Logo_Default
        Me.pbxLogo.Location = New System.Drawing.Point(572, 1)
        Me.pbxLogo.Name = "pbxLogo"
        Me.pbxLogo.Size = New System.Drawing.Size(200, 51)
        Me.pbxLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbxLogo.TabIndex = 15
        Me.pbxLogo.TabStop = False
        '
        'btnHome
        '
        Me.btnHome.BackColor = System.Drawing.Color.Transparent
        Me.btnHome.Image = Global.My.Resources.Resources.grayHome
        Me.btnHome.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHome.Location = New System.Drawing.Point(11, 11)
        Me.btnHome.Name = "btnHome"
        Me.btnHome.Size = New System.Drawing.Size(40, 32)
        Me.btnHome.TabIndex = 0
        Me.btnHome.UseVisualStyleBackColor = False
        '
        'btnMenu
        '
        Me.btnMenu.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMenu.Image = Global.My.Resources.Resources.grayMenuTab3
        Me.btnMenu.Location = New System.Drawing.Point(764, 54)
        Me.btnMenu.Name = "btnMenu"
        Me.btnMenu.Size = New System.Drawing.Size(24, 50)
        Me.btnMenu.TabIndex = 7
        Me.btnMenu.UseVisualStyleBackColor = True
        '
        'frmDPMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.pnlInfo)
        Me.Controls.Add(Me.pbxLogo)
        Me.Controls.Add(Me.pnlBreadcrumb1)
        Me.Controls.Add(Me.btnHome)
        Me.Controls.Add(Me.pnlMainMenu)
        Me.Controls.Add(Me.lblGeneralStatus)
        Me.Controls.Add(Me.btnMenu)
        Me.Controls.Add(Me.pnlFrame)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(800, 600)
        Me.Name = "frmDPMain"
        Me.Text = "NeuroSolutions Infinity"
        Me.pnlInfo.ResumeLayout(False)
        CType(Me.pbxMascot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMainMenu.ResumeLayout(False)
        Me.pnlMainMenu.PerformLayout()
        Me.pnlBreadcrumb1.ResumeLayout(False)
        Me.pnlBreadcrumb1.PerformLayout()
        Me.pnlBreadcrumbSplitter.ResumeLayout(False)
        Me.pnlBreadcrumbSplitter.PerformLayout()
        CType(Me.pbxLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblBreadcrumb1 As System.Windows.Forms.Label
    Friend WithEvents btnHome As System.Windows.Forms.Button
    Friend WithEvents lblBreadcrumb2 As System.Windows.Forms.Label
    Friend WithEvents lblBreadcrumb3 As System.Windows.Forms.Label
    Friend WithEvents btnMenu As System.Windows.Forms.Button
    Friend WithEvents pnlFrame As System.Windows.Forms.Panel
    Friend WithEvents pnlMainMenu As System.Windows.Forms.Panel
    Friend WithEvents lstMainMenu As System.Windows.Forms.ListBox
    Friend WithEvents lblMenu As System.Windows.Forms.Label
    Friend WithEvents pnlBreadcrumb1 As System.Windows.Forms.Panel
    Friend WithEvents tmrMain As System.Windows.Forms.Timer
    Friend WithEvents icnNotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents mnuSystemTray As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents pbxLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblGeneralStatus As System.Windows.Forms.Label
    Friend WithEvents pnlInfo As System.Windows.Forms.Panel
    Friend WithEvents btnCloseInfo As System.Windows.Forms.Button
    Friend WithEvents pbxMascot As System.Windows.Forms.PictureBox
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents pnlBreadcrumbSplitter As System.Windows.Forms.Panel

End Class
