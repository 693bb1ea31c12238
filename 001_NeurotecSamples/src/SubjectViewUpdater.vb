Imports Neurotec.Surveillance

''' <summary>
''' Shows the frames and subject boxes of engine events on a SurveillanceView, as Count Subjects
''' does, for the tabs that handle further events of their own. Call it on the UI thread.
''' </summary>
Friend NotInheritable Class SubjectViewUpdater
	Private Sub New()
	End Sub

	Public Shared Sub Update(ByVal view As SurveillanceView, ByVal e As SurveillanceEventData)
		Select Case e.EventType
			Case NSurveillanceEventType.ImageCaptured
				' The view takes the frame and disposes it with the next one.
				view.SetFrame(e.Image, e.TimeStamp)
				e.Image = Nothing
			Case NSurveillanceEventType.SubjectAppeared
				view.AddSubject(New Subject() With {.Id = e.TraceIndex, .Rectangle = e.Rectangle, .LastUpdate = e.TimeStamp})
			Case NSurveillanceEventType.SubjectTrack
				Dim subject As Subject = view.GetSubject(e.TraceIndex)
				' Only a newer frame moves the box, as in Count Subjects.
				If subject IsNot Nothing AndAlso subject.FrameIndex < e.FrameIndex Then
					subject.Rectangle = e.Rectangle
					subject.LastUpdate = e.TimeStamp
					subject.FrameIndex = e.FrameIndex
				End If
			Case NSurveillanceEventType.SubjectDisappeared
				view.RemoveSubject(e.TraceIndex)
		End Select
		e.Dispose()
	End Sub
End Class
