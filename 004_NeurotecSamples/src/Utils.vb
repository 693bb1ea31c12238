Imports System.Windows.Forms

Friend NotInheritable Class Utils
	Private Sub New()
	End Sub

	''' <summary>
	''' ex.ToString() puts the exception type, message, stack trace and inner exceptions into the
	''' box, not just ex.Message.
	''' </summary>
	Public Shared Sub ShowException(ByVal ex As Exception)
		MessageBox.Show(ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
	End Sub
End Class
