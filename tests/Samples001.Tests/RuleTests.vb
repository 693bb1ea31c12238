Imports System.Threading
Imports Neurotec.Images
Imports Neurotec.Media
Imports Neurotec.Samples
Imports Neurotec.Surveillance

Public Class RuleTests
	''' <summary>
	''' Builds a 100x100 view showing a blank 100x100 frame with zone drawing on, so image points
	''' map symmetrically around the view's centre.
	''' </summary>
	Private Shared Function View(ByVal zoneType As NSurveillanceZoneType) As SurveillanceView
		Dim result As New SurveillanceView() With {.Size = New Size(100, 100), .ZoneType = zoneType}
		Using bitmap As New Bitmap(100, 100)
			result.SetFrame(NImage.FromBitmap(bitmap), DateTime.Now)
		End Using
		result.DrawZones = True
		Return result
	End Function

	<Fact>
	Public Sub AreaPointsGoBetweenTheNearestNeighboursAndLinePointsAtTheEnd()
		Using area As SurveillanceView = View(NSurveillanceZoneType.Patch)
			For Each p As Point In {New Point(10, 10), New Point(90, 10), New Point(90, 90), New Point(10, 90)}
				TabTests.ClickImagePoint(area, p.X, p.Y)
			Next
			' The fourth point closes the square at its start; the nearest pair decides the rest.
			TabTests.ClickImagePoint(area, 95, 50)
			' Worked trace: the first three clicks give (10,10),(90,10),(90,90). (10,90) is
			' nearest the last–first pair, so it goes in at the start. (95,50) is nearest the pair
			' (90,10),(90,90), so it goes in between them.
			Assert.Equal({New Point(10, 90), New Point(10, 10), New Point(90, 10), New Point(95, 50), New Point(90, 90)}, area.ZonePoints)
			' The preview follows the mouse and joins its nearest pair of points.
			Invoke(area, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 5, 60, 0))
			Assert.Equal(0, Field(Of Integer)(area, "_mp1"))
			Assert.Equal(1, Field(Of Integer)(area, "_mp2"))
		End Using
		Using line As SurveillanceView = View(NSurveillanceZoneType.Tripwire)
			For Each p As Point In {New Point(10, 10), New Point(90, 90), New Point(11, 12)}
				TabTests.ClickImagePoint(line, p.X, p.Y)
			Next
			' Tripwire points are appended in click order, even when a point lands beside the
			' first one.
			Assert.Equal({New Point(10, 10), New Point(90, 90), New Point(11, 12)}, line.ZonePoints)
		End Using
	End Sub

	<Fact>
	Public Sub EventDataKeepsWhatEachEventTypeCarries()
		Dim kept As New List(Of SurveillanceEventData)()
		Using surveillance As New NSurveillance(), finished As New ManualResetEvent(False)
			surveillance.AddTemplate("any", New Byte(191) {})
			' At threshold 0 the subject's best match is the template enrolled just above under
			' "any", as the last assertion of this test expects.
			surveillance.MatchingThreshold = 0
			surveillance.Sources.Add(New NSurveillanceSource(NSurveillanceTrackingType.Faces, New NMediaReader(Data("two-subjects.gif"), NMediaType.Video, False)))
			' Each event is wrapped in a SurveillanceEventData as it is raised, so its data
			' outlives the event. The wrappers are disposed at the end.
			AddHandler surveillance.Any, Sub(s, e) kept.Add(New SurveillanceEventData(e))
			AddHandler surveillance.IsRunningChanged, Sub(s, e)
														  ' finished is set only when IsRunning turns false,
														  ' so WaitOne lasts until the video ends, for at most
														  ' 20 seconds.
														  If Not surveillance.IsRunning Then finished.Set()
													  End Sub
			surveillance.Start()
			Assert.True(finished.WaitOne(20000))
		End Using
		Dim frame As SurveillanceEventData = kept.First(Function(x) x.EventType = NSurveillanceEventType.ImageCaptured)
		' ImageCaptured carries the 60-pixel-high frame.
		Assert.Equal(60UI, frame.Image.Height)
		Dim faces As SurveillanceEventData = kept.First(Function(x) x.EventType = NSurveillanceEventType.FacesDetected)
		' FacesDetected carries neither an image nor a rectangle.
		Assert.Null(faces.Image)
		Assert.True(faces.Rectangle.IsEmpty)
		Dim appeared As SurveillanceEventData = kept.Last(Function(x) x.EventType = NSurveillanceEventType.SubjectAppeared)
		Assert.Equal(New Rectangle(65, 42, 12, 8), appeared.Rectangle)
		Assert.Equal(1, appeared.TraceIndex)
		Assert.Null(appeared.Image)
		Dim track As SurveillanceEventData = kept.Last(Function(x) x.EventType = NSurveillanceEventType.SubjectTrack)
		' The last track event belongs to frame 9.
		Assert.Equal(9UL, track.FrameIndex)
		Dim gone As SurveillanceEventData = kept.Last(Function(x) x.EventType = NSurveillanceEventType.SubjectDisappeared)
		Assert.Equal(1, gone.TraceIndex)
		Assert.Equal("any", gone.BestMatches.Single().Id)
		' The kept wrappers hold event data, so they are disposed after the asserts.
		kept.ForEach(Sub(x) x.Dispose())
	End Sub
End Class
