' Displays surveillance frames with tracked subject rectangles and lets the user draw a tripwire
' or patch zone by clicking. SetFrame swaps in each new image, disposes the previous one and
' repaints. OnPaint turns the image into a cached bitmap, draws subjects updated within one second
' of the frame time, then the zone outline and, while DrawZones is on, a dashed preview to the
' mouse. Mouse events map screen positions to image coordinates with FixPointPosition;
' FindClosestPointPair feeds both the preview and RecalculateSegment, which picks where a clicked
' point enters ZonePoints.
Imports System.Collections.Generic
Imports Neurotec.Biometrics
Imports Neurotec.Biometrics.Gui
Imports Neurotec.Images
Imports Neurotec.Surveillance
Imports System.Drawing
Imports System.Windows.Forms

Public Class SurveillanceView
	Inherits NFaceView
#Region "Fields"

	Private _image As NImage
	''' <summary>
	''' Bitmap cached from _image; it is reset whenever the image changes and rebuilt lazily in
	''' OnPaint.
	''' </summary>
	Private _bmp As Bitmap
	Private _subjects As New Dictionary(Of Integer, Subject)()
	Private _frameTimeStamp As DateTime
	Private _firstFrame As Boolean = True
	''' <summary>
	''' Zoom at the last zone-point rescale, compared against the current Zoom in SetFrame.
	''' </summary>
	Private _zoom As Single = 1.0F
	Private _mouse As Point
	''' <summary>
	''' Indexes of the nearest zone point and its nearest list neighbour to the mouse, or -1 when
	''' none exists.
	''' </summary>
	Private _mp1 As Integer = -1
	Private _mp2 As Integer = -1

#End Region

#Region "Properties"

	''' <summary>
	''' Setting a null image shrinks the view data to 1x1, clears subjects and turns zone drawing
	''' off.
	''' </summary>
	Private Property Image() As NImage
		Get
			Return _image
		End Get
		Set(ByVal value As NImage)
			_image = value

			If _bmp IsNot Nothing Then
				_bmp.Dispose()
				_bmp = Nothing
			End If

			If value IsNot Nothing Then
				DataChanged(value.Width, value.Height)
			Else
				DataChanged(1, 1)
				ClearSubjects()
				DrawZones = False
			End If
		End Set
	End Property

	Public Property DrawZones() As Boolean

	Public Property ZonePoints() As List(Of Point) = New List(Of Point)()

	Public Property ZoneType() As NSurveillanceZoneType = NSurveillanceZoneType.Tripwire

#End Region

#Region "Public methods"

	''' <summary>
	''' The view takes ownership of newImage: it is disposed when the next frame replaces it.
	''' </summary>
	Public Sub SetFrame(ByVal newImage As NImage, ByVal [date] As DateTime)
		_frameTimeStamp = [date]
		Dim oldImage As NImage = Image
		Image = newImage
		' Zone points are rescaled only when the first image arrives after none and the zoom has
		' changed since the last rescale.
		If _zoom <> Zoom AndAlso oldImage Is Nothing AndAlso Image IsNot Nothing Then
			RecalculateZonePointsPositions()
			_zoom = Zoom
		End If

		If oldImage IsNot Nothing Then
			oldImage.Dispose()
		End If
		Invalidate()
	End Sub

	''' <summary>
	''' A subject with an existing Id replaces the stored one.
	''' </summary>
	Public Sub AddSubject(ByVal subject As Subject)
		_subjects(subject.Id) = subject
	End Sub

	Public Sub RemoveSubject(ByVal key As Integer)
		_subjects.Remove(key)
	End Sub

	''' <summary>
	''' Returns Nothing for an unknown key, because the lookup exception is swallowed.
	''' </summary>
	Public Function GetSubject(ByVal key As Integer) As Subject
		Dim result As Subject
		Try
			result = _subjects(key)
		Catch
			result = Nothing
		End Try

		Return result
	End Function

	Public Sub ClearSubjects()
		_subjects.Clear()
		Invalidate()
	End Sub

#End Region

