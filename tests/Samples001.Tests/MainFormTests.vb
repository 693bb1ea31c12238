Imports Neurotec.Media
Imports Neurotec.Samples
Imports Neurotec.Surveillance

''' <summary>
''' Reaches the private parts of the sample 001 main form by name through the Ui helpers, on the
''' test's own thread.
''' </summary>
Public Class MainFormTests
	<Fact>
	Public Sub TabsShareTheEngineAndOnlyTheOpenTabListens()
		Using form As New MainForm()
			form.Show()
			Dim surveillance As NSurveillance = Field(Of NSurveillance)(form, "_surveillance")
			Dim tabs As TabControl = Field(Of TabControl)(form, "mainTabControl")
			Assert.Equal({"Count Subjects", "Motion Detection", "Watch List"}, tabs.TabPages.Cast(Of TabPage)().Select(Function(t) t.Text))
			' Every tab page's Tag is an ISurveillanceTab, and each must expose the very
			' NSurveillance held by the form.
			Assert.All(tabs.TabPages.Cast(Of TabPage)(), Sub(t) Assert.Same(surveillance, CType(t.Tag, ISurveillanceTab).Surveillance))

			' Count Subjects closes when Motion Detection opens, so a run there counts nothing.
			tabs.SelectedIndex = 1
			Dim motion As MotionDetection = Field(Of MotionDetection)(form, "motionDetection")
			' SetVideo is private, so it is called by reflection with the path of the test video.
			Invoke(motion, "SetVideo", Data("two-subjects.gif"))
			Click(motion, "btnStart")
			WaitUntil(Function() Field(Of Label)(motion, "lbStatus").Text.EndsWith("Finished."))
			Dim counter As Label = Field(Of Label)(Field(Of CountSubjects)(form, "countSubjects"), "lbSubjectCount")
			' The counter stays at zero although the video has two subjects, which shows the
			' hidden tab no longer receives the shared engine's events.
			Assert.Equal("0", counter.Text)
			' The run leaves no sources behind in the shared engine.
			Assert.Equal(0, surveillance.Sources.Count)
		End Using
	End Sub

	<Fact>
	Public Sub ErrorsOfEventsAreShown()
		Using dialogs As New Dialogs(), form As New MainForm()
			form.Show()
			Dim surveillance As NSurveillance = Field(Of NSurveillance)(form, "_surveillance")
			' The source points at a file that does not exist, so the failure arises inside the
			' engine's run.
			surveillance.Sources.Add(New NSurveillanceSource(NSurveillanceTrackingType.Faces, New NMediaReader(Data("missing.gif"), NMediaType.Video, False)))
			surveillance.Start()
			WaitUntil(Function() dialogs.Messages.Count > 0)
			' Dialogs closed the message box and kept its text, so the test reads what the form
			' reported.
			Assert.Contains("FileNotFoundException", dialogs.Messages(0))
		End Using
	End Sub
End Class
