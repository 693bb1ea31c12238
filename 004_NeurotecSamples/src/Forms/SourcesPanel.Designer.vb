Imports System.Drawing.Imaging
Imports System.Windows.Forms

Imports Neurotec.Licensing
Imports Neurotec.Biometrics
Imports Neurotec.Biometrics.Gui
Imports Neurotec.Devices
Imports Neurotec.Surveillance
Imports Neurotec.Media
Imports Neurotec.Gui
Imports Neurotec.IO
Imports Neurotec.Samples.Code

Namespace Forms
Partial Class SourcesPanel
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

	#Region "Component Designer generated code"

	''' <summary> 
	''' Required method for Designer support - do not modify 
	''' the contents of this method with the code editor.
	''' </summary>
	Private Sub InitializeComponent()
		Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(SourcesPanel))
		Dim dataGridViewCellStyle1 As New System.Windows.Forms.DataGridViewCellStyle()
		Me.toolStrip1 = New System.Windows.Forms.ToolStrip()
		Me.tsbConnect = New System.Windows.Forms.ToolStripButton()
		Me.tsbDisconnect = New System.Windows.Forms.ToolStripButton()
		Me.tsbAddVideo = New System.Windows.Forms.ToolStripButton()
		Me.tsbRemove = New System.Windows.Forms.ToolStripButton()
		Me.dataGridViewSources = New System.Windows.Forms.DataGridView()
		Me.ColumnUse = New System.Windows.Forms.DataGridViewCheckBoxColumn()
		Me.ColumnTitle = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ColumnFormat = New System.Windows.Forms.DataGridViewComboBoxColumn()
		Me.ColumnType = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ColumnTrackingType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.toolStrip1.SuspendLayout()
		CType(Me.dataGridViewSources, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		' 
		' toolStrip1
		' 
		Me.toolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() { Me.tsbConnect, Me.tsbDisconnect, Me.tsbAddVideo, Me.tsbRemove})
		Me.toolStrip1.Location = New System.Drawing.Point(0, 0)
		Me.toolStrip1.Name = "toolStrip1"
		Me.toolStrip1.Size = New System.Drawing.Size(532, 25)
		Me.toolStrip1.TabIndex = 0
		Me.toolStrip1.Text = "toolStrip1"
		' 
		' tsbConnect
		' 
		Me.tsbConnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.tsbConnect.Image = DirectCast(resources.GetObject("tsbConnect.Image"), System.Drawing.Image)
		Me.tsbConnect.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbConnect.Name = "tsbConnect"
		Me.tsbConnect.Size = New System.Drawing.Size(68, 22)
		Me.tsbConnect.Text = "Connect ..."
		' 
		' tsbDisconnect
		' 
		Me.tsbDisconnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.tsbDisconnect.Image = DirectCast(resources.GetObject("tsbDisconnect.Image"), System.Drawing.Image)
		Me.tsbDisconnect.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbDisconnect.Name = "tsbDisconnect"
		Me.tsbDisconnect.Size = New System.Drawing.Size(70, 22)
		Me.tsbDisconnect.Text = "Disconnect"
		' 
		' tsbAddVideo
		' 
		Me.tsbAddVideo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.tsbAddVideo.Image = DirectCast(resources.GetObject("tsbAddVideo.Image"), System.Drawing.Image)
		Me.tsbAddVideo.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbAddVideo.Name = "tsbAddVideo"
		Me.tsbAddVideo.Size = New System.Drawing.Size(96, 22)
		Me.tsbAddVideo.Text = "Add video file ..."
		' 
		' tsbRemove
		' 
		Me.tsbRemove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.tsbRemove.Image = DirectCast(resources.GetObject("tsbRemove.Image"), System.Drawing.Image)
		Me.tsbRemove.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbRemove.Name = "tsbRemove"
		Me.tsbRemove.Size = New System.Drawing.Size(54, 22)
		Me.tsbRemove.Text = "Remove"
		' 
		' dataGridViewSources
		' 
		Me.dataGridViewSources.AllowUserToAddRows = False
		Me.dataGridViewSources.AllowUserToDeleteRows = False
		Me.dataGridViewSources.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
		Me.dataGridViewSources.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
		Me.dataGridViewSources.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
		Me.dataGridViewSources.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dataGridViewSources.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() { Me.ColumnUse, Me.ColumnTitle, Me.ColumnFormat, Me.ColumnType, Me.ColumnTrackingType})
		Me.dataGridViewSources.Dock = System.Windows.Forms.DockStyle.Fill
		Me.dataGridViewSources.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
		Me.dataGridViewSources.EnableHeadersVisualStyles = False
		Me.dataGridViewSources.Location = New System.Drawing.Point(0, 25)
		Me.dataGridViewSources.MultiSelect = False
		Me.dataGridViewSources.Name = "dataGridViewSources"
		Me.dataGridViewSources.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single
		Me.dataGridViewSources.RowHeadersVisible = False
		dataGridViewCellStyle1.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
		Me.dataGridViewSources.RowsDefaultCellStyle = dataGridViewCellStyle1
		Me.dataGridViewSources.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.dataGridViewSources.Size = New System.Drawing.Size(532, 313)
		Me.dataGridViewSources.TabIndex = 1
		' 
		' ColumnUse
		' 
		Me.ColumnUse.HeaderText = "UseSource"
		Me.ColumnUse.Name = "ColumnUse"
		' 
		' ColumnTitle
		' 
		Me.ColumnTitle.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.ColumnTitle.HeaderText = "Source"
		Me.ColumnTitle.Name = "ColumnTitle"
		Me.ColumnTitle.ReadOnly = True
		' 
		' ColumnFormat
		' 
		Me.ColumnFormat.HeaderText = "Format"
		Me.ColumnFormat.Name = "ColumnFormat"
		' 
		' ColumnType
		' 
		Me.ColumnType.HeaderText = "Type"
		Me.ColumnType.Name = "ColumnType"
		Me.ColumnType.ReadOnly = True
		' 
		' ColumnTrackingType
		' 
		Me.ColumnTrackingType.FillWeight = 120F
		Me.ColumnTrackingType.HeaderText = "Tracking Type"
		Me.ColumnTrackingType.Name = "ColumnTrackingType"
		Me.ColumnTrackingType.Width = 120
		' 
		' SourcesPanel
		' 
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.dataGridViewSources)
		Me.Controls.Add(Me.toolStrip1)
		Me.Name = "SourcesPanel"
		Me.Size = New System.Drawing.Size(532, 338)
		Me.toolStrip1.ResumeLayout(False)
		Me.toolStrip1.PerformLayout()
		CType(Me.dataGridViewSources, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub

	#End Region

	Private WithEvents tsbConnect As ToolStripButton
	Private WithEvents tsbDisconnect As ToolStripButton
	Private WithEvents tsbAddVideo As ToolStripButton
	Private WithEvents tsbRemove As ToolStripButton
	Private WithEvents dataGridViewSources As DataGridView
	Private toolStrip1 As ToolStrip
	Private ColumnUse As DataGridViewCheckBoxColumn
	Private ColumnTitle As DataGridViewTextBoxColumn
	Private ColumnFormat As DataGridViewComboBoxColumn
	Private ColumnType As DataGridViewTextBoxColumn
	Private ColumnTrackingType As DataGridViewComboBoxColumn
End Class
End Namespace
