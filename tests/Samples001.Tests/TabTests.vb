Imports Neurotec.Devices
Imports Neurotec.Gui
Imports Neurotec.Samples

''' <summary>
''' Drives the three tabs of sample 001 through their private controls, with test videos in place of
''' cameras.
''' </summary>
Public Class TabTests
	<Fact>
	Public Sub CountSubjectsCountsTheSubjectsOfAVideo()
		Using form As New MainForm()
			form.Show()
			Dim tab As CountSubjects = Field(Of CountSubjects)(form, "countSubjects")
			Dim view As SurveillanceView = Field(Of SurveillanceView)(tab, "surveillanceView")
			Field(Of RadioButton)(tab, "rbVideo").Checked = True
			Field(Of TextBox)(tab, "txtVideo").Text = Data("two-subjects.gif")
			Click(tab, "btnStartSurveillance")
			' Both subjects are boxed while they move.
			WaitUntil(Function() Field(Of Dictionary(Of Integer, Subject))(view, "_subjects").Count = 2)
			WaitUntil(Function() Field(Of Label)(tab, "lbStatus").Text = "Surveillance status: Finished.")
			Assert.Equal("2", Field(Of Label)(tab, "lbSubjectCount").Text)
			' After the run the view still holds the last frame, which is 80 pixels wide.
			Assert.Equal(80UI, Field(Of Neurotec.Images.NImage)(view, "_image").Width)
			' The start button is enabled again once the run has finished.
			Assert.True(Field(Of Button)(tab, "btnStartSurveillance").Enabled)
		End Using
	End Sub

	<Fact>
	Public Sub CountSubjectsRunsAConnectedCameraUntilStopped()
		Using dialogs As New Dialogs(Sub(f)
										  ' The video path is passed as the device parameters, so
										  ' the file acts as a camera named after it.
										  CType(f, ConnectToDeviceForm).Parameters = Data("crossing.gif")
										  f.DialogResult = DialogResult.OK
									  End Sub), form As New MainForm()
			form.Show()
			Dim tab As CountSubjects = Field(Of CountSubjects)(form, "countSubjects")
			Click(tab, "btnConnect")
			Dim cameras As ComboBox = Field(Of ComboBox)(tab, "cbCameras")
			Assert.Equal("Camera crossing", cameras.SelectedItem.ToString())
			Assert.True(Field(Of Button)(tab, "btnDisconnect").Enabled)

			Click(tab, "btnStartSurveillance")
			WaitUntil(Function() Field(Of Label)(tab, "lbSubjectCount").Text = "2")
			' The button name, with its lowercase s, must match the field exactly for the
			' reflection lookup.
			Click(tab, "btnStopsurveillance")
			WaitUntil(Function() Field(Of Label)(tab, "lbStatus").Text = "Surveillance status: Finished.")

			Click(tab, "btnDisconnect")
			' Disconnecting empties the camera list without raising any error message.
			Assert.Equal(0, cameras.Items.Count)
			Assert.Empty(dialogs.Messages)
		End Using
	End Sub

	<Fact>
	Public Sub MotionDetectionListsTheEventsOfTheDrawnZone()
		Using form As New MainForm()
			form.Show()
			Field(Of TabControl)(form, "mainTabControl").SelectedIndex = 1
			Dim tab As MotionDetection = Field(Of MotionDetection)(form, "motionDetection")
			Dim view As SurveillanceView = Field(Of SurveillanceView)(tab, "surveillanceView")
			Invoke(tab, "SetVideo", Data("crossing.gif"))
			Click(tab, "btnDrawZone")
			' A line from the bottom to the top of the frame: the subject crosses it left to right, against its arrow.
			ClickImagePoint(view, 40, 55)
			ClickImagePoint(view, 40, 5)
			' Points clicked in image coordinates are stored exactly as given.
			Assert.Equal({New Point(40, 55), New Point(40, 5)}, view.ZonePoints)
			Click(tab, "btnStart")
			WaitUntil(Function() Field(Of Label)(tab, "lbStatus").Text.EndsWith("Finished."))
			Dim events As String() = Field(Of ListBox)(tab, "lbZoneEvents").Items.Cast(Of String)().ToArray()
			' The subject crosses once, so the list holds one ZoneCross and one ZoneCrossBackward
			' line, for subject 0 and zone "Line".
			Assert.Equal(2, events.Length)
			Assert.EndsWith("ZoneCross: subject 0, zone Line", events(0))
			Assert.EndsWith("ZoneCrossBackward: subject 0, zone Line", events(1))
		End Using
	End Sub

	<Fact>
	Public Sub WatchListMatchesEnrolledFaces()
		Using form As New MainForm()
			form.Show()
			Field(Of TabControl)(form, "mainTabControl").SelectedIndex = 2
			Dim tab As WatchList = Field(Of WatchList)(form, "watchList")
			' The string array is wrapped in an Object array so that it reaches Enroll as its
			' single argument, rather than being spread over the ParamArray.
			Invoke(tab, "Enroll", New Object() {New String() {Data("face.png"), Data("crossing.gif")}})
			Dim templates As ListBox = Field(Of ListBox)(tab, "lbTemplates")
			' The template list shows file names only, in the order they were enrolled.
			Assert.Equal({"face.png", "crossing.gif"}, templates.Items.Cast(Of String)())

			templates.SelectedIndex = 1
			Click(tab, "btnRemove")
			Assert.Equal({"face.png"}, templates.Items.Cast(Of String)())

			Field(Of TextBox)(tab, "txtVideo").Text = Data("two-subjects.gif")
			Click(tab, "btnStart")
			WaitUntil(Function() Field(Of Label)(tab, "lbStatus").Text.EndsWith("Finished."))
			' Subject 0 matches face.png with the score 100 shown in parentheses. Subject 1
			' matches nothing.
			Assert.Equal({"Subject 0: face.png (100)", "Subject 1: no match"}, Field(Of ListBox)(tab, "lbMatches").Items.Cast(Of String)())

			Click(tab, "btnClear")
			Assert.Empty(templates.Items)
		End Using
	End Sub

	''' <summary>Clicks the view inside the pixel where the given image point is shown.</summary>
	Friend Shared Sub ClickImagePoint(ByVal view As SurveillanceView, ByVal x As Integer, ByVal y As Integer)
		' _image supplies the frame size, which sets the centre the view maps around.
		Dim image As Neurotec.Images.NImage = Field(Of Neurotec.Images.NImage)(view, "_image")
		' Maps an image coordinate to a view coordinate about both centres, with \ giving the
		' integer image centre. The 0.4 nudge away from the centre lands inside the pixel. Example
		' at zoom 1 on a 100 grid: p=10 gives 50+(10-50-0.4)=9.6, which rounds to 10.
		Dim toScreen As Func(Of Integer, Integer, Integer, Integer) = Function(p, imageSize, viewSize) CInt(Math.Round(viewSize / 2 + (p - imageSize \ 2 + 0.4 * Math.Sign(p - imageSize \ 2)) * view.Zoom))
		Dim e As New MouseEventArgs(MouseButtons.Left, 1, toScreen(x, CInt(image.Width), view.Width), toScreen(y, CInt(image.Height), view.Height), 0)
		' Moving first lets the view track the pointer at the click point, as with a real mouse,
		' before the click is handled.
		Invoke(view, "OnMouseMove", e)
		Invoke(view, "OnMouseClick", e)
	End Sub
End Class
