' Holds the display state for each surveillance source. SubjectInfo records one tracked subject:
' its attributes, best image, template, zone crossings and a queue of timestamped rectangles.
' SceneInfo groups one source's subjects (keyed by unique id), zone records and frame timestamps.
' CleanSceneInfo measures every age against LastFrameTime, so that value must be current before it
' runs. It drops subjects that disappeared more than five seconds earlier and trims each remaining
' subject's rectangle queue. SceneInfoCollection is a plain list of scenes.
Imports Neurotec.Biometrics
Imports System.Drawing
Imports System.Collections.Generic
Imports Neurotec.Surveillance

Namespace Code

    ''' <summary>
    ''' One point of a subject's track line, stamped with its time so it can expire once it is older
    ''' than the track-line display time.
    ''' </summary>
    Public Structure TrackedRectangle
        Public Property TimeStamp As Date
        Public Property Rectangle As Rectangle

    End Structure

    Public Class SubjectInfo : Implements IDisposable
        ''' <summary>
        ''' Starts as the enum value -1 rather than the default zero, so an unassigned type can be
        ''' told apart from a member numbered zero.
        ''' </summary>
        Public Property Type As NSurveillanceTrackingType = CType(-1, NSurveillanceTrackingType)
        Public Property UserId As String
        Public Property InternalId As String
        Public Property TraceIndex As Integer
        Public Property SourceIndex As Integer
        Public Property Index As Integer

        Public Property UniqueId As Long
        Public Property PedestrianConfidence As Integer
        Public Property RecomendedObjectClass As String
        Public Property RecomendedObjectClassScore As Byte
        Public Property Scores As KeyValuePair(Of String, Byte)()

        ''' <summary>
        ''' NaN marks area and speed as not yet measured, and NaN compares unequal to everything, so
        ''' a check must use Double.IsNaN.
        ''' </summary>
        Public Property ObjectArea As Double = Double.NaN
        Public Property ObjectSpeed As Double = Double.NaN
        ''' <summary>
        ''' Entries must be enqueued oldest first, because CleanSceneInfo removes expired rectangles
        ''' only from the front and stops at the first one still in range.
        ''' </summary>
        Public Property RectanglesInTime() As Queue(Of TrackedRectangle) = New Queue(Of TrackedRectangle)

        Public Property CurrentAttributes() As NLAttributes
        Public Property FrameIndex() As ULong
        Public Property LastDetailedAttributes() As NLAttributes
        Public Property LastDetailedAttributesFrameIndex() As ULong

        Public Property BestImage() As Neurotec.Images.NImage
        Public Property BestAttributes() As NLAttributes

        Public Property CurrentZones As New List(Of NSurveillanceZone)
        Public Property CrossedZones As New List(Of NSurveillanceZone)
        Public Property CrossedForwardZones As New List(Of NSurveillanceZone)
        Public Property CrossedBackwardZones As New List(Of NSurveillanceZone)

        Public Property Template() As NLTemplate

        Public Property TimeStamp As Date
        Public Property Rectangle As Rectangle
        Public Property Disappeared As Boolean
        Public Property ZoneViolationString As String

        ''' <summary>
        ''' Shared by all instances: the first SubjectInfo created gets Index 0, the next 1, and so
        ''' on, across every source.
        ''' </summary>
        Private Shared _subjectIndex As Integer = 0
        Public Sub New()
            Me.Index = _subjectIndex
            _subjectIndex += 1
        End Sub

        ''' <summary>
        ''' Releases the five Neurotec objects the subject holds and sets each to Nothing, so a
        ''' second call does nothing; the zone lists and the rectangle queue are left as they are.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If BestImage IsNot Nothing Then
                BestImage.Dispose()
                BestImage = Nothing
            End If
            If Template IsNot Nothing Then
                Template.Dispose()
                Template = Nothing
            End If
            If CurrentAttributes IsNot Nothing Then
                CurrentAttributes.Dispose()
                CurrentAttributes = Nothing
            End If
            If LastDetailedAttributes IsNot Nothing Then
                LastDetailedAttributes.Dispose()
                LastDetailedAttributes = Nothing
            End If
            If BestAttributes IsNot Nothing Then
                BestAttributes.Dispose()
                BestAttributes = Nothing
            End If
        End Sub
    End Class

    Public Class SceneInfo
        Private _framesInTime As Queue(Of Date)
        Private _framesInRealTime As Queue(Of Date)

        Public Sub New()
            ' Default display time, which SceneManager.CreateScenes overwrites with the configured
            ' value.
            Me.DisplayTime = 250
            Me.FramesInRealTime = New Queue(Of Date)
            Me.FramesInTime = New Queue(Of Date)
            Me.Subjects = New Dictionary(Of Long, SubjectInfo)
            Me.Zones = New List(Of ZoneRecord)
        End Sub
        Public Property DisplayTime As Integer
        Public Property DisplayTrackLine As Boolean
        Public Property TrackLineDisplayTime As Integer
        Public Property FpsMeasureTime As Double
        Public Property IsMotionDetectionStarted As Boolean

        Public Property Source As NSurveillanceSource
        Public Property SourceIndex As Integer
        Public Property Selected As SubjectInfo

        ''' <summary>
        ''' The setter is private, so callers can enqueue and dequeue but cannot replace the queue;
        ''' SceneManager keeps it to the last FpsMeasureTime seconds of source timestamps.
        ''' </summary>
        Public Property FramesInTime As Queue(Of Date)
            Get
                Return _framesInTime
            End Get
            Private Set(ByVal value As Queue(Of Date))
                _framesInTime = value
            End Set
        End Property

        Public Property FramesInRealTime As Queue(Of Date)
            Get
                Return _framesInRealTime
            End Get
            Private Set(ByVal value As Queue(Of Date))
                _framesInRealTime = value
            End Set
        End Property

        Public Property LastFrameTime As Date
        Public Property Subjects As Dictionary(Of Long, SubjectInfo)
        Public Property Zones As List(Of ZoneRecord)

        ''' <summary>
        ''' Ages are measured against LastFrameTime, not the wall clock, so while no frames arrive
        ''' nothing expires.
        ''' </summary>
        Public Sub CleanSceneInfo()
            Dim toDelete As List(Of Long) = New List(Of Long)
            For Each pair As KeyValuePair(Of Long, SubjectInfo) In Me.Subjects
                Dim info As SubjectInfo = pair.Value
                If info.Disappeared Then

                    Dim delta As TimeSpan = Me.LastFrameTime - info.TimeStamp
                    ' Example: LastFrameTime 12:00:10 and TimeStamp 12:00:04 give 6 s, so the
                    ' subject is removed; at exactly 5 s it stays. Removed subjects are not
                    ' disposed here.
                    If delta.TotalSeconds > 5 Then
                        toDelete.Add(pair.Key)
                    End If
                End If
            Next

            ' Keys are removed after the loop, because changing a Dictionary while enumerating it
            ' throws InvalidOperationException.
            For Each Id As Long In toDelete
                Subjects.Remove(Id)
            Next

            For Each info As SubjectInfo In Subjects.Values

                While info.RectanglesInTime.Count > 0
                    Dim r As TrackedRectangle = info.RectanglesInTime.Peek()
                    ' Fix truncates the age to whole milliseconds. With TrackLineDisplayTime 1000,
                    ' a rectangle 1000.7 ms old counts as 1000 and is kept, while one 1001 ms old
                    ' is dequeued.
                    If CInt(Fix((Me.LastFrameTime - r.TimeStamp).TotalMilliseconds)) > Me.TrackLineDisplayTime Then
                        info.RectanglesInTime.Dequeue()
                    Else
                        Exit While

                    End If
                End While
            Next
        End Sub
    End Class

    Public Class SceneInfoCollection
        Inherits List(Of SceneInfo)
    End Class
End Namespace
