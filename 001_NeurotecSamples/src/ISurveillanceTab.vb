' Tab contract with open and close hooks, a settable NSurveillance, and a running-state change
' notification.
Imports Neurotec.Surveillance

Friend Interface ISurveillanceTab
	Sub OnTabOpening()
	Sub OnTabClosing()
	Property Surveillance() As NSurveillance
	Sub SurveillanceIsRunningChanged(ByVal isRunning As Boolean)
End Interface
