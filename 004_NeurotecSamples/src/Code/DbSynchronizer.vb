Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Neurotec.Biometrics
Imports Neurotec.Images

Namespace Code
	''' <summary>
	''' Keeps the watch lists of running instances in step over TCP. Records added or removed here
	''' are sent to each instance named ("host:port"); what other instances send is raised as
	''' events, on the listener's thread, and not sent on.
	''' </summary>
	Public Class DbSynchronizer
		Implements IDisposable

		Private Const RecordAdded As Byte = 1
		Private Const RecordsRemoved As Byte = 2

		''' <summary>
		''' Replaced as a whole by UpdateInstances, never changed in place, so a Send already
		''' looping keeps the list it started with.
		''' </summary>
		Private _instances As New List(Of KeyValuePair(Of String, Integer))()
		Private _listener As TcpListener

		Public Event OnRecordAdded(ByVal [record] As FaceRecord, ByVal image As NImage)
		Public Event OnRecordsRemoved(ByVal guids As Guid())

		Public Sub New(ByVal instances As String, ByVal port As Integer)
			UpdateInstances(instances)
			ListenPort = port
		End Sub

		Public Property ListenPort As Integer

		''' <summary>
		''' Instances as "host:port", separated by ';'.
		''' </summary>
		Public Sub UpdateInstances(ByVal instances As String)
			Dim parsed As New List(Of KeyValuePair(Of String, Integer))()
			' A null or empty string gives no instances, and ";;" between entries is skipped.
			For Each instance As String In If(instances, String.Empty).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
				' The last colon splits host from port, so "::1:9000" gives host "::1" and port
				' 9000, and ":80" is refused because its host would be empty.
				Dim colon As Integer = instance.LastIndexOf(":"c)
				Dim port As Integer
				If colon <= 0 OrElse Not Integer.TryParse(instance.Substring(colon + 1), port) OrElse port < IPEndPoint.MinPort OrElse port > IPEndPoint.MaxPort Then
					Throw New FormatException(String.Format("Instance '{0}' is not host:port", instance))
				End If
				parsed.Add(New KeyValuePair(Of String, Integer)(instance.Substring(0, colon).Trim(), port))
			Next
			' The list is swapped only once every entry has parsed; a FormatException leaves the
			' previous list in use.
			_instances = parsed
		End Sub

		Public Sub StartListener()
			' Closing any old listener first lets a restart use a new ListenPort; the old thread's
			' Accept then throws and that thread ends.
			StopListener()
			_listener = New TcpListener(IPAddress.Any, ListenPort)
			_listener.Start()
			Dim thread As New Thread(AddressOf Listen) With {.IsBackground = True, .Name = "Watch list synchronization"}
			' The socket itself is passed to the thread.
			thread.Start(_listener.Server)
		End Sub

		Public Sub StopListener()
			If _listener IsNot Nothing Then
				_listener.Stop()
				_listener = Nothing
			End If
		End Sub

		Private Sub Listen(ByVal state As Object)
			' The listener's socket is held here, because Mono's Stop drops it from the listener.
			Dim server As Socket = CType(state, Socket)
			Try
				Do
					' One connection carries one message and is then closed; connections are
					' handled one at a time, in the order accepted.
					Using client As Socket = server.Accept(), reader As New BinaryReader(New NetworkStream(client, True))
						Try
							Receive(reader)
						Catch ex As EndOfStreamException
							' A message cut short is dropped.
						End Try
					End Using
				Loop
			Catch ex As SocketException
				' The listener was stopped, while waiting or before.
			Catch ex As ObjectDisposedException
			End Try
		End Sub

		Private Sub Receive(ByVal reader As BinaryReader)
			' The fields are read in the order InsertRecord and RemoveRecords write them, so any
			' change must be made on both sides; an unknown type byte reads nothing more.
			Select Case reader.ReadByte()
				Case RecordAdded
					Dim recordGuid As New Guid(reader.ReadString())
					Dim faceId As String = reader.ReadString()
					Dim enrollTime As New DateTime(reader.ReadInt64())
					Dim features As Byte() = reader.ReadBytes(reader.ReadInt32())
					Dim attributes As New NLAttributes()
					attributes.BoundingRect = New Rectangle(reader.ReadInt32(), reader.ReadInt32(), reader.ReadInt32(), reader.ReadInt32())
					attributes.Roll = reader.ReadSingle()
					attributes.LeftEyeCenter = New NLFeaturePoint() With {.X = reader.ReadUInt16(), .Y = reader.ReadUInt16()}
					attributes.RightEyeCenter = New NLFeaturePoint() With {.X = reader.ReadUInt16(), .Y = reader.ReadUInt16()}
					' A length of 0, as InsertRecord writes when there is no image, gives Nothing
					' from FromPng.
					Dim image As NImage = FaceRecordCollection.FromPng(reader.ReadBytes(reader.ReadInt32()))
					' The record's id is -1 here; FaceRecordCollection.Add sets Id to the table's
					' row id.
					RaiseEvent OnRecordAdded(New FaceRecord(-1, features, faceId, enrollTime, attributes, recordGuid), image)
				Case RecordsRemoved
					' The bound is the count minus one, so a count of 0 gives an empty array and
					' the loop reads no guids.
					Dim guids(reader.ReadInt32() - 1) As Guid
					For i As Integer = 0 To guids.Length - 1
						guids(i) = New Guid(reader.ReadString())
					Next
					RaiseEvent OnRecordsRemoved(guids)
			End Select
		End Sub

		''' <summary>
		''' Sends one message to each instance; an instance that is not running misses it.
		''' </summary>
		Private Sub Send(ByVal write As Action(Of BinaryWriter))
			For Each instance As KeyValuePair(Of String, Integer) In _instances
				Try
					' A new TCP connection is made for each instance and each message, and the
					' message is not queued for later.
					Using client As New TcpClient(instance.Key, instance.Value), writer As New BinaryWriter(client.GetStream())
						write(writer)
					End Using
				Catch ex As SocketException
				End Try
			Next
		End Sub

		Public Sub InsertRecord(ByVal [record] As FaceRecord, ByVal image As NImage)
			' Missing images are sent as zero bytes; the PNG and the attributes are computed once
			' and reused for every instance.
			Dim png As Byte() = If(FaceRecordCollection.ToPng(image), New Byte() {})
			Dim a As NLAttributes = [record].Attributes
			Send(Sub(writer)
					 writer.Write(RecordAdded)
					 writer.Write([record].Guid.ToString())
					 writer.Write([record].FaceId)
					 writer.Write([record].EnrollTime.Ticks)
					 writer.Write([record].Features.Length)
					 writer.Write([record].Features)
					 writer.Write(a.BoundingRect.X)
					 writer.Write(a.BoundingRect.Y)
					 writer.Write(a.BoundingRect.Width)
					 writer.Write(a.BoundingRect.Height)
					 writer.Write(a.Roll)
					 writer.Write(a.LeftEyeCenter.X)
					 writer.Write(a.LeftEyeCenter.Y)
					 writer.Write(a.RightEyeCenter.X)
					 writer.Write(a.RightEyeCenter.Y)
					 writer.Write(png.Length)
					 writer.Write(png)
				 End Sub)
		End Sub

		Public Sub RemoveRecords(ByVal guids As Guid())
			Send(Sub(writer)
					 writer.Write(RecordsRemoved)
					 writer.Write(guids.Length)
					 For Each recordGuid As Guid In guids
						 writer.Write(recordGuid.ToString())
					 Next
				 End Sub)
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			StopListener()
		End Sub
	End Class
End Namespace
