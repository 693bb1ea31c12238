' Turns one surveillance event into a snapshot object and then merges that snapshot into a
' SubjectInfo record. The constructor copies from NSurveillanceEventDetails only the fields that
' the event type carries. A SubjectAppeared snapshot creates the subject through
' CreateSubjectInfo, which stamps it with UniqueId. Later track, zone and disappearance snapshots
' update that subject through UpdatedSubjectInfo, using FrameIndex to decide which values are
' newer. The snapshot owns its image and template until UpdatedSubjectInfo hands them to the
' subject and clears its own reference, so Dispose releases only what was not handed over.
Imports Neurotec.Biometrics
Imports Neurotec.Images
Imports Neurotec.Surveillance

Namespace Code
''' <summary>
''' Properties that an event type does not fill keep their defaults (Nothing, zero, an empty
''' rectangle). ObjectSpeed and ObjectArea are the exception and start as NaN.
''' </summary>
Public Class EventData
    Implements IDisposable
    Public Property EventType() As NSurveillanceEventType
        Get
            Return m_EventType
        End Get
        Set(value As NSurveillanceEventType)
            m_EventType = value
        End Set
    End Property
    Private m_EventType As NSurveillanceEventType
    Public Property SubjectType() As NSurveillanceTrackingType
        Get
            Return m_SubjectType
        End Get
        Set(value As NSurveillanceTrackingType)
            m_SubjectType = value
        End Set
    End Property
    Private m_SubjectType As NSurveillanceTrackingType
    Public Property TimeStamp As Date
        Get
            Return m_TimeStamp
        End Get
        Set(value As Date)
            m_TimeStamp = value
        End Set
    End Property
    Private m_TimeStamp As Date
    ''' <summary>
    ''' SourceIndex supplies the upper bits of UniqueId together with StartCount.
    ''' </summary>
    Public Property SourceIndex() As Integer
        Get
            Return m_SourceIndex
        End Get
        Set(value As Integer)
            m_SourceIndex = value
        End Set
    End Property
    Private m_SourceIndex As Integer
    ''' <summary>
    ''' UpdatedSubjectInfo compares this with the subject's FrameIndex to tell newer events from
    ''' older ones that arrive late.
    ''' </summary>
    Public Property FrameIndex() As ULong
        Get
            Return m_FrameIndex
        End Get
        Set(value As ULong)
            m_FrameIndex = value
        End Set
    End Property
    Private m_FrameIndex As ULong
    Public Property FaceConfidence() As Byte
        Get
            Return m_FaceConfidence
        End Get
        Set(value As Byte)
            m_FaceConfidence = value
        End Set
    End Property
    Private m_FaceConfidence As Byte
    Public Property PedestrianConfidence() As Byte
        Get
            Return m_PedestrianConfidence
        End Get
        Set(value As Byte)
            m_PedestrianConfidence = value
        End Set
    End Property
    Private m_PedestrianConfidence As Byte
    Public Property RelevantZones() As NSurveillanceZone()
        Get
            Return m_RelevantZones
        End Get
        Set(value As NSurveillanceZone())
            m_RelevantZones = value
        End Set
    End Property
    Private m_RelevantZones() As NSurveillanceZone
    Public Property Faces() As Rectangle()
        Get
            Return m_Faces
        End Get
        Set(value As Rectangle())
            m_Faces = value
        End Set
    End Property
    Private m_Faces() As Rectangle
    Public Property TraceIndex() As Integer
        Get
            Return m_TraceIndex
        End Get
        Set(value As Integer)
            m_TraceIndex = value
        End Set
    End Property
    Private m_TraceIndex As Integer
    ''' <summary>
    ''' The snapshot owns this image until UpdatedSubjectInfo moves it into SubjectInfo.BestImage
    ''' and sets it to Nothing here.
    ''' </summary>
    Public Property Image() As NImage
        Get
            Return m_Image
        End Get
        Set(value As NImage)
            m_Image = value
        End Set
    End Property
    Private m_Image As NImage
    Public Property BoundingRectangle() As Rectangle
        Get
            Return m_BoundingRectangle
        End Get
        Set(value As Rectangle)
            m_BoundingRectangle = value
        End Set
    End Property
    Private m_BoundingRectangle As Rectangle
    Public Property Attributes As NLAttributes
        Get
            Return m_Attributes
        End Get
        Set(value As NLAttributes)
            m_Attributes = value
        End Set
    End Property
    Private m_Attributes As NLAttributes
    ''' <summary>
    ''' When this is false, UpdatedSubjectInfo skips the detailed and best attribute updates
    ''' entirely.
    ''' </summary>
    Public Property AttributesContainsDetails() As Boolean
        Get
            Return m_AttributesContainsDetails
        End Get
        Set(value As Boolean)
            m_AttributesContainsDetails = value
        End Set
    End Property
    Private m_AttributesContainsDetails As Boolean
    Public Property Status() As NBiometricStatus
        Get
            Return m_Status
        End Get
        Set(value As NBiometricStatus)
            m_Status = value
        End Set
    End Property
    Private m_Status As NBiometricStatus
    ''' <summary>
    ''' Holds the Id of the first best match. It stays Nothing when there are no matches, and
    ''' UpdatedSubjectInfo then clears the subject's identity.
    ''' </summary>
    Public Property TemplateId() As String
        Get
            Return m_TemplateId
        End Get
        Set(value As String)
            m_TemplateId = value
        End Set
    End Property
    Private m_TemplateId As String
    Public Property BestMatches() As NsedMatchResult()
        Get
            Return m_BestMatches
        End Get
        Set(value As NsedMatchResult())
            m_BestMatches = value
        End Set
    End Property
    Private m_BestMatches() As NsedMatchResult
    Public Property Template() As NLTemplate
        Get
            Return m_Template
        End Get
        Set(value As NLTemplate)
            m_Template = value
        End Set
    End Property
    Private m_Template As NLTemplate
    Public Property EventError() As Exception
        Get
            Return m_EventError
        End Get
        Set(value As Exception)
            m_EventError = value
        End Set
    End Property
    Private m_EventError As Exception
    ''' <summary>
    ''' Bits 16 and up of UniqueId's high half come from SourceIndex; StartCount fills the low 16
    ''' bits of that half.
    ''' </summary>
    Public Property StartCount() As Integer
        Get
            Return m_StartCount
        End Get
        Set(value As Integer)
            m_StartCount = value
        End Set
    End Property
    Dim m_StartCount As Integer
    ''' <summary>
    ''' startCount is stored as given and only affects UniqueId.
    ''' </summary>
    Public Sub New(ByVal startCount As Integer, ByVal details As NSurveillanceEventDetails, ByVal eventType As NSurveillanceEventType)
        TimeStamp = details.TimeStamp
        SourceIndex = details.SourceIndex
        Me.m_StartCount = startCount
        SubjectType = details.SubjectType
        FrameIndex = details.FrameIndex
        FaceConfidence = details.FaceConfidence
        PedestrianConfidence = details.PedestrianConfidence
        RelevantZones = details.RelevantZones.ToArray()
        Me.EventType = eventType
        ' A non-null error skips all the type-specific copying below, and both CreateSubjectInfo
        ' and UpdatedSubjectInfo rethrow it.
        m_EventError = details.Error
        ' NaN marks "no motion data", because only motion-detection track or zone events with
        ' motion details overwrite these two values.
        ObjectSpeed = Double.NaN
        ObjectArea = Double.NaN
        If Me.EventError Is Nothing Then
            Select Case eventType
                Case NSurveillanceEventType.ImageCaptured
                    Me.Image = details.GetOriginalImage(False)
                Case NSurveillanceEventType.FacesDetected
                    ' Only the bounding rectangles of the detected faces are kept, not their other
                    ' attributes.
                    Me.Faces = (From f As NLAttributes In details.GetDetectedFaces() Select f.BoundingRect).ToArray()
                Case NSurveillanceEventType.SubjectAppeared
                    TraceIndex = details.TraceIndex
                    BoundingRectangle = details.Rectangle
                    Me.Image = details.GetOriginalImage(False)
                    ' Status and Attributes are only copied for face tracking. For other tracking
                    ' types they stay at their defaults.
                    If SubjectType = NSurveillanceTrackingType.Faces Then
                        Me.Status = details.Status
                        Me.Attributes = details.Attributes
                    End If
                Case NSurveillanceEventType.SubjectTrack,
                     NSurveillanceEventType.ZoneEnter,
                     NSurveillanceEventType.ZoneLeave,
                     NSurveillanceEventType.ZoneCross,
                     NSurveillanceEventType.ZoneCrossForward,
                     NSurveillanceEventType.ZoneCrossBackward
                    BoundingRectangle = details.Rectangle
                    TraceIndex = details.TraceIndex
                    Me.Image = details.GetOriginalImage(False)
                    If SubjectType = NSurveillanceTrackingType.Faces Then
                        Me.Status = details.Status
                        Me.Attributes = details.Attributes
                        Me.AttributesContainsDetails = details.AttributesContainsDetails
                        ' With several matches, only the first one's Id becomes the subject's
                        ' identity.
                        If details.BestMatches.Count > 0 Then
                            Me.TemplateId = details.BestMatches.First().Id
                        End If
                    Else
                        ' Motion details can be absent, in which case the object class stays
                        ' Nothing and the area and speed stay NaN.
                        Dim motionDetails As NsedMotionDetectionDetails = details.MotionDectionDetails
                        If motionDetails IsNot Nothing Then
                            Me.RecomendedObjectClass = motionDetails.RecomendedObjectClass
                            ' The score for the recommended class is looked up by class name in
                            ' the Scores map, so that name must be one of its keys.
                            Me.RecomendedObjectClassScore = motionDetails.Scores(Me.RecomendedObjectClass)
                            Me.Scores = motionDetails.Scores.ToArray()
                            Me.ObjectArea = motionDetails.Area
                            Me.ObjectSpeed = motionDetails.Speed
                        End If
                    End If
                ' No image or rectangle is taken here. For faces, the final template and the full
                ' match list are what the subject keeps.
                Case NSurveillanceEventType.SubjectDisappeared
                    TraceIndex = details.TraceIndex
                    If SubjectType = NSurveillanceTrackingType.Faces Then
                        Template = details.GetSubjectTemplate()
                        BestMatches = details.BestMatches.ToArray()
                        If BestMatches.Length > 0 Then
                            TemplateId = BestMatches.First().Id
                        End If
                    End If
            End Select
        End If
    End Sub
    Public ReadOnly Property UniqueId() As Long
        Get
            ' Shift binds tighter than Or here. For example, SourceIndex 2 and StartCount 5 give
            ' high = 0x20005, and TraceIndex 7 then yields 0x0002000500000007.
            Dim high As Integer = SourceIndex << 16 Or StartCount
            Dim low As Integer = Me.TraceIndex
            ' CUInt widens TraceIndex without sign extension, so it fills only the low 32 bits of
            ' the result.
            Return (CLng(high) << 32) Or CLng(CUInt(low))
        End Get
    End Property
    ''' <summary>
    ''' ObjectArea through Scores are filled only from motion-detection details and are copied to
    ''' motion subjects in UpdatedSubjectInfo.
    ''' </summary>
    Public Property ObjectArea As Double
    Public Property ObjectSpeed As Double
    Public Property RecomendedObjectClass As String
    Public Property RecomendedObjectClassScore As Byte
    Public Property Scores() As Global.System.Collections.Generic.KeyValuePair(Of String, Byte)()
    ''' <summary>
    ''' Only a SubjectAppeared event may start a new subject. Later events update it through
    ''' UpdatedSubjectInfo.
    ''' </summary>
    Public Function CreateSubjectInfo() As SubjectInfo

        ' A failed event is rethrown here so that it never produces a subject.
        If EventError IsNot Nothing Then
            Throw EventError
        End If

        If EventType <> NSurveillanceEventType.SubjectAppeared Then
            Throw New InvalidOperationException
        End If

        Dim newSubject As New SubjectInfo()
        newSubject.UniqueId = Me.UniqueId
        newSubject.TimeStamp = Me.TimeStamp
        newSubject.TraceIndex = Me.TraceIndex
        newSubject.Type = Me.SubjectType
        newSubject.SourceIndex = Me.SourceIndex
        ' PedestrianConfidence starts at zero and is only set once a strictly newer frame reaches
        ' UpdatedSubjectInfo.
        newSubject.PedestrianConfidence = 0
        newSubject.CurrentAttributes = Me.Attributes
        newSubject.Rectangle = Me.BoundingRectangle
        newSubject.FrameIndex = Me.FrameIndex
        UpdateZones(newSubject)

        Return newSubject

    End Function
    ''' <summary>
    ''' Merges a later event into an existing subject. Fields tied to the latest frame change only
    ''' when this event is not older than the subject's FrameIndex, so events that arrive out of
    ''' order never roll the subject back.
    ''' </summary>
    Public Sub UpdatedSubjectInfo(ByVal si As SubjectInfo)

        If EventError IsNot Nothing Then
            Throw EventError
        End If

        ' isEntry covers the five zone event kinds. These update zone lists rather than
        ' CurrentAttributes.
        Dim isEntry As Boolean = IsOneOf(Me.EventType, NSurveillanceEventType.ZoneCross, NSurveillanceEventType.ZoneEnter, NSurveillanceEventType.ZoneLeave, NSurveillanceEventType.ZoneCrossBackward, NSurveillanceEventType.ZoneCrossForward)

        ' Any event type other than track, zone or disappearance is rejected, including
        ' SubjectAppeared, which must go through CreateSubjectInfo.
        If Not IsOneOf(Me.EventType, NSurveillanceEventType.SubjectTrack, NSurveillanceEventType.SubjectDisappeared) AndAlso Not isEntry Then
            Throw New InvalidOperationException
        End If

        ' When the matched identity changes, for example from "A" to "B", the stale UserId is
        ' dropped so it cannot stay attached to a different match.
        If si.InternalId <> Me.TemplateId Then 'changed id
            si.UserId = Nothing
            si.InternalId = Me.TemplateId
        End If

        ' This runs before the rectangle history below, so the enqueued TrackedRectangle is
        ' stamped with this event's time.
        If si.FrameIndex < Me.FrameIndex Then
            si.TimeStamp = Me.TimeStamp
            si.PedestrianConfidence = Me.PedestrianConfidence
        End If

        If Me.EventType <> NSurveillanceEventType.SubjectDisappeared Then
            ' History grows only for strictly newer frames with a non-empty rectangle, so repeated
            ' or late events add no duplicate entries.
            If si.FrameIndex < Me.FrameIndex AndAlso Not Me.BoundingRectangle.IsEmpty Then
                If Me.SubjectType = NSurveillanceTrackingType.MotionDetection OrElse si.FrameIndex < Me.FrameIndex Then
                    Dim rct As New TrackedRectangle
                    rct.TimeStamp = si.TimeStamp
                    rct.Rectangle = Me.BoundingRectangle
                    si.RectanglesInTime.Enqueue(rct)
                    si.Rectangle = Me.BoundingRectangle
                End If
            End If
            ' Using <= lets several events from the same frame, such as a track event and a zone
            ' event, each apply their data.
            If si.FrameIndex <= Me.FrameIndex Then
                If si.Type = NSurveillanceTrackingType.MotionDetection Then
                    si.RecomendedObjectClass = Me.RecomendedObjectClass
                    si.RecomendedObjectClassScore = Me.RecomendedObjectClassScore
                    si.Scores = Me.Scores
                    si.ObjectArea = Me.ObjectArea
                    si.ObjectSpeed = Me.ObjectSpeed
                End If
                ' Zone events update zone lists only. SubjectTrack events supply the current
                ' attributes.
                If isEntry Then
                    UpdateZones(si)
                Else
                    si.CurrentAttributes = Me.Attributes
                End If
            End If

            ' LastDetailedAttributes follows the newest detailed frame. BestAttributes instead
            ' keeps the highest quality seen so far.
            If Me.AttributesContainsDetails Then
                If si.LastDetailedAttributesFrameIndex < Me.FrameIndex Then
                    si.LastDetailedAttributes = Me.Attributes
                    si.LastDetailedAttributesFrameIndex = Me.FrameIndex
                End If
                ' AndAlso binds tighter than OrElse. For example, a best quality of 60 is replaced
                ' by 75, while any quality above 100 is never taken unless no best exists yet.
                If si.BestAttributes Is Nothing OrElse Me.Attributes IsNot Nothing AndAlso si.BestAttributes.Quality < Me.Attributes.Quality AndAlso Me.Attributes.Quality <= 100 Then
                    si.BestAttributes = Me.Attributes
                    ' The subject owns its previous best image, so that image is disposed before
                    ' it is replaced.
                    If si.BestImage IsNot Nothing Then
                        si.BestImage.Dispose()
                        si.BestImage = Nothing
                    End If
                    si.BestImage = Me.Image
                    ' Clearing the reference moves ownership, so this snapshot's Dispose will not
                    ' release the image the subject now holds.
                    Me.Image = Nothing
                End If
            End If

        Else
            ' The template is moved the same way as the image, so Dispose here leaves it alive for
            ' the subject.
            si.Template = Me.Template
            Me.Template = Nothing
            si.Disappeared = True
        End If

        ' Keeping the maximum means a late, older event cannot lower the subject's frame, which
        ' all the freshness checks above depend on.
        si.FrameIndex = Math.Max(Me.FrameIndex, si.FrameIndex)

    End Sub
    ''' <summary>
    ''' Compares with Object.Equals, so boxed enum values match by value. A null candidate array
    ''' gives False.
    ''' </summary>
    Private Shared Function IsOneOf(Of T)(ByVal value As T, ByVal ParamArray oneOf As T()) As Boolean
        If oneOf Is Nothing Then Return False
        For Each candidate As T In oneOf
            If Object.Equals(value, candidate) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Updates one zone list based on the event kind. The cross lists get each zone inserted at the
    ''' front and then de-duplicated, so the newest crossing comes first. For example, [Z2, Z1]
    ''' after crossing Z1 becomes [Z1, Z2, Z1] and then [Z1, Z2].
    ''' </summary>
    Private Sub UpdateZones(ByVal si As SubjectInfo)
        Select Case Me.EventType
            Case NSurveillanceEventType.ZoneCross
                For Each zone As NSurveillanceZone In Me.RelevantZones
                    si.CrossedZones.Insert(0, zone)
                    si.CrossedZones = si.CrossedZones.Distinct().ToList()
                Next
            Case NSurveillanceEventType.ZoneCrossBackward
                For Each zone As NSurveillanceZone In Me.RelevantZones
                    si.CrossedBackwardZones.Insert(0, zone)
                    si.CrossedBackwardZones = si.CrossedBackwardZones.Distinct().ToList()
                Next
            Case NSurveillanceEventType.ZoneCrossForward
                For Each zone As NSurveillanceZone In Me.RelevantZones
                    si.CrossedForwardZones.Insert(0, zone)
                    si.CrossedForwardZones = si.CrossedForwardZones.Distinct().ToList()
                Next
            Case NSurveillanceEventType.ZoneEnter 'enter some zone from outside
                For Each zone As NSurveillanceZone In Me.RelevantZones
                    ' Unlike the cross lists, entered zones are not de-duplicated.
                    si.CurrentZones.Insert(0, zone)
                Next
            Case NSurveillanceEventType.ZoneLeave 'leave some zone
                For Each zone As NSurveillanceZone In Me.RelevantZones
                    si.CurrentZones.Remove(zone)
                Next
        End Select
    End Sub
    ''' <summary>
    ''' Releases only the image and template that were not handed to a SubjectInfo, since a handover
    ''' sets them to Nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Me.Image IsNot Nothing Then
            Me.Image.Dispose()
        End If

        If Me.Template IsNot Nothing Then
            Me.Template.Dispose()
        End If
    End Sub
End Class
End Namespace
