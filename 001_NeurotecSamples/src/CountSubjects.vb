' Runs face tracking from either a chosen camera or a video file and shows how many subjects have
' appeared since the run started. The host must assign Surveillance first, which subscribes to
' device list changes; OnTabOpening then fills the camera list and attaches one forwarding handler
' to four surveillance events, and OnTabClosing stops a running session and detaches them.
' ForwardSurveillanceEvent wraps each engine event in SurveillanceEventData and queues a per-type
' handler onto the control's thread with BeginInvoke. SurveillanceIsRunningChanged resets the
' count when a run starts and clears the view and sources when it finishes.
Imports Neurotec.Surveillance
Imports Neurotec.Media
Imports Neurotec.Devices
Imports System.Collections.Specialized

Public Partial Class CountSubjects
    Inherits UserControl
    Implements ISurveillanceTab
#Region "Private Members"
    Private _surveillance As NSurveillance
    Private _subjectCount As Integer

    ''' <summary>
    ''' The setter is the only path that writes the count, so the label always matches it; for
    ''' example, SubjectCount += 1 from 4 stores 5 and shows "5".
    ''' </summary>
    Private Property SubjectCount() As Integer
        Get
            Return _subjectCount
        End Get
        Set(ByVal value As Integer)
            _subjectCount = value
            lbSubjectCount.Text = value.ToString()
        End Set
    End Property
#End Region

