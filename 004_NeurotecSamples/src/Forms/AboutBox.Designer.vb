Namespace Forms
	Partial Class AboutBox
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
			Me.lblTitle = New System.Windows.Forms.Label()
			Me.lblVersion = New System.Windows.Forms.Label()
			Me.lblCopyright = New System.Windows.Forms.Label()
			Me.btnOk = New System.Windows.Forms.Button()
			Me.SuspendLayout()
			'
			'lblTitle
			'
			Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
			Me.lblTitle.Location = New System.Drawing.Point(12, 12)
			Me.lblTitle.Name = "lblTitle"
			Me.lblTitle.Size = New System.Drawing.Size(300, 20)
			Me.lblTitle.TabIndex = 0
			'
			'lblVersion
			'
			Me.lblVersion.Location = New System.Drawing.Point(12, 38)
			Me.lblVersion.Name = "lblVersion"
			Me.lblVersion.Size = New System.Drawing.Size(300, 18)
			Me.lblVersion.TabIndex = 1
			'
			'lblCopyright
			'
			Me.lblCopyright.Location = New System.Drawing.Point(12, 60)
			Me.lblCopyright.Name = "lblCopyright"
			Me.lblCopyright.Size = New System.Drawing.Size(300, 18)
			Me.lblCopyright.TabIndex = 2
			'
			'btnOk
			'
			Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.btnOk.Location = New System.Drawing.Point(237, 88)
			Me.btnOk.Name = "btnOk"
			Me.btnOk.Size = New System.Drawing.Size(75, 23)
			Me.btnOk.TabIndex = 3
			Me.btnOk.Text = "OK"
			Me.btnOk.UseVisualStyleBackColor = True
			'
			'AboutBox
			'
			Me.AcceptButton = Me.btnOk
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.ClientSize = New System.Drawing.Size(324, 123)
			Me.Controls.Add(Me.lblTitle)
			Me.Controls.Add(Me.lblVersion)
			Me.Controls.Add(Me.lblCopyright)
			Me.Controls.Add(Me.btnOk)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "About"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.ResumeLayout(False)
		End Sub

#End Region

		Private lblTitle As System.Windows.Forms.Label
		Private lblVersion As System.Windows.Forms.Label
		Private lblCopyright As System.Windows.Forms.Label
		Private WithEvents btnOk As System.Windows.Forms.Button
	End Class
End Namespace
