Imports System.IO
Imports Neurotec.Media
Imports Neurotec.Samples.Code
Imports Neurotec.Samples.Forms
Imports Neurotec.Surveillance

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs in a directory of its own, where the program keeps its watch list file.
''' </summary>
Public MustInherit Class InTempDirectory
	Implements IDisposable

	''' <summary>
	''' The current directory is saved before the constructor changes it, so Dispose can restore it.
	''' </summary>
	Private ReadOnly _previous As String = Environment.CurrentDirectory
	''' <summary>
	''' The GUID in "N" format makes each test's directory name unique.
	''' </summary>
	Protected ReadOnly TempDirectory As String = Path.Combine(Path.GetTempPath(), "samples004-" & Guid.NewGuid().ToString("N"))

	Protected Sub New()
		Directory.CreateDirectory(TempDirectory)
		' The program keeps its watch list file relative to the current directory, so each test
		' starts without one.
		Environment.CurrentDirectory = TempDirectory
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Environment.CurrentDirectory = _previous
		Try
			' The directory and everything in it are deleted. An IOException, such as a file still
			' in use, is ignored so that cleanup cannot fail the test. Other exceptions still
			' propagate.
			Directory.Delete(TempDirectory, True)
		Catch ex As IOException
		End Try
	End Sub

	''' <summary>
	''' Builds a source that reads the named test video.
	''' </summary>
	Protected Shared Function Video(ByVal name As String, ByVal trackingType As NSurveillanceTrackingType) As NSurveillanceSource
		Return New NSurveillanceSource(trackingType, New NMediaReader(Data(name), NMediaType.Video, False))
	End Function

	''' <summary>
	''' Answers the configuration dialog: the given video is added through the sources panel and
	''' used.
	''' </summary>
	Protected Shared Sub UseVideo(ByVal dialog As Form, ByVal name As String, ByVal trackingType As NSurveillanceTrackingType)
		' SelectedItem can be set to the enum value because VideoForm fills its combo with those
		' enum values.
		If TypeOf dialog Is VideoForm Then
			Field(Of TextBox)(dialog, "txtFile").Text = Data(name)
			Field(Of ComboBox)(dialog, "cbTrackingType").SelectedItem = trackingType
			Click(dialog, "btnOk")
		ElseIf TypeOf dialog Is ConfigurationForm Then
			Dim panel As SourcesPanel = Field(Of SourcesPanel)(dialog, "sourcesPanel")
			' The Add video button opens VideoForm modally. The callers' Dialogs answers send that
			' form back here, to the VideoForm branch, so PerformClick returns once the video has
			' been added.
			Field(Of ToolStripButton)(panel, "tsbAddVideo").PerformClick()
			' Pumps pending messages so the grid shows the new source before its last row is read.
			Application.DoEvents()
			Dim grid As DataGridView = Field(Of DataGridView)(panel, "dataGridViewSources")
			grid.Rows(grid.Rows.Count - 1).Selected = True
			' The newly added source is the last row. Ticking its first cell marks it as used.
			grid.Rows(grid.Rows.Count - 1).Cells(0).Value = True
			Click(dialog, "btnOk")
		End If
	End Sub
End Class

