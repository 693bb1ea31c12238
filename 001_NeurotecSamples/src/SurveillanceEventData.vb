' Turns one surveillance event into a flat record that the rest of the program can read. The
' constructor walks the event's detail entries and copies the fields that matter for the event
' type. It disposes each detail entry once read, and Dispose later releases the captured image.
Imports System
Imports Neurotec.Images
Imports Neurotec.Surveillance
Imports System.Drawing
Imports System.Linq

''' <summary>
''' Holds one event. It owns Image, which only ImageCaptured sets, and disposes it.
''' </summary>
Public Class SurveillanceEventData
	Implements IDisposable
	Public Property EventType() As NSurveillanceEventType
	Public Property TimeStamp() As DateTime
	Public Property Image() As NImage
	Public Property EventError() As Exception
	Public Property Rectangle() As Rectangle
	Public Property TraceIndex() As Integer
	Public Property BestMatches() As NsedMatchResult()
	Public Property FrameIndex() As ULong

	''' <summary>
	''' Every detail entry overwrites the same properties, so with several entries the record holds
	''' the last entry's values. An entry carrying an error keeps only the type, timestamp, frame
	''' index and error.
	''' </summary>
	Public Sub New(ByVal e As NSurveillanceEventArgs)
		For Each info As NSurveillanceEventDetails In e.EventDetailsArray
			EventType = e.EventType
			TimeStamp = info.TimeStamp
			FrameIndex = info.FrameIndex
			EventError = info.Error
			If EventError Is Nothing Then
				Select Case e.EventType
					Case NSurveillanceEventType.ImageCaptured
						Image = info.GetOriginalImage(False)
					Case NSurveillanceEventType.SubjectAppeared

						Rectangle = info.Rectangle
						TraceIndex = info.TraceIndex
					Case NSurveillanceEventType.SubjectTrack
						Rectangle = info.Rectangle
						TraceIndex = info.TraceIndex
					Case NSurveillanceEventType.SubjectDisappeared

						TraceIndex = info.TraceIndex
						' The match results are copied into an array here because the detail entry
						' is disposed a few lines below.
						BestMatches = info.BestMatches.ToArray()
					Case Else

				End Select
			End If
			' Each detail entry is disposed as soon as its values are read; only the image taken
			' from it outlives the loop.
			info.Dispose()
		Next info
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		If Image IsNot Nothing Then
			Image.Dispose()
		End If
	End Sub
End Class
