Imports Neurotec.Licensing
Imports Neurotec.Surveillance

Partial Public Class MainForm

	Private _surveillance As NSurveillance
	Dim _selectedSurveillanceTab As ISurveillanceTab
	Dim _runningSurveillanceTab As ISurveillanceTab

	#Region "Initialization"
	Public Sub New()
		InitializeComponent()
	End Sub

	#End Region

	#Region "Event Handlers"

	''' <summary>
	''' On surveillance start and on surveillance stop event
	''' starts or stops tab running
	''' </summary>
	Private Sub OnSurveillanceIsRunningChanged(ByVal sender As Object, ByVal e As EventArgs)
		If Me.InvokeRequired Then
			' Engine events may arrive off the UI thread, so this call re-enters itself on the
			' UI thread and waits for it.
			Me.Invoke(New Action(Of Object, EventArgs)(AddressOf OnSurveillanceIsRunningChanged), sender, e)
		Else
			Try
				If _surveillance.IsRunning Then
					' The running tab is captured only on start, so the stop notification goes
					' to the tab that started the engine even if the user has since switched
					' tabs.
					_runningSurveillanceTab = _selectedSurveillanceTab
				End If

				If Not (_runningSurveillanceTab Is Nothing) Then
					_runningSurveillanceTab.SurveillanceIsRunningChanged(_surveillance.IsRunning)
				End If
			Catch ex As Exception
				Utilities.ShowError(ex)
			End Try
		End If
	End Sub

	''' <summary>
	''' On any type of surveillance event shows its errors
	''' </summary>
	Private Sub OnAnySurveillanceEvent(ByVal sender As Object, ByVal e As NSurveillanceEventArgs)
		For Each nSurveillanceEventDetails As NSurveillanceEventDetails In e.EventDetailsArray
			If nSurveillanceEventDetails.Error IsNot Nothing Then
				' BeginInvoke posts the error dialog without blocking the engine's event
				' thread.
				BeginInvoke(New Action(Of Exception)(AddressOf Utilities.ShowError), nSurveillanceEventDetails.Error)
			End If
			' Every details object is disposed, whether or not it carried an error.
			nSurveillanceEventDetails.Dispose()
		Next
	End Sub

	''' <summary>
	''' Runs if selected tab has changed on current application
	''' </summary>
	Private Sub MainTabControlSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mainTabControl.SelectedIndexChanged
		Try
			' The old tab is closed before the new tab is looked up and opened.
			_selectedSurveillanceTab.OnTabClosing()

			Dim selectedTabPage As TabPage = mainTabControl.SelectedTab
			_selectedSurveillanceTab = TryCast(selectedTabPage.Tag, ISurveillanceTab)
			_selectedSurveillanceTab.OnTabOpening()
		Catch ex As Exception
			Utilities.ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' Runs on application load, instantiates surveillance object and sets surveillances and event handlers
	''' </summary>
	Private Sub MainFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
		_surveillance = New NSurveillance()
		AddHandler _surveillance.IsRunningChanged, AddressOf OnSurveillanceIsRunningChanged
		AddHandler _surveillance.Any, AddressOf OnAnySurveillanceEvent

		Dim selectedTabPage As TabPage = mainTabControl.SelectedTab
		_selectedSurveillanceTab = TryCast(selectedTabPage.Tag, ISurveillanceTab)

		' Every tab page whose Tag is an ISurveillanceTab shares this one engine.
		For Each tabPage As TabPage In mainTabControl.Controls
			Dim surveillanceTab As ISurveillanceTab = TryCast(tabPage.Tag, ISurveillanceTab)
			If Not (surveillanceTab Is Nothing) Then
				surveillanceTab.Surveillance = _surveillance
			End If
		Next
	End Sub

	''' <summary>
	''' Stops surveillance on form closing
	''' </summary>
	Private Sub MainFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
		Try
			If _surveillance IsNot Nothing Then
				If _surveillance.IsRunning Then
					' A running engine is stopped before it is disposed.
					_surveillance.[Stop]()
				End If
				_surveillance.Dispose()
				_surveillance = Nothing
			End If
		Catch ex As Exception
			Utilities.ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' On form shown selected tab prepares for work
	''' </summary>
	Private Sub MainFormShown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
		Try
			' This relies on Load having set the selected tab first.
			_selectedSurveillanceTab.OnTabOpening()
		Catch ex As Exception
			Utilities.ShowError(ex)
		End Try
	End Sub

	#End Region

End Class
