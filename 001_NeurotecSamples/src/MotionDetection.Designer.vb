Partial Class MotionDetection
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
		Me.gbSource = New System.Windows.Forms.GroupBox()
		Me.txtVideo = New System.Windows.Forms.TextBox()
		Me.gbZone = New System.Windows.Forms.GroupBox()
		Me.rbLine = New System.Windows.Forms.RadioButton()
		Me.rbArea = New System.Windows.Forms.RadioButton()
		Me.btnDrawZone = New System.Windows.Forms.Button()
		Me.btnClearZone = New System.Windows.Forms.Button()
		Me.btnStart = New System.Windows.Forms.Button()
		Me.btnStop = New System.Windows.Forms.Button()
		Me.surveillanceView = New SurveillanceView()
		Me.lbZoneEvents = New System.Windows.Forms.ListBox()
		Me.lbStatus = New System.Windows.Forms.Label()
		Me.openFileDialog = New System.Windows.Forms.OpenFileDialog()
		Me.gbSource.SuspendLayout()
		Me.gbZone.SuspendLayout()
		Me.SuspendLayout()
		'
		'gbSource
		'
		Me.gbSource.Controls.Add(Me.txtVideo)
		Me.gbSource.Location = New System.Drawing.Point(3, 3)
		Me.gbSource.Name = "gbSource"
		Me.gbSource.Size = New System.Drawing.Size(456, 50)
		Me.gbSource.TabIndex = 0
		Me.gbSource.TabStop = False
		Me.gbSource.Text = "Video (click to open)"
		'
		'txtVideo
		'
		Me.txtVideo.BackColor = System.Drawing.SystemColors.Window
		Me.txtVideo.Location = New System.Drawing.Point(6, 19)
		Me.txtVideo.Name = "txtVideo"
		Me.txtVideo.ReadOnly = True
		Me.txtVideo.Size = New System.Drawing.Size(444, 20)
		Me.txtVideo.TabIndex = 0
		'
		'gbZone
		'
		Me.gbZone.Controls.Add(Me.rbLine)
		Me.gbZone.Controls.Add(Me.rbArea)
		Me.gbZone.Controls.Add(Me.btnDrawZone)
		Me.gbZone.Controls.Add(Me.btnClearZone)
		Me.gbZone.Location = New System.Drawing.Point(465, 3)
		Me.gbZone.Name = "gbZone"
		Me.gbZone.Size = New System.Drawing.Size(283, 50)
		Me.gbZone.TabIndex = 1
		Me.gbZone.TabStop = False
		Me.gbZone.Text = "Zone"
		'
		'rbLine
		'
		Me.rbLine.AutoSize = True
		Me.rbLine.Checked = True
		Me.rbLine.Location = New System.Drawing.Point(6, 20)
		Me.rbLine.Name = "rbLine"
		Me.rbLine.Size = New System.Drawing.Size(45, 17)
		Me.rbLine.TabIndex = 0
		Me.rbLine.TabStop = True
		Me.rbLine.Text = "Line"
		Me.rbLine.UseVisualStyleBackColor = True
		'
		'rbArea
		'
		Me.rbArea.AutoSize = True
		Me.rbArea.Location = New System.Drawing.Point(57, 20)
		Me.rbArea.Name = "rbArea"
		Me.rbArea.Size = New System.Drawing.Size(47, 17)
		Me.rbArea.TabIndex = 1
		Me.rbArea.Text = "Area"
		Me.rbArea.UseVisualStyleBackColor = True
		'
		'btnDrawZone
		'
		Me.btnDrawZone.Enabled = False
		Me.btnDrawZone.Location = New System.Drawing.Point(110, 16)
		Me.btnDrawZone.Name = "btnDrawZone"
		Me.btnDrawZone.Size = New System.Drawing.Size(80, 23)
		Me.btnDrawZone.TabIndex = 2
		Me.btnDrawZone.Text = "Draw zone"
		Me.btnDrawZone.UseVisualStyleBackColor = True
		'
		'btnClearZone
		'
		Me.btnClearZone.Location = New System.Drawing.Point(196, 16)
		Me.btnClearZone.Name = "btnClearZone"
		Me.btnClearZone.Size = New System.Drawing.Size(80, 23)
		Me.btnClearZone.TabIndex = 3
		Me.btnClearZone.Text = "Clear zone"
		Me.btnClearZone.UseVisualStyleBackColor = True
		'
		'btnStart
		'
		Me.btnStart.Location = New System.Drawing.Point(3, 59)
		Me.btnStart.Name = "btnStart"
		Me.btnStart.Size = New System.Drawing.Size(80, 23)
		Me.btnStart.TabIndex = 2
		Me.btnStart.Text = "Start"
		Me.btnStart.UseVisualStyleBackColor = True
		'
		'btnStop
		'
		Me.btnStop.Enabled = False
		Me.btnStop.Location = New System.Drawing.Point(89, 59)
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
		Me.surveillanceView.Location = New System.Drawing.Point(3, 88)
		Me.surveillanceView.Name = "surveillanceView"
		Me.surveillanceView.Size = New System.Drawing.Size(500, 455)
		Me.surveillanceView.TabIndex = 4
		Me.surveillanceView.ZoneType = Neurotec.Surveillance.NSurveillanceZoneType.Tripwire
		'
		'lbZoneEvents
		'
		Me.lbZoneEvents.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lbZoneEvents.FormattingEnabled = True
		Me.lbZoneEvents.Location = New System.Drawing.Point(509, 88)
		Me.lbZoneEvents.Name = "lbZoneEvents"
		Me.lbZoneEvents.Size = New System.Drawing.Size(239, 446)
		Me.lbZoneEvents.TabIndex = 5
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
		'openFileDialog
		'
		Me.openFileDialog.Filter = "Videos (*.gif;*.tif;*.tiff)|*.gif;*.tif;*.tiff|All files (*.*)|*.*"
		'
		'MotionDetection
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.gbSource)
		Me.Controls.Add(Me.gbZone)
		Me.Controls.Add(Me.btnStart)
		Me.Controls.Add(Me.btnStop)
		Me.Controls.Add(Me.surveillanceView)
		Me.Controls.Add(Me.lbZoneEvents)
		Me.Controls.Add(Me.lbStatus)
		Me.Name = "MotionDetection"
		Me.Size = New System.Drawing.Size(751, 569)
		Me.gbSource.ResumeLayout(False)
		Me.gbSource.PerformLayout()
		Me.gbZone.ResumeLayout(False)
		Me.gbZone.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Private gbSource As System.Windows.Forms.GroupBox
	Private WithEvents txtVideo As System.Windows.Forms.TextBox
	Private gbZone As System.Windows.Forms.GroupBox
	Private WithEvents rbLine As System.Windows.Forms.RadioButton
	Private WithEvents rbArea As System.Windows.Forms.RadioButton
	Private WithEvents btnDrawZone As System.Windows.Forms.Button
	Private WithEvents btnClearZone As System.Windows.Forms.Button
	Private WithEvents btnStart As System.Windows.Forms.Button
	Private WithEvents btnStop As System.Windows.Forms.Button
	Private surveillanceView As SurveillanceView
	Private lbZoneEvents As System.Windows.Forms.ListBox
	Private lbStatus As System.Windows.Forms.Label
	Private openFileDialog As System.Windows.Forms.OpenFileDialog
End Class
