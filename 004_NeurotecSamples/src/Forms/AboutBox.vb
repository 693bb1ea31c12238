Imports System.Reflection

Namespace Forms
	''' <summary>
	''' The program's title, version and copyright, from its assembly.
	''' </summary>
	Partial Public Class AboutBox
		Inherits Form

		Public Sub New()
			InitializeComponent()
			Dim assembly As Assembly = GetType(AboutBox).Assembly
			' The assembly must carry a title attribute, or the lookup yields Nothing and reading
			' Title throws.
			Dim title As String = assembly.GetCustomAttribute(Of AssemblyTitleAttribute)().Title
			Text = String.Format("About {0}", title)
			lblTitle.Text = title
			lblVersion.Text = String.Format("Version {0}", assembly.GetName().Version)
			lblCopyright.Text = assembly.GetCustomAttribute(Of AssemblyCopyrightAttribute)().Copyright
		End Sub

		Private Sub OkClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
			Close()
		End Sub
	End Class
End Namespace
