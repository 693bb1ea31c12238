Imports Neurotec.Samples.Code

Namespace Forms
	''' <summary>
	''' Asks for the id under which a subject is added to the watch list, showing its best image.
	''' </summary>
	Partial Public Class AddToWatchListForm
		Inherits Form

		Public Sub New()
			InitializeComponent()
		End Sub

		Public ReadOnly Property SubjectId As String
			Get
				Return txtId.Text.Trim()
			End Get
		End Property

		Public Overloads Function ShowDialog(ByVal subject As SubjectInfo) As DialogResult
			If subject.BestImage IsNot Nothing Then
				pictureBox.Image = subject.BestImage.ToBitmap()
			End If
			Return ShowDialog()
		End Function
	End Class
End Namespace
