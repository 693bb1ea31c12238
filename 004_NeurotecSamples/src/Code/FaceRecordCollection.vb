Imports System.Data.SQLite
Imports System.IO
Imports Neurotec.Biometrics
Imports Neurotec.Images

Namespace Code
	''' <summary>
	''' The watch list's records, kept in the FaceRecords table of an SQLite file with the image each
	''' was enrolled from; the file is loaded on construction.
	''' </summary>
	Public Class FaceRecordCollection
		Implements IEnumerable(Of FaceRecord)

		Private ReadOnly _connectionString As String
		Private ReadOnly _records As New List(Of FaceRecord)()

		Public Sub New(ByVal dbFile As String)
			' Every call opens its own connection with this string and closes it when done.
			_connectionString = "Version=3;Data Source=" & dbFile
			' Columns are read by their place in this SELECT, except Features, which is read by
			' name; ORDER BY Id keeps the list in insertion order.
			Using connection As SQLiteConnection = Open(), command As New SQLiteCommand("SELECT Id, Guid, FaceId, EnrollTime, Features, X, Y, Width, Height, Roll, LeftEyeX, LeftEyeY, RightEyeX, RightEyeY FROM FaceRecords ORDER BY Id", connection)
				Using reader As SQLiteDataReader = command.ExecuteReader()
					While reader.Read()
						Dim attributes As New NLAttributes()
						attributes.BoundingRect = New Rectangle(reader.GetInt32(5), reader.GetInt32(6), reader.GetInt32(7), reader.GetInt32(8))
						' Roll is stored as REAL and read as Double, then narrowed to Single.
						attributes.Roll = CSng(reader.GetDouble(9))
						' Eye coordinates are stored as INTEGER; CUShort throws OverflowException
						' for a value outside 0 to 65535.
						attributes.LeftEyeCenter = New NLFeaturePoint() With {.X = CUShort(reader.GetInt32(10)), .Y = CUShort(reader.GetInt32(11))}
						attributes.RightEyeCenter = New NLFeaturePoint() With {.X = CUShort(reader.GetInt32(12)), .Y = CUShort(reader.GetInt32(13))}
						_records.Add(New FaceRecord(reader.GetInt32(0), CType(reader("Features"), Byte()), reader.GetString(2), New DateTime(reader.GetInt64(3)), attributes, New Guid(reader.GetString(1))))
					End While
				End Using
			End Using
		End Sub

		Public Shared Sub CreateTable(ByVal connection As SQLiteConnection)
			' Guid is UNIQUE, so adding a second record with the same guid fails in the database.
			Using command As New SQLiteCommand("CREATE TABLE FaceRecords (Id INTEGER PRIMARY KEY AUTOINCREMENT, Guid TEXT NOT NULL UNIQUE, FaceId TEXT NOT NULL, EnrollTime INTEGER NOT NULL, Features BLOB NOT NULL, Image BLOB, X INTEGER, Y INTEGER, Width INTEGER, Height INTEGER, Roll REAL, LeftEyeX INTEGER, LeftEyeY INTEGER, RightEyeX INTEGER, RightEyeY INTEGER)", connection)
				command.ExecuteNonQuery()
			End Using
		End Sub

		Private Function Open() As SQLiteConnection
			Dim connection As New SQLiteConnection(_connectionString)
			connection.Open()
			Return connection
		End Function

		Private Function Execute(ByVal sql As String, ByVal ParamArray parameters As Object()) As Object
			Using connection As SQLiteConnection = Open(), command As New SQLiteCommand(sql, connection)
				For i As Integer = 0 To parameters.Length - 1
					' Values bind by position as @p0, @p1, …, so the SQL must name them in the
					' order they are passed.
					command.Parameters.AddWithValue("@p" & i, parameters(i))
				Next
				' ExecuteScalar gives the first column of the first row, or Nothing when there is
				' no row.
				Return command.ExecuteScalar()
			End Using
		End Function

		''' <summary>
		''' Stores the record and its image (as PNG); the record takes the id the table gives it.
		''' </summary>
		Public Sub Add(ByVal [record] As FaceRecord, ByVal image As NImage)
			Dim png As Byte() = ToPng(image)
			Dim a As NLAttributes = [record].Attributes
			' The lock spans the database write and the list change, so readers never see one
			' without the other and the list keeps the table's order.
			SyncLock _records
				' last_insert_rowid holds per connection, so it runs in the same Execute as the
				' INSERT; if the INSERT throws, the record is not added to the list.
				[record].Id = CInt(CLng(Execute("INSERT INTO FaceRecords (Guid, FaceId, EnrollTime, Features, Image, X, Y, Width, Height, Roll, LeftEyeX, LeftEyeY, RightEyeX, RightEyeY) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13); SELECT last_insert_rowid()",
					[record].Guid.ToString(), [record].FaceId, [record].EnrollTime.Ticks, [record].Features, png, a.BoundingRect.X, a.BoundingRect.Y, a.BoundingRect.Width, a.BoundingRect.Height, a.Roll, a.LeftEyeCenter.X, a.LeftEyeCenter.Y, a.RightEyeCenter.X, a.RightEyeCenter.Y)))
				_records.Add([record])
			End SyncLock
		End Sub

		''' <summary>
		''' Removes the record with the guid; False when there is none.
		''' </summary>
		Public Function Remove(ByVal recordGuid As Guid) As Boolean
			SyncLock _records
				' The DELETE runs even when no record has the guid; the result comes only from the
				' in-memory list.
				Execute("DELETE FROM FaceRecords WHERE Guid = @p0", recordGuid.ToString())
				Return _records.RemoveAll(Function(r) r.Guid = recordGuid) > 0
			End SyncLock
		End Function

		Public Sub Clear()
			SyncLock _records
				Execute("DELETE FROM FaceRecords")
				_records.Clear()
			End SyncLock
		End Sub

		Public ReadOnly Property Count As Integer
			Get
				SyncLock _records
					Return _records.Count
				End SyncLock
			End Get
		End Property

		Default Public ReadOnly Property Item(ByVal index As Integer) As FaceRecord
			Get
				SyncLock _records
					' An index outside 0 to Count-1 throws ArgumentOutOfRangeException from the
					' list.
					Return _records(index)
				End SyncLock
			End Get
		End Property

		''' <summary>
		''' The id of the record with the guid, or Nothing.
		''' </summary>
		Public Function GetFaceIdByGuid(ByVal recordGuid As Guid) As String
			SyncLock _records
				Dim found As FaceRecord = _records.FirstOrDefault(Function(r) r.Guid = recordGuid)
				Return If(found Is Nothing, Nothing, found.FaceId)
			End SyncLock
		End Function

		''' <summary>
		''' The image the record was enrolled from, or Nothing.
		''' </summary>
		Public Function GetImage(ByVal recordGuid As Guid) As NImage
			' Both a missing row (Nothing) and a NULL Image (DBNull) turn into Nothing through
			' TryCast, and FromPng returns Nothing for that.
			Return FromPng(TryCast(Execute("SELECT Image FROM FaceRecords WHERE Guid = @p0", recordGuid.ToString()), Byte()))
		End Function

		Friend Shared Function ToPng(ByVal image As NImage) As Byte()
			If image Is Nothing Then
				Return Nothing
			End If
			' The NImage goes through a System.Drawing Bitmap, which is saved as PNG into memory.
			Using stream As New MemoryStream(), bitmap As Bitmap = image.ToBitmap()
				bitmap.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
				Return stream.ToArray()
			End Using
		End Function

		Friend Shared Function FromPng(ByVal png As Byte()) As NImage
			If png Is Nothing OrElse png.Length = 0 Then
				Return Nothing
			End If
			' The conversion runs inside the Using, because a GDI+ Bitmap needs its stream open
			' while it is used.
			Using stream As New MemoryStream(png), bitmap As New Bitmap(stream)
				Return NImage.FromBitmap(bitmap)
			End Using
		End Function

		Public Function GetEnumerator() As IEnumerator(Of FaceRecord) Implements IEnumerable(Of FaceRecord).GetEnumerator
			SyncLock _records
				' A copy is enumerated, so Add or Remove on another thread cannot break an
				' iteration running outside the lock.
				Return _records.ToList().GetEnumerator()
			End SyncLock
		End Function

		Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return GetEnumerator()
		End Function
	End Class
End Namespace
