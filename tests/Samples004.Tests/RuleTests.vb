Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization
Imports Neurotec.Samples
Imports Neurotec.Samples.Code
Imports Neurotec.Samples.Forms
Imports Neurotec.Surveillance

Public Class RuleTests
	Inherits InTempDirectory

	''' <summary>The events of a run on the video, as the main window keeps them.</summary>
	Private Shared Function RunEvents(ByVal name As String, ByVal trackingType As NSurveillanceTrackingType) As List(Of EventData)
		' Each event's details become one EventData each, with source number 1. The list is
		' returned only after the engine has stopped.
		Dim events As New List(Of EventData)()
		Using surveillance As New NSurveillance(), finished As New ManualResetEvent(False)
			surveillance.Sources.Add(Video(name, trackingType))
			AddHandler surveillance.Any, Sub(s, e)
											 For Each details As NSurveillanceEventDetails In e.EventDetailsArray
												 events.Add(New EventData(1, details, e.EventType))
											 Next
										 End Sub
			AddHandler surveillance.IsRunningChanged, Sub(s, e)
														  If Not surveillance.IsRunning Then finished.Set()
													  End Sub
			surveillance.Start()
			' Waits for IsRunning to turn false, for at most 20 seconds.
			Assert.True(finished.WaitOne(20000))
		End Using
		Return events
	End Function

	<Fact>
	Public Sub ALateEventNeverMovesASubjectBack()
		' Uses the run of the first subject to appear.
		Dim events As List(Of EventData) = RunEvents("two-subjects.gif", NSurveillanceTrackingType.Faces)
		Dim appeared As EventData = events.First(Function(e) e.EventType = NSurveillanceEventType.SubjectAppeared)
		Dim subject As SubjectInfo = appeared.CreateSubjectInfo()
		Dim tracks As EventData() = events.Where(Function(e) e.EventType = NSurveillanceEventType.SubjectTrack AndAlso e.UniqueId = subject.UniqueId).ToArray()
		' Newest first: every older event that follows leaves the newest rectangle.
		For Each track As EventData In tracks.Reverse()
			' The tracks are replayed newest first, so every later update is older than the state
			' the subject already holds.
			track.UpdatedSubjectInfo(subject)
		Next
		' The newest rectangle and frame 9 survive, and only one rectangle is kept in time, so
		' older events neither move the subject nor add to its history.
		Assert.Equal(New Rectangle(50, 8, 10, 10), subject.Rectangle)
		Assert.Equal(9UL, subject.FrameIndex)
		Assert.Equal(9UL, subject.LastDetailedAttributesFrameIndex)
		Assert.Single(subject.RectanglesInTime)
		' The disappearance marks the subject as gone and gives it a template.
		events.First(Function(e) e.EventType = NSurveillanceEventType.SubjectDisappeared AndAlso e.UniqueId = subject.UniqueId).UpdatedSubjectInfo(subject)
		Assert.True(subject.Disappeared)
		Assert.NotNull(subject.Template)
		' An ImageCaptured event cannot update a subject and throws InvalidOperationException.
		Assert.Throws(Of InvalidOperationException)(Sub() events.First(Function(e) e.EventType = NSurveillanceEventType.ImageCaptured).UpdatedSubjectInfo(subject))
	End Sub

	<Fact>
	Public Sub ZoneViolationsFollowTheZonesAccess()
		Using form As New MainForm(), config As New SurveillanceConfig(SurveillanceConfig.DBFileName)
			Dim record As Func(Of String, ZoneAccess, ZoneRecord) = Function(id, access) New ZoneRecord() With {.Id = id, .Access = access}
			' Zone records for source 0, one for each access rule, are injected into the form's
			' private _config by reflection.
			config.Zones.Add(0, {record("door", ZoneAccess.NoOne), record("gate", ZoneAccess.AllowCrossBackwards), record("exit", ZoneAccess.AllowCrossForward), record("hall", ZoneAccess.AnyOne)})
			GetType(MainForm).GetField("_config", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(form, config)
			Dim zone As Func(Of String, NSurveillanceZone) = Function(id) New NSurveillanceZone() With {.Id = id}
			' Recomputes the violation text for the subject and returns it.
			Dim violation As Func(Of SubjectInfo, String) = Function(si)
																 form.UpdateSubjectZoneViolationString(si)
																 Return si.ZoneViolationString
															 End Function

			Dim subject As New SubjectInfo()
			subject.CurrentZones.Add(zone("hall"))
			' A subject inside an AnyOne zone has no violation, so the text is Nothing.
			Assert.Null(violation(subject))
			subject.CrossedBackwardZones.Add(zone("exit"))
			' exit allows only forward crossing, so a backward crossing is reported as the wrong
			' direction.
			Assert.Equal("Wrong direction: exit", violation(subject))
			subject.CrossedForwardZones.Add(zone("gate"))
			' gate allows only backward crossing. Its forward crossing is now what gets reported.
			Assert.Equal("Wrong direction: gate", violation(subject))
			subject.CrossedForwardZones.Insert(0, zone("door"))
			' door, which admits no one, reports a plain crossing, and this outranks the
			' wrong-direction cases.
			Assert.Equal("Crossed zone: door", violation(subject))
			subject.CurrentZones.Add(zone("door"))
			' Being inside door outranks every crossing and is reported as access denied.
			Assert.Equal("Access denied: door", violation(subject))
		End Using
	End Sub

	<Fact>
	Public Sub OnlyTheOldestDisappearedSubjectsAreTrimmed()
		Using form As New MainForm()
			' A SceneManager is set so that CheckNodeCount can run without starting the engine.
			GetType(MainForm).GetField("_sceneManager", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(form, New SceneManager())
			Dim tree As SimpleTreeView = Field(Of SimpleTreeView)(form, "treeView")
			' Newest first, as the main window inserts them.
			For Each disappeared As Boolean In {True, False, True, False, True}
				' Each node's text is the node count before its insert. Inserting at 0 gives the
				' order 4,3,2,1,0, where 4, 2 and 0 have disappeared.
				tree.Nodes.Insert(0, New SimpleTreeNode(tree.Nodes.Count.ToString()) With {.Tag = New SubjectInfo() With {.Disappeared = disappeared}})
			Next
			' With a limit of 3, the oldest disappeared nodes are removed until three remain:
			' first 0, then 2, leaving 4,3,1.
			Invoke(form, "CheckNodeCount", 3)
			Assert.Equal({"4", "3", "1"}, tree.Nodes.Select(Function(n) n.Text))
			' A limit of 0 removes the last disappeared node, 4. The live subjects 3 and 1 stay
			' even above the limit.
			Invoke(form, "CheckNodeCount", 0)
			Assert.Equal({"3", "1"}, tree.Nodes.Select(Function(n) n.Text))
		End Using
	End Sub

	<Fact>
	Public Sub ZoneRecordsReadTheirAttributesOnly()
		Dim serializer As New XmlSerializer(GetType(ZoneRecord))
		' The ARGB hex attribute 80FF0000 reads as alpha 128 with pure red. The unknown attribute
		' Other is ignored.
		Dim zone As ZoneRecord = CType(serializer.Deserialize(New StringReader("<Zone Id=""gate"" Type=""Tripwire"" Color=""80FF0000"" FillZone=""true"" FillZoneMaxAlpha=""40"" Access=""NoOne"" Other=""x""><Point X=""1"" Y=""2""/></Zone>")), ZoneRecord)
		Assert.Equal("gate", zone.Id)
		Assert.Equal(NSurveillanceZoneType.Tripwire, zone.Type)
		Assert.Equal(Color.FromArgb(128, 255, 0, 0), zone.Color)
		Assert.True(zone.FillZone)
		Assert.Equal(CByte(40), zone.FillZoneMaxAlpha)
		Assert.Equal(ZoneAccess.NoOne, zone.Access)
		Assert.Equal(3, zone.Points.Length)
		Dim defaults As ZoneRecord = CType(serializer.Deserialize(New StringReader("<Zone Id=""hall""/>")), ZoneRecord)
		' A zone without Type or Access attributes defaults to Patch and AnyOne.
		Assert.Equal(NSurveillanceZoneType.Patch, defaults.Type)
		Assert.Equal(ZoneAccess.AnyOne, defaults.Access)
		' As an array, the root element is ArrayOfZoneRecord with ZoneRecord items, and each item
		' keeps its Id.
		Dim zones As ZoneRecord() = CType(New XmlSerializer(GetType(ZoneRecord())).Deserialize(New StringReader("<ArrayOfZoneRecord><ZoneRecord Id=""a""><Point X=""1"" Y=""2""/></ZoneRecord><ZoneRecord Id=""b""/></ArrayOfZoneRecord>")), ZoneRecord())
		Assert.Equal({"a", "b"}, zones.Select(Function(z) z.Id))
	End Sub

	<Fact>
	Public Sub AScrolledTreeSelectsTheRowUnderTheMouse()
		Using form As New Form(), tree As New SimpleTreeView() With {.Size = New Size(200, 60)}
			For i As Integer = 0 To 9
				tree.Nodes.Add(New SimpleTreeNode("Subject " & i))
			Next
			form.Controls.Add(tree)
			form.Show()
			tree.Refresh()
			' Scrolls so that node 5's top sits at the top of the 60-pixel-high view.
			tree.AutoScrollPosition = New Point(0, tree.Nodes(5).Bounds.Top)
			tree.Refresh()
			' The OnMouseDown overload is chosen explicitly by its MouseEventArgs parameter.
			Dim mouseDown = GetType(SimpleTreeView).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {GetType(MouseEventArgs)}, Nothing)
			mouseDown.Invoke(tree, {New MouseEventArgs(MouseButtons.Left, 1, 20, 5, 0)})
			' A click 5 pixels from the top picks node 5, so the hit test adds the scroll offset
			' to the mouse position.
			Assert.Same(tree.Nodes(5), tree.Selected)
		End Using
	End Sub
End Class