#Region "Protected methods"

	Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
		Dim g As Graphics = e.Graphics
		g.SmoothingMode = Drawing2D.SmoothingMode.None

		MyBase.OnPaint(e)

		g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

		' After this the drawing uses image coordinates, so rectangles and zone points are given
		' in image pixels.
		PrepareGraphics(g, NViewImage.Transform)

		If Image IsNot Nothing Then
			Try
				If _bmp Is Nothing Then
					_bmp = _image.ToBitmap()
				End If

				g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
				g.DrawImage(_bmp, 0, 0, _bmp.Width, _bmp.Height)
			Catch ex As Exception
				Utilities.ShowError(ex)
			End Try
		End If

		Using pen As Pen = New Pen(FaceRectangleColor, FaceRectangleWidth)
			For Each s As Subject In _subjects.Values
				Dim timespan As TimeSpan = _frameTimeStamp - s.LastUpdate
				' Subjects not updated within one second before the current frame's timestamp are
				' skipped, hiding stale tracks without removing them.
				If timespan.TotalSeconds < 1 Then
					g.DrawRectangle(pen, s.Rectangle)
				End If
			Next s
		End Using

		' Dividing by Zoom keeps markers about 4 screen pixels wide; at Zoom 2 they are 2 image
		' pixels.
		Dim ps As New SizeF(4 / Zoom, 4 / Zoom)
		Dim pw As Single = 2 / Zoom

		If ZonePoints.Count > 0 Then
			Using pen As Pen = New Pen(Color.GreenYellow, pw)
				For i As Integer = 0 To ZonePoints.Count - 1
					Dim p As Point = ZonePoints(i)

					g.FillRectangle(Brushes.LightGreen, p.X, p.Y, ps.Width, ps.Height)

					If i > 0 Then
						Dim px As Integer = ZonePoints(i - 1).X + CInt(Fix(ps.Width / 2.0F))
						Dim py As Integer = ZonePoints(i - 1).Y + CInt(Fix(ps.Height / 2.0F))

						Dim sx As Integer = p.X + CInt(Fix(ps.Width / 2.0F))
						Dim sy As Integer = p.Y + CInt(Fix(ps.Height / 2.0F))

						g.DrawLine(pen, px, py, sx, sy)
					End If
				Next i

				' A patch with at least three points is closed back to the first point and filled
				' at alpha 32.
				If ZoneType = NSurveillanceZoneType.Patch AndAlso ZonePoints.Count > 2 Then
					Dim p1 As Point = ZonePoints(0)
					Dim p2 As Point = ZonePoints(ZonePoints.Count - 1)

					g.DrawLine(pen, p1, p2)

					Using brush As New SolidBrush(Color.FromArgb(32, Color.GreenYellow))
						g.FillPolygon(brush, ZonePoints.ToArray())
					End Using
				End If
			End Using
		End If

		If DrawZones Then
			Using pen As Pen = New Pen(Color.GreenYellow, pw)
				pen.DashPattern = New Single() {5, 5}
				g.FillEllipse(Brushes.LightGreen, _mouse.X, _mouse.Y, ps.Width,
					ps.Height)
				If _mp1 <> -1 AndAlso _mp1 < ZonePoints.Count Then
					' A tripwire only grows at its end, so the preview starts from the last point;
					' a patch previews from the nearest point.
					Dim fp As Point = If((ZoneType = NSurveillanceZoneType.Tripwire), ZonePoints(ZonePoints.Count - 1), ZonePoints(_mp1))
					Dim mx As Integer = _mouse.X + CInt(Fix(ps.Width / 2.0F))
					Dim my As Integer = _mouse.Y + CInt(Fix(ps.Height / 2.0F))
					Dim px As Integer = fp.X + CInt(Fix(ps.Width / 2.0F))
					Dim py As Integer = fp.Y + CInt(Fix(ps.Height / 2.0F))
					g.DrawLine(pen, px, py, mx, my)
					' For a patch, a second dashed line to the nearest point's neighbour shows the
					' edge the new point would split.
					If _mp2 <> -1 AndAlso _mp2 < ZonePoints.Count AndAlso ZoneType = NSurveillanceZoneType.Patch Then
						px = ZonePoints(_mp2).X + CInt(Fix(ps.Width / 2.0F))

						py = ZonePoints(_mp2).Y + CInt(Fix(ps.Height / 2.0F))

						g.DrawLine(pen, px, py, mx, my)
					End If
				End If
			End Using
		End If
	End Sub

	Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
		MyBase.OnMouseClick(e)
		If DrawZones Then
			Dim x As Integer, y As Integer
			FixPointPosition(e.X, e.Y, x, y)
			RecalculateSegment(New Point(x, y))
			Invalidate()
		End If
	End Sub

	Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
		MyBase.OnMouseMove(e)
		If DrawZones Then
			' The preview follows the mouse in image coordinates, joined to its nearest points.
			Dim x As Integer, y As Integer
			FixPointPosition(e.X, e.Y, x, y)
			_mouse = New Point(x, y)
			FindClosestPointPair(_mouse, _mp1, _mp2)
			Invalidate()
		End If
	End Sub

