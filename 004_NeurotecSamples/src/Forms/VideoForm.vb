Imports Neurotec.Media
Imports Neurotec.Surveillance

Namespace Forms
	''' <summary>
	''' A video file and the tracking type to run it with, as a new source.
	''' </summary>
	Partial Public Class VideoForm
		Inherits Form

		''' <summary>
		''' Set only by OkClick once the chosen file exists. It stays Nothing when the dialog is
		''' cancelled, so callers should read ActiveSource only after DialogResult.OK.
		''' </summary>
		Private _activeSource As NSurveillanceSource

		Public Sub New()
			InitializeComponent()
			' The combo holds the enum values themselves, so OkClick can cast SelectedItem
			' straight back to NSurveillanceTrackingType. Index 0 makes Faces the default.
			cbTrackingType.Items.AddRange(New Object() {NSurveillanceTrackingType.Faces, NSurveillanceTrackingType.MotionDetection})
			cbTrackingType.SelectedIndex = 0
		End Sub

		Public ReadOnly Property ActiveSource As NSurveillanceSource
			Get
				Return _activeSource
			End Get
		End Property

		Private Sub BrowseClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
			If openVideoDialog.ShowDialog() = DialogResult.OK Then
				txtFile.Text = openVideoDialog.FileName
			End If
		End Sub

		Private Sub OkClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
			' The check runs before any reader is built, so a wrong path keeps the dialog open. An
			' empty text box also fails File.Exists.
			If Not System.IO.File.Exists(txtFile.Text) Then
				MessageBox.Show("Choose an existing video file.", "Add video", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Return
			End If
			_activeSource = New NSurveillanceSource(CType(cbTrackingType.SelectedItem, NSurveillanceTrackingType), New NMediaReader(txtFile.Text, NMediaType.Video, False))
			' Setting DialogResult on a modal form closes it and returns OK to the caller of
			' ShowDialog.
			DialogResult = DialogResult.OK
		End Sub
	End Class
End Namespace
