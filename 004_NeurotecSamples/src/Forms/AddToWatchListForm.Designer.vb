Namespace Forms
	Partial Class AddToWatchListForm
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
			Me.pictureBox = New System.Windows.Forms.PictureBox()
			Me.lblId = New System.Windows.Forms.Label()
			Me.txtId = New System.Windows.Forms.TextBox()
			Me.btnOk = New System.Windows.Forms.Button()
			Me.btnCancel = New System.Windows.Forms.Button()
			CType(Me.pictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.SuspendLayout()
			'
			'pictureBox
			'
			Me.pictureBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
			Me.pictureBox.Location = New System.Drawing.Point(12, 12)
			Me.pictureBox.Name = "pictureBox"
			Me.pictureBox.Size = New System.Drawing.Size(160, 160)
			Me.pictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
			Me.pictureBox.TabIndex = 0
			Me.pictureBox.TabStop = False
			'
			'lblId
			'
			Me.lblId.AutoSize = True
			Me.lblId.Location = New System.Drawing.Point(12, 183)
			Me.lblId.Name = "lblId"
			Me.lblId.TabIndex = 1
			Me.lblId.Text = "Subject id:"
			'
			'txtId
			'
			Me.txtId.Location = New System.Drawing.Point(80, 180)
			Me.txtId.Name = "txtId"
			Me.txtId.Size = New System.Drawing.Size(172, 20)
			Me.txtId.TabIndex = 2
			'
			'btnOk
			'
			Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.btnOk.Location = New System.Drawing.Point(96, 212)
			Me.btnOk.Name = "btnOk"
			Me.btnOk.Size = New System.Drawing.Size(75, 23)
			Me.btnOk.TabIndex = 3
			Me.btnOk.Text = "OK"
			Me.btnOk.UseVisualStyleBackColor = True
			'
			'btnCancel
			'
			Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.btnCancel.Location = New System.Drawing.Point(177, 212)
			Me.btnCancel.Name = "btnCancel"
			Me.btnCancel.Size = New System.Drawing.Size(75, 23)
			Me.btnCancel.TabIndex = 4
			Me.btnCancel.Text = "Cancel"
			Me.btnCancel.UseVisualStyleBackColor = True
			'
			'AddToWatchListForm
			'
			Me.AcceptButton = Me.btnOk
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.CancelButton = Me.btnCancel
			Me.ClientSize = New System.Drawing.Size(264, 247)
			Me.Controls.Add(Me.pictureBox)
			Me.Controls.Add(Me.lblId)
			Me.Controls.Add(Me.txtId)
			Me.Controls.Add(Me.btnOk)
			Me.Controls.Add(Me.btnCancel)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "AddToWatchListForm"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Add to watch list"
			CType(Me.pictureBox, System.ComponentModel.ISupportInitialize).EndInit()
			Me.ResumeLayout(False)
			Me.PerformLayout()
		End Sub

#End Region

		Private pictureBox As System.Windows.Forms.PictureBox
		Private lblId As System.Windows.Forms.Label
		Private txtId As System.Windows.Forms.TextBox
		Private btnOk As System.Windows.Forms.Button
		Private btnCancel As System.Windows.Forms.Button
	End Class
End Namespace