#Region "Public constructor"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Private methods"
    Private Sub OpenVideo()
        Dim result As DialogResult = openFileDialog.ShowDialog()
        If result = DialogResult.OK Then
            txtVideo.Text = openFileDialog.FileName
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list from every device in the manager and always reselects the first entry, so
    ''' callers that want to keep a selection must restore it afterwards, as RefreshClick and
    ''' ConnectClick do.
    ''' </summary>
    Private Sub RefreshCamerasList()
        cbCameras.BeginUpdate()
        Dim selectedDevice As NDevice
        Try
            cbCameras.Items.Clear()
            Dim device As NDevice
            For Each device In Surveillance.DeviceManager.Devices

                cbCameras.Items.Add(device)
            Next

            If cbCameras.Items.Count > 0 Then
                cbCameras.SelectedIndex = 0
            End If
        Finally
            cbCameras.EndUpdate()
            ' This runs in Finally, so the Disconnect button is updated even if filling the list
            ' throws; with an empty list nothing is selected and the button keeps its previous
            ' state.
            selectedDevice = TryCast(cbCameras.SelectedItem, NDevice)
            If selectedDevice IsNot Nothing Then
                btnDisconnect.Enabled = selectedDevice.IsDisconnectable
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds at most one face-tracking source. When the selection is not a camera or the file is
    ''' missing, an error is shown and nothing is added, which makes StartSurveillanceClick skip
    ''' Start because Sources stays empty.
    ''' </summary>
    Private Sub SetSurveillanceData()
        Dim source As NSurveillanceSource = Nothing

        If rbCamera.Checked Then
            ' The list holds every NDevice, so the cast filters out devices that are not cameras.
            Dim camera As NCamera = TryCast(cbCameras.SelectedItem, NCamera)
            If Not (camera Is Nothing) Then
                source = New NSurveillanceSource(NSurveillanceTrackingType.Faces, camera)
            Else
                Utilities.ShowError("Failed to create surveillance source using specified camera")
            End If
        ElseIf rbVideo.Checked Then
            If System.IO.File.Exists(txtVideo.Text) Then
                Dim reader As New NMediaReader(txtVideo.Text, NMediaType.Video, False)
                source = New NSurveillanceSource(NSurveillanceTrackingType.Faces, reader)
            Else
                Utilities.ShowError("Failed to create surveillance source using specified file path")
            End If
        End If

        If Not (source Is Nothing) Then
            Surveillance.Sources.Add(source)
        End If
    End Sub

    Private Sub StopSurveillance()
        Try
            Surveillance.Stop()
        Catch ex As Exception
            Utilities.ShowError(ex)
        End Try
    End Sub

    Private Function IsSelectedDeviceDisconnectable() As Boolean
        Dim selectedDevice As NDevice = TryCast(cbCameras.SelectedItem, NDevice)
        Return (selectedDevice IsNot Nothing) AndAlso selectedDevice.IsDisconnectable
    End Function

    ''' <summary>
    ''' Bound to Click rather than CheckedChanged and sets both buttons itself, so exactly one
    ''' source mode is checked and the controls of the other mode are disabled. Choosing video opens
    ''' the file picker at once.
    ''' </summary>
    Private Sub RadioButtonCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbCamera.Click, rbVideo.Click
        Dim isCheckedCamera As Boolean = (sender Is rbCamera)
        rbCamera.Checked = isCheckedCamera
        cbCameras.Enabled = isCheckedCamera
        btnConnect.Enabled = isCheckedCamera
        rbVideo.Checked = Not isCheckedCamera
        txtVideo.Enabled = Not isCheckedCamera
        btnDisconnect.Enabled = isCheckedCamera AndAlso IsSelectedDeviceDisconnectable()
        btnRefresh.Enabled = isCheckedCamera

        If Not isCheckedCamera Then
            OpenVideo()
        End If
    End Sub

    Private Sub VideoClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtVideo.Click
        btnStartSurveillance.Focus()
        OpenVideo()
    End Sub

    ''' <summary>
    ''' Old overlays are cleared before the new source is added; if no source could be built, the
    ''' surveillance is not started.
    ''' </summary>
    Private Sub StartSurveillanceClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnStartSurveillance.Click
        Try
            surveillanceView.ClearSubjects()
            SetSurveillanceData()
            If Surveillance.Sources.Count > 0 Then
                Surveillance.Start()
            End If
        Catch ex As Exception
            Utilities.ShowError(ex)
        End Try
    End Sub

    Private Sub StopSurveillanceClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnStopsurveillance.Click
        StopSurveillance()
    End Sub

    Private Sub ConnectClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnConnect.Click
        Using f As New ConnectToDeviceForm()
            Dim result As DialogResult = f.ShowDialog()
            If result <> DialogResult.OK Then
                Return
            End If
            Try
                ' RefreshCamerasList selects the first device, so the newly connected one is
                ' selected again only if it shows up in the rebuilt list.
                Dim device As NDevice = Surveillance.DeviceManager.ConnectToDevice(f.SelectedPlugin, f.Parameters)
                RefreshCamerasList()
                If cbCameras.Items.Contains(device) Then
                    cbCameras.SelectedItem = device
                End If
            Catch ex As Exception
                Utilities.ShowError(ex)
            End Try
        End Using
    End Sub

    Private Sub DisconnectClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnDisconnect.Click
        Dim device As NDevice = TryCast(cbCameras.SelectedItem, NDevice)
        If (device IsNot Nothing) AndAlso device.IsDisconnectable Then
            Try
                Surveillance.DeviceManager.DisconnectFromDevice(device)
                RefreshCamerasList()
            Catch ex As Exception
                Utilities.ShowError(ex)
            End Try
        End If
    End Sub

    Private Sub RefreshClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnRefresh.Click
        ' The previous selection is saved because the rebuild resets it to the first item; it is
        ' restored only if that same device is still listed.
        Dim lastSelected = cbCameras.SelectedItem
        RefreshCamerasList()
        If Not (lastSelected Is Nothing) AndAlso cbCameras.Items.Contains(lastSelected) Then
            cbCameras.SelectedItem = lastSelected
        End If
    End Sub

    Private Sub CamerasSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbCameras.SelectedIndexChanged
        btnDisconnect.Enabled = IsSelectedDeviceDisconnectable()
    End Sub

    Private Sub OnDevicesCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        RefreshCamerasList()
    End Sub

    ''' <summary>
    ''' The image reference is cleared before Dispose, leaving the frame with the view rather than
    ''' with the event data being released.
    ''' </summary>
    Private Sub OnImageCaptured(ByVal e As SurveillanceEventData)
        surveillanceView.SetFrame(e.Image, e.TimeStamp)
        e.Image = Nothing
        e.Dispose()
    End Sub

    ''' <summary>
    ''' The count rises on each appearance and never falls on disappearance, so it is a running
    ''' total for the current run; it returns to 0 only when a new run starts.
    ''' </summary>
    Private Sub OnSubjectAppeared(ByVal e As SurveillanceEventData)
        Dim subject As New Subject()
        subject.Id = e.TraceIndex
        subject.Rectangle = e.Rectangle
        subject.LastUpdate = e.TimeStamp
        surveillanceView.AddSubject(subject)
        SubjectCount += 1
    End Sub

    ''' <summary>
    ''' Unknown trace indexes are ignored. The frame check drops out-of-order updates: a subject
    ''' last updated at frame 12 ignores an event for frame 10 but accepts frame 13.
    ''' </summary>
    Private Sub OnSubjectTrack(ByVal e As SurveillanceEventData)
        Dim subject = surveillanceView.GetSubject(e.TraceIndex)
        If subject IsNot Nothing Then
            If subject.FrameIndex < e.FrameIndex Then
                subject.Rectangle = e.Rectangle
                subject.LastUpdate = e.TimeStamp
                subject.FrameIndex = e.FrameIndex
            End If
        End If
    End Sub

    Private Sub OnSubjectDisappeared(ByVal e As SurveillanceEventData)
        surveillanceView.RemoveSubject(e.TraceIndex)
    End Sub

    ''' <summary>
    ''' Only the four mapped event types get a handler; any other type leaves callback as Nothing
    ''' and is dropped. BeginInvoke queues the work on the control's thread without waiting, so
    ''' handlers run in the order the events were forwarded.
    ''' </summary>
    Private Sub ForwardSurveillanceEvent(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
        Try
            Dim callback As Action(Of SurveillanceEventData) = Nothing
            Select Case e.EventType
                Case NSurveillanceEventType.ImageCaptured
                    callback = AddressOf OnImageCaptured
                Case NSurveillanceEventType.SubjectAppeared
                    callback = AddressOf OnSubjectAppeared
                Case NSurveillanceEventType.SubjectTrack
                    callback = AddressOf OnSubjectTrack
                Case NSurveillanceEventType.SubjectDisappeared
                    callback = AddressOf OnSubjectDisappeared
            End Select

            If Not (callback Is Nothing) Then
                Dim eventData As New SurveillanceEventData(e)
                BeginInvoke(callback, eventData)
            End If
        Catch ex As Exception
            BeginInvoke(New Action(Of Exception)(AddressOf Utilities.ShowError), ex)
            If Surveillance.IsRunning Then
                StopSurveillance()
            End If
        End Try
    End Sub
#End Region

#Region "ISurveillanceTab Members"
    Public Sub OnTabOpening() Implements ISurveillanceTab.OnTabOpening
        ' Requires Surveillance to be assigned already, since the list and all four subscriptions
        ' read from it.
        RefreshCamerasList()
        AddHandler Surveillance.ImageCaptured, AddressOf ForwardSurveillanceEvent
        AddHandler Surveillance.SubjectAppeared, AddressOf ForwardSurveillanceEvent
        AddHandler Surveillance.SubjectTrack, AddressOf ForwardSurveillanceEvent
        AddHandler Surveillance.SubjectDisappeared, AddressOf ForwardSurveillanceEvent
    End Sub

    ''' <summary>
    ''' The running session is stopped before the handlers are removed; the removed handlers are
    ''' exactly the four added in OnTabOpening.
    ''' </summary>
    Public Sub OnTabClosing() Implements ISurveillanceTab.OnTabClosing
        If Surveillance.IsRunning Then
            StopSurveillance()
        End If
        RemoveHandler Surveillance.ImageCaptured, AddressOf ForwardSurveillanceEvent
        RemoveHandler Surveillance.SubjectAppeared, AddressOf ForwardSurveillanceEvent
        RemoveHandler Surveillance.SubjectTrack, AddressOf ForwardSurveillanceEvent
        RemoveHandler Surveillance.SubjectDisappeared, AddressOf ForwardSurveillanceEvent
    End Sub

    Public Property Surveillance() As NSurveillance Implements ISurveillanceTab.Surveillance
        Get
            Return _surveillance
        End Get
        Set(ByVal value As NSurveillance)
            ' Detaches from the previous instance's device list so its changes no longer rebuild
            ' this control's camera list.
            If _surveillance IsNot Nothing Then
                RemoveHandler _surveillance.DeviceManager.Devices.CollectionChanged, AddressOf OnDevicesCollectionChanged
            End If
            _surveillance = value
            AddHandler _surveillance.DeviceManager.Devices.CollectionChanged, AddressOf OnDevicesCollectionChanged
        End Set
    End Property

    ''' <summary>
    ''' Camera-only controls are enabled only while the camera mode is checked and nothing is
    ''' running; Disconnect additionally needs a disconnectable selection.
    ''' </summary>
    Public Sub SurveillanceIsRunningChanged(ByVal isRunning As Boolean) Implements ISurveillanceTab.SurveillanceIsRunningChanged
        lbStatus.Text = String.Format("Surveillance status: {0}", If(isRunning, "Running.", "Finished."))
        btnStartSurveillance.Enabled = Not isRunning
        btnStopsurveillance.Enabled = isRunning
        rbCamera.Enabled = Not isRunning
        cbCameras.Enabled = rbCamera.Checked AndAlso Not isRunning
        rbVideo.Enabled = Not isRunning
        txtVideo.Enabled = rbVideo.Checked AndAlso Not isRunning
        btnConnect.Enabled = rbCamera.Checked AndAlso Not isRunning
        btnDisconnect.Enabled = rbCamera.Checked AndAlso Not isRunning AndAlso IsSelectedDeviceDisconnectable()
        btnRefresh.Enabled = rbCamera.Checked AndAlso Not isRunning
        If isRunning Then
            SubjectCount = 0
        Else
            surveillanceView.ClearSubjects()
            ' Clearing the sources after a run means the next start begins with only the one
            ' source SetSurveillanceData adds instead of piling up earlier ones.
            Surveillance.Sources.Clear()
        End If
    End Sub
#End Region

End Class
