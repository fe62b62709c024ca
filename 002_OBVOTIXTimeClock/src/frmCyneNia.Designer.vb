<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCyneNia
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCyneNia))
        Me.mnuApp = New System.Windows.Forms.MenuStrip
        Me.mnuAppFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppFileSignOff = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppFileExit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppTechnical = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppTechnicalOther = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppTechnicalOtherServerSettings = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppTechnicalOtherCAESettings = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppTechnicalOtherUpdaterSettings = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppTechnicalOtherHTMLPrefs = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppTechnicalOtherGridSettings = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppTechnicalPropagateTables = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppHelpUpdate = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAppHelpAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.fraMenu = New System.Windows.Forms.GroupBox
        Me.SessionInfo = New OBVOTIX.SessionTools.OBVOTIXSessionInfo
        Me.lblClockStatus = New System.Windows.Forms.Label
        Me.img = New System.Windows.Forms.PictureBox
        Me.lblSts = New System.Windows.Forms.Label
        Me.fraTimeClock = New System.Windows.Forms.GroupBox
        Me.cmdClockIn = New System.Windows.Forms.Button
        Me.log = New OBVOTIX.SessionTools.OBVOTIXLogin
        Me.ObvotixMenuManagement1 = New OBVOTIX.SharedModules.OBVOTIXMenuManagement(Me.components)
        Me.mnuApp.SuspendLayout()
        Me.fraMenu.SuspendLayout()
        CType(Me.img, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraTimeClock.SuspendLayout()
        CType(Me.ObvotixMenuManagement1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnuApp
        '
        Me.mnuApp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAppFile, Me.mnuAppTechnical, Me.mnuAppHelp})
        Me.mnuApp.Location = New System.Drawing.Point(0, 0)
        Me.mnuApp.Name = "mnuApp"
        Me.mnuApp.Size = New System.Drawing.Size(533, 24)
        Me.mnuApp.TabIndex = 0
        Me.mnuApp.Text = "mnuApp"
        '
        'mnuAppFile
        '
        Me.mnuAppFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAppFileSignOff, Me.mnuAppFileExit})
        Me.mnuAppFile.Name = "mnuAppFile"
        Me.mnuAppFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuAppFile.Text = "&File"
        '
        'mnuAppFileSignOff
        '
        Me.mnuAppFileSignOff.Name = "mnuAppFileSignOff"
        Me.mnuAppFileSignOff.Size = New System.Drawing.Size(117, 22)
        Me.mnuAppFileSignOff.Text = "Sign &Off"
        '
        'mnuAppFileExit
        '
        Me.mnuAppFileExit.Name = "mnuAppFileExit"
        Me.mnuAppFileExit.Size = New System.Drawing.Size(117, 22)
        Me.mnuAppFileExit.Text = "E&xit"
        '
        'mnuAppTechnical
        '
        Me.mnuAppTechnical.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAppTechnicalOther, Me.mnuAppTechnicalPropagateTables})
        Me.mnuAppTechnical.Name = "mnuAppTechnical"
        Me.mnuAppTechnical.Size = New System.Drawing.Size(70, 20)
        Me.mnuAppTechnical.Text = "&Technical"
        '
        'mnuAppTechnicalOther
        '
        Me.mnuAppTechnicalOther.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAppTechnicalOtherServerSettings, Me.mnuAppTechnicalOtherCAESettings, Me.mnuAppTechnicalOtherUpdaterSettings, Me.mnuAppTechnicalOtherHTMLPrefs, Me.mnuAppTechnicalOtherGridSettings})
        Me.mnuAppTechnicalOther.Name = "mnuAppTechnicalOther"
        Me.mnuAppTechnicalOther.Size = New System.Drawing.Size(165, 22)
        Me.mnuAppTechnicalOther.Text = "&Other"
        '
        'mnuAppTechnicalOtherServerSettings
        '
        Me.mnuAppTechnicalOtherServerSettings.Name = "mnuAppTechnicalOtherServerSettings"
        Me.mnuAppTechnicalOtherServerSettings.Size = New System.Drawing.Size(209, 22)
        Me.mnuAppTechnicalOtherServerSettings.Text = "Server Settings"
        '
        'mnuAppTechnicalOtherCAESettings
        '
        Me.mnuAppTechnicalOtherCAESettings.Enabled = False
        Me.mnuAppTechnicalOtherCAESettings.Name = "mnuAppTechnicalOtherCAESettings"
        Me.mnuAppTechnicalOtherCAESettings.Size = New System.Drawing.Size(209, 22)
        Me.mnuAppTechnicalOtherCAESettings.Text = "CAE Settings"
        '
        'mnuAppTechnicalOtherUpdaterSettings
        '
        Me.mnuAppTechnicalOtherUpdaterSettings.Name = "mnuAppTechnicalOtherUpdaterSettings"
        Me.mnuAppTechnicalOtherUpdaterSettings.Size = New System.Drawing.Size(209, 22)
        Me.mnuAppTechnicalOtherUpdaterSettings.Text = "Updater Settings"
        '
        'mnuAppTechnicalOtherHTMLPrefs
        '
        Me.mnuAppTechnicalOtherHTMLPrefs.Name = "mnuAppTechnicalOtherHTMLPrefs"
        Me.mnuAppTechnicalOtherHTMLPrefs.Size = New System.Drawing.Size(209, 22)
        Me.mnuAppTechnicalOtherHTMLPrefs.Text = "HTML Report Preferences"
        Me.mnuAppTechnicalOtherHTMLPrefs.Visible = False
        '
        'mnuAppTechnicalOtherGridSettings
        '
        Me.mnuAppTechnicalOtherGridSettings.Name = "mnuAppTechnicalOtherGridSettings"
        Me.mnuAppTechnicalOtherGridSettings.Size = New System.Drawing.Size(209, 22)
        Me.mnuAppTechnicalOtherGridSettings.Text = "Grid Display Settings"
        '
        'mnuAppTechnicalPropagateTables
        '
        Me.mnuAppTechnicalPropagateTables.Enabled = False
        Me.mnuAppTechnicalPropagateTables.Name = "mnuAppTechnicalPropagateTables"
        Me.mnuAppTechnicalPropagateTables.Size = New System.Drawing.Size(165, 22)
        Me.mnuAppTechnicalPropagateTables.Text = "Propagate Tables"
        '
        'mnuAppHelp
        '
        Me.mnuAppHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAppHelpUpdate, Me.mnuAppHelpAbout})
        Me.mnuAppHelp.Name = "mnuAppHelp"
        Me.mnuAppHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuAppHelp.Text = "&Help"
        '
        'mnuAppHelpUpdate
        '
        Me.mnuAppHelpUpdate.Name = "mnuAppHelpUpdate"
        Me.mnuAppHelpUpdate.Size = New System.Drawing.Size(224, 22)
        Me.mnuAppHelpUpdate.Text = "PC/JIMS-Time Clock &Update"
        '
        'mnuAppHelpAbout
        '
        Me.mnuAppHelpAbout.Name = "mnuAppHelpAbout"
        Me.mnuAppHelpAbout.Size = New System.Drawing.Size(224, 22)
        Me.mnuAppHelpAbout.Text = "&About PC/JIMS-Time Clock"
        '
        'fraMenu
        '
        Me.fraMenu.Controls.Add(Me.SessionInfo)
        Me.fraMenu.Controls.Add(Me.lblClockStatus)
        Me.fraMenu.Controls.Add(Me.img)
        Me.fraMenu.Controls.Add(Me.lblSts)
        Me.fraMenu.Controls.Add(Me.fraTimeClock)
        Me.fraMenu.Controls.Add(Me.log)
        Me.fraMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraMenu.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.fraMenu.Location = New System.Drawing.Point(0, 24)
        Me.fraMenu.Name = "fraMenu"
        Me.fraMenu.Size = New System.Drawing.Size(533, 549)
        Me.fraMenu.TabIndex = 0
        Me.fraMenu.TabStop = False
        Me.fraMenu.Text = "Talrazo Associates, Limited: Judicial Information Management Systems for Windows"
        '
        'SessionInfo
        '
        Me.SessionInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SessionInfo.Location = New System.Drawing.Point(6, 306)
        Me.SessionInfo.MinimumSize = New System.Drawing.Size(479, 209)
        Me.SessionInfo.Name = "SessionInfo"
        Me.SessionInfo.Size = New System.Drawing.Size(515, 210)
        Me.SessionInfo.TabIndex = 5
        '
        'lblClockStatus
        '
        Me.lblClockStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblClockStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblClockStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblClockStatus.Location = New System.Drawing.Point(3, 280)
        Me.lblClockStatus.Name = "lblClockStatus"
        Me.lblClockStatus.Size = New System.Drawing.Size(521, 23)
        Me.lblClockStatus.TabIndex = 6
        Me.lblClockStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'img
        '
        Me.img.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.img.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.img.Image = CType(resources.GetObject("img.Image"), System.Drawing.Image)
        Me.img.Location = New System.Drawing.Point(6, 19)
        Me.img.Name = "img"
        Me.img.Size = New System.Drawing.Size(258, 258)
        Me.img.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.img.TabIndex = 7
        Me.img.TabStop = False
        '
        'lblSts
        '
        Me.lblSts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSts.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSts.Location = New System.Drawing.Point(12, 519)
        Me.lblSts.Name = "lblSts"
        Me.lblSts.Size = New System.Drawing.Size(509, 21)
        Me.lblSts.TabIndex = 4
        '
        'fraTimeClock
        '
        Me.fraTimeClock.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTimeClock.Controls.Add(Me.cmdClockIn)
        Me.fraTimeClock.Enabled = False
        Me.fraTimeClock.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.fraTimeClock.Location = New System.Drawing.Point(270, 19)
        Me.fraTimeClock.Name = "fraTimeClock"
        Me.fraTimeClock.Size = New System.Drawing.Size(257, 258)
        Me.fraTimeClock.TabIndex = 2
        Me.fraTimeClock.TabStop = False
        Me.fraTimeClock.Text = "Time Clock"
        Me.fraTimeClock.Visible = False
        '
        'cmdClockIn
        '
        Me.cmdClockIn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClockIn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClockIn.Location = New System.Drawing.Point(16, 104)
        Me.cmdClockIn.Name = "cmdClockIn"
        Me.cmdClockIn.Size = New System.Drawing.Size(232, 23)
        Me.cmdClockIn.TabIndex = 3
        Me.cmdClockIn.Text = "Clock In"
        '
        'log
        '
        Me.log.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.log.Database = Nothing
        Me.log.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.log.Location = New System.Drawing.Point(270, 19)
        Me.log.MaxLength = 32767
        Me.log.MinimumSize = New System.Drawing.Size(225, 116)
        Me.log.Name = "log"
        Me.log.Size = New System.Drawing.Size(257, 258)
        Me.log.TabIndex = 1
        '
        'ObvotixMenuManagement1
        '
        Me.ObvotixMenuManagement1.ParentForm = Me
        '
        'frmCyneNia
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(533, 573)
        Me.Controls.Add(Me.fraMenu)
        Me.Controls.Add(Me.mnuApp)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.mnuApp
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(549, 611)
        Me.Name = "frmCyneNia"
        Me.Text = "Time Clock"
        Me.mnuApp.ResumeLayout(False)
        Me.mnuApp.PerformLayout()
        Me.fraMenu.ResumeLayout(False)
        Me.fraMenu.PerformLayout()
        CType(Me.img, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraTimeClock.ResumeLayout(False)
        CType(Me.ObvotixMenuManagement1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mnuApp As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuAppFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppFileSignOff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppTechnical As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppTechnicalOther As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppTechnicalOtherServerSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppTechnicalOtherCAESettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppTechnicalOtherUpdaterSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppTechnicalOtherHTMLPrefs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppTechnicalOtherGridSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppHelpUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAppHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fraMenu As System.Windows.Forms.GroupBox
    Friend WithEvents fraTimeClock As System.Windows.Forms.GroupBox
    Friend WithEvents cmdClockIn As System.Windows.Forms.Button
    Friend WithEvents SessionInfo As OBVOTIX.SessionTools.OBVOTIXSessionInfo
    Friend WithEvents log As OBVOTIX.SessionTools.OBVOTIXLogin
    Friend WithEvents lblClockStatus As System.Windows.Forms.Label
    Friend WithEvents img As System.Windows.Forms.PictureBox
    Friend WithEvents lblSts As System.Windows.Forms.Label
    Friend WithEvents mnuAppTechnicalPropagateTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ObvotixMenuManagement1 As OBVOTIX.SharedModules.OBVOTIXMenuManagement

End Class
