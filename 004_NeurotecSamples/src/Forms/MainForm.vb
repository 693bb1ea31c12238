' Hosts the main window that configures an NSurveillance engine, starts and stops it, and shows
' what it reports. Engine events reach the Surveillance* handlers, which copy each event's details
' into EventData items and post them with BeginInvoke to the On* methods on this form's thread.
' Those methods update the SceneManager views and a tree of subject nodes. Each subject node's Tag
' is the same SubjectInfo object held in _subjects, and later events find their subject by
' UniqueId and their node by that reference. Handlers are detached before _config is replaced or
' disposed, and reconfiguring stops the engine and restarts it only if it had been running.
Imports System.IO
Imports Neurotec.Biometrics
Imports Neurotec.Images
Imports Neurotec.Gui
Imports Neurotec.Surveillance
Imports Neurotec.Samples.Code
Imports OpenTK.Graphics.OpenGL

Namespace Forms

Partial Public Class MainForm
	Inherits Form

#Region "Private fields"

	''' <summary>
	''' Source indexes that have not yet delivered a frame since the last start. StartSurveillance
	''' fills it with 0 to Count-1, and OnImageCaptured removes entries until it is empty.
	''' </summary>
	Private ReadOnly _waitingForFrames As New List(Of Integer)()

	''' <summary>
	''' Modal dialog that exists only between its creation and disposal in StartSurveillance;
	''' OnImageCaptured notifies it only while it is non-Nothing.
	''' </summary>
	Private _framesWaitForm As WaitForm

	''' <summary>
	''' Copy of the engine's IsRunning, refreshed only in OnIsRunningChanged. The reconfigure
	''' handlers read it before stopping so they can restore the previous running state.
	''' </summary>
	Private _isRunning As Boolean
	''' <summary>
	''' Incremented after each successful Start and stamped on every EventData built in
	''' ForwardSurveillanceEvent.
	''' </summary>
	Private _startCount As Integer = 0

	Private _sceneManager As SceneManager
	''' <summary>
	''' Subjects that track, zone and disappear events can still reach. Events whose UniqueId is not
	''' in this list are skipped. OnStopped clears it, and CheckNodeCount removes entries one at a
	''' time.
	''' </summary>
	Private _subjects As New List(Of SubjectInfo)()
	Private _config As SurveillanceConfig
	''' <summary>
	''' Feature flags captured from the engine at start. They decide both which detail child nodes
	''' are created and which ones are filled, so both steps read this same snapshot.
	''' </summary>
	Private _features As New UsedFeatures()
	''' <summary>
	''' Set in MainFormLoad when the OpenGL major version is at least 2. It chooses the view that
	''' receives scenes and the layout column that is collapsed.
	''' </summary>
	Private _useOpenGL As Boolean = False

#End Region

#Region "Public constructor"

	Public Sub New()
		InitializeComponent()
	End Sub

#End Region

#Region "Private event handlers"

	''' <summary>
	''' Raised by the engine. OnIsRunningChanged touches controls, so it is posted to the thread
	''' that owns this form instead of being run here.
	''' </summary>
	Private Sub SurveillanceIsRunningChanged(ByVal sender As Object, ByVal e As EventArgs)
		BeginInvoke(New MethodInvoker(AddressOf OnIsRunningChanged))
	End Sub

	''' <summary>
	''' Copies every detail of the engine event into an EventData tagged with the current start
	''' count and the event type, disposing each detail right after it is copied. The whole array
	''' then goes to target in one posted call, so target only ever receives the copies. If anything
	''' throws, the exception is posted to Utils.ShowException and target is not called for that
	''' event.
	''' </summary>
	Private Sub ForwardSurveillanceEvent(ByVal e As NSurveillanceEventArgs, ByVal target As Action(Of EventData()))
		Try
			Dim eventDetailsArray = e.EventDetailsArray
			' A VB array bound is its upper index, so Length - 1 gives exactly Length items. An
			' empty details array gives an empty items array, and target still runs once with it.
			Dim items(eventDetailsArray.Length - 1) As EventData
			For i As Integer = 0 To items.Length - 1
				items(i) = New EventData(_startCount, eventDetailsArray(i), e.EventType)
				eventDetailsArray(i).Dispose()
			Next i
			' Wrapping items in an Object() makes the array the single argument of target rather
			' than a list of separate arguments.
			BeginInvoke(target, New Object() {items})
		Catch ex As Exception
			BeginInvoke(New Action(Of Exception)(AddressOf Utils.ShowException), ex)
		End Try
	End Sub


	Private Sub SurveillanceImageCaptured(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		' Each handler below differs only in the On* method it forwards to.
		ForwardSurveillanceEvent(e, AddressOf Me.OnImageCaptured)
	End Sub

	Private Sub SurveillanceSubjectAppeared(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		ForwardSurveillanceEvent(e, AddressOf Me.OnSubjectAppeared)
	End Sub

	Private Sub SurveillanceSubjectTrack(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		ForwardSurveillanceEvent(e, AddressOf Me.OnSubjectTrack)
	End Sub

	Private Sub SurveillanceSubjectDisappeared(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		ForwardSurveillanceEvent(e, AddressOf Me.OnSubjectDisappeared)
	End Sub

	''' <summary>
	''' All five zone handlers go to OnZoneEvent. It recomputes the zone state from the subject and
	''' ignores the exact event type.
	''' </summary>
	Private Sub SurveillanceZoneCrossBackward(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		ForwardSurveillanceEvent(e, AddressOf Me.OnZoneEvent)
	End Sub

	Private Sub SurveillanceZoneCrossForward(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		ForwardSurveillanceEvent(e, AddressOf Me.OnZoneEvent)
	End Sub

	Private Sub SurveillanceZoneCross(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		ForwardSurveillanceEvent(e, AddressOf Me.OnZoneEvent)
	End Sub

	Private Sub SurveillanceZoneLeave(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		ForwardSurveillanceEvent(e, AddressOf Me.OnZoneEvent)
	End Sub

	Private Sub SurveillanceZoneEnter(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		ForwardSurveillanceEvent(e, AddressOf Me.OnZoneEvent)
	End Sub

	Private Sub SurveillanceMotionDetectionStarted(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		ForwardSurveillanceEvent(e, AddressOf Me.OnMotionDetectionStarted)
	End Sub

#End Region

#Region "Private methods"

#Region "Surveillance helpers"

	''' <summary>
	''' The title, the enabled controls and the cleanup all follow the engine's IsRunning as read
	''' here, not the event that triggered the call.
	''' </summary>
	Private Sub OnIsRunningChanged()
		_isRunning = _config.Surveillance.IsRunning
		Text = String.Format("SentiVeillance SDK Sample - {0}", If(_isRunning, "Running", "Stopped"))
		EnableControls()

		If Not _isRunning Then
			' A stop marks all subjects disappeared and clears the scenes, so the next start
			' begins empty.
			OnStopped()
		End If
	End Sub

	''' <summary>
	''' A frame with an error only shows a message. A good frame is handed to the scene manager, and
	''' the item's Image reference is cleared before the item is disposed at the end of the loop.
	''' </summary>
	Private Sub OnImageCaptured(ByVal dataArray As EventData())
		For Each data As EventData In dataArray
			If data.EventError IsNot Nothing Then
				MessageBox.Show(String.Format("Error occured while capturing from source #{0}: {1}", data.SourceIndex, _
				 data.EventError), "Capture error", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Else
				_sceneManager.OnFrameCaptured(data.SourceIndex, data.TimeStamp, data.Image)
				data.Image = Nothing
			End If

			' Every frame counts as received for its source, whether it failed or succeeded.
			' Example: with two sources and frames arriving from 1, 1, 0, the list goes [0,1] to
			' [0] to [0] to empty, and NotifyReceived runs once. The Count check stops later calls
			' after that.
			If _waitingForFrames.Count > 0 AndAlso _framesWaitForm IsNot Nothing Then
				_waitingForFrames.Remove(data.SourceIndex)
				If _waitingForFrames.Count = 0 Then
					_framesWaitForm.NotifyReceived()
				End If
			End If
			data.Dispose()
		Next data

		' Repaints the form so the new frame shows.
		Invalidate()
	End Sub

	Private Sub OnMotionDetectionStarted(ByVal dataArray As EventData())
		For Each data As EventData In dataArray
			_sceneManager.OnMotionDetectionStarted(data.SourceIndex)
		Next data
	End Sub

	Private Sub OnSubjectAppeared(ByVal dataArray As EventData())
		For Each data As EventData In dataArray
			Try
				Dim sourceIndex As Integer = data.SourceIndex
				' The SubjectInfo created here is the one object shared by the scene manager, the
				' node Tag and _subjects.
				Dim si As SubjectInfo = data.CreateSubjectInfo()
				Dim rect = si.Rectangle

				Dim nodeText As String = String.Format("appeared at {0}", data.TimeStamp.ToLocalTime())
				' GetSubjectAppearedNodes creates the FrameIndex and Rectangle children empty, and
				' the next two statements find them by Name, so the names must match.
				Dim appearedDetailsNode As New SimpleTreeNode(nodeText, GetSubjectAppearedNodes().ToArray()) With {.Name = "Appeared"}
				appearedDetailsNode.Nodes("FrameIndex").Text = _
					 String.Format("FrameIndex: {0}", si.FrameIndex)
				appearedDetailsNode.Nodes("Rectangle").Text = _
					 String.Format("Rectangle: at ({0};{1}), width={2}, height={3}", rect.X, rect.Y, _
					   rect.Width, rect.Height)
				Dim confidenceNode As New SimpleTreeNode() With {.Name = "Confidence"}
				' Only face subjects show face confidence; every other tracking type shows
				' pedestrian confidence.
				If data.SubjectType = NSurveillanceTrackingType.Faces Then
					confidenceNode.Text = String.Format("FaceConfidence: {0}", data.FaceConfidence)
				Else
					confidenceNode.Text = String.Format("PedestrianConfidence: {0}", data.PedestrianConfidence)
				End If

				' The source number is shown 1-based, so source index 0 appears as "Source 1".
				' UpdateNodeId later rebuilds this title in the same format.
				Dim node As New SimpleTreeNode(String.Format("Source {0} - Subject {1}", sourceIndex + _
				  1, si.Index), New SimpleTreeNode() {New SimpleTreeNode(String.Format("SubjectType: {0}", _
				 data.SubjectType)) With {.Name = "Type"}, confidenceNode, appearedDetailsNode})

				_sceneManager.OnSubjectAppeared(si)

				node.Tag = si
				' Inserting at index 0 keeps the newest subject at the top. CheckNodeCount
				' reverses this order to remove the oldest subjects first.
				treeView.Nodes.Insert(0, node)
				' Later lookups compare the node Tag with this object by reference, so the same
				' instance must be kept in both places.
				_subjects.Add(si)
			Catch ex As Exception
				' A failing item only shows a message. The loop continues with the next item, and
				' Finally disposes each item either way.
				MessageBox.Show(String.Format("Error while processing event. Details: {0}", ex.Message))
			Finally
				data.Dispose()
			End Try
		Next data

		' After new nodes are added, the tree is trimmed toward the configured maximum, and only
		' subjects that have disappeared are removed.
		CheckNodeCount(SurveillanceConfig.MiscMaxTreeNodeCount)
		treeView.Invalidate()
		Invalidate()
	End Sub

	Private Sub OnSubjectTrack(ByVal dataArray As EventData())
		For Each evntData As EventData In dataArray
			Try
				If evntData.EventError IsNot Nothing Then
					MessageBox.Show(String.Format("Error occured while tracking subject from source #{0}: {1}", evntData.SourceIndex, _
					 evntData.EventError), "Tracking error", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Continue For
				End If

				' Subjects never reported as appeared, or already removed by CheckNodeCount or
				' OnStopped, are not in the list, so their track events are skipped.
				Dim subject As SubjectInfo = _subjects.FirstOrDefault(Function(s) s.UniqueId = evntData.UniqueId)

				If subject Is Nothing Then
					Continue For
				End If

				' The fresh tracking data is copied into the shared SubjectInfo before the scene
				' and the tree use it, so both show the same state.
				evntData.UpdatedSubjectInfo(subject)
				_sceneManager.OnSubjectTrack(subject)

				' Matches the node by reference to the shared SubjectInfo, not by its text.
				Dim node = treeView.Nodes.FirstOrDefault(Function(x) x.Tag Is subject)

				If node Is Nothing Then
					Continue For
				End If
				Dim timestamp = evntData.TimeStamp
				If evntData.SubjectType = NSurveillanceTrackingType.Faces Then
					node.Nodes("Confidence").Text = _
					 String.Format("FaceConfidence: {0}", evntData.FaceConfidence)
				Else
					node.Nodes("Confidence").Text = _
					 String.Format("PedestrianConfidence: {0}", evntData.PedestrianConfidence)
				End If
				' The Track node is created on the first track event, with children that depend on
				' the subject type. Only motion-detection subjects get the "Zones" and "Scores" children that
				' later code looks up by name.
				Dim trackNode As SimpleTreeNode = node.Nodes("Track")

				' The Track node is built only once; later track events for the same subject reuse
				' it and overwrite its children.
				If trackNode Is Nothing Then
					trackNode =
						New SimpleTreeNode(String.Empty, GetSubjectTrackNodes(evntData.SubjectType).ToArray()) With {.Name = "Track"}
					node.Nodes.Add(trackNode)
				End If

				' Refreshing the title picks up a user id or an object class that became known
				' after the subject appeared.
				UpdateNodeId(node, subject)
				trackNode.Text = String.Format("track at {0}", timestamp.ToLocalTime())
				' Passes the frame index of this event, which is what the FrameIndex child
				' displays.
				FillSubjectTrackNode(trackNode, subject, evntData.FrameIndex)
			Catch ex As Exception
				MessageBox.Show(String.Format("Error while processing event. Details: {0}", ex.Message))
			Finally
				evntData.Dispose()
			End Try
		Next evntData

		treeView.Invalidate()
		Invalidate()
	End Sub

	Private Sub OnSubjectDisappeared(ByVal dataArray As EventData())
		For Each evntData As EventData In dataArray
			Try
				' Same lookup rule as track events: unknown UniqueIds and subjects without a node
				' are skipped, and the item is still disposed.
				Dim subject As SubjectInfo = _subjects.FirstOrDefault(Function(s) s.UniqueId = evntData.UniqueId)

				If subject Is Nothing Then
					Continue For
				End If

				Dim node = treeView.Nodes.FirstOrDefault(Function(n) n.Tag Is subject)

				If node Is Nothing Then
					Continue For
				End If

				' The subject is updated before UpdateNodeFont, so the color reflects the template
				' state at disappearance.
				evntData.UpdatedSubjectInfo(subject)

				UpdateNodeId(node, subject)
				' Greys the title when no template exists and makes it bold, marking the subject
				' as gone.
				UpdateNodeFont(node, subject)

				Dim timestamp = evntData.TimeStamp.ToLocalTime()
				Dim timestampNode As SimpleTreeNode = New SimpleTreeNode(String.Format("TimeStamp: {0}", timestamp))
				Dim disappearedNode = New SimpleTreeNode(String.Format("disappeared at {0}", timestamp), New SimpleTreeNode() {timestampNode})

				' Only face subjects get the best-matches list and the template note.
				If evntData.SubjectType = NSurveillanceTrackingType.Faces Then
					disappearedNode.Nodes.Add(CreateBestMatchesNode(evntData.BestMatches))

					' A subject with a template is the one case in which the add-to-watch-list
					' button can become enabled.
					If subject.Template IsNot Nothing Then
						Dim successfullyCreatedSubjectNode As New SimpleTreeNode("Contains successfully generated template")
						disappearedNode.Nodes.Add(successfullyCreatedSubjectNode)
					End If
				End If

				node.Nodes.Add(disappearedNode)
			Catch ex As Exception
				MessageBox.Show(String.Format("Error while processing event. Details: {0}", ex.Message))
			Finally
				evntData.Dispose()
			End Try
		Next evntData

		' Re-evaluates the current selection with empty arguments, because a selected subject may
		' have just gained a template and the button state depends on it.
		TreeViewSelectedNodeChanged(Nothing, Nothing)
		treeView.Invalidate()
		Invalidate()
	End Sub

	Private Sub OnZoneEvent(ByVal dataArray As EventData())
		For Each evntData As EventData In dataArray
			Try
				If evntData.EventError IsNot Nothing Then
					MessageBox.Show(String.Format("Error occured while tracking subject from source #{0}: {1}", evntData.SourceIndex, _
					 evntData.EventError), "Tracking error", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Continue For
				End If
				Dim subject As SubjectInfo = _subjects.FirstOrDefault(Function(s) s.UniqueId = evntData.UniqueId)

				If subject Is Nothing Then
					Continue For
				End If

				' The violation string is refreshed on the subject before any node lookup, so it
				' updates even when the node or the Track node is missing.
				evntData.UpdatedSubjectInfo(subject)
				UpdateSubjectZoneViolationString(subject)
				Dim node = treeView.Nodes.FirstOrDefault(Function(n) n.Tag Is subject)

				If node Is Nothing Then
					Continue For
				End If

				Dim trackNode = node.Nodes("Track")

				' A zone event that arrives before the first track event finds no Track node and
				' leaves the tree unchanged.
				If trackNode Is Nothing Then
					Continue For
				End If

				Dim zonesNode = trackNode.Nodes("Zones")

				If zonesNode IsNot Nothing Then
					FillRelevantZones(zonesNode, subject)
				End If

				' The title may now show an object class whose score has reached the threshold.
				UpdateNodeId(node, subject)
			Catch ex As Exception
				MessageBox.Show(String.Format("Error while processing event. Details: {0}", ex.Message))
			Finally
				evntData.Dispose()
			End Try
		Next evntData
		treeView.Invalidate()
		Invalidate()
	End Sub

#End Region

	Private Sub MainFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
		_sceneManager = New SceneManager()
		' The open dialog offers every image format that NImages can read.
		openFileDialog.Filter = NImages.GetOpenFileFilterString(True, True)
		aboutToolStripMenuItem.Text = "&" + AboutBox.Name

		Dim openglVersion As Integer
		Dim version As String = GL.GetString(StringName.Version)
		' The major version is the text before the first dot. Example: "4.6.0" gives 4, so the
		' OpenGL view is used.
		openglVersion = Integer.Parse(version.Substring(0, version.IndexOf(".")))
		_useOpenGL = openglVersion >= 2

		' Collapses the unused view's column to zero width: column 1 when OpenGL is used, column 0
		' otherwise.
		viewsTableLayoutPanel.ColumnStyles(If(_useOpenGL, 1, 0)).Width = 0
	End Sub

	Private Sub MainFormShown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
		' The form runs only after a configuration is accepted. Cancelling the first dialog closes
		' the form.
		If Configure() <> System.Windows.Forms.DialogResult.OK Then
			Close()
		Else
			EnableControls()
			StartSurveillance()
		End If
	End Sub

#Region "UI control handlers"

	''' <summary>
	''' Records the running state, stops and waits so the engine can be reconfigured, then restarts
	''' only if it had been running. The restart uses whatever _config holds after the dialog.
	''' </summary>
	Private Sub TsbChangeConfigurationClick(ByVal sender As Object, ByVal e As EventArgs) Handles tsbChangeConfiguration.Click
		Dim isRunning As Boolean = _isRunning
		StopSurveillance()
		Configure()
		If isRunning Then
			StartSurveillance()
		End If
	End Sub

	Private Sub ConfigureToolStripMenuItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles configureToolStripMenuItem.Click
		Dim isRunning As Boolean = _isRunning
		StopSurveillance()
		Configure()
		If isRunning Then
			StartSurveillance()
		End If
	End Sub

	''' <summary>
	''' Stops and waits first, then detaches the handlers, and disposes the config that owns the
	''' engine last.
	''' </summary>
	Private Sub MainFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
		If _config IsNot Nothing Then
			StopSurveillance()
			UnsubscribeFromSurveillanceEvents()
			_config.Dispose()
			_config = Nothing
		End If
	End Sub

	Private Sub AboutToolStripMenuItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles aboutToolStripMenuItem.Click
		AboutBox.Show()
	End Sub

	Private Sub ButtonAddToWatchListClick(ByVal sender As Object, ByVal e As EventArgs) Handles buttonAddToWatchList.Click
		' The button is enabled only when the selected node holds a subject with a template, and
		' the code below relies on that.
		Dim node = treeView.Selected
		Dim subjectInfo = CType(node.Tag, SubjectInfo)

		Dim form As New AddToWatchListForm()
		If form.ShowDialog(subjectInfo) = System.Windows.Forms.DialogResult.OK Then
			If form.SubjectId <> String.Empty Then
				Try
					' A new GUID becomes the record's internal key, and the entered id is stored
					' with it. The template is serialized with Save before it is stored.
					Dim id As Guid = Guid.NewGuid()
					_config.AddSubject(id, form.SubjectId, subjectInfo.Template.Save(), subjectInfo.BestAttributes, _
					subjectInfo.BestImage)
					' The new id is written straight into the title, in the same format
					' UpdateNodeId uses.
					node.Text = String.Format("Source {0} - Subject {1} ({2})", subjectInfo.SourceIndex + 1, _
					subjectInfo.Index, form.SubjectId)
					treeView.Invalidate()
				Catch ex As Exception
					MessageBox.Show(String.Format("Template was not added to the watch list. {0}", ex.Message), _
					 "Add To Watch List")
				End Try
			Else
				MessageBox.Show("Template was not added to the watch list. Specify non-empty subject id.", _
				 "Add To Watch List")
			End If
		End If
		' The form is disposed on every path, including a cancelled dialog.
		form.Dispose()
	End Sub

	Private Sub ExitToolStripMenuItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles exitToolStripMenuItem.Click
		Close()
	End Sub

	Private Sub SettingsToolStripMenuItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles settingsToolStripMenuItem.Click
		Using form As New SettingsForm() With {.Config = _config}
			form.LoadSettings()
			If form.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
				Try
					Dim isRunning As Boolean = _isRunning
					StopSurveillance()
					' Settings are saved while the engine is stopped. The sync listener is always
					' stopped here and restarted only when synchronization is enabled, after the
					' instance list and port have been applied.
					form.SaveSettings()
					_config.Synchronization.StopListener()
					If SurveillanceConfig.Synchronize Then
						_config.Synchronization.UpdateInstances(SurveillanceConfig.Instances)
						_config.Synchronization.ListenPort = SurveillanceConfig.ListenPort
						_config.Synchronization.StartListener()
					End If
					' Restarts only if the engine was running before the dialog.
					If isRunning Then
						StartSurveillance()
					End If
				Catch ex As Exception
					MessageBox.Show(String.Format("Changing of settings failed: {0}", ex.Message), "Change Settings")
				End Try
			End If
		End Using
	End Sub

	Private Sub WatchListToolStripMenuItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles watchListToolStripMenuItem.Click
		Using form As New WatchListForm() With {.FaceRecords = _config.FaceRecords}
			form.ShowDialog()
		End Using
	End Sub

	Private Sub ClearWatchListToolStripMenuItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles clearWatchListToolStripMenuItem.Click
		' The confirmation defaults to No (Button2), so pressing Enter does not clear the list.
		If MessageBox.Show("Are you sure you want to delete all subjects with saved names?", _
		"Confirm clear", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = _
		 System.Windows.Forms.DialogResult.Yes Then
			Dim isRunning As Boolean = _isRunning
			StopSurveillance()
			' Clears all subjects with the engine stopped, then restores the previous running
			' state.
			_config.ClearSubjects()
			If isRunning Then
				StartSurveillance()
			End If
		End If
	End Sub

	Private Sub EnrollFromImagesToolStripMenuItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles enrollFromImagesToolStripMenuItem.Click
		If openFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
			' Multiple files can be chosen, and all of them go to the enroll form together.
			Dim paths As String() = openFileDialog.FileNames
			Using form As New EnrollForm() With {.Files = paths, .Config = _config}
				form.ShowDialog()
			End Using
		End If
	End Sub

	Private Sub EnrollFromDirectoryToolStripMenuItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles enrollFromDirectoryToolStripMenuItem.Click
		If folderBrowserDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
			' Scans the chosen folder and all its subfolders for supported images.
			Dim files As String() = GetAllImages(folderBrowserDialog.SelectedPath)
			Using form As New EnrollForm() With {.Files = files, .Config = _config}
				form.ShowDialog()
			End Using
		End If
	End Sub

	Private Sub StartSurveillanceToolStripMenuItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles startSurveillanceToolStripMenuItem.Click
		Try
			' Start failures other than IOException reach this Catch, and the full exception text
			' is shown.
			StartSurveillance()
		Catch ex As Exception
			MessageBox.Show(String.Format("Failed to start surveillance: {0}", ex), "Error", MessageBoxButtons.OK, _
			  MessageBoxIcon.Error)
		End Try
	End Sub

	Private Sub StopSurveillanceToolStripMenuItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles stopSurveillanceToolStripMenuItem.Click
		StopSurveillance()
	End Sub

	Private Sub TsbStartClick(ByVal sender As Object, ByVal e As EventArgs) Handles tsbStart.Click
		Try
			StartSurveillance()
		Catch ex As Exception
			MessageBox.Show(String.Format("Failed to start surveillance: {0}", ex), "Error", MessageBoxButtons.OK, _
			  MessageBoxIcon.Error)
		End Try
	End Sub

	Private Sub TsbStopClick(ByVal sender As Object, ByVal e As EventArgs) Handles tsbStop.Click
		StopSurveillance()
	End Sub

	Private Sub BtnClearClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnClear.Click
		' A maximum of zero asks CheckNodeCount to remove every subject that has disappeared;
		' subjects still tracked remain.
		CheckNodeCount(0)
	End Sub

	''' <summary>
	''' Called by the tree and also directly with Nothing arguments, which is safe because only
	''' treeView.Selected is read.
	''' </summary>
	Private Sub TreeViewSelectedNodeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles treeView.SelectedNodeChanged
		Dim selectedNode As SimpleTreeNode = treeView.Selected
		Dim subjectInfo As SubjectInfo = Nothing
		If selectedNode IsNot Nothing Then
			subjectInfo = TryCast(selectedNode.Tag, SubjectInfo)
		End If
		_sceneManager.SetSelectedSubject(subjectInfo)
		' The watch-list button needs a subject with a template; group or empty selections disable
		' it.
		buttonAddToWatchList.Enabled = subjectInfo IsNot Nothing AndAlso subjectInfo.Template IsNot Nothing
	End Sub

#End Region

	''' <summary>
	''' Handlers are detached from the current engine before the dialog, since the dialog's Config
	''' may differ from the one passed in. Finally reattaches them to whichever _config is current,
	''' whether the dialog was accepted or cancelled. On OK the returned config replaces _config and
	''' its settings are reset.
	''' </summary>
	Private Function Configure() As DialogResult
		Using form As New ConfigurationForm() With {.Config = _config}
			UnsubscribeFromSurveillanceEvents()
			Dim dialogResult = form.ShowDialog()
			Try
				If dialogResult = System.Windows.Forms.DialogResult.OK Then
					_config = form.Config
					_config.ResetSettings()
				End If
			Finally
				SubscribeToSurveillanceEvents()
			End Try
			Return dialogResult
		End Using
	End Function

	''' <summary>
	''' Attaches the same eleven events that UnsubscribeFromSurveillanceEvents detaches. A handler
	''' added here but not removed there would stay attached to an engine after its config is
	''' replaced.
	''' </summary>
	Private Sub SubscribeToSurveillanceEvents()
		' Before the first accepted configuration there is no engine, so nothing is attached.
		Dim surveillance = If(_config IsNot Nothing, _config.Surveillance, Nothing)

		If surveillance IsNot Nothing Then
			AddHandler surveillance.IsRunningChanged, AddressOf SurveillanceIsRunningChanged

			AddHandler surveillance.ImageCaptured, AddressOf SurveillanceImageCaptured
			AddHandler surveillance.SubjectAppeared, AddressOf SurveillanceSubjectAppeared
			AddHandler surveillance.SubjectTrack, AddressOf SurveillanceSubjectTrack
			AddHandler surveillance.SubjectDisappeared, AddressOf SurveillanceSubjectDisappeared

			AddHandler surveillance.ZoneEnter, AddressOf SurveillanceZoneEnter
			AddHandler surveillance.ZoneLeave, AddressOf SurveillanceZoneLeave
			AddHandler surveillance.ZoneCross, AddressOf SurveillanceZoneCross
			AddHandler surveillance.ZoneCrossForward, AddressOf SurveillanceZoneCrossForward
			AddHandler surveillance.ZoneCrossBackward, AddressOf SurveillanceZoneCrossBackward
			AddHandler surveillance.MotionDetectionStarted, AddressOf SurveillanceMotionDetectionStarted
		End If
	End Sub

	Private Sub UnsubscribeFromSurveillanceEvents()
		Dim surveillance = If(_config IsNot Nothing, _config.Surveillance, Nothing)

		If surveillance IsNot Nothing Then
			RemoveHandler surveillance.IsRunningChanged, AddressOf SurveillanceIsRunningChanged

			RemoveHandler surveillance.ImageCaptured, AddressOf SurveillanceImageCaptured
			RemoveHandler surveillance.SubjectAppeared, AddressOf SurveillanceSubjectAppeared
			RemoveHandler surveillance.SubjectTrack, AddressOf SurveillanceSubjectTrack
			RemoveHandler surveillance.SubjectDisappeared, AddressOf SurveillanceSubjectDisappeared

			RemoveHandler surveillance.ZoneEnter, AddressOf SurveillanceZoneEnter
			RemoveHandler surveillance.ZoneLeave, AddressOf SurveillanceZoneLeave
			RemoveHandler surveillance.ZoneCross, AddressOf SurveillanceZoneCross
			RemoveHandler surveillance.ZoneCrossForward, AddressOf SurveillanceZoneCrossForward
			RemoveHandler surveillance.ZoneCrossBackward, AddressOf SurveillanceZoneCrossBackward
			RemoveHandler surveillance.MotionDetectionStarted, AddressOf SurveillanceMotionDetectionStarted
		End If
	End Sub

	Private Sub StartSurveillance()
		Dim surveillance As NSurveillance = _config.Surveillance

		' More than four sources are refused before any waiting list or scene is built.
		If surveillance.Sources.Count > 4 Then
			MessageBox.Show("Maximum of 4 devices are suported by this sample")
			Return
		End If

		Try
			_waitingForFrames.Clear()
			' Example: three sources make the waiting list [0, 1, 2].
			_waitingForFrames.AddRange(Enumerable.Range(0, surveillance.Sources.Count))
			If _useOpenGL Then
				' Scenes are created on whichever view the OpenGL check chose at load.
				_sceneManager.CreateScenes(_config, viewGL)
			Else
				_sceneManager.CreateScenes(_config, view)
			End If

			_framesWaitForm = New WaitForm("Waiting for frames from camera")
			' The feature flags are captured before Start, so the detail nodes match the engine's
			' settings for this run.
			_features = New UsedFeatures() With { _
					.DetermineGender = surveillance.FacesDetermineGender, _
					.DetectBlink = surveillance.FacesDetectBlink, _
					.DetectGlasses = surveillance.FacesDetectGlasses, _
					.DetectDarkGlasses = surveillance.FacesDetectDarkGlasses, _
					.DetectMouthOpen = surveillance.FacesDetectMouthOpen, _
					.DetermineAge = surveillance.FacesDetermineAge, _
					.RecognizeEmotion = surveillance.FacesRecognizeEmotion, _
					.RecognizeExpression = surveillance.FacesRecognizeExpression _
			 }
			surveillance.Start()
			' Counted only after Start returns without throwing.
			_startCount += 1

			' ShowDialog blocks here, but its modal message loop still runs the posted
			' OnImageCaptured calls, which notify the dialog once every source has sent a frame.
			_framesWaitForm.ShowDialog()
			_framesWaitForm.Dispose()
			_framesWaitForm = Nothing
			EnableControls()
		Catch ioEx As IOException
			If _framesWaitForm IsNot Nothing Then
				_framesWaitForm.NotifyReceived()
				_framesWaitForm.Dispose()
				_framesWaitForm = Nothing
			End If
			MessageBox.Show(String.Format("Could not start surveillance: {0}", ioEx.Message))
		End Try
	End Sub

	''' <summary>
	''' Stops a running engine and waits until its run has ended, so it can be configured or
	''' started again at once. Its handlers only post to this thread, so the wait cannot block them.
	''' </summary>
	Private Sub StopSurveillance()
		Dim surveillance As NSurveillance = If(_config IsNot Nothing, _config.Surveillance, Nothing)
		If surveillance IsNot Nothing AndAlso surveillance.IsRunning Then
			surveillance.Stop()
			' Polls every 10 ms. Any IsRunningChanged posted meanwhile waits in the queue and runs
			' after this method returns.
			While surveillance.IsRunning
				System.Threading.Thread.Sleep(10)
			End While
		End If
	End Sub

	Private Sub CheckNodeCount(ByVal maxCount As Integer)
		' The excess over the limit. Example: 105 nodes with a maximum of 100 gives 5, and a
		' maximum of 0 gives the whole node count.
		Dim nodeCount = Math.Max(0, treeView.Nodes.Count - maxCount)

		If nodeCount > 0 Then
			' Newest nodes sit at index 0, so reversing lists the oldest first. Only disappeared
			' subjects are candidates, so fewer than the excess may be removed. Example: an excess
			' of 5 with only 2 disappeared subjects removes 2.
			Dim nodesReversed As SimpleTreeNode() = Enumerable.Reverse(Of SimpleTreeNode)(treeView.Nodes).ToArray()
			Dim disappearedNodes = nodesReversed.Where(Function(x) CType(x.Tag, SubjectInfo).Disappeared).ToArray()
			Dim i As Integer = 0
			While i < nodeCount AndAlso i < disappearedNodes.Length
				Dim subjectInfo As SubjectInfo = TryCast(disappearedNodes(i).Tag, SubjectInfo)
				treeView.Nodes.Remove(disappearedNodes(i))
				_subjects.Remove(subjectInfo)
				_sceneManager.RemoveSubject(subjectInfo)
				' The subject is removed from the tree, the list and the scene before it is
				' disposed.
				subjectInfo.Dispose()
				i += 1
			End While
			treeView.Invalidate()
		End If
	End Sub

	Private Sub OnStopped()
		' Refreshes the source list after the engine stops.
		_config.UpdateSources()

		For Each si As SubjectInfo In _subjects
			' Marks every subject disappeared, which makes its node eligible for removal by
			' CheckNodeCount.
			si.Disappeared = True
		Next si

		For Each node As SimpleTreeNode In treeView.Nodes
			UpdateNodeFont(node, TryCast(node.Tag, SubjectInfo))
		Next node

		' The nodes stay in the tree with their Tags. Emptying the list means later events for
		' these subjects are ignored.
		_subjects.Clear()
		_sceneManager.Clear()

		Update()
	End Sub

	Private Sub EnableControls()
		stopSurveillanceToolStripMenuItem.Enabled = _isRunning
		' Start is allowed only when stopped, configured, and with at least one source.
		startSurveillanceToolStripMenuItem.Enabled = Not _isRunning AndAlso _config IsNot Nothing AndAlso _config.Surveillance.Sources.Count > 0
		tsbStart.Enabled = startSurveillanceToolStripMenuItem.Enabled
		tsbStop.Enabled = stopSurveillanceToolStripMenuItem.Enabled
		tsbChangeConfiguration.Enabled = True
	End Sub

	Private Shared Function GetAllImages(ByVal path As String) As String()
		Dim imageFiles As New List(Of String)()
		Dim filter = NImages.GetOpenFileFilter()
		' Each filter pattern such as "*.png" becomes the suffix "png". Files are collected per
		' pattern, so the result is grouped by format in the filter's order.
		Dim supportedFormats = filter.Split(";"c)
		' Searches the folder and every subfolder.
		Dim files = Directory.GetFiles(path, "*", SearchOption.AllDirectories)
		For i As Integer = 0 To supportedFormats.Length - 1
			Dim format = supportedFormats(i).Replace("*.", String.Empty)
			imageFiles.AddRange(Array.FindAll(files, Function(x) x.EndsWith(format)))
		Next i
		Return imageFiles.ToArray()
	End Function

	''' <summary>
	''' The first match wins, in this priority order. A current zone with NoOne access comes first.
	''' Next is a forward crossing into a NoOne or AllowCrossBackwards zone. Then comes a backward
	''' crossing into a NoOne or AllowCrossForward zone. Last is any crossing of a NoOne zone. If
	''' nothing matches, the string is set to Nothing.
	''' </summary>
	Public Sub UpdateSubjectZoneViolationString(ByVal si As SubjectInfo)
		For Each zone In si.CurrentZones
			' Zone settings are looked up by the subject's source index together with the zone id.
			Dim zoneConfig = _config.Zones.Get(si.SourceIndex, zone.Id)

			If zoneConfig.Access = ZoneAccess.NoOne Then
				si.ZoneViolationString = String.Format("Access denied: {0}", zoneConfig.Id)
				Return
			End If
		Next zone

		For Each zone In si.CrossedForwardZones
			Dim zoneConfig = _config.Zones.Get(si.SourceIndex, zone.Id)

			If zoneConfig.Access = ZoneAccess.NoOne Then
				si.ZoneViolationString = String.Format("Crossed zone: {0}", zoneConfig.Id)
				Return
			ElseIf zoneConfig.Access = ZoneAccess.AllowCrossBackwards Then
				si.ZoneViolationString = String.Format("Wrong direction: {0}", zoneConfig.Id)
				Return
			End If
		Next zone
		For Each zone In si.CrossedBackwardZones
			Dim zoneConfig = _config.Zones.Get(si.SourceIndex, zone.Id)

			If zoneConfig.Access = ZoneAccess.NoOne Then
				si.ZoneViolationString = String.Format("Crossed zone: {0}", zoneConfig.Id)
				Return
			ElseIf zoneConfig.Access = ZoneAccess.AllowCrossForward Then
				si.ZoneViolationString = String.Format("Wrong direction: {0}", zoneConfig.Id)
				Return
			End If
		Next zone

		For Each zone In si.CrossedZones
			Dim zoneConfig = _config.Zones.Get(si.SourceIndex, zone.Id)

			If zoneConfig.Access = ZoneAccess.NoOne Then
				si.ZoneViolationString = String.Format("Crossed zone: {0}", zoneConfig.Id)
				Return
			End If
		Next zone

		si.ZoneViolationString = Nothing
	End Sub

	Private Sub UpdateNodeFont(ByVal node As SimpleTreeNode, ByVal si As SubjectInfo)
		node.ForeColor = If(si.Template IsNot Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray)

		' The bold font is derived from the form's font and created only once for each node.
		If node.Font Is Nothing Then node.Font = New System.Drawing.Font(Font, System.Drawing.FontStyle.Bold)
	End Sub

	Private Sub UpdateNodeId(ByVal subjectNode As SimpleTreeNode, ByVal si As SubjectInfo)
		' The user id is resolved from the internal GUID only while it is still Nothing, so a
		' found id is not looked up again.
		If si.UserId Is Nothing AndAlso si.InternalId IsNot Nothing Then
			si.UserId = _config.FaceRecords.GetFaceIdByGuid(New Guid(si.InternalId))
		End If

		' Title priority is the user id, then the recommended class when its score is at least 50,
		' then the plain title. Example: a class with score 49 gives the plain title.
		If Not String.IsNullOrEmpty(si.UserId) Then
			subjectNode.Text = String.Format("Source {0} - Subject {1} ({2})", si.SourceIndex + 1, si.Index, si.UserId)
		ElseIf si.RecomendedObjectClassScore >= 50 AndAlso (Not String.IsNullOrEmpty(si.RecomendedObjectClass)) Then
			subjectNode.Text = String.Format("Source {0} - Subject {1} ({2})", si.SourceIndex + 1, si.Index, si.RecomendedObjectClass)
		Else
			subjectNode.Text = String.Format("Source {0} - Subject {1}", si.SourceIndex + 1, si.Index)
		End If
	End Sub

	Private Function CreateBestMatchesNode(ByVal matches As NsedMatchResult()) As SimpleTreeNode
		' The header shows the configured maximum number of results, not the number of matches
		' returned.
		Dim node As New SimpleTreeNode(String.Format("Top {0} of Best Matches", _config.Surveillance.MatchingMaximalResultCount)) With {.Name = "BestMatches"}

		If matches IsNot Nothing AndAlso matches.Length <> 0 Then
			For Each match In matches
				Dim id As String = _config.FaceRecords.GetFaceIdByGuid(New Guid(match.Id))

				' Each entry shows the score padded to three digits, for example 45 as "045",
				' followed by the id resolved from the match GUID.
				node.Nodes.Add(New SimpleTreeNode(String.Format("{0:d3} {1}", match.Score, id)))
			Next match
		Else
			' A Nothing or empty array gives a single "no matches found" child.
			node.Nodes.Add(New SimpleTreeNode("no matches found"))
		End If

		Return node
	End Function

	''' <summary>
	''' These names must match the names OnSubjectAppeared looks up.
	''' </summary>
	Private Function GetSubjectAppearedNodes() As IEnumerable(Of SimpleTreeNode)
		Dim list As New List(Of SimpleTreeNode)()

		list.Add(New SimpleTreeNode() With {.Name = "FrameIndex"})
		list.Add(New SimpleTreeNode() With {.Name = "Rectangle"})

		Return list
	End Function

	''' <summary>
	''' Always four fixed children, plus one for each enabled flag in _features.
	''' FillSubjectTrackNodeFaces finds them by Name under the same flags, so a child missing here
	''' would fail there.
	''' </summary>
	Private Function GetSubjectTrackDetailsNode() As IEnumerable(Of SimpleTreeNode)
		Dim list As New List(Of SimpleTreeNode)()

		list.Add(New SimpleTreeNode("FrameIndex: N/A") With {.Name = "FrameIndex"})
		list.Add(New SimpleTreeNode("Status: N/A") With {.Name = "Status"})
		list.Add(New SimpleTreeNode("Eyes: N/A") With {.Name = "Eyes"})
		list.Add(New SimpleTreeNode("Rectangle: N/A") With {.Name = "Rectangle"})

		If _features.DetermineGender Then
			list.Add(New SimpleTreeNode("Gender: N/A") With {.Name = "Gender"})
		End If

		If _features.RecognizeExpression Then
			list.Add(New SimpleTreeNode("Expression: N/A") With {.Name = "Expression"})
		End If

		If _features.DetectBlink Then
			list.Add(New SimpleTreeNode("Bling: N/A") With {.Name = "Blink"})
		End If

		If _features.DetectMouthOpen Then
			list.Add(New SimpleTreeNode("MouthOpen: N/A") With {.Name = "MouthOpen"})
		End If

		If _features.DetectGlasses Then
			list.Add(New SimpleTreeNode("Glasses: N/A") With {.Name = "Glasses"})
		End If

		If _features.DetectDarkGlasses Then
			list.Add(New SimpleTreeNode("DarkGlasses: N/A") With {.Name = "DarkGlasses"})
		End If

		If _features.RecognizeEmotion Then
			list.Add(New SimpleTreeNode("Emotion: N/A") With {.Name = "Emotion"})
		End If

		If _features.DetermineAge Then
			list.Add(New SimpleTreeNode("Age: N/A") With {.Name = "Age"})
		End If

		Return list
	End Function

	''' <summary>
	''' Motion-detection subjects get class, score and zone children. All other types get a Details
	''' node that is filled once detailed attributes arrive.
	''' </summary>
	Private Function GetSubjectTrackNodes(ByVal type As NSurveillanceTrackingType) As IEnumerable(Of SimpleTreeNode)
		Dim list As New List(Of SimpleTreeNode)()

		list.Add(New SimpleTreeNode() With {.Name = "FrameIndex"})

		If type = NSurveillanceTrackingType.MotionDetection Then
			list.Add(New SimpleTreeNode() With {.Name = "Rectangle"})
			list.Add(New SimpleTreeNode() With {.Name = "Speed"})
			list.Add(New SimpleTreeNode() With {.Name = "Area"})
			list.Add(New SimpleTreeNode() With {.Name = "Class"})

			list.Add(New SimpleTreeNode("ClassScores") With {.Name = "Scores"})
			list.Add(New SimpleTreeNode("Relevant Zones") With {.Name = "Zones"})
		Else
			' face
			list.Add(New SimpleTreeNode() With {.Name = "Rectangle"})
			list.Add(New SimpleTreeNode("Details: Not available") With {.Name = "Details"})
		End If

		Return list
	End Function

	''' <summary>
	''' Types other than faces and motion detection throw NotImplementedException, which the track
	''' handler's Catch shows as a message.
	''' </summary>
	Private Sub FillSubjectTrackNode(ByVal node As SimpleTreeNode, ByVal si As SubjectInfo, ByVal frameIndex As ULong)
		node.Nodes("FrameIndex").Text = _
		 String.Format("FrameIndex: {0}", frameIndex)

		Select Case si.Type
			Case NSurveillanceTrackingType.Faces
				FillSubjectTrackNodeFaces(node, si)
			Case NSurveillanceTrackingType.MotionDetection
				FillSubjectTrackNodeMotion(node, si)
			Case Else
				Throw New System.NotImplementedException()
		End Select
	End Sub

	Private Sub FillRelevantZones(ByVal node As SimpleTreeNode, ByVal si As SubjectInfo)
		' The zone children are rebuilt from scratch on each call, in this order: current zones,
		' crossed, crossed forward, crossed backward. A zone can appear in more than one group.
		node.Nodes.Clear()
		For Each zone In si.CurrentZones
			Dim zoneConfig = _config.Zones.Get(si.SourceIndex, zone.Id)
			Dim noAccessText As String = If(zoneConfig.Access = ZoneAccess.NoOne, ", Access denied", String.Empty)
			Dim zoneText As String = String.Format("in zone: {0}{1}", zoneConfig.Id, noAccessText)

			node.Nodes.Add(New SimpleTreeNode(zoneText))
		Next zone
		For Each zone In si.CrossedZones
			Dim zoneConfig = _config.Zones.Get(si.SourceIndex, zone.Id)
			Dim noAccessText As String = If(zoneConfig.Access = ZoneAccess.NoOne, ", Access denied", String.Empty)
			Dim zoneText As String = String.Format("crossed zone: {0}{1}", zoneConfig.Id, noAccessText)

			node.Nodes.Add(New SimpleTreeNode(zoneText))
		Next zone

		For Each zone In si.CrossedForwardZones
			Dim zoneConfig = _config.Zones.Get(si.SourceIndex, zone.Id)
			Dim noAccessText As String = String.Empty
			If zoneConfig.Access = ZoneAccess.NoOne Then
				noAccessText = ", Access denied"
			End If
			' A forward crossing of a zone that allows only backward crossing is marked as wrong
			' direction.
			If zoneConfig.Access = ZoneAccess.AllowCrossBackwards Then
				noAccessText = ", Wrong direction"
			End If
			Dim zoneText As String = String.Format("crossed forward: {0}{1}", zoneConfig.Id, noAccessText)

			node.Nodes.Add(New SimpleTreeNode(zoneText))
		Next zone

		For Each zone In si.CrossedBackwardZones
			Dim zoneConfig = _config.Zones.Get(si.SourceIndex, zone.Id)
			Dim noAccessText As String = String.Empty
			If zoneConfig.Access = ZoneAccess.NoOne Then
				noAccessText = ", Access denied"
			End If
			' A backward crossing of a zone that allows only forward crossing is marked as wrong
			' direction.
			If zoneConfig.Access = ZoneAccess.AllowCrossForward Then
				noAccessText = ", Wrong direction"
			End If
			Dim zoneText As String = String.Format("crossed backward: {0}{1}", zoneConfig.Id, noAccessText)

			node.Nodes.Add(New SimpleTreeNode(zoneText))
		Next zone
	End Sub

	''' <summary>
	''' A confidence of 254 gives "not detecting", 1 to 100 gives the value with its confidence, and
	''' anything else, including 0, gives "not detected". Example: a value with confidence 87 and
	''' "Gender: {0}" gives "Gender: &lt;value&gt;, Confidence: 87".
	''' </summary>
	Private Function GetEnumString(ByVal value As [Enum], ByVal confidence As Byte, ByVal format As String) As String
		Dim stateString As String = "not detecting"
		If confidence <> 254 Then
			If confidence <> 0 AndAlso confidence <= 100 Then
				stateString = String.Format("{0}, Confidence: {1}", value, confidence)
			Else
				stateString = "not detected"
			End If
		End If
		Return String.Format(format, stateString)
	End Function

	''' <summary>
	''' Uses the same confidence ranges as the overload above, but shows Yes or No from contains.
	''' Example: 150 gives "not detected", and 60 with contains True gives "Yes, Confidence: 60".
	''' </summary>
	Private Function GetEnumString(ByVal confidence As Byte, ByVal contains As Boolean, ByVal format As String) As String
		Dim stateString As String = "not detecting"
		If confidence <> 254 Then
			stateString = "not detected"
			If confidence > 0 AndAlso confidence <= 100 Then
				stateString = String.Format("{0}, Confidence: {1}", If(contains, "Yes", "No"), confidence)
			End If
		End If
		Return String.Format(format, stateString)
	End Function

	''' <summary>
	''' Keeps the highest emotion confidence in the range 0 to 100. The strict comparison means a
	''' tie keeps the emotion checked first. Example: Neutral 40 and Happiness 72 give "Emotion:
	''' Happiness, Confidence: 72". If every value is 0 or above 100, the result is "Not detecting".
	''' </summary>
	Private Function GetEmotionString(ByVal attributes As NLAttributes) As String
		Dim emotion As String = String.Empty
		Dim confidence As Byte = 0
		Dim emotionConfidence As Byte

		emotionConfidence = attributes.EmotionAngerConfidence
		If emotionConfidence <= 100 AndAlso emotionConfidence > confidence Then
			confidence = emotionConfidence
			emotion = "Anger"
		End If

		emotionConfidence = attributes.EmotionNeutralConfidence
		If emotionConfidence <= 100 AndAlso emotionConfidence > confidence Then
			confidence = emotionConfidence
			emotion = "Neutral"
		End If

		emotionConfidence = attributes.EmotionDisgustConfidence
		If emotionConfidence <= 100 AndAlso emotionConfidence > confidence Then
			confidence = emotionConfidence
			emotion = "Disgust"
		End If

		emotionConfidence = attributes.EmotionFearConfidence
		If emotionConfidence <= 100 AndAlso emotionConfidence > confidence Then
			confidence = emotionConfidence
			emotion = "Fear"
		End If

		emotionConfidence = attributes.EmotionHappinessConfidence
		If emotionConfidence <= 100 AndAlso emotionConfidence > confidence Then
			confidence = emotionConfidence
			emotion = "Happiness"
		End If

		emotionConfidence = attributes.EmotionSadnessConfidence
		If emotionConfidence <= 100 AndAlso emotionConfidence > confidence Then
			confidence = emotionConfidence
			emotion = "Sadness"
		End If

		emotionConfidence = attributes.EmotionSurpriseConfidence
		If emotionConfidence <= 100 AndAlso emotionConfidence > confidence Then
			confidence = emotionConfidence
			emotion = "Surprise"
		End If

		If confidence = 0 Then
			Return "Emotion: Not detecting"
		End If

		Return String.Format("Emotion: {0}, Confidence: {1}", emotion, confidence)
	End Function

	Private Sub FillSubjectTrackNodeFaces(ByVal node As SimpleTreeNode, ByVal si As SubjectInfo)
		' The top-level rectangle comes from the current attributes on every call, while the
		' details below come only from the last detailed attributes.
		Dim rect As Rectangle = si.CurrentAttributes.BoundingRect

		node.Nodes("Rectangle").Text = _
		 String.Format("Rectangle: at ({0};{1}), width={2}, height={3}", rect.Left, rect.Top, rect.Width, _
		   rect.Height)

		Dim attributes As NLAttributes = si.LastDetailedAttributes
		Dim detailsNode As SimpleTreeNode = node.Nodes("Details")

		' Without detailed attributes, the Details node keeps its earlier text and children.
		If attributes IsNot Nothing Then
			Dim leftEye As NLFeaturePoint = attributes.LeftEyeCenter
			Dim rightEye As NLFeaturePoint = attributes.RightEyeCenter

			Dim leftEyeText As String = String.Format("{0}; {1}", leftEye.X, leftEye.Y)
			Dim rightEyeText As String = String.Format("{0}; {1}", rightEye.X, rightEye.Y)

			' The detail children are created on the first detailed attributes, so they follow
			' _features as it was at that moment.
			If detailsNode.Nodes.Count = 0 Then
				For Each detailNode As SimpleTreeNode In GetSubjectTrackDetailsNode()
					detailsNode.Nodes.Add(detailNode)
				Next detailNode
			End If

			detailsNode.Text = String.Format("Details available on frame {0}", si.LastDetailedAttributesFrameIndex)

			detailsNode.Nodes("FrameIndex").Text = String.Format("FrameIndex: {0}", si.LastDetailedAttributesFrameIndex)

			detailsNode.Nodes("Status").Text = String.Format("Status: {0}", attributes.Status)
			detailsNode.Nodes("Eyes").Text = String.Format("Eyes at: ({0}) and ({1})", leftEyeText, rightEyeText)

			rect = attributes.BoundingRect
			detailsNode.Nodes("Rectangle").Text = _
				 String.Format("Rectangle: at ({0};{1}), width={2}, height={3}", rect.Left, rect.Top, _
				   rect.Width, rect.Height)
			If _features.DetermineGender Then
				detailsNode.Nodes("Gender").Text = _
				 GetEnumString(attributes.Gender, attributes.GenderConfidence, "Gender: {0}")
			End If
			If _features.RecognizeExpression Then
				detailsNode.Nodes("Expression").Text = _
				 GetEnumString(attributes.Expression, attributes.ExpressionConfidence, "Expression: {0}")
			End If
			If _features.DetectBlink Then
				detailsNode.Nodes("Blink").Text = _
				 GetEnumString(attributes.BlinkConfidence, (NLProperties.Blink And attributes.Properties) = NLProperties.Blink, _
				  "Blink: {0}")
			End If
			If _features.DetectMouthOpen Then
				detailsNode.Nodes("MouthOpen").Text = _
				 GetEnumString(attributes.MouthOpenConfidence, (NLProperties.MouthOpen And attributes.Properties) = _
				 NLProperties.MouthOpen, "Mouth Open: {0}")
			End If
			If _features.DetectGlasses Then
				detailsNode.Nodes("Glasses").Text = _
				 GetEnumString(attributes.GlassesConfidence, (NLProperties.Glasses And attributes.Properties) = _
				 NLProperties.Glasses, "Glasses: {0}")
			End If
			If _features.DetectDarkGlasses Then
				detailsNode.Nodes("DarkGlasses").Text = _
				 GetEnumString(attributes.DarkGlassesConfidence, (NLProperties.DarkGlasses And attributes.Properties) = _
				 NLProperties.DarkGlasses, "Dark Glasses: {0}")
			End If
			If _features.RecognizeEmotion Then
				detailsNode.Nodes("Emotion").Text = GetEmotionString(attributes)
			End If
			If _features.DetermineAge Then
				' An age of 254 is shown as not detected.
				detailsNode.Nodes("Age").Text = _
				 If(attributes.Age <> 254, String.Format("Age: {0}", attributes.Age), _
				  String.Format("Age: {0}", "not deteced"))
			End If
		End If
	End Sub

	Private Sub FillSubjectTrackNodeMotion(ByVal node As SimpleTreeNode, ByVal si As SubjectInfo)
		node.Nodes("Rectangle").Text = _
		 String.Format("Rectangle: {0}", si.Rectangle)
		' NaN speed or area is shown as N/A instead of a number.
		node.Nodes("Speed").Text = If(Double.IsNaN(si.ObjectSpeed), "Speed: N/A", String.Format("Speed: {0}km/h", si.ObjectSpeed))
		node.Nodes("Area").Text = If(Double.IsNaN(si.ObjectArea), "Area: N/A", String.Format("Area: {0}m²", si.ObjectArea))
		If String.IsNullOrEmpty(si.RecomendedObjectClass) Then
			node.Nodes("Class").Text = String.Format("ObjectClass: Unclasified, score = {0}", si.RecomendedObjectClassScore)
		Else
			node.Nodes("Class").Text = String.Format("ObjectClass: {0}, score = {1}", si.RecomendedObjectClass, si.RecomendedObjectClassScore)
		End If

		Dim scoresNode = node.Nodes("Scores")

		' The class scores are rebuilt on every call; an empty class key is shown as unclassified.
		scoresNode.Nodes.Clear()

		If si.Scores IsNot Nothing Then
			For Each classScore In si.Scores
				scoresNode.Nodes.Add(New SimpleTreeNode(String.Format("{0} - {1}", If(String.IsNullOrEmpty(classScore.Key), _
					"Unclasified", classScore.Key), classScore.Value)))
			Next classScore
		End If

		' The zones are refilled here on every track event as well as by zone events.
		FillRelevantZones(node.Nodes("Zones"), si)
	End Sub

	Protected Overrides Sub OnResize(ByVal e As EventArgs)
		MyBase.OnResize(e)
		' When maximized, the form is repainted at once after the resize.
		If Me.WindowState = System.Windows.Forms.FormWindowState.Maximized Then
			Me.Update()
		End If
	End Sub

#End Region

#Region "Used devices features"

	''' <summary>
	''' Flags for the optional face features, captured at each start and read when detail nodes are
	''' created and filled.
	''' </summary>
	Private Class UsedFeatures

		Public Property DetermineGender() As Boolean
		Public Property DetectBlink() As Boolean
		Public Property DetectGlasses() As Boolean
		Public Property DetectDarkGlasses() As Boolean
		Public Property DetectMouthOpen() As Boolean
		Public Property DetermineAge() As Boolean
		Public Property RecognizeEmotion() As Boolean
		Public Property RecognizeExpression() As Boolean
	End Class

#End Region

End Class
End Namespace
