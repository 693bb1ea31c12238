' A user control that lists each source in the config's AllSources as a grid row and writes edits
' back to the sources and to the surveillance's active Sources list. Setting Config hooks
' AllSources.CollectionChanged, which queues UpdateSources to rebuild the rows. Selecting a row
' sets _selectedSource by taking the AllSources item at the same index, so grid order must match
' AllSources order, and every cell edit applies to that source. Media formats are listed through a
' long-action dialog when a row is built or selected. A source whose listing throws goes into
' _ignoredSources, and it is not tried again until it leaves AllSources.
Imports System.Windows.Forms
Imports System.Collections.Specialized

Imports Neurotec.Licensing
Imports Neurotec.Biometrics
Imports Neurotec.Biometrics.Gui
Imports Neurotec.Surveillance
Imports Neurotec.Media
Imports Neurotec.Devices
Imports Neurotec.Gui
Imports Neurotec.IO
Imports Neurotec.Samples.Code
Namespace Forms
Public Partial Class SourcesPanel
	Inherits UserControl
	''' <summary>
	''' Sources whose format listing threw. UpdateFormats skips them, and UpdateSources drops any
	''' that are no longer in AllSources.
	''' </summary>
	Private _ignoredSources As New List(Of NSurveillanceSource)()

	#Region "Public constructor"

	Public Sub New()
		InitializeComponent()
		dataGridViewSources.AutoGenerateColumns = False
		ColumnTrackingType.ValueType = GetType(NSurveillanceTrackingType)
		' The tracking combo offers only these two values.
		ColumnTrackingType.DataSource = New Object() {NSurveillanceTrackingType.MotionDetection, NSurveillanceTrackingType.Faces}
		ColumnFormat.ValueType = GetType(NMediaFormat)
	End Sub

	#End Region

	#Region "Public properties"

	Private _config As SurveillanceConfig
	Public Property Config() As SurveillanceConfig
		Get
			Return _config
		End Get
		Set
			' Moves the CollectionChanged handler from the old config to the new one, so only the
			' current config's collection triggers rebuilds.
			If _config IsNot Value Then
				If _config IsNot Nothing Then
					RemoveHandler _config.AllSources.CollectionChanged, AddressOf AllSourcesCollectionChanged
				End If
				_config = Value
				If _config IsNot Nothing Then
					AddHandler _config.AllSources.CollectionChanged, AddressOf AllSourcesCollectionChanged
				End If
				UpdateSources()
			End If
		End Set
	End Property

	Public ReadOnly Property Surveillance() As NSurveillance
		Get
			' Nothing when no config is set. UpdateSources and the toolbar handlers use this
			' without a null check.
			Return If(Config Is Nothing, Nothing, Config.GetSurveillance(False))
		End Get
	End Property

	#End Region

	#Region "Protected functions"

	Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
		' Pushes a pending cell edit into its source before the panel is disabled, while
		' _selectedSource still points at the edited row; it is cleared below. Mono would also
		' commit a check box cell that is not being edited, as unchecked.
		If dataGridViewSources.IsCurrentCellDirty Then dataGridViewSources.CommitEdit(DataGridViewDataErrorContexts.Commit)
		' Lets messages queued by the commit run before the base class raises EnabledChanged.
		Application.DoEvents()

		MyBase.OnEnabledChanged(e)

		If Me.Enabled Then
			dataGridViewSources.BackgroundColor = SystemColors.ControlLightLight
		Else
			_selectedSource = Nothing
			dataGridViewSources.BackgroundColor = Color.LightGray
			For Each row As DataGridViewRow In dataGridViewSources.Rows
				row.Selected = False
			Next row
		End If
	End Sub

	#End Region

	#Region "Private methods"

	Private _selectedSource As NSurveillanceSource
	Private Sub UpdateSources()
		' Detached while rows are filled, so adding rows does not write their initial values back
		' through _selectedSource. The Finally block reattaches it even if filling throws.
		RemoveHandler dataGridViewSources.CellValueChanged, AddressOf DataGridViewSourcesCellValueChanged
		Try
			dataGridViewSources.Rows.Clear()
			If Config IsNot Nothing Then
				For Each source As NSurveillanceSource In Config.AllSources
					' Values follow the column order: the use flag (whether the source is active),
					' the name, an empty format cell for UpdateFormats to fill, the type and the
					' tracking type. The row index equals the source's position in AllSources.
					Dim index As Integer = dataGridViewSources.Rows.Add(Surveillance.Sources.Contains(source), source.ToString(), Nothing, source.Type, source.TrackingType)
					UpdateFormats(index, source)
				Next source
			End If
		Finally
			AddHandler dataGridViewSources.CellValueChanged, AddressOf DataGridViewSourcesCellValueChanged
		End Try

		' The index only advances when an entry is kept. Example: with [A, B] and A gone, A is
		' removed at 0 and B is then checked at 0.
		Dim i As Integer = 0
		Do While i < _ignoredSources.Count
			If Config IsNot Nothing AndAlso Not Config.AllSources.Contains(_ignoredSources(i)) Then
				_ignoredSources.RemoveAt(i)
			Else
				i += 1
			End If
		Loop

		EnableControls()
	End Sub

	Private _canDisconnect As Boolean = False
	Private _canRemove As Boolean = False
	Private Sub EnableControls()
		' Only video sources can be removed. Only camera sources whose camera reports
		' IsDisconnectable can be disconnected.
		_canRemove = (_selectedSource IsNot Nothing) AndAlso _selectedSource.Type = NSurveillanceSourceType.Video
		_canDisconnect = (_selectedSource IsNot Nothing) AndAlso _selectedSource.Type = NSurveillanceSourceType.Camera AndAlso _selectedSource.Camera.IsDisconnectable

		tsbDisconnect.Enabled = _canDisconnect
		tsbRemove.Enabled = _canRemove
	End Sub

	Private Sub UpdateFormatsCell(ByVal row As Integer, ByVal formats() As NMediaFormat, ByVal selected As NMediaFormat)
		Dim formatCell = DirectCast(dataGridViewSources(ColumnFormat.Index, row), DataGridViewComboBoxCell)
		' The value is cleared first, so the cell never holds a value missing from its items while
		' the list is replaced.
		formatCell.Value = Nothing
		formatCell.Items.Clear()
		formatCell.Items.AddRange(formats)
		formatCell.Value = selected
	End Sub

	''' <summary>
	''' Puts the current format first. Example: [F1, F2, F3] with current F2 gives [F2, F1, F3], and
	''' a current F4 not in the list gives [F4, F1, F2, F3]. UpdateFormats then preselects it with
	''' FirstOrDefault.
	''' </summary>
	Private Function GetSourceMediaFormats(ByVal index As Integer, ByVal source As NSurveillanceSource) As NMediaFormat()
		Dim formats As New List(Of NMediaFormat)()
		Dim currentFormat As NMediaFormat = Nothing
		formats.AddRange(source.GetFormats())
		currentFormat = source.GetCurrentFormat()
		If currentFormat IsNot Nothing AndAlso Not formats.Contains(currentFormat) Then
			formats.Insert(0, currentFormat)
		ElseIf currentFormat IsNot Nothing Then
			formats.Remove(currentFormat)
			formats.Insert(0, currentFormat)
		End If
		Return formats.ToArray()
	End Function

	Private Sub UpdateFormats(ByVal row As Integer, ByVal source As NSurveillanceSource)
		If source IsNot Nothing AndAlso Not _ignoredSources.Contains(source) Then
			Dim formatCell = DirectCast(dataGridViewSources(ColumnFormat.Index, row), DataGridViewComboBoxCell)
			' A cell that already has items keeps them. Formats are listed again only after a
			' rebuild creates new, empty cells.
			If formatCell.Items.Count = 0 Then
				Dim formats() As NMediaFormat
				Dim getFormats As New Func(Of Integer, NSurveillanceSource, NMediaFormat())(AddressOf GetSourceMediaFormats)
				Try
					' The dialog runs getFormats with row and source and returns its result as
					' Object, hence the cast.
					formats = DirectCast(LongActionDialog.ShowDialog(Me, String.Format("Enumerating media formats for source: {0}", source), getFormats, row, source), NMediaFormat())
					UpdateFormatsCell(row, formats, formats.FirstOrDefault())
				Catch ex As Exception
					' Recording the failure stops reselecting the row from triggering the same
					' error again.
					_ignoredSources.Add(source)
					Utils.ShowException(ex)
				End Try
			End If
		End If
	End Sub

	Private Sub AllSourcesCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
		' Queues the rebuild on the control's thread instead of running it inside the collection
		' change.
		BeginInvoke(New MethodInvoker(AddressOf UpdateSources))
	End Sub

	#End Region

	#Region "Private events"

	Private Sub TsbConnectClick(ByVal sender As Object, ByVal e As EventArgs) Handles tsbConnect.Click
		Using dialog As New ConnectToDeviceForm()
			If dialog.ShowDialog() = DialogResult.OK Then
				Try
					' Errors are shown and not rethrown. Nothing in this handler updates the grid.
					Surveillance.DeviceManager.ConnectToDevice(dialog.SelectedPlugin, dialog.Parameters)
				Catch ex As Exception
					MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
				End Try
			End If
		End Using
	End Sub

	Private Sub TsbDisconnectClick(ByVal sender As Object, ByVal e As EventArgs) Handles tsbDisconnect.Click
		If _canDisconnect Then
			Surveillance.DeviceManager.DisconnectFromDevice(_selectedSource.Camera)
			_selectedSource = Nothing
			_canDisconnect = False
			EnableControls()
		End If
	End Sub

	Private Sub TsbAddVideoClick(ByVal sender As Object, ByVal e As EventArgs) Handles tsbAddVideo.Click
		Using dialog As New VideoForm()
			If dialog.ShowDialog() = DialogResult.OK Then
				' Adding to AllSources raises CollectionChanged, which queues the rebuild, so the
				' grid is not touched here.
				Config.AllSources.Add(dialog.ActiveSource)
			End If
		End Using
	End Sub

	Private Sub TsbRemoveClick(ByVal sender As Object, ByVal e As EventArgs) Handles tsbRemove.Click
		If _canRemove Then
			' The source leaves the active list first, then the config. The direct rebuild runs
			' now, and the CollectionChanged handler queues another.
			Surveillance.Sources.Remove(_selectedSource)
			Config.AllSources.Remove(_selectedSource)
			_selectedSource = Nothing
			_canRemove = False
			UpdateSources()
		End If
	End Sub

	Private Sub DataGridViewSourcesSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dataGridViewSources.SelectionChanged
		' -1 when no row is selected. UpdateFormats then gets Nothing and does nothing. While the
		' rows are cleared, a removed source's row may still be selected, past the end of AllSources.
		Dim index As Integer = If(dataGridViewSources.SelectedRows.Count > 0, dataGridViewSources.SelectedRows(0).Index, -1)
		If Config IsNot Nothing Then
			' The bound check covers a selection that outlives its source during a rebuild.
			_selectedSource = If(index <> -1 AndAlso index < Config.AllSources.Count, Config.AllSources(index), Nothing)
			UpdateFormats(index, _selectedSource)
		Else
			_selectedSource = Nothing
		End If

		EnableControls()
	End Sub

	Private Sub DataGridViewSourcesCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dataGridViewSources.CellValueChanged
        Dim row As Integer = e.RowIndex
        Dim column As Integer = e.ColumnIndex

        ' Header cells report -1 and are ignored.
        If row = -1 OrElse column = -1 Then
            Return
        End If

        ' The edit is applied to _selectedSource, not looked up from the row. This relies on
        ' RowEnter having selected the edited row.
        Dim value As Object = dataGridViewSources.Rows(row).Cells(column).Value
        If column = ColumnUse.Index Then
            Dim useSource As Boolean = CBool(value)
            If Surveillance IsNot Nothing Then
                ' The Contains check stops a source from being added twice.
                If useSource AndAlso Not Surveillance.Sources.Contains(_selectedSource) Then
                    Surveillance.Sources.Add(_selectedSource)
                ElseIf Not useSource Then
                    Surveillance.Sources.Remove(_selectedSource)
                End If
            End If
        ElseIf column = ColumnTrackingType.Index Then
            _selectedSource.TrackingType = CType(value, NSurveillanceTrackingType)
        ElseIf column = ColumnFormat.Index Then
            _selectedSource.SetCurrentFormat(CType(value, NMediaFormat))
        End If
    End Sub

	Private Sub DataGridViewSourcesCellMouseUp(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles dataGridViewSources.CellMouseUp
		If e.ColumnIndex = ColumnUse.Index Then
			' Ending the edit on mouse up commits a check box click right away, instead of when
			' focus leaves the cell.
			dataGridViewSources.EndEdit()
		End If
	End Sub

	Private Sub DataGridViewSourcesCurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dataGridViewSources.CurrentCellDirtyStateChanged
		' Commits every dirty change at once, so combo choices reach CellValueChanged without
		' leaving the cell.
		dataGridViewSources.CommitEdit(DataGridViewDataErrorContexts.Commit)
	End Sub

	Private Sub DataGridViewSourcesCellParsing(ByVal sender As Object, ByVal e As DataGridViewCellParsingEventArgs) Handles dataGridViewSources.CellParsing
		If e.ColumnIndex = ColumnFormat.Index Then
            Dim formatValue = TryCast(e.Value, String)
			Dim cell = TryCast(dataGridViewSources(e.ColumnIndex, e.RowIndex), DataGridViewComboBoxCell)
			' The edited value arrives as display text. It is mapped back to the NMediaFormat item
			' whose ToString matches, or Nothing if no item matches.
			e.Value = cell.Items.Cast(Of Object)().FirstOrDefault(Function(x) x.ToString() = formatValue)

			e.ParsingApplied = True
		End If
	End Sub

	Private Sub DataGridViewSourcesRowEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dataGridViewSources.RowEnter
		' Entering a row selects it, which makes SelectionChanged set _selectedSource before any
		' cell in that row is edited.
		dataGridViewSources.Rows(e.RowIndex).Selected = True
	End Sub

	#End Region
End Class
End Namespace
