Imports Neurotec.Biometrics
Imports Neurotec.Images
Imports Neurotec.Media
Imports Neurotec.Surveillance

''' <summary>
''' Face images are enrolled into the engine's watch list (the file name is the id); when a face
''' of the video disappears, its best matches from the watch list are listed.
''' </summary>
Partial Public Class WatchList
	Inherits UserControl
	Implements ISurveillanceTab

#Region "Private Members"
	''' <summary>
	''' Only subject events are handled; the watch list matches arrive with SubjectDisappeared.
	''' </summary>
	Private Shared ReadOnly HandledEvents As NSurveillanceEventType() = {NSurveillanceEventType.ImageCaptured, NSurveillanceEventType.SubjectAppeared, NSurveillanceEventType.SubjectTrack, NSurveillanceEventType.SubjectDisappeared}
	Private _surveillance As NSurveillance
#End Region

#Region "Public constructor"
	Public Sub New()
		InitializeComponent()
	End Sub
#End Region

#Region "Private methods"
	Private Sub RefreshTemplates()
		lbTemplates.Items.Clear()
		' The list is read back from the engine, so it shows the ids it actually holds, not the
		' files that were chosen.
		lbTemplates.Items.AddRange(Surveillance.GetTemplateIds())
	End Sub

	''' <summary>
	''' Adds a template of the face in each image; an image without a face is reported.
	''' </summary>
	Private Sub Enroll(ByVal fileNames As String())
		For Each fileName As String In fileNames
			Try
				' Extract fills attributes; this method does not read them afterwards.
				Dim attributes As NLAttributes = Nothing
				Using image As NImage = NImage.FromFile(fileName)
					Dim template As NLTemplate = NLExtractor.Extract(image, attributes)
					' Extract gives Nothing when it finds no face; that file is reported and
					' skipped, and the rest are still enrolled.
					If template Is Nothing Then
						Utilities.ShowError(String.Format("No face found in {0}", fileName))
						' Continue For leaves the Using block, so the image is still disposed.
						Continue For
					End If
					Using template
						' The id is the file name without its folder, e.g. "faces\a.png" gives
						' "a.png".
						Surveillance.AddTemplate(System.IO.Path.GetFileName(fileName), template.Save())
					End Using
				End Using
			Catch ex As Exception
				' A failing file is reported, and the loop goes on with the next one.
				Utilities.ShowError(ex)
			End Try
		Next
		' Refreshed once, after all files, rather than once per file.
		RefreshTemplates()
	End Sub

	Private Sub EnrollClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnEnroll.Click
		If openImagesDialog.ShowDialog() = DialogResult.OK Then
			Enroll(openImagesDialog.FileNames)
		End If
	End Sub

	Private Sub RemoveClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
		Try
			' With nothing selected only the list is refreshed.
			If lbTemplates.SelectedItem IsNot Nothing Then
				Surveillance.RemoveTemplate(CStr(lbTemplates.SelectedItem))
			End If
			RefreshTemplates()
		Catch ex As Exception
			Utilities.ShowError(ex)
		End Try
	End Sub

	Private Sub ClearClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnClear.Click
		Try
			Surveillance.RemoveAllTemplates()
			RefreshTemplates()
		Catch ex As Exception
			Utilities.ShowError(ex)
		End Try
	End Sub

	Private Sub VideoClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtVideo.Click
		btnStart.Focus()
		If openVideoDialog.ShowDialog() = DialogResult.OK Then
			txtVideo.Text = openVideoDialog.FileName
		End If
	End Sub

	Private Sub StartClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnStart.Click
		Try
			If Not System.IO.File.Exists(txtVideo.Text) Then
				Utilities.ShowError("Failed to create surveillance source using specified file path")
				Return
			End If
			lbMatches.Items.Clear()
			' One face-tracking source per Start; SurveillanceIsRunningChanged clears it when the
			' engine stops.
			Surveillance.Sources.Add(New NSurveillanceSource(NSurveillanceTrackingType.Faces, New NMediaReader(txtVideo.Text, NMediaType.Video, False)))
			Surveillance.Start()
		Catch ex As Exception
			Utilities.ShowError(ex)
		End Try
	End Sub

	Private Sub StopClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnStop.Click
		Try
			Surveillance.Stop()
		Catch ex As Exception
			Utilities.ShowError(ex)
		End Try
	End Sub

	Private Sub OnSubjectEvent(ByVal e As SurveillanceEventData)
		If e.EventType = NSurveillanceEventType.SubjectDisappeared Then
			' E.g. "Subject 2: a.png (85), b.png (40)", in the order the engine gives; an empty
			' array gives "Subject 2: no match".
			Dim matches As String = If(e.BestMatches.Length = 0, "no match", String.Join(", ", e.BestMatches.Select(Function(m) String.Format("{0} ({1})", m.Id, m.Score))))
			lbMatches.Items.Add(String.Format("Subject {0}: {1}", e.TraceIndex, matches))
		End If
		' The matches are read first, because the updater disposes e.
		SubjectViewUpdater.Update(surveillanceView, e)
	End Sub

	Private Sub ForwardSurveillanceEvent(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		Try
			' Every handled event goes the same way; OnSubjectEvent tells them apart on the
			' control's thread.
			BeginInvoke(New Action(Of SurveillanceEventData)(AddressOf OnSubjectEvent), New SurveillanceEventData(e))
		Catch ex As Exception
			BeginInvoke(New Action(Of Exception)(AddressOf Utilities.ShowError), ex)
		End Try
	End Sub
#End Region

#Region "ISurveillanceTab Members"
	Public Sub OnTabOpening() Implements ISurveillanceTab.OnTabOpening
		' The list is rebuilt on each opening, so it shows the engine's templates as they are at
		' that moment.
		RefreshTemplates()
		For Each eventType As NSurveillanceEventType In HandledEvents
			Surveillance.AddEvent(eventType, AddressOf ForwardSurveillanceEvent)
		Next
	End Sub

	Public Sub OnTabClosing() Implements ISurveillanceTab.OnTabClosing
		' Stopped before unsubscribing, so no event reaches this tab after it closes.
		If Surveillance.IsRunning Then
			Surveillance.Stop()
		End If
		For Each eventType As NSurveillanceEventType In HandledEvents
			Surveillance.RemoveEvent(eventType, AddressOf ForwardSurveillanceEvent)
		Next
	End Sub

	Public Property Surveillance() As NSurveillance Implements ISurveillanceTab.Surveillance
		Get
			Return _surveillance
		End Get
		Set(ByVal value As NSurveillance)
			_surveillance = value
		End Set
	End Property

	Public Sub SurveillanceIsRunningChanged(ByVal isRunning As Boolean) Implements ISurveillanceTab.SurveillanceIsRunningChanged
		lbStatus.Text = String.Format("Surveillance status: {0}", If(isRunning, "Running.", "Finished."))
		btnStart.Enabled = Not isRunning
		btnStop.Enabled = isRunning
		txtVideo.Enabled = Not isRunning
		If Not isRunning Then
			surveillanceView.ClearSubjects()
			Surveillance.Sources.Clear()
		End If
	End Sub
#End Region

End Class