#End Region

#Region "Private methods"

	Private Sub FixPointPosition(ByVal ix As Integer, ByVal iy As Integer, ByRef ox As Integer, ByRef oy As Integer)
		' Maps a screen position to image coordinates, measured from the view centre and divided
		' by Zoom. Example: Width 800, Zoom 2, ix 600 gives (1200-800)/4 = 100; with a 640-wide
		' image this adds 320, giving 420.
		Dim x As Integer = CInt(Fix((2 * ix - Width) / (2.0F * Zoom)))
		Dim y As Integer = CInt(Fix((2 * iy - Height) / (2.0F * Zoom)))
		If _image IsNot Nothing Then
			x += CInt(_image.Width) / 2
			y += CInt(_image.Height) / 2
		End If
		ox = x
		oy = y
	End Sub

	''' <summary>
	''' The first pass finds the point nearest to the mouse. The second finds the nearer of its two
	''' list neighbours, counting the first and last points as neighbours. With four points and
	''' index1 = 0, only indexes 1 and 3 compete. Both results stay -1 for an empty list; i2 stays
	''' -1 with a single point.
	''' </summary>
	Private Sub FindClosestPointPair(ByVal point As Point, ByRef i1 As Integer, ByRef i2 As Integer)
		Dim d As Double
		Dim dmin As Double
		Dim index1 As Integer = -1
		Dim index2 As Integer = -1
		dmin = -1
		For i As Integer = 0 To ZonePoints.Count - 1
			Dim s As Point = ZonePoints(i)
			d = Math.Sqrt(Math.Pow(s.X - point.X, 2) + Math.Pow(s.Y - point.Y, 2))

			If dmin < 0.0 OrElse d < dmin Then
				dmin = d
				index1 = i
			End If
		Next i

		If index1 <> -1 Then
			dmin = -1
			For i As Integer = 0 To ZonePoints.Count - 1
				Dim s As Point = ZonePoints(i)
				d = Math.Sqrt(Math.Pow(s.X - point.X, 2) + Math.Pow(s.Y - point.Y, 2))

				If dmin < 0.0 OrElse d < dmin Then
					If index1 <> i Then
						If Math.Abs(index1 - i) = 1 OrElse (index1 = 0 AndAlso i = ZonePoints.Count - 1) OrElse (index1 = ZonePoints.Count - 1 AndAlso i = 0) Then
							dmin = d
							index2 = i
						End If
					End If
				End If
			Next i
		End If

		i1 = index1
		i2 = index2
	End Sub

	Private Sub RecalculateSegment(ByVal point As Point)
		Dim index As Integer
		Dim i1, i2 As Integer
		FindClosestPointPair(point, i1, i2)
		Dim count As Integer = ZonePoints.Count - 1
		' A tripwire, or a patch with fewer than three points, always appends. Otherwise the point
		' goes between the nearest pair. Example: i1 = 2, i2 = 1 gives index 2, between points 1
		' and 2. A pair made of the last and first points appends.
		If ZoneType = NSurveillanceZoneType.Tripwire Then
			index = count + 1

		ElseIf count < 2 Then
			index = count + 1
		ElseIf i1 = count AndAlso i2 = 0 Then
			index = count + 1
		ElseIf i1 = 0 AndAlso i2 = count Then
			index = 0
		ElseIf i1 < i2 Then
			index = i2

		Else
			index = i1
		End If
		ZonePoints.Insert(index, point)
	End Sub

	''' <summary>
	''' Scales every point by the old-to-new zoom ratio; with _zoom 1 and Zoom 0.5 coordinates
	''' double. Only the first call also shifts the points by half the image size.
	''' </summary>
	Private Sub RecalculateZonePointsPositions()
		Dim list As New List(Of Point)()
		For i As Integer = 0 To ZonePoints.Count - 1
			Dim x As Integer = CInt(Fix(ZonePoints(i).X * _zoom / Zoom))
			Dim y As Integer = CInt(Fix(ZonePoints(i).Y * _zoom / Zoom))
			If _firstFrame Then
				x += CInt(Image.Width) / 2
				y += CInt(Image.Height) / 2
			End If
			list.Add(New Point(x, y))
		Next i
		_firstFrame = False
		ZonePoints.Clear()
		ZonePoints = list
	End Sub
#End Region
End Class
