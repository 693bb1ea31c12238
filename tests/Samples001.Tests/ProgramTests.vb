Imports Neurotec.Samples

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProgramTests
	<Fact>
	Public Sub StartIsRefusedWithoutALicence()
		Using dialogs As New Dialogs()
			' Without a licence, Main shows one message and returns. Dialogs closes that box, so
			' Main does not block.
			Program.Main()
			Assert.Equal({"Failed to obtained Surveillance license. Closing application."}, dialogs.Messages)
		End Using
		' No MainForm may remain open after the refusal.
		Assert.Empty(Application.OpenForms.Cast(Of Form)().OfType(Of MainForm)())
	End Sub
End Class
