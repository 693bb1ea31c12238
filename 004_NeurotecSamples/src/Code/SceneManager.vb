' Creates one SceneInfo per surveillance source, keeps it up to date from capture events and
' forwards frames to an ISurveillanceView. CreateScenes must run first, because every other
' handler looks up Items by source index. OnFrameCaptured keeps two sliding windows of frame times
' for measuring frame rate. The subject events add or remove entries in a scene's Subjects
' dictionary, keyed by UniqueId.
Imports System.Collections.Generic

Namespace Code
    Public Class SceneManager
        ''' <summary>
        ''' Length, in seconds, of the sliding windows used to count frames for the frame rate.
        ''' </summary>
        Public Const FpsMeasureTime As Double = 3.0
        Private _items As SceneInfoCollection

        Public Sub New()
            Me.Items = New SceneInfoCollection()
        End Sub

        Public Property Items As SceneInfoCollection
            Get
                Return _items
            End Get
            Private Set(ByVal value As SceneInfoCollection)
                _items = value
            End Set
        End Property

        Public Property View As Forms.ISurveillanceView
        Public Sub CreateScenes(ByVal config As SurveillanceConfig, ByVal view As Forms.ISurveillanceView)
            ' Clear runs before View is replaced, so the previous view's images and scenes are
            ' reset first.
            Clear()

            Dim zone As Surveillance.NSurveillanceZone
            Dim sources As Surveillance.NSurveillance.SourceCollection = config.Surveillance.Sources
            Dim zoneDict As ZoneDictionary = config.Zones

            Me.View = view
            For i As Integer = 0 To sources.Count - 1
                Dim info As New SceneInfo()
                info.SourceIndex = i
                info.Source = sources.Item(i)
                info.DisplayTime = SurveillanceConfig.MiscDisplayTime
                info.DisplayTrackLine = SurveillanceConfig.MiscDisplaySubjectTrackLine
                info.TrackLineDisplayTime = SurveillanceConfig.MiscDisplaySubjectTrackLineTime
                info.FpsMeasureTime = SceneManager.FpsMeasureTime

                With info
                    For Each zone In sources.Item(i).Zones
                        ' Each zone record is looked up by source index and zone id, so a scene's
                        ' Zones follow the order of the source's zones.
                        .Zones.Add(zoneDict.Get(i, zone.Id))
                    Next
                End With


                Me.Items.Add(info)
            Next
            view.SetScenes(Me.Items)
        End Sub

        ''' <summary>
        ''' Blanks each image slot and detaches the scenes from the view; View then becomes Nothing,
        ''' so a repeated Clear skips the view calls.
        ''' </summary>
        Public Sub Clear()
            If Me.View IsNot Nothing Then
                For i As Integer = 0 To Me.Items.Count - 1
                    Me.View.SetImage(i, Nothing)
                Next
                Me.View.SetScenes(Nothing)
            End If
            Me.View = Nothing
            Me.Items.Clear()
        End Sub

        ''' <summary>
        ''' Only the scene whose index equals si.SourceIndex keeps the selection; passing Nothing
        ''' clears the selection in every scene.
        ''' </summary>
        Public Sub SetSelectedSubject(ByVal si As SubjectInfo)
            For i As Integer = 0 To Me.Items.Count - 1
                Me.Items.Item(i).Selected = Nothing
                If si IsNot Nothing AndAlso si.SourceIndex = i Then
                    Me.Items.Item(i).Selected = si
                End If
            Next
        End Sub

        Public Sub OnFrameCaptured(ByVal sourceIndex As Integer, ByVal timeStamp As Date, ByVal image As Neurotec.Images.NImage)
            Dim info As SceneInfo = Me.Items.Item(sourceIndex)

            ' Wall-clock UTC time is kept apart from the source timestamp, so one queue reflects
            ' the stream's own timing and the other the actual arrival rate.
            Dim actualTime As Date = Date.Now.ToUniversalTime()

            info.FramesInTime.Enqueue(timeStamp)
            info.FramesInRealTime.Enqueue(actualTime)

            info.LastFrameTime = timeStamp

            ' Peek cannot fail, because the current timestamp was just enqueued and its own
            ' difference is zero. Example: with a 3 s window and timestamps 0.0, 1.0 and 3.5 s,
            ' only 0.0 is dropped.
            While (timeStamp - info.FramesInTime.Peek()).TotalSeconds > SceneManager.FpsMeasureTime
                info.FramesInTime.Dequeue()
            End While

            While (actualTime - info.FramesInRealTime.Peek()).TotalSeconds > SceneManager.FpsMeasureTime
                info.FramesInRealTime.Dequeue()
            End While
            Me.View.SetImage(sourceIndex, image)
        End Sub

        Public Sub OnSubjectAppeared(ByVal si As SubjectInfo)
            If si Is Nothing Then
                Throw New ArgumentNullException("si")
            End If
            Dim info As SceneInfo = Me.Items.Item(si.SourceIndex)

            ' Dictionary.Add throws ArgumentException if this scene already holds the same
            ' UniqueId.
            info.Subjects.Add(si.UniqueId, si)
        End Sub

        ''' <summary>
        ''' Only validates the argument; tracking updates change no scene state here.
        ''' </summary>
        Public Sub OnSubjectTrack(ByVal si As SubjectInfo)
            If si Is Nothing Then
                Throw New ArgumentNullException("si")
            End If
        End Sub

        Public Sub OnMotionDetectionStarted(ByVal sourceIndex As Integer)
            Dim info As SceneInfo = Me.Items.Item(sourceIndex)

            info.IsMotionDetectionStarted = True
        End Sub

        Public Sub RemoveSubject(ByVal si As SubjectInfo)
            If si Is Nothing Then
                Throw New ArgumentNullException("si")
            End If
            ' An out-of-range SourceIndex is ignored, and Remove on a missing key simply returns
            ' False; the subject is not disposed.
            If si.SourceIndex >= 0 AndAlso si.SourceIndex < Me.Items.Count Then
                Dim info As SceneInfo = Me.Items.Item(si.SourceIndex)
                info.Subjects.Remove(si.UniqueId)
            End If
        End Sub
    End Class
End Namespace
