Partial Class CountSubjects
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CountSubjects))
        Me.btnStopsurveillance = New System.Windows.Forms.Button()
        Me.btnStartSurveillance = New System.Windows.Forms.Button()
        Me.lbStatus = New System.Windows.Forms.Label()
        Me.label1 = New System.Windows.Forms.Label()
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.lbSubjectCount = New System.Windows.Forms.Label()
        Me.openFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.gbSource = New System.Windows.Forms.GroupBox()
        Me.txtVideo = New System.Windows.Forms.TextBox()
        Me.btnDisconnect = New System.Windows.Forms.Button()
        Me.cbCameras = New System.Windows.Forms.ComboBox()
        Me.rbVideo = New System.Windows.Forms.RadioButton()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.rbCamera = New System.Windows.Forms.RadioButton()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.licensePanel = New LicensePanel()
        Me.surveillanceView = New SurveillanceView()
        Me.panel1.SuspendLayout()
        Me.gbSource.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnStopsurveillance
        '
        Me.btnStopsurveillance.Enabled = False
        Me.btnStopsurveillance.Location = New System.Drawing.Point(369, 173)
        Me.btnStopsurveillance.Name = "btnStopsurveillance"
        Me.btnStopsurveillance.Size = New System.Drawing.Size(80, 23)
        Me.btnStopsurveillance.TabIndex = 10
        Me.btnStopsurveillance.Text = "Stop"
        Me.btnStopsurveillance.UseVisualStyleBackColor = True
        '
        'btnStartSurveillance
        '
        Me.btnStartSurveillance.Location = New System.Drawing.Point(283, 173)
        Me.btnStartSurveillance.Name = "btnStartSurveillance"
        Me.btnStartSurveillance.Size = New System.Drawing.Size(80, 23)
        Me.btnStartSurveillance.TabIndex = 9
        Me.btnStartSurveillance.Text = "Start"
        Me.btnStartSurveillance.UseVisualStyleBackColor = True
        '
        'lbStatus
        '
        Me.lbStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbStatus.AutoSize = True
        Me.lbStatus.Location = New System.Drawing.Point(0, 387)
        Me.lbStatus.Name = "lbStatus"
        Me.lbStatus.Size = New System.Drawing.Size(38, 13)
        Me.lbStatus.TabIndex = 12
        Me.lbStatus.Text = "Ready"
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(6, 178)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(91, 13)
        Me.label1.TabIndex = 1
        Me.label1.Text = "Subjects Counter:"
        '
        'panel1
        '
        Me.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panel1.Controls.Add(Me.lbSubjectCount)
        Me.panel1.Location = New System.Drawing.Point(103, 173)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(46, 20)
        Me.panel1.TabIndex = 2
        '
        'lbSubjectCount
        '
        Me.lbSubjectCount.AutoSize = True
        Me.lbSubjectCount.Location = New System.Drawing.Point(3, 3)
        Me.lbSubjectCount.Name = "lbSubjectCount"
        Me.lbSubjectCount.Size = New System.Drawing.Size(13, 13)
        Me.lbSubjectCount.TabIndex = 0
        Me.lbSubjectCount.Text = "0"
        '
        'gbSource
        '
        Me.gbSource.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSource.Controls.Add(Me.btnRefresh)
        Me.gbSource.Controls.Add(Me.txtVideo)
        Me.gbSource.Controls.Add(Me.btnDisconnect)
        Me.gbSource.Controls.Add(Me.cbCameras)
        Me.gbSource.Controls.Add(Me.rbVideo)
        Me.gbSource.Controls.Add(Me.btnConnect)
        Me.gbSource.Controls.Add(Me.rbCamera)
        Me.gbSource.Location = New System.Drawing.Point(3, 56)
        Me.gbSource.Name = "gbSource"
        Me.gbSource.Size = New System.Drawing.Size(456, 104)
        Me.gbSource.TabIndex = 23
        Me.gbSource.TabStop = False
        Me.gbSource.Text = "Source"
        '
        'txtVideo
        '
        Me.txtVideo.BackColor = System.Drawing.SystemColors.Window
        Me.txtVideo.Enabled = False
        Me.txtVideo.Location = New System.Drawing.Point(92, 75)
        Me.txtVideo.Name = "txtVideo"
        Me.txtVideo.Size = New System.Drawing.Size(354, 20)
        Me.txtVideo.TabIndex = 5
        '
        'btnDisconnect
        '
        Me.btnDisconnect.Enabled = False
        Me.btnDisconnect.Location = New System.Drawing.Point(264, 46)
        Me.btnDisconnect.Name = "btnDisconnect"
        Me.btnDisconnect.Size = New System.Drawing.Size(80, 23)
        Me.btnDisconnect.TabIndex = 10
        Me.btnDisconnect.Text = "Disconnect"
        Me.btnDisconnect.UseVisualStyleBackColor = True
        '
        'cbCameras
        '
        Me.cbCameras.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCameras.FormattingEnabled = True
        Me.cbCameras.Location = New System.Drawing.Point(92, 19)
        Me.cbCameras.Name = "cbCameras"
        Me.cbCameras.Size = New System.Drawing.Size(354, 21)
        Me.cbCameras.TabIndex = 3
        '
        'rbVideo
        '
        Me.rbVideo.AutoSize = True
        Me.rbVideo.Location = New System.Drawing.Point(6, 76)
        Me.rbVideo.Name = "rbVideo"
        Me.rbVideo.Size = New System.Drawing.Size(52, 17)
        Me.rbVideo.TabIndex = 2
        Me.rbVideo.TabStop = True
        Me.rbVideo.Text = "Video"
        Me.rbVideo.UseVisualStyleBackColor = True
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(178, 46)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(80, 23)
        Me.btnConnect.TabIndex = 9
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'rbCamera
        '
        Me.rbCamera.AutoSize = True
        Me.rbCamera.Checked = True
        Me.rbCamera.Location = New System.Drawing.Point(6, 20)
        Me.rbCamera.Name = "rbCamera"
        Me.rbCamera.Size = New System.Drawing.Size(61, 17)
        Me.rbCamera.TabIndex = 0
        Me.rbCamera.TabStop = True
        Me.rbCamera.Text = "Camera"
        Me.rbCamera.UseVisualStyleBackColor = True
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(92, 46)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(80, 23)
        Me.btnRefresh.TabIndex = 11
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'licensePanel
        '
        Me.licensePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.licensePanel.Location = New System.Drawing.Point(0, 0)
        Me.licensePanel.Name = "licensePanel"
        Me.licensePanel.OptionalComponents = ""
        Me.licensePanel.RequiredComponents = "Surveillance"
        Me.licensePanel.Size = New System.Drawing.Size(464, 50)
        Me.licensePanel.TabIndex = 14
        '
        'surveillanceView
        '
        Me.surveillanceView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.surveillanceView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.surveillanceView.DrawZones = False
        Me.surveillanceView.Face = Nothing
        Me.surveillanceView.FaceIds = Nothing
        Me.surveillanceView.Location = New System.Drawing.Point(3, 202)
        Me.surveillanceView.Name = "surveillanceView"
        Me.surveillanceView.Size = New System.Drawing.Size(456, 182)
        Me.surveillanceView.TabIndex = 11
        Me.surveillanceView.ZonePoints = CType(resources.GetObject("surveillanceView.ZonePoints"), System.Collections.Generic.List(Of System.Drawing.Point))
        Me.surveillanceView.ZoneType = Neurotec.Surveillance.NSurveillanceZoneType.Tripwire
        '
        'CountSubjects
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbSource)
        Me.Controls.Add(Me.btnStopsurveillance)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.btnStartSurveillance)
        Me.Controls.Add(Me.panel1)
        Me.Controls.Add(Me.licensePanel)
        Me.Controls.Add(Me.surveillanceView)
        Me.Controls.Add(Me.lbStatus)
        Me.Name = "CountSubjects"
        Me.Size = New System.Drawing.Size(464, 400)
        Me.panel1.ResumeLayout(False)
        Me.panel1.PerformLayout()
        Me.gbSource.ResumeLayout(False)
        Me.gbSource.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private licensePanel As LicensePanel
    Private WithEvents btnStopsurveillance As System.Windows.Forms.Button
    Private WithEvents btnStartSurveillance As System.Windows.Forms.Button
    Private surveillanceView As SurveillanceView
    Private lbStatus As System.Windows.Forms.Label
    Private label1 As System.Windows.Forms.Label
    Private panel1 As System.Windows.Forms.Panel
    Private lbSubjectCount As System.Windows.Forms.Label
    Private openFileDialog As System.Windows.Forms.OpenFileDialog
    Private gbSource As System.Windows.Forms.GroupBox
    Private WithEvents txtVideo As System.Windows.Forms.TextBox
    Private WithEvents cbCameras As System.Windows.Forms.ComboBox
    Private WithEvents rbVideo As System.Windows.Forms.RadioButton
    Private WithEvents rbCamera As System.Windows.Forms.RadioButton
    Private WithEvents btnDisconnect As System.Windows.Forms.Button
    Private WithEvents btnConnect As System.Windows.Forms.Button
    Private WithEvents btnRefresh As System.Windows.Forms.Button

End Class
