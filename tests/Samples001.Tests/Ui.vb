Imports System.Reflection
Imports System.Threading

''' <summary>
''' Drives forms on the test's thread: private members by name, waits that pump messages, and
''' modal dialogs answered as they open.
''' </summary>
Friend Module Ui
	Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

	''' <summary>A private field, or the property VB makes of a WithEvents field.</summary>
	Public Function Field(Of T)(ByVal target As Object, ByVal name As String) As T
		Dim member As FieldInfo = target.GetType().GetField(name, Flags)
		If member Is Nothing Then
			Return CType(target.GetType().GetProperty(name, Flags).GetValue(target), T)
		End If
		Return CType(member.GetValue(target), T)
	End Function

	Public Function Invoke(ByVal target As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
		Return target.GetType().GetMethod(name, Flags).Invoke(target, args)
	End Function

	Public Sub Click(ByVal target As Object, ByVal name As String)
		Field(Of Button)(target, name).PerformClick()
	End Sub

	Public Sub WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20)
		Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
		Do Until condition()
			If DateTime.Now > deadline Then Throw New TimeoutException("The condition was not met in time")
			Application.DoEvents()
			Thread.Sleep(5)
		Loop
	End Sub

	Public Function Data(ByVal name As String) As String
		Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Ui).Assembly.Location), "data", name)
	End Function

	''' <summary>
	''' While in use, answers each message box as it opens (closes it, or gives MessageResult),
	''' keeping its text, and hands any other new modal form to the answer given.
	''' </summary>
	Friend NotInheritable Class Dialogs
		Implements IDisposable

		Private ReadOnly _timer As New System.Windows.Forms.Timer() With {.Interval = 20}
		Private ReadOnly _answer As Action(Of Form)
		Private ReadOnly _known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
		Public ReadOnly Messages As New List(Of String)()
		Public MessageResult As DialogResult = DialogResult.None
		Private _error As Exception

		Public Sub New(Optional ByVal answer As Action(Of Form) = Nothing)
			_answer = answer
			AddHandler _timer.Tick, AddressOf Tick
			_timer.Start()
		End Sub

		Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
			For Each form As Form In Application.OpenForms.Cast(Of Form)().ToArray()
				If Not form.Modal OrElse Not _known.Add(form) Then Continue For
				If form.GetType().Name = "MessageBoxForm" Then
					Messages.Add(Field(Of String)(form, "msgbox_text"))
					If MessageResult = DialogResult.None Then
						form.Close()
					Else
						form.DialogResult = MessageResult
					End If
				ElseIf _answer IsNot Nothing Then
					' Posted, so that a dialog the answer opens meets this timer again.
					form.BeginInvoke(New Action(Of Form)(AddressOf Answer), form)
				End If
			Next
		End Sub

		''' <summary>
		''' A failing answer is kept, and Dispose rethrows it, so that the test fails with it.
		''' </summary>
		Private Sub Answer(ByVal form As Form)
			Try
				_answer(form)
			Catch ex As Exception
				If _error Is Nothing Then _error = ex
			End Try
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			_timer.Dispose()
			If _error IsNot Nothing Then Throw New InvalidOperationException("An answer to a dialog failed", _error)
		End Sub
	End Class
End Module
