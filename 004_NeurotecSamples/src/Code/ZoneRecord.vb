' Holds one surveillance zone, either a patch polygon or a tripwire polyline, with a color, fill
' settings and a crossing rule. It draws the zone through OpenTK's immediate-mode OpenGL or onto a
' GDI+ Graphics. Both paint paths choose between a filled polygon and an outline from Type and
' FillZone. For one-way tripwires they also stamp a shared arrow shape at each segment's midpoint,
' rotated from the segment's angle. Zones are loaded from XML attributes, and ZoneDictionary
' groups loaded arrays under an integer key and finds a zone by Id.
Imports System.Xml.Serialization

Namespace Code
	<XmlRoot("Zone")> _
	Public Class ZoneRecord
		Implements IXmlSerializable
#Region "Private fields"

		''' <summary>
		''' Caches the GetBounds result of Points for the OpenGL fill, where it serves as the
		''' stencil cover rectangle.
		''' </summary>
		Private _bounds As Nullable(Of System.Drawing.Rectangle) = Nothing

#End Region

#Region "Static data"

		''' <summary>
		''' Arrow pointing along +X with its tip at (25,0), placed around the origin so it can be
		''' moved to a segment midpoint and rotated about it.
		''' </summary>
		Private Shared ReadOnly ArrowPoints As System.Drawing.Point() = New System.Drawing.Point() {New System.Drawing.Point(-25, -5), New System.Drawing.Point(5, -5), New System.Drawing.Point(5, -15), New System.Drawing.Point(25, 0), New System.Drawing.Point(5, 15), New System.Drawing.Point(5, 5), New System.Drawing.Point(-25, 5)}
		''' <summary>
		''' The arrow spans (-25,-15) to (25,15), a 50 by 30 rectangle, which is the cover quad when
		''' the arrow is filled through the stencil.
		''' </summary>
		Private Shared ReadOnly ArrowBounds As System.Drawing.Rectangle = GetBounds(ArrowPoints)

#End Region

#Region "Constructor"

		''' <summary>
		''' Defaults to a small triangular patch zone open to anyone; FillZone stays False and
		''' FillZoneMaxAlpha stays 0.
		''' </summary>
		Public Sub New()
			Me.Type = Neurotec.Surveillance.NSurveillanceZoneType.Patch
			Me.Points = New System.Drawing.Point() {
				New System.Drawing.Point(100, 100),
				New System.Drawing.Point(100, 150),
				New System.Drawing.Point(150, 150)
			}
			Me.Access = ZoneAccess.AnyOne
			Me.Id = "New zone"
			Me.Color = System.Drawing.Color.Orange
		End Sub

#End Region

#Region "Public properties"
		Public Property Access As ZoneAccess

		Public Property Type As Neurotec.Surveillance.NSurveillanceZoneType

		Public Property Id As System.String

		Public Property Color As System.Drawing.Color

		Public Property Points As System.Drawing.Point()

		Public Property FillZone As System.Boolean

		Public Property FillZoneMaxAlpha As System.Byte

#End Region

#Region "Private static methods"

#Region "GetLineAngle"

		''' <summary>
		''' Returns the direction from p1 to p2 in radians, moved from Atan2's range into [0, 2π).
		''' Example: (0,0) to (0,-10) gives -π/2, which is returned as 3π/2.
		''' </summary>
		Private Shared Function GetLineAngle(p1 As System.Drawing.Point, p2 As System.Drawing.Point) As System.Double
#Disable Warning BC42016 ' Conversion from 'Integer' to 'Single' may lose precision. 
			Dim deltaX As System.Single = p2.X - p1.X
			Dim deltaY As System.Single = p2.Y - p1.Y
#Enable Warning BC42016 ' Conversion from 'Integer' to 'Single' may lose precision. 

			Dim result As System.Double = Math.Atan2(deltaY, deltaX)
			If result < 0.0 Then
				result += 2 * Math.PI
			End If
			Return result
		End Function

#End Region


