Namespace Forms
Partial Class MainForm
	''' <summary>
	''' Required designer variable.
	''' </summary>
	Private components As System.ComponentModel.IContainer = Nothing

	''' <summary>
	''' Clean up any resources being used.
	''' </summary>
	''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso (components IsNot Nothing) Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	#Region "Windows Form Designer generated code"

	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
		Me.mainMenuStrip = New System.Windows.Forms.MenuStrip()
		Me.fileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.configureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.startSurveillanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.stopSurveillanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
		Me.enrollFromImagesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.enrollFromDirectoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
		Me.exitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.toolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.settingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.watchListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.clearWatchListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.helpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.aboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.label1 = New System.Windows.Forms.Label()
		Me.openFileDialog = New System.Windows.Forms.OpenFileDialog()
		Me.folderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
		Me.toolStrip1 = New System.Windows.Forms.ToolStrip()
		Me.tsbChangeConfiguration = New System.Windows.Forms.ToolStripButton()
		Me.tsbStart = New System.Windows.Forms.ToolStripButton()
		Me.tsbStop = New System.Windows.Forms.ToolStripButton()
		Me.tableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
		Me.btnClear = New System.Windows.Forms.Button()
		Me.buttonAddToWatchList = New System.Windows.Forms.Button()
		Me.splitContainer1 = New System.Windows.Forms.SplitContainer()
		Me.viewGL = New SurveillanceViewGL()
		Me.tableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
		Me.treeView = New SimpleTreeView()
		Me.viewsTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
		Me.view = New SurveillanceView()
		Me.mainMenuStrip.SuspendLayout()
		Me.toolStrip1.SuspendLayout()
		Me.splitContainer1.Panel1.SuspendLayout()
		Me.splitContainer1.Panel2.SuspendLayout()
		Me.splitContainer1.SuspendLayout()
		Me.tableLayoutPanel2.SuspendLayout()
		Me.viewsTableLayoutPanel.SuspendLayout()
		Me.SuspendLayout()
		'
		'mainMenuStrip
		'
		Me.mainMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.fileToolStripMenuItem, Me.toolsToolStripMenuItem, Me.helpToolStripMenuItem})
		Me.mainMenuStrip.Location = New System.Drawing.Point(0, 0)
		Me.mainMenuStrip.Name = "mainMenuStrip"
		Me.mainMenuStrip.Size = New System.Drawing.Size(1129, 24)
		Me.mainMenuStrip.TabIndex = 1
		Me.mainMenuStrip.Text = "Main"
		'
		'fileToolStripMenuItem
		'
		Me.fileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.configureToolStripMenuItem, Me.startSurveillanceToolStripMenuItem, Me.stopSurveillanceToolStripMenuItem, Me.toolStripSeparator3, Me.enrollFromImagesToolStripMenuItem, Me.enrollFromDirectoryToolStripMenuItem, Me.toolStripSeparator2, Me.exitToolStripMenuItem})
		Me.fileToolStripMenuItem.Name = "fileToolStripMenuItem"
		Me.fileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
		Me.fileToolStripMenuItem.Text = "&File"
		'
		'configureToolStripMenuItem
		'
		Me.configureToolStripMenuItem.Name = "configureToolStripMenuItem"
		Me.configureToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
		Me.configureToolStripMenuItem.Text = "&Change configuration"
		'
		'startSurveillanceToolStripMenuItem
		'
		Me.startSurveillanceToolStripMenuItem.Enabled = False
		Me.startSurveillanceToolStripMenuItem.Name = "startSurveillanceToolStripMenuItem"
		Me.startSurveillanceToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
		Me.startSurveillanceToolStripMenuItem.Text = "&Start surveillance"
		'
		'stopSurveillanceToolStripMenuItem
		'
		Me.stopSurveillanceToolStripMenuItem.Enabled = False
		Me.stopSurveillanceToolStripMenuItem.Name = "stopSurveillanceToolStripMenuItem"
		Me.stopSurveillanceToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
		Me.stopSurveillanceToolStripMenuItem.Text = "S&top surveillance"
		'
		'toolStripSeparator3
		'
		Me.toolStripSeparator3.Name = "toolStripSeparator3"
		Me.toolStripSeparator3.Size = New System.Drawing.Size(187, 6)
		'
		'enrollFromImagesToolStripMenuItem
		'
		Me.enrollFromImagesToolStripMenuItem.Name = "enrollFromImagesToolStripMenuItem"
		Me.enrollFromImagesToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
		Me.enrollFromImagesToolStripMenuItem.Text = "&Enroll From Image(s)"
		'
		'enrollFromDirectoryToolStripMenuItem
		'
		Me.enrollFromDirectoryToolStripMenuItem.Name = "enrollFromDirectoryToolStripMenuItem"
		Me.enrollFromDirectoryToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
		Me.enrollFromDirectoryToolStripMenuItem.Text = "Enroll From &Directory"
		'
		'toolStripSeparator2
		'
		Me.toolStripSeparator2.Name = "toolStripSeparator2"
		Me.toolStripSeparator2.Size = New System.Drawing.Size(187, 6)
		'
		'exitToolStripMenuItem
		'
		Me.exitToolStripMenuItem.Name = "exitToolStripMenuItem"
		Me.exitToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
		Me.exitToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
		Me.exitToolStripMenuItem.Text = "E&xit"
		'
		'toolsToolStripMenuItem
		'
		Me.toolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.settingsToolStripMenuItem, Me.watchListToolStripMenuItem, Me.clearWatchListToolStripMenuItem})
		Me.toolsToolStripMenuItem.Name = "toolsToolStripMenuItem"
		Me.toolsToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
		Me.toolsToolStripMenuItem.Text = "&Tools"
		'
		'settingsToolStripMenuItem
		'
		Me.settingsToolStripMenuItem.Name = "settingsToolStripMenuItem"
		Me.settingsToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
		Me.settingsToolStripMenuItem.Text = "&Settings..."
		'
		'watchListToolStripMenuItem
		'
		Me.watchListToolStripMenuItem.Name = "watchListToolStripMenuItem"
		Me.watchListToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
		Me.watchListToolStripMenuItem.Text = "&Watch List..."
		'
		'clearWatchListToolStripMenuItem
		'
		Me.clearWatchListToolStripMenuItem.Name = "clearWatchListToolStripMenuItem"
		Me.clearWatchListToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
		Me.clearWatchListToolStripMenuItem.Text = "&Clear Watch List"
		'
		'helpToolStripMenuItem
		'
		Me.helpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.aboutToolStripMenuItem})
		Me.helpToolStripMenuItem.Name = "helpToolStripMenuItem"
		Me.helpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
		Me.helpToolStripMenuItem.Text = "&Help"
		'
		'aboutToolStripMenuItem
		'
		Me.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem"
		Me.aboutToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
		Me.aboutToolStripMenuItem.Text = "&About"
		'
		'toolTip1
		'
		Me.toolTip1.AutoPopDelay = 5000
		Me.toolTip1.InitialDelay = 500
		Me.toolTip1.IsBalloon = True
		Me.toolTip1.ReshowDelay = 100
		Me.toolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
		'
		'label1
		'
		Me.label1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.label1.Image = My.Resources.Resources.Help
		Me.label1.Location = New System.Drawing.Point(215, 0)
		Me.label1.Name = "label1"
		Me.label1.Size = New System.Drawing.Size(18, 29)
		Me.label1.TabIndex = 6
		Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.toolTip1.SetToolTip(Me.label1, "Regular font - active tracked face" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Bold - subject has disappeared" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Gray - subject cannot be added to datab" & _
				"ase")
		'
		'openFileDialog
		'
		Me.openFileDialog.Filter = "All files|*.*"
		Me.openFileDialog.Multiselect = True
		Me.openFileDialog.Title = "Select image(s)"
		'
		'folderBrowserDialog
		'
		Me.folderBrowserDialog.ShowNewFolderButton = False
		'
		'toolStrip1
		'
		Me.toolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbChangeConfiguration, Me.tsbStart, Me.tsbStop})
		Me.toolStrip1.Location = New System.Drawing.Point(0, 24)
		Me.toolStrip1.Name = "toolStrip1"
		Me.toolStrip1.Size = New System.Drawing.Size(1129, 25)
		Me.toolStrip1.TabIndex = 3
		Me.toolStrip1.Text = "toolStrip1"
		'
		'tsbChangeConfiguration
		'
		Me.tsbChangeConfiguration.Image = My.Resources.Resources.Gears
		Me.tsbChangeConfiguration.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbChangeConfiguration.Name = "tsbChangeConfiguration"
		Me.tsbChangeConfiguration.Size = New System.Drawing.Size(143, 22)
		Me.tsbChangeConfiguration.Text = "Change configuration"
		'
		'tsbStart
		'
		Me.tsbStart.Enabled = False
		Me.tsbStart.Image = My.Resources.Resources.Play
		Me.tsbStart.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbStart.Name = "tsbStart"
		Me.tsbStart.Size = New System.Drawing.Size(116, 22)
		Me.tsbStart.Text = "Start surveillance"
		'
		'tsbStop
		'
		Me.tsbStop.Enabled = False
		Me.tsbStop.Image = My.Resources.Resources._Stop
		Me.tsbStop.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbStop.Name = "tsbStop"
		Me.tsbStop.Size = New System.Drawing.Size(116, 22)
		Me.tsbStop.Text = "Stop surveillance"
		'
		'tableLayoutPanel1
		'
		Me.tableLayoutPanel1.ColumnCount = 3
		Me.tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
		Me.tableLayoutPanel1.Name = "tableLayoutPanel1"
		Me.tableLayoutPanel1.RowCount = 2
		Me.tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.tableLayoutPanel1.Size = New System.Drawing.Size(238, 522)
		Me.tableLayoutPanel1.TabIndex = 5
		'
		'btnClear
		'
		Me.btnClear.AutoSize = True
		Me.btnClear.Location = New System.Drawing.Point(109, 3)
		Me.btnClear.Name = "btnClear"
		Me.btnClear.Size = New System.Drawing.Size(100, 23)
		Me.btnClear.TabIndex = 4
		Me.btnClear.Text = "Clear inactive subjects"
		Me.btnClear.UseVisualStyleBackColor = True
		'
		'buttonAddToWatchList
		'
		Me.buttonAddToWatchList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.buttonAddToWatchList.AutoSize = True
		Me.buttonAddToWatchList.Enabled = False
		Me.buttonAddToWatchList.Location = New System.Drawing.Point(3, 3)
		Me.buttonAddToWatchList.Name = "buttonAddToWatchList"
		Me.buttonAddToWatchList.Size = New System.Drawing.Size(100, 23)
		Me.buttonAddToWatchList.TabIndex = 1
		Me.buttonAddToWatchList.Text = "Add template"
		Me.buttonAddToWatchList.UseVisualStyleBackColor = True
		'
		'splitContainer1
		'
		Me.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.splitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
		Me.splitContainer1.Location = New System.Drawing.Point(0, 49)
		Me.splitContainer1.Name = "splitContainer1"
		'
		'splitContainer1.Panel1
		'
		Me.splitContainer1.Panel1.Controls.Add(Me.viewsTableLayoutPanel)
		Me.splitContainer1.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.splitContainer1.Panel1MinSize = 330
		'
		'splitContainer1.Panel2
		'
		Me.splitContainer1.Panel2.Controls.Add(Me.tableLayoutPanel2)
		Me.splitContainer1.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.splitContainer1.Panel2MinSize = 100
		Me.splitContainer1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.splitContainer1.Size = New System.Drawing.Size(1129, 625)
		Me.splitContainer1.SplitterDistance = 889
		Me.splitContainer1.TabIndex = 4
		Me.splitContainer1.TabStop = False
		'
		'viewGL
		'
		Me.viewGL.AutoScroll = True
		Me.viewGL.BackColor = System.Drawing.SystemColors.Control
		Me.viewGL.Dock = System.Windows.Forms.DockStyle.Fill
		Me.viewGL.Location = New System.Drawing.Point(3, 3)
		Me.viewGL.Name = "viewGL"
		Me.viewGL.Size = New System.Drawing.Size(438, 619)
		Me.viewGL.TabIndex = 0
		Me.viewGL.VSync = False
		'
		'tableLayoutPanel2
		'
		Me.tableLayoutPanel2.ColumnCount = 3
		Me.tableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.tableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.tableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.tableLayoutPanel2.Controls.Add(Me.label1, 2, 0)
		Me.tableLayoutPanel2.Controls.Add(Me.buttonAddToWatchList, 0, 0)
		Me.tableLayoutPanel2.Controls.Add(Me.treeView, 0, 1)
		Me.tableLayoutPanel2.Controls.Add(Me.btnClear, 1, 0)
		Me.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
		Me.tableLayoutPanel2.Name = "tableLayoutPanel2"
		Me.tableLayoutPanel2.RowCount = 2
		Me.tableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.tableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.tableLayoutPanel2.Size = New System.Drawing.Size(236, 625)
		Me.tableLayoutPanel2.TabIndex = 6
		'
		'treeView
		'
		Me.treeView.AutoScroll = True
		Me.treeView.BackColor = System.Drawing.Color.Transparent
		Me.treeView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tableLayoutPanel2.SetColumnSpan(Me.treeView, 3)
		Me.treeView.Dock = System.Windows.Forms.DockStyle.Fill
		Me.treeView.Location = New System.Drawing.Point(3, 32)
		Me.treeView.Name = "treeView"
		Me.treeView.Selected = Nothing
		Me.treeView.Size = New System.Drawing.Size(230, 590)
		Me.treeView.TabIndex = 5
		'
		'viewsTableLayoutPanel
		'
		Me.viewsTableLayoutPanel.ColumnCount = 2
		Me.viewsTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.viewsTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.viewsTableLayoutPanel.Controls.Add(Me.view, 1, 0)
		Me.viewsTableLayoutPanel.Controls.Add(Me.viewGL, 0, 0)
		Me.viewsTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.viewsTableLayoutPanel.Location = New System.Drawing.Point(0, 0)
		Me.viewsTableLayoutPanel.Name = "viewsTableLayoutPanel"
		Me.viewsTableLayoutPanel.RowCount = 1
		Me.viewsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.viewsTableLayoutPanel.Size = New System.Drawing.Size(889, 625)
		Me.viewsTableLayoutPanel.TabIndex = 1
		'
		'view
		'
		Me.view.Dock = System.Windows.Forms.DockStyle.Fill
		Me.view.Location = New System.Drawing.Point(447, 3)
		Me.view.Name = "view"
		Me.view.Size = New System.Drawing.Size(439, 619)
		Me.view.TabIndex = 2
		Me.view.Text = "SurveillanceView1"
		'
		'MainForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(1129, 674)
		Me.Controls.Add(Me.splitContainer1)
		Me.Controls.Add(Me.toolStrip1)
		Me.Controls.Add(Me.mainMenuStrip)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MinimumSize = New System.Drawing.Size(480, 320)
		Me.Name = "MainForm"
		Me.Text = "Surveillance Sample"
		Me.mainMenuStrip.ResumeLayout(False)
		Me.mainMenuStrip.PerformLayout()
		Me.toolStrip1.ResumeLayout(False)
		Me.toolStrip1.PerformLayout()
		Me.splitContainer1.Panel1.ResumeLayout(False)
		Me.splitContainer1.Panel2.ResumeLayout(False)
		Me.splitContainer1.ResumeLayout(False)
		Me.tableLayoutPanel2.ResumeLayout(False)
		Me.tableLayoutPanel2.PerformLayout()
		Me.viewsTableLayoutPanel.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	#End Region

	Private mainMenuStrip As System.Windows.Forms.MenuStrip
	Private helpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private WithEvents aboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private fileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private WithEvents exitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private toolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private WithEvents settingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private WithEvents watchListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private WithEvents clearWatchListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private toolTip1 As System.Windows.Forms.ToolTip
	Private openFileDialog As System.Windows.Forms.OpenFileDialog
	Private toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
	Private WithEvents enrollFromImagesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private WithEvents enrollFromDirectoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private folderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
	Private WithEvents startSurveillanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private WithEvents stopSurveillanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Private toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
	Private toolStrip1 As System.Windows.Forms.ToolStrip
	Private WithEvents tsbStart As System.Windows.Forms.ToolStripButton
	Private WithEvents tsbStop As System.Windows.Forms.ToolStripButton
	Private tableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
	Private WithEvents treeView As SimpleTreeView
	Private WithEvents btnClear As System.Windows.Forms.Button
	Private WithEvents buttonAddToWatchList As System.Windows.Forms.Button
	Private WithEvents tsbChangeConfiguration As System.Windows.Forms.ToolStripButton
	Private splitContainer1 As System.Windows.Forms.SplitContainer
	Private tableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
	Private label1 As System.Windows.Forms.Label
	Private WithEvents configureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents viewGL As SurveillanceViewGL
	Friend WithEvents viewsTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents view As SurveillanceView
End Class
End Namespace
