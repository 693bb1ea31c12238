' Keeps the face-surveillance setup and its subject database in one place. It owns two
' NSurveillance instances: one built from the cameras found on the machine and one loaded from an
' XML config file. WithConfigFile chooses which of the two Surveillance returns. Face records live
' in a SQLite file that is created when missing, and their templates are copied into a
' surveillance instance keyed by the record Guid. Local adds and clears update the records, the
' templates and, when Synchronize is on, a DbSynchronizer whose events feed remote records back in
' under the same lock. Dispose stops the listener and releases both instances.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Data.SQLite
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Neurotec.Biometrics
Imports Neurotec.Devices
Imports Neurotec.IO
Imports Neurotec.Surveillance

Namespace Code
Public Class SurveillanceConfig
    Implements IDisposable

#Region "Public constants"
    Public Const DBFileName As String = "SurveillanceSampleV4.db"
#End Region

    ''' <summary>
    ''' Serializes changes to FaceRecords and the surveillance templates, so local AddSubject or
    ''' ClearSubjects calls and synchronizer callbacks cannot interleave.
    ''' </summary>
    Private _syncLock As New Object()

    ''' <summary>
    ''' Each shared setting reads Settings.Default inside Try and returns a fixed fallback if the
    ''' read throws, here 1000. Each setter calls Save at once, so every assignment is persisted
    ''' immediately.
    ''' </summary>
    Public Shared Property MiscDisplayTime() As Integer
        Get
            Try
                Return Settings.Default.MiscDisplayTime
            Catch
                Return 1000
            End Try
        End Get
        Set(ByVal value As Integer)
            Settings.Default.MiscDisplayTime = value
            Settings.Default.Save()
        End Set
    End Property

    Public Shared Property MiscDisplaySubjectTrackLine() As Boolean
        Get
            Try
                Return Settings.Default.MiscDisplaySubjectTrackLine
            Catch
                Return True
            End Try
        End Get
        Set(ByVal value As Boolean)
            Settings.Default.MiscDisplaySubjectTrackLine = value
            Settings.Default.Save()
        End Set
    End Property

    ''' <summary>
    ''' Falls back to 5000 when the stored setting cannot be read.
    ''' </summary>
    Public Shared Property MiscDisplaySubjectTrackLineTime() As Integer
        Get
            Try
                Return Settings.Default.MiscDisplaySubjectTrackLineTime
            Catch
                Return 5000
            End Try
        End Get
        Set(ByVal value As Integer)
            Settings.Default.MiscDisplaySubjectTrackLineTime = value
            Settings.Default.Save()
        End Set
    End Property

    ''' <summary>
    ''' Falls back to 100 when the stored setting cannot be read.
    ''' </summary>
    Public Shared Property MiscMaxTreeNodeCount() As Integer
        Get
            Try
                Return Settings.Default.MiscMaxTreeNodeCount
            Catch
                Return 100
            End Try
        End Get
        Set(ByVal value As Integer)
            Settings.Default.MiscMaxTreeNodeCount = value
            Settings.Default.Save()
        End Set
    End Property

    ''' <summary>
    ''' Text form of an NPropertyBag, parsed by ResetSettings for the device-based instance. An
    ''' empty fallback leaves only the defaults after ResetSettings.
    ''' </summary>
    Public Shared Property SurveillanceProperties() As String
        Get
            Try
                Return Settings.Default.SurveillanceProperties
            Catch
                Return String.Empty
            End Try
        End Get
        Set(ByVal value As String)
            Settings.Default.SurveillanceProperties = value
            Settings.Default.Save()
        End Set
    End Property

    ''' <summary>
    ''' Port the synchronizer listens on, applied only when Synchronize is True during
    ''' ResetSettings.
    ''' </summary>
    Public Shared Property ListenPort() As Integer
        Get
            Try
                Return Settings.Default.ListenPort
            Catch
                Return 1002
            End Try
        End Get
        Set(ByVal value As Integer)
            Settings.Default.ListenPort = value
            Settings.Default.Save()
        End Set
    End Property

    ''' <summary>
    ''' When False, ResetSettings leaves the listener stopped and AddSubject and ClearSubjects do
    ''' not forward changes to the synchronizer.
    ''' </summary>
    Public Shared Property Synchronize() As Boolean
        Get
            Try
                Return Settings.Default.Synchronize
            Catch
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Settings.Default.Synchronize = value
            Settings.Default.Save()
        End Set
    End Property

    ''' <summary>
    ''' Passed unchanged to DbSynchronizer.UpdateInstances on each ResetSettings while Synchronize
    ''' is True.
    ''' </summary>
    Public Shared Property Instances() As String
        Get
            Try
                Return Settings.Default.Instances
            Catch
                Return String.Empty
            End Try
        End Get
        Set(ByVal value As String)
            Settings.Default.Instances = value
            Settings.Default.Save()
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing while WithConfigFile is True and LoadFromConfig has not yet succeeded, so
    ''' callers in config mode must load a file first.
    ''' </summary>
    Public ReadOnly Property Surveillance As NSurveillance
        Get
            Return GetSurveillance(WithConfigFile)
        End Get
    End Property

    Private _withConfigFile As Boolean = False
    Public Property WithConfigFile As Boolean
        Get
            Return _withConfigFile
        End Get
        Set(ByVal value As Boolean)
            ' The early return skips reloading templates and resetting the synchronizer when the
            ' value does not change.
            If _withConfigFile = value Then
                Return
            End If
            _withConfigFile = value
            ' After a switch, the newly selected instance gets a fresh copy of every stored
            ' template and its properties are reapplied. If that instance is Nothing (no config
            ' loaded), only the flag changes.
            Dim currentSurveillance = Me.Surveillance
            If currentSurveillance IsNot Nothing Then
                InitSurveillanceTemplates(currentSurveillance)
                ResetSettings()
            End If
        End Set
    End Property

    Private _allSources As ObservableCollection(Of NSurveillanceSource)
    Public Property AllSources As ObservableCollection(Of NSurveillanceSource)
        Get
            Return _allSources
        End Get
        Set(ByVal value As ObservableCollection(Of NSurveillanceSource))
            _allSources = value
        End Set
    End Property

    Private _faceRecords As FaceRecordCollection
    Public Property FaceRecords As FaceRecordCollection
        Get
            Return _faceRecords
        End Get
        Private Set(ByVal value As FaceRecordCollection)
            _faceRecords = value
        End Set
    End Property

    Private _synchronization As DbSynchronizer
    Public Property Synchronization As DbSynchronizer
        Get
            Return _synchronization
        End Get
        Set(ByVal value As DbSynchronizer)
            _synchronization = value
        End Set
    End Property

    Private _zones As ZoneDictionary
    Public Property Zones As ZoneDictionary
        Get
            Return _zones
        End Get
        Set(value As ZoneDictionary)
            _zones = value
        End Set
    End Property

    Private _configFileName As String
    Private Property ConfigFileName As String
        Get
            Return _configFileName
        End Get
        Set(ByVal value As String)
            _configFileName = value
        End Set
    End Property

    Private _configSurveillanceProperties As String
    Private Property ConfigSurveillanceProperties As String
        Get
            Return _configSurveillanceProperties
        End Get
        Set(ByVal value As String)
            _configSurveillanceProperties = value
        End Set
    End Property

    Private _surveillanceFromConfig As NSurveillance
    Private Property SurveillanceFromConfig As NSurveillance
        Get
            Return _surveillanceFromConfig
        End Get
        Set(ByVal value As NSurveillance)
            _surveillanceFromConfig = value
        End Set
    End Property

    Private _surveillanceFromSources As NSurveillance
    Private Property SurveillanceFromSources As NSurveillance
        Get
            Return _surveillanceFromSources
        End Get
        Set(ByVal value As NSurveillance)
            _surveillanceFromSources = value
        End Set
    End Property

    Public Sub New(ByVal dbFile As String)
        CheckCreateDB(dbFile)
        ' The field is already False, so this assignment returns early and loads nothing.
        ' Templates are loaded explicitly below, once FaceRecords exists.
        WithConfigFile = False
        AllSources = New ObservableCollection(Of NSurveillanceSource)()
        SurveillanceFromConfig = Nothing
        SurveillanceFromSources = New NSurveillance()
        ' Keeps AllSources in step with cameras that are plugged in or removed after construction.
        AddHandler Me.SurveillanceFromSources.DeviceManager.Devices.CollectionChanged, AddressOf OnDevicesCollectionChanged
        FaceRecords = New FaceRecordCollection(dbFile)
        ' Built with no instances and port 0. The real values are applied by ResetSettings when
        ' Synchronize is True.
        Synchronization = New DbSynchronizer(String.Empty, 0)
        AddHandler Synchronization.OnRecordAdded, AddressOf SynchronizationOnRecordAdded
        AddHandler Synchronization.OnRecordsRemoved, AddressOf SynchronizationOnRecordsRemoved
        Zones = New ZoneDictionary()
        InitSurveillanceTemplates(SurveillanceFromSources)
        ' Applies the saved property text to the device-based instance and starts the listener if
        ' synchronization is enabled.
        ResetSettings(False)
        ' Wraps the devices present at construction as face-tracking sources. Later arrivals are
        ' added by OnDevicesCollectionChanged.
        For Each device As NDevice In Me.SurveillanceFromSources.DeviceManager.Devices
            AllSources.Add(New NSurveillanceSource(NSurveillanceTrackingType.Faces, CType(device, NCamera)))
        Next device
    End Sub

    ''' <summary>
    ''' An existing file is opened as it is. The file and table are created only when the file is
    ''' missing.
    ''' </summary>
    Private Sub CheckCreateDB(ByVal fileName As String)
        If Not File.Exists(fileName) Then
            SQLiteConnection.CreateFile(fileName)
            Using connection As New SQLiteConnection("Version=3;New=True;Compress=False;Data Source=" & fileName)
                connection.Open()
                FaceRecordCollection.CreateTable(connection)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Handles a record inserted by another instance. It is stored locally and its template added
    ''' to the active instance, but it is not sent back through InsertRecord.
    ''' </summary>
    Private Sub SynchronizationOnRecordAdded(ByVal [record] As FaceRecord, ByVal image As Images.NImage)
        SyncLock _syncLock
            FaceRecords.Add([record], image)
            Me.Surveillance.AddTemplate([record].Guid.ToString(), [record].Features)
        End SyncLock
    End Sub

    ''' <summary>
    ''' A template is removed only when the matching local record existed, so unknown Guids are
    ''' skipped.
    ''' </summary>
    Private Sub SynchronizationOnRecordsRemoved(ByVal guids As Guid())
        SyncLock _syncLock
            For Each recordGuid As Guid In guids
                If FaceRecords.Remove(recordGuid) Then
                    Me.Surveillance.RemoveTemplate(recordGuid.ToString())
                End If
            Next recordGuid
        End SyncLock
    End Sub

    ''' <summary>
    ''' A new camera becomes a face-tracking source in AllSources only. A removed camera's source is
    ''' found by camera equality and dropped from AllSources, and it is taken out of the
    ''' device-based instance only in config mode or while the active instance is not running.
    ''' </summary>
    Private Sub OnDevicesCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        If e.[Action] = NotifyCollectionChangedAction.Add Then
            For Each item As Object In e.NewItems
                Dim source As New NSurveillanceSource()
                source.Camera = CType(item, NCamera)
                source.TrackingType = NSurveillanceTrackingType.Faces
                AllSources.Add(source)
            Next item
        ElseIf e.[Action] = NotifyCollectionChangedAction.Remove Then
            Dim oldSources As NSurveillanceSource() = (From camera In e.OldItems.Cast(Of NCamera)() Select AllSources.FirstOrDefault(Function(source) camera.Equals(source.Camera))).ToArray()
            For Each oldSource As NSurveillanceSource In oldSources
                AllSources.Remove(oldSource)
                If WithConfigFile OrElse Not Me.Surveillance.IsRunning Then
                    SurveillanceFromSources.Sources.Remove(oldSource)
                End If
            Next oldSource
        End If
    End Sub

    ''' <summary>
    ''' Makes the target's properties equal to the saved bag: anything the target exposes that the
    ''' bag does not name is reset. For example, if the bag holds only A and the target exposes A
    ''' and B, B is reset to its default.
    ''' </summary>
    Private Sub ResetSettings(ByVal withConfig As Boolean)
        Dim target = GetSurveillance(withConfig)
        Dim bag = NPropertyBag.Parse(If(withConfig, ConfigSurveillanceProperties, Settings.Default.SurveillanceProperties))
        Dim prevBag = New NPropertyBag()
        ' The target is captured before and after ApplyTo into the same prevBag, so the reset loop
        ' sees the union of property keys from both captures.
        target.CaptureProperties(prevBag)
        bag.ApplyTo(target)
        target.CaptureProperties(prevBag)
        ' ToArray takes a snapshot before ResetProperty runs, so the query does not read prevBag
        ' while properties are being reset.
        For Each kvp As KeyValuePair(Of String, Object) In (From x In prevBag Where Not bag.ContainsKey(x.Key)).ToArray()
            target.ResetProperty(kvp.Key)
        Next kvp
        ' The listener is always stopped first. Turning Synchronize off therefore takes effect on
        ' the next reset, and turning it on restarts the listener with the current Instances and
        ' ListenPort.
        Synchronization.StopListener()
        If Synchronize Then
            Synchronization.UpdateInstances(Instances)
            Synchronization.ListenPort = ListenPort
            Synchronization.StartListener()
        End If
    End Sub

    ''' <summary>
    ''' Removing all templates first lets this run repeatedly without duplicates. The Guid string
    ''' key is the same one used by AddSubject and the removal handlers.
    ''' </summary>
    Private Sub InitSurveillanceTemplates(ByVal target As NSurveillance)
        target.RemoveAllTemplates()
        For Each [record] As FaceRecord In FaceRecords
            target.AddTemplate([record].Guid.ToString(), [record].Features)
        Next [record]
    End Sub

    Public Sub LoadFromConfig(ByVal path As String)
        If String.IsNullOrEmpty(path) Then
            Throw New Exception("Invalid path")
        End If
        ' The new instance is created before the old one is disposed, so a path that fails to load
        ' leaves the previous config instance in place.
        Dim newSurveillance As New NSurveillance(path)
        If SurveillanceFromConfig IsNot Nothing Then
            SurveillanceFromConfig.Dispose()
        End If
        SurveillanceFromConfig = newSurveillance
        ConfigFileName = path
        Zones.Clear()
        Dim doc As New XmlDocument()
        doc.Load(path)
        Dim serializer As New XmlSerializer(GetType(ZoneRecord))
        Dim k As Integer = 0
        Dim camerasNode As XmlNode = doc.SelectSingleNode("SurveillanceConfig/Cameras")
        For Each source As NSurveillanceSource In SurveillanceFromConfig.Sources
            ' Only motion-detection sources with zones produce entries in Zones. Other sources are
            ' skipped.
            If source.TrackingType = NSurveillanceTrackingType.MotionDetection AndAlso source.Zones.Count > 0 Then
                ' Config camera nodes are matched to sources by position, so k advances for every
                ' source, not only MotionDetection ones. The Cameras children must follow the same
                ' order as SurveillanceFromConfig.Sources.
                Dim cameraNode As XmlNode = camerasNode.ChildNodes(k)
                Dim zonesNode As XmlNode = cameraNode.SelectSingleNode("Zones")
                Dim zoneList As New List(Of ZoneRecord)()
                For i As Integer = 0 To source.Zones.Count - 1
                    Dim zoneNode As XmlNode = zonesNode.ChildNodes(i)
                    ' Each zone node is deserialized for its extra fields, and then its Points are
                    ' replaced by the points of the source zone at the same index. XML zone i is
                    ' therefore paired with source.Zones(i).
                    Dim zone As ZoneRecord = CType(serializer.Deserialize(New StringReader(zoneNode.OuterXml)), ZoneRecord)
                    zone.Points = source.Zones(i).Points.ToArray()
                    zoneList.Add(zone)
                Next i
                ' Zones is keyed by the source's position in the config. For example, zones of the
                ' third source are stored under key 2.
                Zones.Add(k, zoneList.ToArray())
            End If
            k += 1
        Next source
        Dim surveillancePropertiesNode As XmlNode = doc.SelectSingleNode("SurveillanceConfig/SurveillanceProperties")
        ' When the node is absent, Nothing is stored and later passed to NPropertyBag.Parse by
        ' ResetSettings(True).
        ConfigSurveillanceProperties = If((surveillancePropertiesNode Is Nothing), Nothing, surveillancePropertiesNode.InnerText)
        ' The config instance is filled with templates and settings even while WithConfigFile is
        ' False. ResetSettings(True) also restarts the synchronizer.
        InitSurveillanceTemplates(SurveillanceFromConfig)
        ResetSettings(True)
    End Sub

    ''' <summary>
    ''' Only camera sources whose camera is no longer available are removed. Other source types and
    ''' available cameras stay.
    ''' </summary>
    Public Sub UpdateSources()
        Dim oldSources As NSurveillanceSource() = (From source In SurveillanceFromSources.Sources Where source.Type = NSurveillanceSourceType.Camera AndAlso Not source.Camera.IsAvailable).ToArray()
        For Each oldSource As NSurveillanceSource In oldSources
            SurveillanceFromSources.Sources.Remove(oldSource)
        Next oldSource
    End Sub

    Public Sub ResetSettings()
        ResetSettings(WithConfigFile)
    End Sub

    ''' <summary>
    ''' The template goes to whichever instance is active, and the record is saved with the caller's
    ''' Guid so that the template key and the record match. It is forwarded to other instances only
    ''' when Synchronize is True.
    ''' </summary>
    Public Sub AddSubject(ByVal guid As Guid, ByVal subjectId As String, ByVal features As NBuffer, ByVal bestAttributes As NLAttributes, ByVal bestImage As Images.NImage)
        SyncLock _syncLock
            Me.Surveillance.AddTemplate(guid.ToString(), features)
            Dim [record] As New FaceRecord(-1, features.ToArray(), subjectId, DateTime.Now, bestAttributes, guid)
            FaceRecords.Add([record], bestImage)
            If Synchronize Then
                Synchronization.InsertRecord([record], bestImage)
            End If
        End SyncLock
    End Sub

    Public Sub ClearSubjects()
        SyncLock _syncLock
            Me.Surveillance.RemoveAllTemplates()
            ' The Guids are collected before Clear because the synchronizer needs them afterwards.
            ' With no records, Count - 1 is -1, which gives an empty array.
            Dim guids As Guid() = New Guid(FaceRecords.Count - 1) {}
            For i As Integer = 0 To guids.Length - 1
                guids(i) = FaceRecords(i).Guid
            Next i
            FaceRecords.Clear()
            If Synchronize Then
                Synchronization.RemoveRecords(guids)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Does not check for Nothing: in config mode it returns Nothing until LoadFromConfig has
    ''' succeeded.
    ''' </summary>
    Public Function GetSurveillance(ByVal withConfig As Boolean) As NSurveillance
        If Not withConfig Then
            Return SurveillanceFromSources
        End If
        Return SurveillanceFromConfig
    End Function

#Region "IDisposable"
    ''' <summary>
    ''' The listener is stopped before the synchronizer is disposed, and the device handler is
    ''' detached before its surveillance instance is disposed, so no callback reaches a released
    ''' object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If AllSources IsNot Nothing Then
            AllSources.Clear()
        End If
        If Zones IsNot Nothing Then
            Zones.Clear()
        End If
        If Synchronization IsNot Nothing Then
            Synchronization.StopListener()
            Synchronization.Dispose()
        End If
        If SurveillanceFromConfig IsNot Nothing Then
            SurveillanceFromConfig.Dispose()
        End If
        If SurveillanceFromSources IsNot Nothing Then
            RemoveHandler SurveillanceFromSources.DeviceManager.Devices.CollectionChanged, AddressOf OnDevicesCollectionChanged
            SurveillanceFromSources.Dispose()
        End If
    End Sub

#End Region
End Class
End Namespace
