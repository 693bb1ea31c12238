Imports Neurotec.Samples.Code

Namespace Forms
	''' <summary>
	''' The records of the watch list: image, id and enrolment time.
	''' </summary>
	Partial Public Class WatchListForm
		Inherits Form

		Public Sub New()
			InitializeComponent()
		End Sub

		Public Property FaceRecords As FaceRecordCollection

		Private Sub WatchListFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
			' FaceRecords must be assigned before the form loads, because the rows are filled
			' once, here, from that collection.
			For Each [record] As FaceRecord In FaceRecords
				Dim image As Bitmap = Nothing
				' The stored NImage is disposed once it has been converted. A record with no
				' stored image gets Nothing in the image column.
				Using stored As Neurotec.Images.NImage = FaceRecords.GetImage([record].Guid)
					If stored IsNot Nothing Then
						image = stored.ToBitmap()
					End If
				End Using
				' The values follow the grid's column order: image, face id, enrolment time.
				dgvRecords.Rows.Add(image, [record].FaceId, [record].EnrollTime)
			Next
		End Sub
	End Class
End Namespace
