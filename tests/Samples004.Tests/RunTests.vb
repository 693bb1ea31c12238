Imports System.IO
Imports Neurotec.Gui
Imports Neurotec.Samples
Imports Neurotec.Samples.Code
Imports Neurotec.Samples.Forms
Imports Neurotec.Surveillance

Public Class RunTests
	Inherits InTempDirectory

	''' <summary>
	''' The main form's private flag for a running engine.
	''' </summary>
	Private Shared Function IsRunning(ByVal form As MainForm) As Boolean
		Return Field(Of Boolean)(form, "_isRunning")
	End Function

	<Fact>
	Public Sub ACameraRunsUntilStoppedFromTheToolbarOrTheMenu()
		' Turns true only after the first run, so the configuration dialog opened later gets the
		' second branch.
		Dim reopened As Boolean = False
		Using dialogs As New Dialogs(Sub(f)
										 If reopened Then
											 ' Choosing the configuration file leaves the camera used.
											 Field(Of RadioButton)(f, "rbConfigFile").Checked = True
											 f.Close()
											 Assert.Equal(1, CType(f, ConfigurationForm).Config.GetSurveillance(False).Sources.Count)
										 ElseIf TypeOf f Is ConnectToDeviceForm Then
											 ' The video path given as the device parameters makes
											 ' the connected "camera" play that file.
											 CType(f, ConnectToDeviceForm).Parameters = Data("crossing.gif")
											 f.DialogResult = DialogResult.OK
										 ElseIf TypeOf f Is ConfigurationForm Then
											 Dim panel As SourcesPanel = Field(Of SourcesPanel)(f, "sourcesPanel")
											 Field(Of ToolStripButton)(panel, "tsbConnect").PerformClick()
											 Application.DoEvents()
											 Dim grid As DataGridView = Field(Of DataGridView)(panel, "dataGridViewSources")
											 Assert.Equal("Camera crossing", grid.Rows(0).Cells(1).Value)
											 grid.Rows(0).Selected = True
											 ' The camera's format list offers the video's own 80
											 ' x 60 size and 50 fps first.
											 Assert.Equal("80 x 60, 50 fps", CType(grid.Rows(0).Cells(2), DataGridViewComboBoxCell).Items(0).ToString())
											 grid.Rows(0).Cells(0).Value = True
											 Click(f, "btnOk")
										 End If
									 End Sub), form As New MainForm()
			form.Show()
			WaitUntil(Function() IsRunning(form))
			Dim tree As SimpleTreeView = Field(Of SimpleTreeView)(form, "treeView")
			WaitUntil(Function() tree.Nodes.Count >= 2)
			Dim manager As SceneManager = Field(Of SceneManager)(form, "_sceneManager")
			' One connected source gives one item in the scene manager.
			Assert.Equal(1, manager.Items.Count)
			' The scene manager must use the OpenGL view or the plain view, whichever the form
			' chose through _useOpenGL.
			Assert.Same(If(Field(Of Boolean)(form, "_useOpenGL"), CType(Field(Of SurveillanceViewGL)(form, "viewGL"), ISurveillanceView), Field(Of SurveillanceView)(form, "view")), manager.View)

			Field(Of ToolStripButton)(form, "tsbStop").PerformClick()
			WaitUntil(Function() Not IsRunning(form))
			' Stopping from the toolbar marks every listed subject as disappeared.
			Assert.True(tree.Nodes.All(Function(n) CType(n.Tag, SubjectInfo).Disappeared))
			' The menu items start and stop the run just as the toolbar buttons do.
			Field(Of ToolStripMenuItem)(form, "startSurveillanceToolStripMenuItem").PerformClick()
			WaitUntil(Function() IsRunning(form))
			Field(Of ToolStripMenuItem)(form, "stopSurveillanceToolStripMenuItem").PerformClick()
			WaitUntil(Function() Not IsRunning(form))
			reopened = True
			' Reopens the configuration dialog, which the reopened branch of the answer handles.
			Field(Of ToolStripButton)(form, "tsbChangeConfiguration").PerformClick()
			Assert.Empty(dialogs.Messages)
		End Using
	End Sub

	<Fact>
	Public Sub AtMostFourSourcesAreRun()
		Using dialogs As New Dialogs(Sub(f)
										 Dim config As SurveillanceConfig = CType(f, ConfigurationForm).Config
										 For i As Integer = 1 To 5
											 ' Five sources are added straight to the
											 ' configuration's engine, one more than the program
											 ' accepts.
											 config.GetSurveillance(False).Sources.Add(Video("two-subjects.gif", NSurveillanceTrackingType.Faces))
										 Next
										 Click(f, "btnOk")
									 End Sub), form As New MainForm()
			form.Show()
			WaitUntil(Function() dialogs.Messages.Count = 1)
			' The message text must match the program's own text exactly, spelling included.
			Assert.Equal("Maximum of 4 devices are suported by this sample", dialogs.Messages(0))
			Assert.False(IsRunning(form))
		End Using
	End Sub

	<Fact>
	Public Sub AConfigurationFileBringsItsSourcesZonesAndProperties()
		Dim config As String = Path.Combine(TempDirectory, "config.xml")
		' One MotionDetection camera on the crossing video. Its gate is a vertical tripwire at
		' x=40, spanning rows 0 to 59, with access AllowCrossBackwards. The properties set the
		' matching threshold to 42.
		File.WriteAllText(config, String.Format("<SurveillanceConfig><Cameras><Camera Video=""{0}"" TrackingType=""MotionDetection""><Zones>" &
			"<Zone Id=""gate"" Type=""Tripwire"" Access=""AllowCrossBackwards""><Point X=""40"" Y=""0""/><Point X=""40"" Y=""59""/></Zone>" &
			"</Zones></Camera></Cameras><SurveillanceProperties>Matching.Threshold=42</SurveillanceProperties></SurveillanceConfig>", Data("crossing.gif")))
		Using dialogs As New Dialogs(Sub(f)
										 If TypeOf f Is ConfigurationForm Then
											 Field(Of RadioButton)(f, "rbConfigFile").Checked = True
											 Field(Of TextBox)(f, "txtConfigFile").Text = config
											 Click(f, "btnOk")
										 End If
									 End Sub), form As New MainForm()
			form.Show()
			Dim tree As SimpleTreeView = Field(Of SimpleTreeView)(form, "treeView")
			' The single subject is listed and has disappeared, so the file run is complete.
			WaitUntil(Function() tree.Nodes.Count = 1 AndAlso CType(tree.Nodes(0).Tag, SubjectInfo).Disappeared)
			Dim surveillanceConfig As SurveillanceConfig = Field(Of SurveillanceConfig)(form, "_config")
			Assert.True(surveillanceConfig.WithConfigFile)
			Assert.Equal(42, surveillanceConfig.Surveillance.MatchingThreshold)
			Assert.Equal(ZoneAccess.AllowCrossBackwards, surveillanceConfig.Zones.Get(0, "gate").Access)
			Dim zones As SimpleTreeNode = tree.Nodes(0).Nodes("Track").Nodes("Zones")
			' The subject crossed gate forward, which gate does not allow, so the forward entry
			' carries "Wrong direction".
			Assert.Equal({"crossed zone: gate", "crossed forward: gate, Wrong direction"}, zones.Nodes.Select(Function(n) n.Text))
			Assert.Equal("Wrong direction: gate", CType(tree.Nodes(0).Tag, SubjectInfo).ZoneViolationString)
		End Using
	End Sub

	<Fact>
	Public Sub SettingsAreSavedAndAppliedOrRefused()
		' These settings are shared, so they are saved here and restored in Finally, keeping later
		' tests independent of this one.
		Dim displayTime As Integer = SurveillanceConfig.MiscDisplayTime
		Dim properties As String = SurveillanceConfig.SurveillanceProperties
		Dim instances As String = SurveillanceConfig.Instances
		' threshold and newInstances are captured by the answer and changed between clicks, so
		' each click gets a different reply.
		Dim threshold As String = "70"
		Dim newInstances As String = instances
		Try
			Using dialogs As New Dialogs(Sub(f)
											 If TypeOf f Is SettingsForm Then
												 Field(Of NumericUpDown)(f, "numDisplayTime").Value = 1500
												 Dim grid As DataGridView = Field(Of DataGridView)(f, "dgvProperties")
												 ' The property row is found by its name in column 0,
												 ' and the new value goes in column 1.
												 grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = "Matching.Threshold").Cells(1).Value = threshold
												 Field(Of TextBox)(f, "txtInstances").Text = newInstances
												 ' Setting DialogResult closes the modal settings
												 ' dialog with OK.
												 f.DialogResult = DialogResult.OK
											 Else
												 UseVideo(f, "two-subjects.gif", NSurveillanceTrackingType.Faces)
											 End If
										 End Sub), form As New MainForm()
				form.Show()
				WaitUntil(Function() Field(Of SurveillanceConfig)(form, "_config") IsNot Nothing)
				Dim config As SurveillanceConfig = Field(Of SurveillanceConfig)(form, "_config")
				Field(Of ToolStripMenuItem)(form, "settingsToolStripMenuItem").PerformClick()
				Assert.Equal(1500, SurveillanceConfig.MiscDisplayTime)
				Assert.Equal(70, config.Surveillance.MatchingThreshold)
				' An accepted threshold is applied to the running engine and saved in the stored
				' properties string.
				Assert.Contains("Matching.Threshold=70", SurveillanceConfig.SurveillanceProperties)

				threshold = "high"
				Field(Of ToolStripMenuItem)(form, "settingsToolStripMenuItem").PerformClick()
				' A non-numeric threshold is refused with one message, and the saved value stays
				' at 70.
				Assert.StartsWith("Changing of settings failed", dialogs.Messages.Single())
				Assert.Contains("Matching.Threshold=70", SurveillanceConfig.SurveillanceProperties)

				threshold = "70"
				newInstances = "127.0.0.1"
				Field(Of ToolStripMenuItem)(form, "settingsToolStripMenuItem").PerformClick()
				' An instance without a port is refused with a message, and the saved instances
				' stay unchanged.
				Assert.Equal("Changing of settings failed: Instance '127.0.0.1' is not host:port", dialogs.Messages.Last())
				Assert.Equal(instances, SurveillanceConfig.Instances)
			End Using
		Finally
			SurveillanceConfig.MiscDisplayTime = displayTime
			SurveillanceConfig.SurveillanceProperties = properties
			SurveillanceConfig.Instances = instances
		End Try
	End Sub

	<Fact>
	Public Sub AboutShowsTheProgram()
		Using dialogs As New Dialogs(Sub(f) UseVideo(f, "two-subjects.gif", NSurveillanceTrackingType.Faces)), form As New MainForm()
			form.Show()
			WaitUntil(Function() Field(Of SurveillanceConfig)(form, "_config") IsNot Nothing)
			Field(Of ToolStripMenuItem)(form, "aboutToolStripMenuItem").PerformClick()
			' The About box is shown without being modal, so PerformClick returns and Dialogs
			' skips it. The test finds the box among the open forms and closes it itself.
			Dim about As AboutBox = Application.OpenForms.OfType(Of AboutBox)().Single()
			Assert.Equal("Surveillance Sample", Field(Of Label)(about, "lblTitle").Text)
			Assert.Contains("2009-2016", Field(Of Label)(about, "lblCopyright").Text)
			about.Close()
		End Using
	End Sub
End Class
