Namespace Forms
	Partial Class VideoForm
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
			Me.lblFile = New System.Windows.Forms.Label()
			Me.txtFile = New System.Windows.Forms.TextBox()
			Me.btnBrowse = New System.Windows.Forms.Button()
			Me.lblTrackingType = New System.Windows.Forms.Label()
			Me.cbTrackingType = New System.Windows.Forms.ComboBox()
			Me.btnOk = New System.Windows.Forms.Button()
			Me.btnCancel = New System.Windows.Forms.Button()
			Me.openVideoDialog = New System.Windows.Forms.OpenFileDialog()
			Me.SuspendLayout()
			'
			'lblFile
			'
			Me.lblFile.AutoSize = True
			Me.lblFile.Location = New System.Drawing.Point(12, 15)
			Me.lblFile.Name = "lblFile"
			Me.lblFile.Size = New System.Drawing.Size(37, 13)
			Me.lblFile.TabIndex = 0
			Me.lblFile.Text = "Video:"
			'
			'txtFile
			'
			Me.txtFile.Location = New System.Drawing.Point(100, 12)
			Me.txtFile.Name = "txtFile"
			Me.txtFile.Size = New System.Drawing.Size(250, 20)
			Me.txtFile.TabIndex = 1
			'
			'btnBrowse
			'
			Me.btnBrowse.Location = New System.Drawing.Point(356, 10)
			Me.btnBrowse.Name = "btnBrowse"
			Me.btnBrowse.Size = New System.Drawing.Size(75, 23)
			Me.btnBrowse.TabIndex = 2
			Me.btnBrowse.Text = "Browse..."
			Me.btnBrowse.UseVisualStyleBackColor = True
			'
			'lblTrackingType
			'
			Me.lblTrackingType.AutoSize = True
			Me.lblTrackingType.Location = New System.Drawing.Point(12, 44)
			Me.lblTrackingType.Name = "lblTrackingType"
			Me.lblTrackingType.Size = New System.Drawing.Size(75, 13)
			Me.lblTrackingType.TabIndex = 3
			Me.lblTrackingType.Text = "Tracking type:"
			'
			'cbTrackingType
			'
			Me.cbTrackingType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cbTrackingType.Location = New System.Drawing.Point(100, 41)
			Me.cbTrackingType.Name = "cbTrackingType"
			Me.cbTrackingType.Size = New System.Drawing.Size(150, 21)
			Me.cbTrackingType.TabIndex = 4
			'
			'btnOk
			'
			Me.btnOk.Location = New System.Drawing.Point(275, 75)
			Me.btnOk.Name = "btnOk"
			Me.btnOk.Size = New System.Drawing.Size(75, 23)
			Me.btnOk.TabIndex = 5
			Me.btnOk.Text = "OK"
			Me.btnOk.UseVisualStyleBackColor = True
			'
			'btnCancel
			'
			Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.btnCancel.Location = New System.Drawing.Point(356, 75)
			Me.btnCancel.Name = "btnCancel"
			Me.btnCancel.Size = New System.Drawing.Size(75, 23)
			Me.btnCancel.TabIndex = 6
			Me.btnCancel.Text = "Cancel"
			Me.btnCancel.UseVisualStyleBackColor = True
			'
			'openVideoDialog
			'
			Me.openVideoDialog.Filter = "Videos (*.gif;*.tif;*.tiff)|*.gif;*.tif;*.tiff|All files (*.*)|*.*"
			'
			'VideoForm
			'
			Me.AcceptButton = Me.btnOk
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.CancelButton = Me.btnCancel
			Me.ClientSize = New System.Drawing.Size(443, 110)
			Me.Controls.Add(Me.lblFile)
			Me.Controls.Add(Me.txtFile)
			Me.Controls.Add(Me.btnBrowse)
			Me.Controls.Add(Me.lblTrackingType)
			Me.Controls.Add(Me.cbTrackingType)
			Me.Controls.Add(Me.btnOk)
			Me.Controls.Add(Me.btnCancel)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "VideoForm"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Add video"
			Me.ResumeLayout(False)
			Me.PerformLayout()
		End Sub

#End Region

		Private lblFile As System.Windows.Forms.Label
		Private txtFile As System.Windows.Forms.TextBox
		Private WithEvents btnBrowse As System.Windows.Forms.Button
		Private lblTrackingType As System.Windows.Forms.Label
		Private cbTrackingType As System.Windows.Forms.ComboBox
		Private WithEvents btnOk As System.Windows.Forms.Button
		Private btnCancel As System.Windows.Forms.Button
		Private openVideoDialog As System.Windows.Forms.OpenFileDialog
	End Class
End Namespace
