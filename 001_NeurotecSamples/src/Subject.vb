' Plain record of one tracked subject's box, timing and frame.
Imports System.Drawing

Public Class Subject
	Public Property Id() As Integer
	Public Property Rectangle() As Rectangle
	Public Property LastUpdate() As DateTime
	Public Property FrameIndex() As ULong
End Class
