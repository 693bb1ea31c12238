Imports Neurotec.Biometrics
Imports Neurotec.Images
Imports Neurotec.Samples.Code

Namespace Forms
	''' <summary>
	''' Adds the face of each image to the watch list, the file name as its id, and lists how each
	''' file went.
	''' </summary>
	Partial Public Class EnrollForm
		Inherits Form

		Public Sub New()
			InitializeComponent()
		End Sub

		Public Property Files As String()

		Public Property Config As SurveillanceConfig

		Private Function Enroll(ByVal fileName As String) As String
			Try
				Dim image As NImage = NImage.FromFile(fileName)
				Dim attributes As NLAttributes = Nothing
				Using template As NLTemplate = NLExtractor.Extract(image, attributes)
					If template Is Nothing Then
						image.Dispose()
						Return "No face found"
					End If
					Config.AddSubject(Guid.NewGuid(), System.IO.Path.GetFileName(fileName), template.Save(), attributes, image)
				End Using
				Return "Enrolled"
			Catch ex As Exception
				Return ex.Message
			End Try
		End Function

		Private Sub EnrollFormShown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
			For Each fileName As String In Files
				Dim item As ListViewItem = lvResults.Items.Add(fileName)
				lvResults.Update()
				item.SubItems.Add(Enroll(fileName))
			Next
			btnClose.Enabled = True
		End Sub
	End Class
End Namespace
