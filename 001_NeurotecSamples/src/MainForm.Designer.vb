Partial Class MainForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Disposes components
	''' </summary>
	''' <param name="disposing"></param>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	''' <summary>
	''' Required designer variable.
	''' </summary>
	Private components As System.ComponentModel.IContainer = Nothing

	#Region "Windows Form Designer generated code"

	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	Private Sub InitializeComponent()
		Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
		Me.mainTabControl = New System.Windows.Forms.TabControl()
		Me.tabCountSubjects = New System.Windows.Forms.TabPage()
		Me.countSubjects = New Neurotec.Samples.CountSubjects()
		Me.tabMotionDetection = New System.Windows.Forms.TabPage()
		Me.motionDetection = New Neurotec.Samples.MotionDetection()
		Me.tabWatchList = New System.Windows.Forms.TabPage()
		Me.watchList = New Neurotec.Samples.WatchList()
		Me.mainTabControl.SuspendLayout()
		Me.tabCountSubjects.SuspendLayout()
		Me.tabMotionDetection.SuspendLayout()
		Me.tabWatchList.SuspendLayout()
		Me.SuspendLayout()
		' 
		' mainTabControl
		' 
		Me.mainTabControl.Controls.Add(Me.tabCountSubjects)
		Me.mainTabControl.Controls.Add(Me.tabMotionDetection)
		Me.mainTabControl.Controls.Add(Me.tabWatchList)
		Me.mainTabControl.Dock = System.Windows.Forms.DockStyle.Fill
		Me.mainTabControl.Location = New System.Drawing.Point(0, 0)
		Me.mainTabControl.Name = "mainTabControl"
		Me.mainTabControl.SelectedIndex = 0
		Me.mainTabControl.Size = New System.Drawing.Size(803, 800)
		Me.mainTabControl.TabIndex = 1
		' 
		' tabCountSubjects
		' 
		Me.tabCountSubjects.BackColor = System.Drawing.SystemColors.Control
		Me.tabCountSubjects.Controls.Add(Me.countSubjects)
		Me.tabCountSubjects.Location = New System.Drawing.Point(4, 22)
		Me.tabCountSubjects.Name = "tabCountSubjects"
		Me.tabCountSubjects.Padding = New System.Windows.Forms.Padding(3)
		Me.tabCountSubjects.Size = New System.Drawing.Size(795, 774)
		Me.tabCountSubjects.TabIndex = 0
		Me.tabCountSubjects.Tag = Me.countSubjects
		Me.tabCountSubjects.Text = "Count Subjects"
		' 
		' countSubjects
		' 
		Me.countSubjects.Dock = System.Windows.Forms.DockStyle.Fill
		Me.countSubjects.Location = New System.Drawing.Point(3, 3)
		Me.countSubjects.Name = "countSubjects"
		Me.countSubjects.Size = New System.Drawing.Size(789, 768)
		Me.countSubjects.TabIndex = 0
		' 
		' tabMotionDetection
		' 
		Me.tabMotionDetection.BackColor = System.Drawing.SystemColors.Control
		Me.tabMotionDetection.Controls.Add(Me.motionDetection)
		Me.tabMotionDetection.Location = New System.Drawing.Point(4, 22)
		Me.tabMotionDetection.Name = "tabMotionDetection"
		Me.tabMotionDetection.Padding = New System.Windows.Forms.Padding(3)
		Me.tabMotionDetection.Size = New System.Drawing.Size(757, 575)
		Me.tabMotionDetection.TabIndex = 1
		Me.tabMotionDetection.Tag = Me.motionDetection
		Me.tabMotionDetection.Text = "Motion Detection"
		' 
		' motionDetection
		' 
		Me.motionDetection.Dock = System.Windows.Forms.DockStyle.Fill
		Me.motionDetection.Location = New System.Drawing.Point(3, 3)
		Me.motionDetection.Name = "motionDetection"
		Me.motionDetection.Size = New System.Drawing.Size(751, 569)
		Me.motionDetection.TabIndex = 0
		' 
		' tabWatchList
		' 
		Me.tabWatchList.BackColor = System.Drawing.SystemColors.Control
		Me.tabWatchList.Controls.Add(Me.watchList)
		Me.tabWatchList.Location = New System.Drawing.Point(4, 22)
		Me.tabWatchList.Name = "tabWatchList"
		Me.tabWatchList.Padding = New System.Windows.Forms.Padding(3)
		Me.tabWatchList.Size = New System.Drawing.Size(757, 575)
		Me.tabWatchList.TabIndex = 2
		Me.tabWatchList.Tag = Me.watchList
		Me.tabWatchList.Text = "Watch List"
		' 
		' watchList
		' 
		Me.watchList.Dock = System.Windows.Forms.DockStyle.Fill
		Me.watchList.Location = New System.Drawing.Point(3, 3)
		Me.watchList.Name = "watchList"
		Me.watchList.Size = New System.Drawing.Size(751, 569)
		Me.watchList.TabIndex = 0
		' 
		' MainForm
		' 
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0F, 13.0F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(803, 800)
		Me.Controls.Add(Me.mainTabControl)
		Me.Icon = DirectCast(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "MainForm"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "SimpleSurveillanceSampleVB"
		Me.mainTabControl.ResumeLayout(False)
		Me.tabCountSubjects.ResumeLayout(False)
		Me.tabMotionDetection.ResumeLayout(False)
		Me.tabWatchList.ResumeLayout(False)
		Me.ResumeLayout(False)
	End Sub

	#End Region

	Private WithEvents mainTabControl As System.Windows.Forms.TabControl
	Private motionDetection As Neurotec.Samples.MotionDetection
	Private watchList As Neurotec.Samples.WatchList
	Private countSubjects As Neurotec.Samples.CountSubjects
	Private tabCountSubjects As System.Windows.Forms.TabPage
	Private tabMotionDetection As System.Windows.Forms.TabPage
	Private tabWatchList As System.Windows.Forms.TabPage
End Class
