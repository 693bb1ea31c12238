Namespace Forms
	Partial Class SimpleTreeView
		Inherits UserControl

		''' <summary> 
		''' Required method for Designer support - do not modify 
		''' the contents of this method with the code editor.
		''' </summary>
		Private Sub InitializeComponent()
			Me.SuspendLayout()
			'
			'SimpleTreeView
			'
			Me.BackColor = System.Drawing.Color.Transparent
			Me.DoubleBuffered = True
			Me.Name = "SimpleTreeView"
			Me.ResumeLayout(False)
		End Sub
	End Class
End Namespace
