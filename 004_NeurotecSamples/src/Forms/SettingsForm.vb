Imports System.Globalization
Imports Neurotec.Samples.Code

Namespace Forms
	''' <summary>
	''' The program's settings: display, tree size, the engine's properties (kept as
	''' SurveillanceProperties) and the synchronisation of the watch list with other instances.
	''' </summary>
	Partial Public Class SettingsForm
		Inherits Form

		Public Sub New()
			InitializeComponent()
		End Sub

		Public Property Config As SurveillanceConfig

		Public Sub LoadSettings()
			numDisplayTime.Value = SurveillanceConfig.MiscDisplayTime
			chkTrackLine.Checked = SurveillanceConfig.MiscDisplaySubjectTrackLine
			numTrackLineTime.Value = SurveillanceConfig.MiscDisplaySubjectTrackLineTime
			numTreeNodes.Value = SurveillanceConfig.MiscMaxTreeNodeCount
			chkSynchronize.Checked = SurveillanceConfig.Synchronize
			numListenPort.Value = SurveillanceConfig.ListenPort
			txtInstances.Text = SurveillanceConfig.Instances
			Dim properties As New Neurotec.NPropertyBag()
			Config.GetSurveillance(False).CaptureProperties(properties)
			dgvProperties.Rows.Clear()
			For Each [property] As KeyValuePair(Of String, Object) In properties
				dgvProperties.Rows.Add([property].Key, Convert.ToString([property].Value, CultureInfo.InvariantCulture))
			Next
		End Sub

		''' <summary>
		''' The instances are read and the engine's properties applied before anything is kept, so
		''' an instance list or a value that is refused is reported and not saved. The caller restarts
		''' the synchronisation with what is saved.
		''' </summary>
		Public Sub SaveSettings()
			Config.Synchronization.UpdateInstances(txtInstances.Text)
			Dim properties As New Neurotec.NPropertyBag()
			For Each row As DataGridViewRow In dgvProperties.Rows
				properties(CStr(row.Cells(0).Value)) = CStr(row.Cells(1).Value)
			Next
			properties.ApplyTo(Config.GetSurveillance(False))
			SurveillanceConfig.SurveillanceProperties = properties.ToString()
			SurveillanceConfig.MiscDisplayTime = CInt(numDisplayTime.Value)
			SurveillanceConfig.MiscDisplaySubjectTrackLine = chkTrackLine.Checked
			SurveillanceConfig.MiscDisplaySubjectTrackLineTime = CInt(numTrackLineTime.Value)
			SurveillanceConfig.MiscMaxTreeNodeCount = CInt(numTreeNodes.Value)
			SurveillanceConfig.Synchronize = chkSynchronize.Checked
			SurveillanceConfig.ListenPort = CInt(numListenPort.Value)
			SurveillanceConfig.Instances = txtInstances.Text
		End Sub
	End Class
End Namespace
