Namespace Forms

Partial Class SurveillanceViewGL

	Private Sub InitializeComponent()
		Me.SuspendLayout()
		'
		'SurveillanceView
		'
		Me.AutoScaleDimensions = New SizeF(6.0F, 13.0F)
		Me.AutoScroll = True
		Me.BackColor = SystemColors.Control
		Me.Name = "SurveillanceView"
		Me.ResumeLayout(False)
	End Sub

End Class
End Namespace