''' <summary>
''' Runs sample 004 from its start-up configuration dialog, with each dialog answered as it opens.
''' </summary>
Public Class ProgramTests
	Inherits InTempDirectory

	<Fact>
	Public Sub TheConfigurationNeedsAUsedSourceAndCancellingTheFirstClosesTheProgram()
		' The answer reads messages, which is assigned just before the form is shown. Dialogs
		' cannot be created with it already set.
		Dim messages As List(Of String) = Nothing
		Using dialogs As New Dialogs(Sub(f)
										 If TypeOf f Is VideoForm Then
											 UseVideo(f, "two-subjects.gif", NSurveillanceTrackingType.Faces)
											 Return
										 End If
										 ' Clicking OK with no used source gives one message, and
										 ' the dialog stays open.
										 Click(f, "btnOk")
										 Assert.Equal(1, messages.Count)
										 Assert.True(f.Visible)
										 Dim panel As SourcesPanel = Field(Of SourcesPanel)(f, "sourcesPanel")
										 Field(Of ToolStripButton)(panel, "tsbAddVideo").PerformClick()
										 Application.DoEvents()
										 Dim grid As DataGridView = Field(Of DataGridView)(panel, "dataGridViewSources")
										 ' Placing the current cell in the added row makes
										 ' tsbRemove act on that row. The grid is then empty.
										 grid.CurrentCell = grid.Rows(0).Cells(1)
										 Field(Of ToolStripButton)(panel, "tsbRemove").PerformClick()
										 Application.DoEvents()
										 Assert.Equal(0, grid.Rows.Count)
										 ' Closing the first configuration dialog without OK
										 ' closes the program, so the form ends up disposed.
										 f.Close()
									 End Sub), form As New MainForm()
			messages = dialogs.Messages
			form.Show()
			WaitUntil(Function() form.IsDisposed)
		End Using
	End Sub

	<Fact>
	Public Sub AVideoAddedInTheSourcesPanelRunsAndItsSubjectsAreListed()
		Using dialogs As New Dialogs(Sub(f) UseVideo(f, "two-subjects.gif", NSurveillanceTrackingType.Faces)), form As New MainForm()
			form.Show()
			Dim config As SurveillanceConfig = Nothing
			WaitUntil(Function()
						  config = Field(Of SurveillanceConfig)(form, "_config")
						  ' All three conditions hold once the run is over: a configuration is
						  ' set, the engine has stopped, and both subjects are listed.
						  Return config IsNot Nothing AndAlso Not Field(Of Boolean)(form, "_isRunning") AndAlso Field(Of SimpleTreeView)(form, "treeView").Nodes.Count = 2
					  End Function)
			Dim tree As SimpleTreeView = Field(Of SimpleTreeView)(form, "treeView")
			' Each node's Tag is its SubjectInfo. Every subject must be marked as disappeared.
			WaitUntil(Function() tree.Nodes.All(Function(n) CType(n.Tag, SubjectInfo).Disappeared))
			Assert.Equal(1, config.Surveillance.Sources.Count)
			Assert.All(tree.Nodes, Sub(n) Assert.StartsWith("Source 1 - Subject", n.Text))
			' Each subject node has a child keyed "Track".
			Assert.All(tree.Nodes, Sub(n) Assert.NotNull(n.Nodes("Track")))
			' Down from a subject's last detail goes to the next subject, other keys leave the
			' selection, and the widest row sets the scroll width.
			Dim first As SimpleTreeNode = tree.Nodes(0)
			first.IsExpanded = True
			tree.Selected = first.Nodes.Last()
			' ProcessCmdKey is called with an empty Message. Delete leaves the selection where it
			' was.
			Invoke(tree, "ProcessCmdKey", New Message(), Keys.Delete)
			Assert.Same(first.Nodes.Last(), tree.Selected)
			' Down from the last detail of the expanded first subject moves to the second subject.
			Invoke(tree, "ProcessCmdKey", New Message(), Keys.Down)
			Assert.Same(tree.Nodes(1), tree.Selected)
			' Refresh lays out the rows so their Bounds are current before the scroll width is
			' compared with them.
			tree.Refresh()
			Assert.Equal(tree.Nodes.Concat(first.Nodes).Max(Function(n) n.Bounds.Right), tree.AutoScrollMinSize.Width)
			Assert.True(Field(Of ToolStripButton)(form, "tsbStart").Enabled)
			' The ampersand marks the menu item's access key.
			Assert.Equal("&About", Field(Of ToolStripMenuItem)(form, "aboutToolStripMenuItem").Text)
			Assert.Empty(dialogs.Messages)

			Click(form, "btnClear")
			Assert.Equal(0, tree.Nodes.Count)
		End Using
	End Sub
End Class