#Region "GetBounds"

		''' <summary>
		''' Scans the points for the smallest and largest X and Y. Because min and max start at the
		''' origin, the rectangle always contains (0,0) as well.
		''' </summary>
		Private Shared Overloads Function GetBounds(points As System.Drawing.Point()) As System.Drawing.Rectangle
			Dim min As System.Drawing.Point = System.Drawing.Point.Empty
			Dim max As System.Drawing.Point = System.Drawing.Point.Empty

			For Each point In points
				min.X = Math.Min(min.X, point.X)
				min.Y = Math.Min(min.Y, point.Y)
				max.X = Math.Max(max.X, point.X)
				max.Y = Math.Max(max.Y, point.Y)
			Next point
			Return New System.Drawing.Rectangle(min.X, min.Y, max.X - min.X, max.Y - min.Y)
		End Function

#End Region

#End Region

#Region "Public methods"

#Region "PaintLines"

		''' <summary>
		''' Draws the points as one line primitive at the given alpha. LineLoop joins the last point
		''' back to the first, while LineStrip leaves the ends open.
		''' </summary>
		Private Overloads Sub PaintLines(points As System.Drawing.Point(), color As System.Drawing.Color, alpha As System.Byte, [loop] As System.Boolean)
			OpenTK.Graphics.OpenGL.GL.Color4(color.R, color.G, color.B, alpha)

			OpenTK.Graphics.OpenGL.GL.Enable(OpenTK.Graphics.OpenGL.EnableCap.LineSmooth)
			OpenTK.Graphics.OpenGL.GL.[Hint](OpenTK.Graphics.OpenGL.HintTarget.LineSmoothHint, OpenTK.Graphics.OpenGL.HintMode.Nicest)

			OpenTK.Graphics.OpenGL.GL.Begin(If([loop], OpenTK.Graphics.OpenGL.PrimitiveType.LineLoop, OpenTK.Graphics.OpenGL.PrimitiveType.LineStrip))

			For Each point In points
				OpenTK.Graphics.OpenGL.GL.Vertex2(point.X, point.Y)
			Next point

			OpenTK.Graphics.OpenGL.GL.[End]()
		End Sub

#End Region

#Region "FillPolygonGL"

		''' <summary>
		''' Fills a possibly concave polygon in two stencil passes. First the triangle fan is drawn
		''' with color writes off, inverting the stencil of each covered pixel. Overlapping fan
		''' triangles cancel, so pixels covered an odd number of times end with low bit 1. Then the
		''' bounds rectangle is drawn with color on and passes only where that bit is 1. Bounds must
		''' enclose the polygon, or the parts outside them are not filled.
		''' </summary>
		Private Sub FillPolygonGL(points As System.Drawing.Point(), color As System.Drawing.Color, alpha As System.Byte, bounds As System.Drawing.Rectangle)
			' The stencil must start at zero on each call, because the second pass leaves inside
			' pixels at 1.
			OpenTK.Graphics.OpenGL.GL.Clear(OpenTK.Graphics.OpenGL.ClearBufferMask.StencilBufferBit)
			OpenTK.Graphics.OpenGL.GL.Enable(OpenTK.Graphics.OpenGL.EnableCap.StencilTest)

			OpenTK.Graphics.OpenGL.GL.ColorMask(False, False, False, False)
			OpenTK.Graphics.OpenGL.GL.StencilOp(OpenTK.Graphics.OpenGL.StencilOp.[Keep], OpenTK.Graphics.OpenGL.StencilOp.[Keep], OpenTK.Graphics.OpenGL.StencilOp.Invert)
			OpenTK.Graphics.OpenGL.GL.StencilFunc(OpenTK.Graphics.OpenGL.StencilFunction.Always, 0, 1)

			OpenTK.Graphics.OpenGL.GL.Begin(OpenTK.Graphics.OpenGL.PrimitiveType.TriangleFan)
			For Each point In points
				OpenTK.Graphics.OpenGL.GL.Vertex2(point.X, point.Y)
			Next point
			' Repeats the first vertex so the fan ends where it started.
			OpenTK.Graphics.OpenGL.GL.Vertex2(points(0).X, points(0).Y)
			OpenTK.Graphics.OpenGL.GL.[End]()

			OpenTK.Graphics.OpenGL.GL.ColorMask(True, True, True, True)
			OpenTK.Graphics.OpenGL.GL.Color4(color.R, color.G, color.B, alpha)
			OpenTK.Graphics.OpenGL.GL.StencilFunc(OpenTK.Graphics.OpenGL.StencilFunction.Equal, 1, 1)
			' Pixels outside the polygon fail the test and are reset to zero, while inside pixels
			' keep their value until the next Clear.
			OpenTK.Graphics.OpenGL.GL.StencilOp(OpenTK.Graphics.OpenGL.StencilOp.Zero, OpenTK.Graphics.OpenGL.StencilOp.Zero, OpenTK.Graphics.OpenGL.StencilOp.[Keep])
			OpenTK.Graphics.OpenGL.GL.Rect(bounds.Left, bounds.Top, bounds.Right, bounds.Bottom)

			OpenTK.Graphics.OpenGL.GL.Disable(OpenTK.Graphics.OpenGL.EnableCap.StencilTest)
		End Sub

#End Region
		''' <summary>
		''' Shows the zone by its Id wherever it is turned into text.
		''' </summary>
		Public Overrides Function ToString() As String
			Return Id
		End Function
