Partial Class WatchList
	Inherits System.Windows.Forms.UserControl

	'UserControl overrides Dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer = Nothing

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Me.gbWatchList = New System.Windows.Forms.GroupBox()
		Me.lbTemplates = New System.Windows.Forms.ListBox()
		Me.btnEnroll = New System.Windows.Forms.Button()
		Me.btnRemove = New System.Windows.Forms.Button()
		Me.btnClear = New System.Windows.Forms.Button()
		Me.gbSource = New System.Windows.Forms.GroupBox()
		Me.txtVideo = New System.Windows.Forms.TextBox()
		Me.btnStart = New System.Windows.Forms.Button()
		Me.btnStop = New System.Windows.Forms.Button()
		Me.surveillanceView = New SurveillanceView()
		Me.lbMatches = New System.Windows.Forms.ListBox()
		Me.lbStatus = New System.Windows.Forms.Label()
		Me.openImagesDialog = New System.Windows.Forms.OpenFileDialog()
		Me.openVideoDialog = New System.Windows.Forms.OpenFileDialog()
		Me.gbWatchList.SuspendLayout()
		Me.gbSource.SuspendLayout()
		Me.SuspendLayout()
		'
		'gbWatchList
		'
		Me.gbWatchList.Controls.Add(Me.lbTemplates)
		Me.gbWatchList.Controls.Add(Me.btnEnroll)
		Me.gbWatchList.Controls.Add(Me.btnRemove)
		Me.gbWatchList.Controls.Add(Me.btnClear)
		Me.gbWatchList.Location = New System.Drawing.Point(3, 3)
		Me.gbWatchList.Name = "gbWatchList"
		Me.gbWatchList.Size = New System.Drawing.Size(456, 108)
		Me.gbWatchList.TabIndex = 0
		Me.gbWatchList.TabStop = False
		Me.gbWatchList.Text = "Watch list"
		'
		'lbTemplates
		'
		Me.lbTemplates.FormattingEnabled = True
		Me.lbTemplates.Location = New System.Drawing.Point(6, 19)
		Me.lbTemplates.Name = "lbTemplates"
		Me.lbTemplates.Size = New System.Drawing.Size(330, 82)
		Me.lbTemplates.TabIndex = 0
		'
		'btnEnroll
		'
		Me.btnEnroll.Location = New System.Drawing.Point(342, 19)
		Me.btnEnroll.Name = "btnEnroll"
		Me.btnEnroll.Size = New System.Drawing.Size(108, 23)
		Me.btnEnroll.TabIndex = 1
		Me.btnEnroll.Text = "Enroll images..."
		Me.btnEnroll.UseVisualStyleBackColor = True
		'
		'btnRemove
		'
		Me.btnRemove.Location = New System.Drawing.Point(342, 48)
		Me.btnRemove.Name = "btnRemove"
		Me.btnRemove.Size = New System.Drawing.Size(108, 23)
		Me.btnRemove.TabIndex = 2
		Me.btnRemove.Text = "Remove"
		Me.btnRemove.UseVisualStyleBackColor = True
		'
		'btnClear
		'
		Me.btnClear.Location = New System.Drawing.Point(342, 77)
		Me.btnClear.Name = "btnClear"
		Me.btnClear.Size = New System.Drawing.Size(108, 23)
		Me.btnClear.TabIndex = 3
		Me.btnClear.Text = "Clear"
		Me.btnClear.UseVisualStyleBackColor = True
		'
		'gbSource
		'
		Me.gbSource.Controls.Add(Me.txtVideo)
		Me.gbSource.Location = New System.Drawing.Point(465, 3)
		Me.gbSource.Name = "gbSource"
		Me.gbSource.Size = New System.Drawing.Size(283, 50)
		Me.gbSource.TabIndex = 1
		Me.gbSource.TabStop = False
		Me.gbSource.Text = "Video (click to open)"
		'
		'txtVideo
		'
		Me.txtVideo.BackColor = System.Drawing.SystemColors.Window
		Me.txtVideo.Location = New System.Drawing.Point(6, 19)
		Me.txtVideo.Name = "txtVideo"
		Me.txtVideo.ReadOnly = True
		Me.txtVideo.Size = New System.Drawing.Size(271, 20)
		Me.txtVideo.TabIndex = 0
		'
		'btnStart
		'
		Me.btnStart.Location = New System.Drawing.Point(465, 59)
		Me.btnStart.Name = "btnStart"
		Me.btnStart.Size = New System.Drawing.Size(80, 23)
		Me.btnStart.TabIndex = 2
		Me.btnStart.Text = "Start"
		Me.btnStart.UseVisualStyleBackColor = True
		'
		'btnStop
		'
		Me.btnStop.Enabled = False
		Me.btnStop.Location = New System.Drawing.Point(551, 59)
		Me.btnStop.Name = "btnStop"
		Me.btnStop.Size = New System.Drawing.Size(80, 23)
		Me.btnStop.TabIndex = 3
		Me.btnStop.Text = "Stop"
		Me.btnStop.UseVisualStyleBackColor = True
		'
		'surveillanceView
		'
		Me.surveillanceView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.surveillanceView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.surveillanceView.Location = New System.Drawing.Point(3, 117)
		Me.surveillanceView.Name = "surveillanceView"
		Me.surveillanceView.Size = New System.Drawing.Size(500, 426)
		Me.surveillanceView.TabIndex = 4
		'
		'lbMatches
		'
		Me.lbMatches.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lbMatches.FormattingEnabled = True
		Me.lbMatches.Location = New System.Drawing.Point(509, 117)
		Me.lbMatches.Name = "lbMatches"
		Me.lbMatches.Size = New System.Drawing.Size(239, 420)
		Me.lbMatches.TabIndex = 5
		'
		'lbStatus
		'
		Me.lbStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.lbStatus.AutoSize = True
		Me.lbStatus.Location = New System.Drawing.Point(0, 550)
		Me.lbStatus.Name = "lbStatus"
		Me.lbStatus.Size = New System.Drawing.Size(38, 13)
		Me.lbStatus.TabIndex = 6
		Me.lbStatus.Text = "Ready"
		'
		'openImagesDialog
		'
		Me.openImagesDialog.Filter = "Images (*.png;*.jpg;*.bmp;*.gif)|*.png;*.jpg;*.bmp;*.gif|All files (*.*)|*.*"
		Me.openImagesDialog.Multiselect = True
		'
		'openVideoDialog
		'
		Me.openVideoDialog.Filter = "Videos (*.gif;*.tif;*.tiff)|*.gif;*.tif;*.tiff|All files (*.*)|*.*"
		'
		'WatchList
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.gbWatchList)
		Me.Controls.Add(Me.gbSource)
		Me.Controls.Add(Me.btnStart)
		Me.Controls.Add(Me.btnStop)
		Me.Controls.Add(Me.surveillanceView)
		Me.Controls.Add(Me.lbMatches)
		Me.Controls.Add(Me.lbStatus)
		Me.Name = "WatchList"
		Me.Size = New System.Drawing.Size(751, 569)
		Me.gbWatchList.ResumeLayout(False)
		Me.gbSource.ResumeLayout(False)
		Me.gbSource.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Private gbWatchList As System.Windows.Forms.GroupBox
	Private lbTemplates As System.Windows.Forms.ListBox
	Private WithEvents btnEnroll As System.Windows.Forms.Button
	Private WithEvents btnRemove As System.Windows.Forms.Button
	Private WithEvents btnClear As System.Windows.Forms.Button
	Private gbSource As System.Windows.Forms.GroupBox
	Private WithEvents txtVideo As System.Windows.Forms.TextBox
	Private WithEvents btnStart As System.Windows.Forms.Button
	Private WithEvents btnStop As System.Windows.Forms.Button
	Private surveillanceView As SurveillanceView
	Private lbMatches As System.Windows.Forms.ListBox
	Private lbStatus As System.Windows.Forms.Label
	Private openImagesDialog As System.Windows.Forms.OpenFileDialog
	Private openVideoDialog As System.Windows.Forms.OpenFileDialog
End Class
