' Shows errors to the user in a modal message box.
Imports System.Windows.Forms

Friend Class Utilities
	Public Shared Sub ShowError(ByVal message As String)
		MessageBox.Show(message, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
	End Sub

	Public Shared Sub ShowError(ByVal ex As Exception)
		' Shows the full exception text, including the stack trace.
		ShowError(ex.ToString())
	End Sub
End Class