#Region "Paint"

		Public Sub PaintZoneGL()
			' Both settings cap the fill opacity: FillZoneMaxAlpha 100 with a fully opaque color
			' gives 100.
			Dim alpha As System.Byte = System.Math.Min(FillZoneMaxAlpha, Color.A)

			' A zone needs at least two points to form a line or a polygon.
			If Points.Length <= 1 Then
				Return
			End If
			If Type = Neurotec.Surveillance.NSurveillanceZoneType.Patch AndAlso FillZone Then
				' Bounds are computed on the first filled paint and kept for every later one.
				If Not _bounds.HasValue Then
					_bounds = GetBounds(Points)
				End If
				FillPolygonGL(Points, Color, alpha, _bounds.Value)
			Else
				' Patch zones are drawn as a closed loop and tripwires as an open strip. The
				' outline is always opaque.
				PaintLines(Points, Color, 255, Type = Neurotec.Surveillance.NSurveillanceZoneType.Patch)

				If Type = Neurotec.Surveillance.NSurveillanceZoneType.Tripwire Then

					' Only one-way tripwires get arrows; any other access value draws just the
					' line.
					If Access = ZoneAccess.AllowCrossBackwards OrElse Access = ZoneAccess.AllowCrossForward Then
						Dim forward As Boolean = (Access = ZoneAccess.AllowCrossForward)


						For i As Integer = 0 To Points.Length - 2

