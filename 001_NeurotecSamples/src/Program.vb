Imports Neurotec.Licensing
Imports System.Windows.Forms

Friend NotInheritable Class Program
	Private Sub New()
	End Sub
	Private Shared ReadOnly Component As String = "Surveillance"
	''' <summary>
	''' The main entry point for the application.
	''' </summary>
	<STAThread()> _
	Public Shared Sub Main()
		Try
			' The form never starts without the licence, including when obtaining it throws.
			If Not NLicense.ObtainComponents("/local", 5000, Component) Then
				' Could not obtain surveillance license.  Surveillance license may not be present.
				Utilities.ShowError("Failed to obtained Surveillance license. Closing application.")
				Return
			End If
		Catch ex As Exception
			Utilities.ShowError(ex)
			Return
		End Try

		Try
			Application.EnableVisualStyles()
			Application.SetCompatibleTextRenderingDefault(False)
			Application.Run(New MainForm())
		Catch ex As Exception
			Utilities.ShowError(ex)
		End Try

		' Release runs even if the form failed. Its errors are swallowed so exit goes on.
		Try
			NLicense.ReleaseComponents(Component)

		Catch
		End Try
	End Sub
End Class
