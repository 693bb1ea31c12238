Imports Neurotec.Images
Imports Neurotec.Media
Imports Neurotec.Surveillance

''' <summary>
''' Motion detection on a video file: moving subjects are boxed, and the events of the zone drawn
''' on the view (a line or an area) are listed as they come.
''' </summary>
Partial Public Class MotionDetection
	Inherits UserControl
	Implements ISurveillanceTab

#Region "Private Members"
	''' <summary>
	''' Subscribed in OnTabOpening and removed in OnTabClosing from this same array, so both always
	''' cover the same set; the first four types go to the view, and the five zone types become
	''' lines of the events list.
	''' </summary>
	Private Shared ReadOnly HandledEvents As NSurveillanceEventType() = {NSurveillanceEventType.ImageCaptured, NSurveillanceEventType.SubjectAppeared, NSurveillanceEventType.SubjectTrack, NSurveillanceEventType.SubjectDisappeared, NSurveillanceEventType.ZoneEnter, NSurveillanceEventType.ZoneLeave, NSurveillanceEventType.ZoneCross, NSurveillanceEventType.ZoneCrossForward, NSurveillanceEventType.ZoneCrossBackward}
	Private _surveillance As NSurveillance
#End Region

#Region "Public constructor"
	Public Sub New()
		InitializeComponent()
	End Sub
#End Region

#Region "Private methods"
	''' <summary>
	''' Shows the video's first frame, on which the zone is drawn.
	''' </summary>
	Private Sub SetVideo(ByVal fileName As String)
		txtVideo.Text = fileName
		' The frame has no capture time of its own, so the current time is given; if FromFile
		' throws, the draw button keeps its state and VideoClick shows the error.
		surveillanceView.SetFrame(NImage.FromFile(fileName), DateTime.Now)
		btnDrawZone.Enabled = True
	End Sub

	Private Function CreateZone() As NSurveillanceZone
		Dim zone As New NSurveillanceZone()
		' This Id is what zone events print through RelevantZones, e.g. "subject 3, zone Line".
		zone.Id = If(surveillanceView.ZoneType = NSurveillanceZoneType.Patch, "Area", "Line")
		zone.Type = surveillanceView.ZoneType
		For Each point As Point In surveillanceView.ZonePoints
			zone.Points.Add(point)
		Next
		Return zone
	End Function

	Private Sub SetDrawZones(ByVal draw As Boolean)
		surveillanceView.DrawZones = draw
		' The button text follows the mode, so each click of DrawZoneClick turns drawing on or
		' off.
		btnDrawZone.Text = If(draw, "Finish zone", "Draw zone")
		surveillanceView.Invalidate()
	End Sub

	Private Sub VideoClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtVideo.Click
		btnStart.Focus()
		If openFileDialog.ShowDialog() = DialogResult.OK Then
			Try
				SetVideo(openFileDialog.FileName)
			Catch ex As Exception
				Utilities.ShowError(ex)
			End Try
		End If
	End Sub

	Private Sub DrawZoneClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnDrawZone.Click
		SetDrawZones(Not surveillanceView.DrawZones)
	End Sub

	Private Sub ClearZoneClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnClearZone.Click
		surveillanceView.ZonePoints.Clear()
		surveillanceView.Invalidate()
	End Sub

	Private Sub ZoneTypeCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbLine.CheckedChanged, rbArea.CheckedChanged
		' A zone of the other type is drawn anew.
		surveillanceView.ZoneType = If(rbArea.Checked, NSurveillanceZoneType.Patch, NSurveillanceZoneType.Tripwire)
		surveillanceView.ZonePoints.Clear()
		surveillanceView.Invalidate()
	End Sub

	Private Sub StartClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnStart.Click
		Try
			' Checked before any reader is made, so a missing file gives a plain message rather
			' than a media exception.
			If Not System.IO.File.Exists(txtVideo.Text) Then
				Utilities.ShowError("Failed to create surveillance source using specified file path")
				Return
			End If
			' Drawing is turned off so the zone cannot change once it is sent, and the events of
			' an earlier run are dropped.
			SetDrawZones(False)
			lbZoneEvents.Items.Clear()
			' Each Start adds a fresh source; SurveillanceIsRunningChanged clears Sources when the
			' engine stops, so only this one runs.
			Dim source As New NSurveillanceSource(NSurveillanceTrackingType.MotionDetection, New NMediaReader(txtVideo.Text, NMediaType.Video, False))
			' A line needs two points, an area three.
			If surveillanceView.ZonePoints.Count >= If(rbArea.Checked, 3, 2) Then
				' With too few points the source runs without a zone, and only subject events
				' come.
				source.Zones.Add(CreateZone())
			End If
			Surveillance.Sources.Add(source)
			Surveillance.Start()
		Catch ex As Exception
			Utilities.ShowError(ex)
		End Try
	End Sub

	Private Sub StopClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnStop.Click
		Try
			' The buttons and status are not changed here; SurveillanceIsRunningChanged updates
			' them when the engine reports it has stopped.
			Surveillance.Stop()
		Catch ex As Exception
			Utilities.ShowError(ex)
		End Try
	End Sub

	Private Sub OnZoneEvent(ByVal text As String)
		lbZoneEvents.Items.Add(text)
		' Scrolls so the newest line stays in view.
		lbZoneEvents.TopIndex = lbZoneEvents.Items.Count - 1
	End Sub

	Private Sub OnSubjectEvent(ByVal e As SurveillanceEventData)
		SubjectViewUpdater.Update(surveillanceView, e)
	End Sub

	Private Sub ForwardSurveillanceEvent(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		Try
			Select Case e.EventType
				Case NSurveillanceEventType.ImageCaptured, NSurveillanceEventType.SubjectAppeared, NSurveillanceEventType.SubjectTrack, NSurveillanceEventType.SubjectDisappeared
					' The event data is taken from e here, before the call is queued; the updater
					' uses and disposes it on the control's thread.
					BeginInvoke(New Action(Of SurveillanceEventData)(AddressOf OnSubjectEvent), New SurveillanceEventData(e))
				Case Else
					For Each details As NSurveillanceEventDetails In e.EventDetailsArray
						' E.g. "14:02:07 ZoneCross: subject 3, zone Line"; {0:T} is the long time
						' pattern of the current culture, and several zones are joined with ", ".
						Dim text As String = String.Format("{0:T} {1}: subject {2}, zone {3}", details.TimeStamp.ToLocalTime(), e.EventType, details.TraceIndex, String.Join(", ", details.RelevantZones.Select(Function(z) z.Id)))
						' The text is built first, so nothing reads details after it is disposed.
						details.Dispose()
						BeginInvoke(New Action(Of String)(AddressOf OnZoneEvent), text)
					Next
			End Select
		Catch ex As Exception
			' Errors are shown on the control's thread and are not thrown back into the engine's
			' event call.
			BeginInvoke(New Action(Of Exception)(AddressOf Utilities.ShowError), ex)
		End Try
	End Sub
#End Region

#Region "ISurveillanceTab Members"
	Public Sub OnTabOpening() Implements ISurveillanceTab.OnTabOpening
		For Each eventType As NSurveillanceEventType In HandledEvents
			Surveillance.AddEvent(eventType, AddressOf ForwardSurveillanceEvent)
		Next
	End Sub

	Public Sub OnTabClosing() Implements ISurveillanceTab.OnTabClosing
		' The engine is stopped before the handlers go, so this tab receives no events after it
		' closes.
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
		' The zone controls stay locked while running, so the zone shown matches the one sent with
		' the source.
		gbZone.Enabled = Not isRunning
		If Not isRunning Then
			surveillanceView.ClearSubjects()
			' Clearing the sources lets the next Start add its own source for the file then
			' chosen.
			Surveillance.Sources.Clear()
		End If
	End Sub
#End Region

End Class
