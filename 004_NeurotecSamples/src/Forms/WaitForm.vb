Namespace Forms
	''' <summary>
	''' A modal wait with a message; NotifyReceived ends it, also when it comes before the form is
	''' shown.
	''' </summary>
	Partial Public Class WaitForm
		Inherits Form

		Private _received As Boolean

		Public Sub New(ByVal text As String)
			InitializeComponent()
			lblText.Text = text
		End Sub

		Public Sub NotifyReceived()
			_received = True
			If Visible Then
				Close()
			End If
		End Sub

		Private Sub WaitFormShown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
			If _received Then
				Close()
			End If
		End Sub
	End Class
End Namespace
