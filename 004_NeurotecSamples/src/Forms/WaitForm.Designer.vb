Namespace Forms
	Partial Class WaitForm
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
			Me.lblText = New System.Windows.Forms.Label()
			Me.progressBar = New System.Windows.Forms.ProgressBar()
			Me.SuspendLayout()
			'
			'lblText
			'
			Me.lblText.Location = New System.Drawing.Point(12, 12)
			Me.lblText.Name = "lblText"
			Me.lblText.Size = New System.Drawing.Size(300, 20)
			Me.lblText.TabIndex = 0
			'
			'progressBar
			'
			Me.progressBar.Location = New System.Drawing.Point(12, 38)
			Me.progressBar.Name = "progressBar"
			Me.progressBar.Size = New System.Drawing.Size(300, 18)
			Me.progressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
			Me.progressBar.TabIndex = 1
			'
			'WaitForm
			'
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.ClientSize = New System.Drawing.Size(324, 68)
			Me.ControlBox = False
			Me.Controls.Add(Me.lblText)
			Me.Controls.Add(Me.progressBar)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.Name = "WaitForm"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Please wait"
			Me.ResumeLayout(False)
		End Sub

#End Region

		Private lblText As System.Windows.Forms.Label
		Private progressBar As System.Windows.Forms.ProgressBar
	End Class
End Namespace
