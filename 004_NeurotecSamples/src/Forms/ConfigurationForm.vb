Imports Neurotec.Samples.Code

Namespace Forms
	''' <summary>
	''' Chooses what the engine runs: the sources of the sources panel, or a configuration file.
	''' A configuration made here is disposed again when the dialog is cancelled.
	''' </summary>
	Partial Public Class ConfigurationForm
		Inherits Form

		Private _created As Boolean

		Public Sub New()
			InitializeComponent()
		End Sub

		Public Property Config As SurveillanceConfig

		Private Sub EnableControls()
			sourcesPanel.Enabled = rbSources.Checked
			txtConfigFile.Enabled = rbConfigFile.Checked
			btnBrowse.Enabled = rbConfigFile.Checked
		End Sub

		Private Sub ConfigurationFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
			If Config Is Nothing Then
				Config = New SurveillanceConfig(SurveillanceConfig.DBFileName)
				_created = True
			End If
			sourcesPanel.Config = Config
			rbConfigFile.Checked = Config.WithConfigFile
			rbSources.Checked = Not Config.WithConfigFile
			EnableControls()
		End Sub

		Private Sub SourceKindCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbSources.CheckedChanged, rbConfigFile.CheckedChanged
			EnableControls()
		End Sub

		Private Sub BrowseClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
			If openConfigDialog.ShowDialog() = DialogResult.OK Then
				txtConfigFile.Text = openConfigDialog.FileName
			End If
		End Sub

		Private Sub OkClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
			Try
				' A loaded configuration file stays in use unless another file is chosen.
				If rbConfigFile.Checked AndAlso (txtConfigFile.Text.Length > 0 OrElse Not Config.WithConfigFile) Then
					Config.LoadFromConfig(txtConfigFile.Text)
				End If
				' The program starts the engine on OK, and an engine without sources does not start.
				If Config.GetSurveillance(rbConfigFile.Checked).Sources.Count = 0 Then
					MessageBox.Show("Use at least one source.", "Configuration", MessageBoxButtons.OK, MessageBoxIcon.Warning)
					Return
				End If
				Config.WithConfigFile = rbConfigFile.Checked
				DialogResult = DialogResult.OK
			Catch ex As Exception
				Utils.ShowException(ex)
			End Try
		End Sub

		Private Sub ConfigurationFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
			' The panel stops following the sources, which outlive this dialog.
			sourcesPanel.Config = Nothing
			If DialogResult <> DialogResult.OK AndAlso _created Then
				Config.Dispose()
				Config = Nothing
			End If
		End Sub
	End Class
End Namespace