#Disable Warning BC42016 ' Conversion from 'Integer' to 'Single' may lose precision. 

							' For backward access the ends are swapped, which reverses the
							' segment's direction and so turns the arrow around.
							Dim p1 As Point = If(forward, Points(i), Points(i + 1))
							Dim p2 As Point = If(forward, Points(i + 1), Points(i))

							Dim pMid As PointF = New PointF((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2)

#Enable Warning BC42016 ' Conversion from 'Integer' to 'Single' may lose precision. 

							' Rotation in degrees that turns the +X arrow perpendicular to the
							' segment. Example: forward (0,0) to (10,0) has angle 0, giving -90
							' degrees, which maps the tip (25,0) to (0,-25). Backward swaps the
							' ends, so the angle is π, giving +90 and a tip at (0,25).
							Dim angle As System.Double = (GetLineAngle(p1, p2) - Math.PI / 2) * 180 / Math.PI

							' Push and Pop keep each segment's translate and rotate from building
							' on the previous segment's.
							OpenTK.Graphics.OpenGL.GL.PushMatrix()

							OpenTK.Graphics.OpenGL.GL.Translate(pMid.X, pMid.Y, 0.0F)
							OpenTK.Graphics.OpenGL.GL.Rotate(angle, 0.0, 0.0, 1.0)

							If FillZone Then
								FillPolygonGL(ArrowPoints, Color, alpha, ArrowBounds)
							Else
								PaintLines(ArrowPoints, Color, Color.A, True)
							End If

							OpenTK.Graphics.OpenGL.GL.PopMatrix()
						Next i
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' GDI+ counterpart of PaintZoneGL, with the same choice of fill or outline and the same
		''' arrows. Here the outline pen uses the color's own alpha, and the polygon fill needs no
		''' bounds.
		''' </summary>
		Public Sub PaintZone(g As System.Drawing.Graphics)
			Dim alpha As Byte = Math.Min(FillZoneMaxAlpha, Color.A)

			If Points.Length <= 1 Then
				Return
			End If

			If Type = Neurotec.Surveillance.NSurveillanceZoneType.Patch AndAlso FillZone Then
				Using brush = New SolidBrush(System.Drawing.Color.FromArgb(alpha, Color))
					g.FillPolygon(brush, Points)
				End Using
			Else
				Using pen = New Pen(Color)
					g.DrawLines(pen, Points)
					' DrawLines leaves the shape open, so a patch with three or more points is
					' closed by joining the last point to the first.
					If Type = Neurotec.Surveillance.NSurveillanceZoneType.Patch AndAlso Points.Length > 2 Then
						g.DrawLine(pen, Points.First(), Points.Last())
					End If
				End Using

				If Type = Neurotec.Surveillance.NSurveillanceZoneType.Tripwire Then
					If Access = ZoneAccess.AllowCrossBackwards OrElse Access = ZoneAccess.AllowCrossForward Then
						Dim forward As Boolean = (Access = ZoneAccess.AllowCrossForward)

						For i As Integer = 0 To Points.Length - 2

							Dim p1 As Point = If(forward, Points(i), Points(i + 1))
							Dim p2 As Point = If(forward, Points(i + 1), Points(i))
							Dim pMid As PointF = New PointF((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2)
							Dim angle As Double = (GetLineAngle(p1, p2) - Math.PI / 2) * 180 / Math.PI

							' The transform is saved and restored so each segment starts from the
							' caller's transform.
							Dim oldTransform = g.Transform

							g.TranslateTransform(pMid.X, pMid.Y)
							g.RotateTransform(CSng(angle))

							If FillZone Then
								Using brush = New SolidBrush(System.Drawing.Color.FromArgb(alpha, Color))
									g.FillPolygon(brush, ArrowPoints)
								End Using
							Else
								Using pen = New Pen(Color)
									g.DrawLines(pen, ArrowPoints)
									g.DrawLine(pen, ArrowPoints.First(), ArrowPoints.Last())
								End Using
							End If

							g.Transform = oldTransform
						Next i
					End If
				End If
			End If
		End Sub

#End Region

#End Region

#Region "IXmlSerializable Members"

		Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
			Return Nothing
		End Function

		''' <summary>
		''' Reads only the element's attributes and matches names exactly. Unknown attributes are
		''' ignored, and Points keeps its current value. A malformed value makes the Parse calls
		''' throw, for example an unknown enum name or a FillZoneMaxAlpha above 255.
		''' </summary>
		Public Sub ReadXml(reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
			For i As Integer = 0 To reader.AttributeCount - 1

				reader.MoveToAttribute(i)

				Dim name As String = reader.Name
				Dim value As String = reader.Value

				If name = "Id" Then
					Id = value
				ElseIf name = "Type" Then
					Type = CType(System.Enum.Parse(GetType(Neurotec.Surveillance.NSurveillanceZoneType), value), Neurotec.Surveillance.NSurveillanceZoneType)
				ElseIf name = "Color" Then
					' Color is hex ARGB with alpha in the top byte: 80FF0000 gives alpha 128, red
					' 255, and green and blue 0.
					Color = System.Drawing.Color.FromArgb(System.Int32.Parse(value, System.Globalization.NumberStyles.HexNumber))
				ElseIf name = "FillZone" Then
					FillZone = System.Boolean.Parse(value)
				ElseIf name = "FillZoneMaxAlpha" Then
					FillZoneMaxAlpha = System.Byte.Parse(value)
				ElseIf name = "Access" Then
					Access = CType(System.Enum.Parse(GetType(ZoneAccess), value), ZoneAccess)
				End If
			Next i
			' The whole element, children included, is passed, so the next one can be read.
			reader.MoveToElement()
			reader.Skip()
		End Sub

		Public Sub WriteXml(writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml
			Throw New System.NotImplementedException()
		End Sub

#End Region
	End Class

	Public Class ZoneDictionary
		Inherits System.Collections.Generic.Dictionary(Of System.Int32, ZoneRecord())
		''' <summary>
		''' Looks up the zone array stored under index and returns its first zone with a matching
		''' Id. A missing key throws KeyNotFoundException, and no match throws
		''' InvalidOperationException.
		''' </summary>
		Public Function [Get](index As System.Int32, id As System.String) As ZoneRecord
			Return Me(index).First(Function(x) x.Id = id)
		End Function
	End Class
End Namespace
