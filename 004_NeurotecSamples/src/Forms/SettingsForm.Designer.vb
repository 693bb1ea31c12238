Namespace Forms
	Partial Class SettingsForm
		''' <summary>
		''' Required designer variable.
		''' </summary>
		Private components As System.ComponentModel.IContainer = Nothing

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing AndAlso (components IsNot Nothing) Then
				components.Dispose()
			End If
			MyBase.Dispose(disposing)
		End Sub

#Region "Windows Form Designer generated code"

		Private Sub InitializeComponent()
			Me.lblDisplayTime = New System.Windows.Forms.Label()
			Me.numDisplayTime = New System.Windows.Forms.NumericUpDown()
			Me.chkTrackLine = New System.Windows.Forms.CheckBox()
			Me.lblTrackLineTime = New System.Windows.Forms.Label()
			Me.numTrackLineTime = New System.Windows.Forms.NumericUpDown()
			Me.lblTreeNodes = New System.Windows.Forms.Label()
			Me.numTreeNodes = New System.Windows.Forms.NumericUpDown()
			Me.lblProperties = New System.Windows.Forms.Label()
			Me.dgvProperties = New System.Windows.Forms.DataGridView()
			Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
			Me.colValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
			Me.chkSynchronize = New System.Windows.Forms.CheckBox()
			Me.lblListenPort = New System.Windows.Forms.Label()
			Me.numListenPort = New System.Windows.Forms.NumericUpDown()
			Me.lblInstances = New System.Windows.Forms.Label()
			Me.txtInstances = New System.Windows.Forms.TextBox()
			Me.btnOk = New System.Windows.Forms.Button()
			Me.btnCancel = New System.Windows.Forms.Button()
			CType(Me.dgvProperties, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.SuspendLayout()
			'
			'lblDisplayTime
			'
			Me.lblDisplayTime.AutoSize = True
			Me.lblDisplayTime.Location = New System.Drawing.Point(12, 14)
			Me.lblDisplayTime.Name = "lblDisplayTime"
			Me.lblDisplayTime.TabIndex = 0
			Me.lblDisplayTime.Text = "Subject display time (ms):"
			'
			'numDisplayTime
			'
			Me.numDisplayTime.Location = New System.Drawing.Point(200, 12)
			Me.numDisplayTime.Maximum = New Decimal(New Integer() {600000, 0, 0, 0})
			Me.numDisplayTime.Name = "numDisplayTime"
			Me.numDisplayTime.Size = New System.Drawing.Size(80, 20)
			Me.numDisplayTime.TabIndex = 1
			'
			'chkTrackLine
			'
			Me.chkTrackLine.AutoSize = True
			Me.chkTrackLine.Location = New System.Drawing.Point(15, 40)
			Me.chkTrackLine.Name = "chkTrackLine"
			Me.chkTrackLine.TabIndex = 2
			Me.chkTrackLine.Text = "Display subject track line"
			Me.chkTrackLine.UseVisualStyleBackColor = True
			'
			'lblTrackLineTime
			'
			Me.lblTrackLineTime.AutoSize = True
			Me.lblTrackLineTime.Location = New System.Drawing.Point(12, 66)
			Me.lblTrackLineTime.Name = "lblTrackLineTime"
			Me.lblTrackLineTime.TabIndex = 3
			Me.lblTrackLineTime.Text = "Track line display time (ms):"
			'
			'numTrackLineTime
			'
			Me.numTrackLineTime.Location = New System.Drawing.Point(200, 64)
			Me.numTrackLineTime.Maximum = New Decimal(New Integer() {600000, 0, 0, 0})
			Me.numTrackLineTime.Name = "numTrackLineTime"
			Me.numTrackLineTime.Size = New System.Drawing.Size(80, 20)
			Me.numTrackLineTime.TabIndex = 4
			'
			'lblTreeNodes
			'
			Me.lblTreeNodes.AutoSize = True
			Me.lblTreeNodes.Location = New System.Drawing.Point(12, 92)
			Me.lblTreeNodes.Name = "lblTreeNodes"
			Me.lblTreeNodes.TabIndex = 5
			Me.lblTreeNodes.Text = "Maximal subject tree size:"
			'
			'numTreeNodes
			'
			Me.numTreeNodes.Location = New System.Drawing.Point(200, 90)
			Me.numTreeNodes.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
			Me.numTreeNodes.Name = "numTreeNodes"
			Me.numTreeNodes.Size = New System.Drawing.Size(80, 20)
			Me.numTreeNodes.TabIndex = 6
			'
			'lblProperties
			'
			Me.lblProperties.AutoSize = True
			Me.lblProperties.Location = New System.Drawing.Point(12, 120)
			Me.lblProperties.Name = "lblProperties"
			Me.lblProperties.TabIndex = 7
			Me.lblProperties.Text = "Engine properties:"
			'
			'dgvProperties
			'
			Me.dgvProperties.AllowUserToAddRows = False
			Me.dgvProperties.AllowUserToDeleteRows = False
			Me.dgvProperties.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
			Me.dgvProperties.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colValue})
			Me.dgvProperties.Location = New System.Drawing.Point(12, 138)
			Me.dgvProperties.Name = "dgvProperties"
			Me.dgvProperties.RowHeadersVisible = False
			Me.dgvProperties.Size = New System.Drawing.Size(400, 200)
			Me.dgvProperties.TabIndex = 8
			'
			'colName
			'
			Me.colName.HeaderText = "Name"
			Me.colName.Name = "colName"
			Me.colName.ReadOnly = True
			Me.colName.Width = 250
			'
			'colValue
			'
			Me.colValue.HeaderText = "Value"
			Me.colValue.Name = "colValue"
			Me.colValue.Width = 130
			'
			'chkSynchronize
			'
			Me.chkSynchronize.AutoSize = True
			Me.chkSynchronize.Location = New System.Drawing.Point(15, 350)
			Me.chkSynchronize.Name = "chkSynchronize"
			Me.chkSynchronize.TabIndex = 9
			Me.chkSynchronize.Text = "Synchronize the watch list with other instances"
			Me.chkSynchronize.UseVisualStyleBackColor = True
			'
			'lblListenPort
			'
			Me.lblListenPort.AutoSize = True
			Me.lblListenPort.Location = New System.Drawing.Point(12, 378)
			Me.lblListenPort.Name = "lblListenPort"
			Me.lblListenPort.TabIndex = 10
			Me.lblListenPort.Text = "Listen port:"
			'
			'numListenPort
			'
			Me.numListenPort.Location = New System.Drawing.Point(200, 376)
			Me.numListenPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
			Me.numListenPort.Name = "numListenPort"
			Me.numListenPort.Size = New System.Drawing.Size(80, 20)
			Me.numListenPort.TabIndex = 11
			'
			'lblInstances
			'
			Me.lblInstances.AutoSize = True
			Me.lblInstances.Location = New System.Drawing.Point(12, 404)
			Me.lblInstances.Name = "lblInstances"
			Me.lblInstances.TabIndex = 12
			Me.lblInstances.Text = "Instances (host:port, separated by ';'):"
			'
			'txtInstances
			'
			Me.txtInstances.Location = New System.Drawing.Point(12, 422)
			Me.txtInstances.Name = "txtInstances"
			Me.txtInstances.Size = New System.Drawing.Size(400, 20)
			Me.txtInstances.TabIndex = 13
			'
			'btnOk
			'
			Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.btnOk.Location = New System.Drawing.Point(256, 456)
			Me.btnOk.Name = "btnOk"
			Me.btnOk.Size = New System.Drawing.Size(75, 23)
			Me.btnOk.TabIndex = 14
			Me.btnOk.Text = "OK"
			Me.btnOk.UseVisualStyleBackColor = True
			'
			'btnCancel
			'
			Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.btnCancel.Location = New System.Drawing.Point(337, 456)
			Me.btnCancel.Name = "btnCancel"
			Me.btnCancel.Size = New System.Drawing.Size(75, 23)
			Me.btnCancel.TabIndex = 15
			Me.btnCancel.Text = "Cancel"
			Me.btnCancel.UseVisualStyleBackColor = True
			'
			'SettingsForm
			'
			Me.AcceptButton = Me.btnOk
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.CancelButton = Me.btnCancel
			Me.ClientSize = New System.Drawing.Size(424, 491)
			Me.Controls.Add(Me.lblDisplayTime)
			Me.Controls.Add(Me.numDisplayTime)
			Me.Controls.Add(Me.chkTrackLine)
			Me.Controls.Add(Me.lblTrackLineTime)
			Me.Controls.Add(Me.numTrackLineTime)
			Me.Controls.Add(Me.lblTreeNodes)
			Me.Controls.Add(Me.numTreeNodes)
			Me.Controls.Add(Me.lblProperties)
			Me.Controls.Add(Me.dgvProperties)
			Me.Controls.Add(Me.chkSynchronize)
			Me.Controls.Add(Me.lblListenPort)
			Me.Controls.Add(Me.numListenPort)
			Me.Controls.Add(Me.lblInstances)
			Me.Controls.Add(Me.txtInstances)
			Me.Controls.Add(Me.btnOk)
			Me.Controls.Add(Me.btnCancel)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "SettingsForm"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Settings"
			CType(Me.dgvProperties, System.ComponentModel.ISupportInitialize).EndInit()
			Me.ResumeLayout(False)
			Me.PerformLayout()
		End Sub

#End Region

		Private lblDisplayTime As System.Windows.Forms.Label
		Private numDisplayTime As System.Windows.Forms.NumericUpDown
		Private chkTrackLine As System.Windows.Forms.CheckBox
		Private lblTrackLineTime As System.Windows.Forms.Label
		Private numTrackLineTime As System.Windows.Forms.NumericUpDown
		Private lblTreeNodes As System.Windows.Forms.Label
		Private numTreeNodes As System.Windows.Forms.NumericUpDown
		Private lblProperties As System.Windows.Forms.Label
		Private dgvProperties As System.Windows.Forms.DataGridView
		Private colName As System.Windows.Forms.DataGridViewTextBoxColumn
		Private colValue As System.Windows.Forms.DataGridViewTextBoxColumn
		Private chkSynchronize As System.Windows.Forms.CheckBox
		Private lblListenPort As System.Windows.Forms.Label
		Private numListenPort As System.Windows.Forms.NumericUpDown
		Private lblInstances As System.Windows.Forms.Label
		Private txtInstances As System.Windows.Forms.TextBox
		Private btnOk As System.Windows.Forms.Button
		Private btnCancel As System.Windows.Forms.Button
	End Class
End Namespace
