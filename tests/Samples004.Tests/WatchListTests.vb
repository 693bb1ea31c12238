Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Neurotec.Biometrics
Imports Neurotec.Images
Imports Neurotec.Samples
Imports Neurotec.Samples.Code
Imports Neurotec.Samples.Forms
Imports Neurotec.Surveillance

''' <summary>
''' Each test works with files under TempDirectory, which comes from the base class; MainForm,
''' EnrollForm and the configuration find their data, settings and database through that directory
''' and the Data helper.
''' </summary>
Public Class WatchListTests
	Inherits InTempDirectory

	<Fact>
	Public Sub ADisappearedFaceIsAddedListedMatchedAndCleared()
		Dim added As Boolean = False
		' The Dialogs callback answers every form the test opens: the add form must show a
		' picture, gets the id Anna and closes with OK; the watch list must list Anna with a
		' non-empty first cell; wait forms are skipped; any other form is pointed at a two-subject
		' video that tracks faces.
		Using dialogs As New Dialogs(Sub(f)
										 If TypeOf f Is AddToWatchListForm Then
											 Assert.NotNull(Field(Of PictureBox)(f, "pictureBox").Image)
											 Field(Of TextBox)(f, "txtId").Text = "Anna"
											 f.DialogResult = DialogResult.OK
										 ElseIf TypeOf f Is WatchListForm Then
											 Dim row As DataGridViewRow = Field(Of DataGridView)(f, "dgvRecords").Rows(0)
											 Assert.Equal("Anna", row.Cells(1).Value)
											 Assert.NotNull(row.Cells(0).Value)
											 f.Close()
										 ElseIf Not TypeOf f Is WaitForm Then
											 UseVideo(f, "two-subjects.gif", NSurveillanceTrackingType.Faces)
										 End If
									 End Sub), form As New MainForm()
			form.Show()
			Dim tree As SimpleTreeView = Field(Of SimpleTreeView)(form, "treeView")
			' Both subjects of the video must be tracked and gone before one is picked, so each
			' node already holds its final SubjectInfo.
			WaitUntil(Function() tree.Nodes.Count = 2 AndAlso tree.Nodes.All(Function(n) CType(n.Tag, SubjectInfo).Disappeared))
			Dim config As SurveillanceConfig = Field(Of SurveillanceConfig)(form, "_config")

			' The red square (trace 0) is the older node, at the end.
			tree.Selected = tree.Nodes.Last()
			Assert.True(Field(Of Button)(form, "buttonAddToWatchList").Enabled)
			Click(form, "buttonAddToWatchList")
			WaitUntil(Function() config.FaceRecords.Count = 1)
			Assert.Equal("Anna", config.FaceRecords(0).FaceId)
			' The engine stores a template under the record's Guid as a string, so the record list
			' and the engine's template ids have to match.
			Assert.Equal({config.FaceRecords(0).Guid.ToString()}, config.Surveillance.GetTemplateIds())
			Field(Of ToolStripMenuItem)(form, "watchListToolStripMenuItem").PerformClick()

			Field(Of ToolStripButton)(form, "tsbStart").PerformClick()
			' A second playback of the same video adds two new nodes, which makes four in all.
			' Take(2) takes the newest two, because older nodes sit at the end.
			WaitUntil(Function() tree.Nodes.Count = 4 AndAlso tree.Nodes.All(Function(n) CType(n.Tag, SubjectInfo).Disappeared))
			' For each new subject, the texts under BestMatches in its last child node are joined
			' with commas. One subject should match Anna at 100 and the other should have no
			' matches.
			Dim matches As String() = tree.Nodes.Take(2).Select(Function(n) String.Join(",", n.Nodes.Last().Nodes("BestMatches").Nodes.Select(Function(m) m.Text))).ToArray()
			Assert.Contains("100 Anna", matches)
			Assert.Contains("no matches found", matches)

			' Clearing asks for confirmation first. Answering Yes empties both the record list and
			' the engine's templates.
			dialogs.MessageResult = DialogResult.Yes
			Field(Of ToolStripMenuItem)(form, "clearWatchListToolStripMenuItem").PerformClick()
			Assert.Equal(0, config.FaceRecords.Count)
			Assert.Empty(config.Surveillance.GetTemplateIds())
		End Using
	End Sub

	<Fact>
	Public Sub ImagesAreEnrolledAndKeptAcrossRestarts()
		' All three blocks open the same database file, so the later ones check what the earlier
		' ones saved.
		Using config As New SurveillanceConfig(SurveillanceConfig.DBFileName)
			Using dialogs As New Dialogs(Sub(f)
											 ' The Close button is enabled only after every file
											 ' has been handled, so the results list is complete
											 ' when the dialog closes.
											 WaitUntil(Function() Field(Of Button)(f, "btnClose").Enabled)
											 f.Close()
										 End Sub), form As New EnrollForm() With {.Files = {Data("face.png"), Data("missing.png")}, .Config = config}
				form.ShowDialog()
				Dim results As String() = Field(Of ListView)(form, "lvResults").Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).ToArray()
				Assert.Equal("Enrolled", results(0))
				' missing.png does not exist, so its row shows a message naming the file instead
				' of Enrolled.
				Assert.Contains("missing.png", results(1))
			End Using
			Assert.Equal("face.png", config.FaceRecords(0).FaceId)
		End Using

		Using config As New SurveillanceConfig(SurveillanceConfig.DBFileName)
			Dim [record] As FaceRecord = config.FaceRecords.Single()
			Assert.Equal({[record].Guid.ToString()}, config.Surveillance.GetTemplateIds())
			Assert.Equal(New Rectangle(15, 15, 10, 10), [record].Attributes.BoundingRect)
			Assert.Equal(192, [record].Features.Length)
			Using image As NImage = config.FaceRecords.GetImage([record].Guid)
				Assert.Equal(40UI, image.Width)
			End Using
			Assert.Equal("face.png", config.FaceRecords.GetFaceIdByGuid([record].Guid))
			' A configuration file loaded again while in use replaces its engine and keeps the
			' watch list's templates.
			Dim configFile As String = Path.Combine(TempDirectory, "config.xml")
			File.WriteAllText(configFile, String.Format("<SurveillanceConfig><Cameras><Camera Video=""{0}"" TrackingType=""Faces""/></Cameras></SurveillanceConfig>", Data("two-subjects.gif")))
			' The first load sets up the engine from the file. With WithConfigFile set, the second
			' load has to close the old engine, whose handle is then closed, and load the
			' watch-list templates into the new one.
			config.LoadFromConfig(configFile)
			config.WithConfigFile = True
			Dim loaded As NSurveillance = config.Surveillance
			config.LoadFromConfig(configFile)
			Assert.True(loaded.SafeHandle.IsClosed)
			Assert.Equal({[record].Guid.ToString()}, config.Surveillance.GetTemplateIds())
			' An unknown Guid gives Nothing and cannot be removed. Removing the real record
			' succeeds and is saved, as the third opening finds no records.
			Assert.Null(config.FaceRecords.GetFaceIdByGuid(Guid.NewGuid()))
			Assert.False(config.FaceRecords.Remove(Guid.NewGuid()))
			Assert.True(config.FaceRecords.Remove([record].Guid))
		End Using
		Using config As New SurveillanceConfig(SurveillanceConfig.DBFileName)
			Assert.Equal(0, config.FaceRecords.Count)
		End Using
	End Sub

	''' <summary>
	''' Binding to port 0 lets the operating system choose a free loopback port, which is released
	''' again before the caller uses it.
	''' </summary>
	Private Shared Function FreePort() As Integer
		Dim listener As New TcpListener(IPAddress.Loopback, 0)
		listener.Start()
		Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
		listener.Stop()
		Return port
	End Function

	<Fact>
	Public Sub RecordsAddedOrClearedReachTheOtherInstance()
		' Synchronize is shared, so its value is saved here and put back in Finally.
		Dim synchronize As Boolean = SurveillanceConfig.Synchronize
		Using a As New SurveillanceConfig(Path.Combine(TempDirectory, "a.db")), b As New SurveillanceConfig(Path.Combine(TempDirectory, "b.db"))
			Dim portA As Integer = FreePort(), portB As Integer = FreePort()
			' The tuples cross over: a listens on portA and sends to portB, and b does the
			' reverse.
			For Each pair In {Tuple.Create(a, portA, portB), Tuple.Create(b, portB, portA)}
				pair.Item1.Synchronization.ListenPort = pair.Item2
				pair.Item1.Synchronization.UpdateInstances("127.0.0.1:" & pair.Item3)
				' A listener stopped at once, before its thread waits, ends that thread quietly.
				For i As Integer = 0 To 20
					pair.Item1.Synchronization.StartListener()
				Next
			Next
			Try
				SurveillanceConfig.Synchronize = True
				Dim attributes As NLAttributes = Nothing
				' Extract fills attributes by reference, and AddSubject gets them with the saved
				' template and the image.
				Using image As NImage = NImage.FromFile(Data("face.png")), template As NLTemplate = NLExtractor.Extract(image, attributes)
					a.AddSubject(Guid.NewGuid(), "Anna", template.Save(), attributes, image)
				End Using
				WaitUntil(Function() b.Surveillance.GetTemplateIds().Length = 1)
				Assert.Equal("Anna", b.FaceRecords(0).FaceId)
				Assert.Equal(a.FaceRecords(0).Guid, b.FaceRecords(0).Guid)
				Assert.Equal(New Rectangle(15, 15, 10, 10), b.FaceRecords(0).Attributes.BoundingRect)
				Assert.NotNull(b.FaceRecords.GetImage(b.FaceRecords(0).Guid))
				Assert.Equal(a.Surveillance.GetTemplateIds(), b.Surveillance.GetTemplateIds())

				' Clearing on b must reach a as well, which shows that synchronization works in
				' both directions.
				b.ClearSubjects()
				WaitUntil(Function() a.Surveillance.GetTemplateIds().Length = 0)
				Assert.Equal(0, a.FaceRecords.Count)
			Finally
				SurveillanceConfig.Synchronize = synchronize
			End Try
		End Using
	End Sub
End Class
