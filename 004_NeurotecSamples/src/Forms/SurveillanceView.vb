' A Windows Forms control that shows up to four surveillance scenes in a grid, each scaled to fit
' its cell, with zones, a status line, and per-subject boxes, labels and fading track lines drawn
' over the frame. SetScenes replaces the scene list and subscribes to each source's
' PropertyChanged event, and SetImage swaps a scene's current frame and records its size. OnPaint
' then lays out cells with GetQuadrant, sets up a translate and scale transform, and paints each
' scene. Source state changes are marshalled to the control's thread with BeginInvoke before the
' cached state is updated. SetImage's index refers to the list built by the latest SetScenes call.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Text
Imports Neurotec.Biometrics
Imports Neurotec.Images
Imports Neurotec.Media
Imports Neurotec.Samples.Code
Imports Neurotec.Surveillance

Namespace Forms
	Partial Public Class SurveillanceView
		Inherits Control
		Implements ISurveillanceView

		''' <summary>
		''' Gap in pixels between grid cells. GetQuadrant may widen it by one so that the two halves
		''' come out equal.
		''' </summary>
		Private Const SeparatorTargetSize As Integer = 5

		''' <summary>
		''' Pairs a scene with its latest frame, the bitmap cached from that frame, the last seen
		''' source state and the frame size. It owns Image and Bmp, and Dispose releases both.
		''' </summary>
		Private Class SceneData
			Implements IDisposable

			Private _scene As SceneInfo
			Public Property Scene() As SceneInfo
				Get
					Return _scene
				End Get
				Private Set(value As SceneInfo)
					_scene = value
				End Set
			End Property

			Public Property Image() As NImage

			''' <summary>
			''' Copied from the source by SourcePropertyChanged. It keeps its default value until
			''' the first "State" change arrives.
			''' </summary>
			Public Property SourceState() As NMediaState

			''' <summary>
			''' Built lazily from Image on the first paint, and cleared by SetImage when a new frame
			''' arrives.
			''' </summary>
			Public Property Bmp() As Bitmap

			Public Property Width() As Integer
			Public Property Height() As Integer
			''' <summary>
			''' Frame width relative to 640, so a 1280-wide frame gives 2.0.
			''' </summary>
			Public Property TextScale() As Double
			Public Sub New(info As SceneInfo)
				Scene = info
			End Sub

			Public Sub Dispose() Implements IDisposable.Dispose
				If Bmp IsNot Nothing Then
					Bmp.Dispose()
					Bmp = Nothing
				End If
				If Image IsNot Nothing Then
					Image.Dispose()
					Image = Nothing
				End If
			End Sub
		End Class

		Private Shared ReadOnly ColorTable() As Color = Nothing
		Shared Sub New()
			' Builds the palette from known colour names, excluding any name containing "Blue" or
			' "Red", and keeps only mid-brightness, saturated colours. This keeps subject colours
			' apart from the blue used for selection and the red used for violations.
			ColorTable = [Enum].GetNames(GetType(KnownColor)).Where(Function(item) Not item.Contains("Blue") AndAlso Not item.Contains("Red")).[Select](Function(item) Color.FromName(item)).Where(Function(item) item.GetBrightness() > 0.3F AndAlso item.GetBrightness() < 0.9F AndAlso item.GetSaturation() > 0.5F).ToArray()
		End Sub

		''' <summary>
		''' Order matches the scenes collection, so a list index is both SetImage's index and
		''' GetQuadrant's cell index.
		''' </summary>
		Private _sceneData As New List(Of SceneData)()
		Public Sub New()
			InitializeComponent()
		End Sub

		Protected Overrides Sub OnPaint(e As PaintEventArgs)
			MyBase.OnPaint(e)
			' Nothing is drawn in the designer or before any scenes are set.
			If DesignMode Then
				Return
			End If
			If _sceneData.Count > 0 Then
				PaintScenes(e.Graphics)
			End If
		End Sub

		Protected Overrides Sub OnSizeChanged(e As EventArgs)
			MyBase.OnSizeChanged(e)
			' Cell layout and scaling depend on Width and Height, so the whole control is
			' repainted.
			Invalidate()
		End Sub

		''' <summary>
		''' Integer centre of the rectangle. For Rectangle(10,20,31,40), (10+41)/2 = 25.5 rounds to
		''' 26 and (20+60)/2 = 40.
		''' </summary>
		Private Shared Function CalculateCenterOfMass(rect As Rectangle) As Point
			Return New Point(CInt((rect.Left + rect.Right) / 2), CInt((rect.Top + rect.Bottom) / 2))
		End Function

		Private Shared Function IsExpressionOk(expression As NLExpression) As Boolean
			Return expression = NLExpression.Smile
		End Function

		Private Shared Function IsPropertySet(value As NLProperties, flag As NLProperties) As Boolean
			Return (value And flag) = flag
		End Function

		Private Shared Function IsConfidenceOk(confidence As Byte) As Boolean
			' Only 1 to 100 counts as a usable confidence. Zero means unknown, and larger Byte
			' values up to 255 are rejected.
			If confidence <= 0 OrElse confidence > 100 Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Joins the confidently detected attributes with ", ". Gender, age, a smile expression,
		''' the glasses, mouth-open, blink and dark-glasses flags (each needing its own confidence),
		''' then the single strongest emotion.
		''' </summary>
		Private Shared Function GetAttributesString(attributes As NLAttributes) As String
			Dim sb As New StringBuilder()
			If IsConfidenceOk(attributes.GenderConfidence) Then
				sb.Append(attributes.Gender.ToString())
			End If
			' Ages of 254 and 255 are treated as unset.
			If attributes.Age < 254 Then
				If sb.Length > 0 Then
					sb.Append(", ")
				End If
				sb.AppendFormat("Age: {0}", attributes.Age)
			End If
			If IsConfidenceOk(attributes.ExpressionConfidence) AndAlso IsExpressionOk(attributes.Expression) Then
				If sb.Length > 0 Then
					sb.Append(", ")
				End If
				sb.Append(attributes.Expression.ToString())
			End If

			If IsConfidenceOk(attributes.GlassesConfidence) AndAlso IsPropertySet(attributes.Properties, NLProperties.Glasses) Then
				If sb.Length > 0 Then
					sb.Append(", ")
				End If
				sb.Append("Glasses")
			End If
			If IsConfidenceOk(attributes.MouthOpenConfidence) AndAlso IsPropertySet(attributes.Properties, NLProperties.MouthOpen) Then
				If sb.Length > 0 Then
					sb.Append(", ")
				End If
				sb.Append("Mouth Open")
			End If
			If IsConfidenceOk(attributes.BlinkConfidence) AndAlso IsPropertySet(attributes.Properties, NLProperties.Blink) Then
				If sb.Length > 0 Then
					sb.Append(", ")
				End If
				sb.Append("Blink")
			End If
			If IsConfidenceOk(attributes.DarkGlassesConfidence) AndAlso IsPropertySet(attributes.Properties, NLProperties.DarkGlasses) Then
				If sb.Length > 0 Then
					sb.Append(", ")
				End If
				sb.Append("Dark Glasses")
			End If

			' Keeps the emotion with the highest valid confidence. Because the test is a strict
			' ">", a tie keeps the earlier one: Neutral 40 with Happiness 70 yields "Happiness",
			' while Anger 60 with Fear 60 yields "Anger".
			Dim confidence As Byte
			Dim max As Byte = 0
			Dim result As String = Nothing
			confidence = attributes.EmotionAngerConfidence
			If IsConfidenceOk(confidence) AndAlso confidence > max Then
				max = confidence
				result = "Anger"
			End If
			confidence = attributes.EmotionNeutralConfidence
			If IsConfidenceOk(confidence) AndAlso confidence > max Then
				max = confidence
				result = "Neutral"
			End If
			confidence = attributes.EmotionDisgustConfidence
			If IsConfidenceOk(confidence) AndAlso confidence > max Then
				max = confidence
				result = "Disgust"
			End If
			confidence = attributes.EmotionFearConfidence
			If IsConfidenceOk(confidence) AndAlso confidence > max Then
				max = confidence
				result = "Fear"
			End If
			confidence = attributes.EmotionHappinessConfidence
			If IsConfidenceOk(confidence) AndAlso confidence > max Then
				max = confidence
				result = "Happiness"
			End If
			confidence = attributes.EmotionSadnessConfidence
			If IsConfidenceOk(confidence) AndAlso confidence > max Then
				max = confidence
				result = "Sadness"
			End If
			confidence = attributes.EmotionSurpriseConfidence
			If IsConfidenceOk(confidence) AndAlso confidence > max Then
				max = confidence
				result = "Surprise"
			End If
			If Not String.IsNullOrEmpty(result) Then
				If sb.Length > 0 Then
					sb.Append(", ")
				End If
				sb.Append(result)
			End If
			Return sb.ToString()
		End Function

		''' <summary>
		''' Paints each scene in its own cell under a translate and scale transform, so scene
		''' drawing code works in frame pixel coordinates.
		''' </summary>
		Private Sub PaintScenes(g As Graphics)
			For i As Integer = 0 To _sceneData.Count - 1
				Dim data As SceneData = _sceneData(i)
				Dim q As Rectangle = GetQuadrant(i, _sceneData.Count)
				Dim scaleX As Double = 1
				Dim scaleY As Double = 1
				' A zero-size frame or control keeps the scale at 1 and avoids division by zero.
				If data.Width <> 0 AndAlso data.Height <> 0 AndAlso Width <> 0 AndAlso Height <> 0 Then
					' The control size is divided by the column or row count (integer division),
					' then by the frame size. For one scene in an 800x600 control with a 640x360
					' frame, scaleX = 1.25 and scaleY ≈ 1.67. The smaller value, 1.25, wins,
					' giving padX = 0 and padY = round((600 − 450)/2) = 75.
					scaleX = CDbl(Width) / data.Width / (Width \ q.Width)
					scaleY = CDbl(Height) / data.Height / (Height \ q.Height)
				End If
				Dim scale As Double = Math.Min(scaleX, scaleY)
				Dim padX As Double = Math.Round((q.Width - (data.Width * scale)) / 2)
				Dim padY As Double = Math.Round((q.Height - (data.Height * scale)) / 2)
				' The transform is restored after each cell so the next cell starts from unscaled
				' coordinates.
				Dim saveState = g.Transform
				g.TranslateTransform(CSng(q.X + padX), CSng(q.Y + padY))
				g.ScaleTransform(CSng(scale), CSng(scale))
				If data.Image IsNot Nothing Then
					' Conversion happens at most once per frame; the cached bitmap is reused on
					' later repaints until SetImage replaces it.
					If data.Bmp Is Nothing Then
						data.Bmp = data.Image.ToBitmap()
					End If
					g.DrawImage(data.Bmp, 0, 0)
				End If
				PaintScene(g, data)
				data.Scene.CleanSceneInfo()
				g.Transform = saveState
			Next
		End Sub

		Private Sub PaintScene(g As Graphics, data As SceneData)
			Dim scene As SceneInfo = data.Scene
			' Uses the cached SourceState rather than querying the source during paint.
			Dim tracking As Boolean = data.SourceState = NMediaState.Started
			For Each z As ZoneRecord In scene.Zones
				z.PaintZone(g)
			Next

			Using font As New Font(Me.Font.FontFamily, 12, FontStyle.Bold)
				Using state As New SolidBrush(If(tracking, Color.GreenYellow, Color.Red))
					If tracking Then
						Dim stateStr As String = String.Empty
						Dim source As NSurveillanceSource = scene.Source
						If scene.FramesInTime.Count > 0 Then
							' Both counts are divided by FpsMeasureTime. With 50 real-time frames,
							' 75 frames and a measure time of 5, the text reads "10 / 15 fps".
							stateStr = String.Format("{0:f0} / {1:f0} fps", scene.FramesInRealTime.Count / scene.FpsMeasureTime, scene.FramesInTime.Count / scene.FpsMeasureTime)
						End If
						If source IsNot Nothing AndAlso source.TrackingType = Neurotec.Surveillance.NSurveillanceTrackingType.MotionDetection Then
							If stateStr <> String.Empty Then
								stateStr &= ", "
							End If
							If scene.IsMotionDetectionStarted Then
								stateStr &= "Tracking"
							Else
								stateStr &= "Adapting"
							End If
						End If
						g.DrawString(stateStr, font, state, New Point(5, 5))
					Else
						g.DrawString("Stopped", font, state, 5, 5)
					End If
				End Using
			End Using

			' Face subjects are painted even after disappearing, fading out through their alpha.
			' Motion subjects stop being drawn as soon as they disappear.
			For Each si As SubjectInfo In scene.Subjects.Values
				Select Case si.Type
					Case NSurveillanceTrackingType.Faces
						PaintFacesSubject(g, data, si)
					Case NSurveillanceTrackingType.MotionDetection
						If Not si.Disappeared Then
							PaintMotionDetectionSubject(g, data, si)
						End If
				End Select
			Next
		End Sub

		''' <summary>
		''' Draws a polyline through the centres of the subject's tracked rectangles. Segment i gets
		''' alpha·i/c, so older segments are fainter. With c = 4 and alpha 171, the three segments
		''' get 42, 85 and 128, truncated by Fix. The first rectangle only sets the start point.
		''' </summary>
		Private Sub PaintSubjectTrackLine(g As Graphics, scene As SceneInfo, col As Color, si As SubjectInfo)
			Dim alpha As Integer = 171

			' Track line
			Dim lastFrameTime As Date = scene.LastFrameTime
			If scene.DisplayTrackLine Then
				If si.Disappeared Then
					Dim dt As TimeSpan = lastFrameTime - si.TimeStamp
					' After disappearing, the line fades with the time elapsed since the subject's
					' TimeStamp. With DisplayTime 2000 and 500 ms elapsed, 171 × 0.75 becomes 128.
					' Clamping makes it invisible once DisplayTime has passed.
					alpha = CInt(Fix(alpha * ((scene.DisplayTime - dt.TotalMilliseconds) / scene.DisplayTime)))
					alpha = Math.Max(0, Math.Min(255, alpha))
				End If
				If alpha > 0 Then
					Dim i As Integer = 0
					Dim c As Integer = si.RectanglesInTime.Count
					Dim p As Point = Point.Empty
					For Each r1 As TrackedRectangle In si.RectanglesInTime
						If i > 0 Then
							Dim segmentAlpha As Integer = CInt(Fix(alpha * (i / CSng(c))))
							Dim segmentColor As Color = Color.FromArgb(segmentAlpha, col)
							Dim center As Point = CalculateCenterOfMass(r1.Rectangle)
							Using pen As New Pen(segmentColor)
								g.DrawLine(pen, p, center)
							End Using
							p = center
						Else
							p = CalculateCenterOfMass(r1.Rectangle)
						End If
						i += 1
					Next
				End If
			End If
		End Sub

		''' <summary>
		''' Colour comes from UniqueId modulo the palette size, with blue replacing it for the
		''' selected subject. Box and text fade as the last rectangle ages. With DisplayTime 1000
		''' and an age of 250, alpha = 191. They are drawn only while CurrentAttributes is set; the
		''' track line is drawn regardless.
		''' </summary>
		Private Sub PaintFacesSubject(g As Graphics, data As SceneData, si As SubjectInfo)
			Dim scene As SceneInfo = data.Scene
			Dim selected As Boolean = scene.Selected Is si
			Dim subjectColor As Color = ColorTable(CInt(si.UniqueId Mod ColorTable.Length))
			Dim col As Color = If(selected, Color.Blue, subjectColor)
			If si.RectanglesInTime.Count > 0 Then
				Dim r = si.RectanglesInTime.Last()
				Dim dt As TimeSpan = scene.LastFrameTime - r.TimeStamp
				Dim alpha As Integer = CInt(Fix(255 * ((scene.DisplayTime - dt.TotalMilliseconds) / CSng(scene.DisplayTime))))
				alpha = Math.Max(0, Math.Min(255, alpha))
				If alpha > 0 AndAlso si.CurrentAttributes IsNot Nothing Then
					Dim rect As Rectangle = r.Rectangle
					' The track line receives this faded colour, but it replaces the alpha per
					' segment, so only the RGB part matters there.
					col = Color.FromArgb(alpha, col)
					PaintRectangle(g, rect, col, col.A, If(selected, 3, 2))

					Using font As New Font(Me.Font.FontFamily, 14, FontStyle.Bold)
						Using brush As New SolidBrush(col)
							' Attribute text is centred above the box, and UserId is centred below
							' it.
							Dim attributesString As String = If(si.LastDetailedAttributes IsNot Nothing, GetAttributesString(si.LastDetailedAttributes), Nothing)
							If Not String.IsNullOrEmpty(attributesString) Then
								Dim attributeSize As SizeF = g.MeasureString(attributesString, font)
								Dim attributesX As Single = rect.Left + (rect.Width / 2.0F) - (attributeSize.Width / 2.0F)
								Dim attributesY As Single = rect.Top - attributeSize.Height - 5
								g.DrawString(attributesString, font, brush, attributesX, attributesY)
							End If

							If Not String.IsNullOrEmpty(si.UserId) Then
								Dim userIdSize As SizeF = g.MeasureString(si.UserId, font)
								Dim userIdX As Single = rect.Left + (rect.Width / 2.0F) - (userIdSize.Width / 2.0F)
								Dim userIdY As Single = rect.Bottom + 5
								g.DrawString(si.UserId, font, brush, userIdX, userIdY)
							End If
						End Using
					End Using
				End If
			End If

			' Track line
			PaintSubjectTrackLine(g, scene, col, si)
		End Sub

		Private Sub PaintRectangle(g As Graphics, rect As Rectangle, color As Color)
			PaintRectangle(g, rect, color, 255)
		End Sub

		''' <summary>
		''' The alpha argument replaces whatever alpha the colour carries. The shorter overloads
		''' default to an alpha of 255 and a width of 1.
		''' </summary>
		Private Sub PaintRectangle(g As Graphics, rect As Rectangle, color As Color, alpha As Byte)
			PaintRectangle(g, rect, color, alpha, 1)
		End Sub

		Private Sub PaintRectangle(g As Graphics, rect As Rectangle, color As Color, alpha As Byte, lineWidth As Integer)
			Using pen As New Pen(Color.FromArgb(alpha, color), lineWidth)
				g.DrawRectangle(pen, rect)
			End Using
		End Sub

		''' <summary>
		''' Same fading box as for faces, but red marks a zone violation unless the subject is
		''' selected. A thicker line shows the subject is inside any zone. The object class label
		''' sits 14 pixels above the box, and the violation text is centred below it.
		''' </summary>
		Private Sub PaintMotionDetectionSubject(g As Graphics, data As SceneData, si As SubjectInfo)
			Dim scene As SceneInfo = data.Scene
			Dim selected As Boolean = si Is scene.Selected
			Dim insideZone As Boolean = si.CurrentZones.Count <> 0
			Dim subjectColor As Color = ColorTable(CInt(si.UniqueId Mod ColorTable.Length))
			Dim col As Color = If(selected, Color.Blue, subjectColor)
			If si.ZoneViolationString IsNot Nothing AndAlso Not selected Then
				col = Color.Red
			End If
			If si.RectanglesInTime.Count > 0 Then
				Dim r = si.RectanglesInTime.Last()
				Dim dt As TimeSpan = scene.LastFrameTime - r.TimeStamp
				Dim alpha As Integer = CInt(Fix(255 * ((scene.DisplayTime - dt.TotalMilliseconds) / CSng(scene.DisplayTime))))
				alpha = Math.Max(0, Math.Min(255, alpha))
				If alpha > 0 Then
					Dim rect As Rectangle = r.Rectangle
					PaintRectangle(g, rect, col, CByte(alpha), If(insideZone, 2, 1))
					If Not String.IsNullOrEmpty(si.RecomendedObjectClass) Then
						Using font As New Font(Me.Font.FontFamily, 9, FontStyle.Bold)
							Using brush As New SolidBrush(col)
								Dim classText As String = String.Format("{0}: {1}", si.RecomendedObjectClass, si.RecomendedObjectClassScore)
								g.DrawString(classText, font, brush, rect.Left, rect.Top - 14)
							End Using
						End Using
					End If
					If si.ZoneViolationString IsNot Nothing Then
						Using font As New Font(Me.Font.FontFamily, 10, FontStyle.Bold)
							Using brush As New SolidBrush(col)
								Dim y As Single = rect.Bottom + 5
								Dim x As Single = (rect.Left + rect.Right) / 2.0F
								Dim size As SizeF = g.MeasureString(si.ZoneViolationString, font)
								' Shifts left by half the text width, truncated to whole pixels.
								x -= CLng(size.Width) \ 2
								g.DrawString(si.ZoneViolationString, font, brush, x, y)
							End Using
						End Using

					End If
				End If
			End If
			PaintSubjectTrackLine(g, scene, col, si)
		End Sub

		''' <summary>
		''' Returns cell index's rectangle. One scene fills the control and two sit side by side.
		''' With three, indices 0 and 1 share the lower row and index 2 spans the upper row. With
		''' four, indices 0 and 1 are the lower row and 2 and 3 the upper row. More than four
		''' throws, which aborts painting.
		''' </summary>
		Private Function GetQuadrant(index As Integer, total As Integer) As Rectangle
			If total > 4 Then
				Throw New ArgumentOutOfRangeException("total")
			End If
			Dim w As Integer = Width
			Dim h As Integer = Height
			Dim result As New Rectangle(0, 0, w, h)
			Dim sep As Integer = SeparatorTargetSize
			Dim vsep As Integer = SeparatorTargetSize
			' Makes the space left after the separator even, so both halves are equal. For w =
			' 800, 795 is odd, so sep becomes 6, each half is 397 wide and the second X is 403.
			If total >= 2 AndAlso ((w - sep) Mod 2 <> 0) Then
				sep += 1
			End If
			If total > 2 AndAlso ((h - vsep) Mod 2 <> 0) Then
				vsep += 1
			End If
			If total = 2 Then
				result.Width = CInt((result.Width - sep) / 2)
				If index = 1 Then
					result.X = result.Width + sep
				End If
			ElseIf total = 3 Then
				result.Height = CInt((result.Height - vsep) / 2)
				If index <> 2 Then
					result.Width = CInt((result.Width - sep) / 2)
					result.Y = result.Height + vsep
				End If
				If index = 1 Then
					result.X = result.Width + sep
				End If
			ElseIf total = 4 Then
				result.Width = CInt((result.Width - sep) / 2)
				result.Height = CInt((result.Height - vsep) / 2)
				If index = 1 OrElse index = 3 Then
					result.X = result.Width + sep
				End If
				If index < 2 Then
					result.Y = result.Height + vsep
				End If
			End If
			Return result
		End Function

		''' <summary>
		''' Updates only on an actual change. TextScale is derived from the width alone.
		''' </summary>
		Private Sub SetViewSize(data As SceneData, w As Integer, h As Integer)
			If data.Width <> w OrElse data.Height <> h Then
				data.Width = w
				data.Height = h
				data.TextScale = w / CDbl(640)
			End If
		End Sub

		Private Sub SourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
			' Reacts only to "State" changes and only once the window handle exists, since
			' BeginInvoke needs one. The sender is passed through to the lambda.
			If IsHandleCreated AndAlso e.PropertyName = "State" Then
				BeginInvoke(New Action(Of Object)(Sub(source)
												' Updates the first scene using this source, then
												' repaints whether or not a match was found.
												For Each data As SceneData In _sceneData
													If data.Scene.Source Is source Then
														data.SourceState = data.Scene.Source.State
														Exit For
													End If
												Next
												Invalidate()
											End Sub), sender)
			End If
		End Sub

		''' <summary>
		''' Unhooks every old source before disposing the old entries, so later state events no
		''' longer reach them. Passing Nothing just clears the view.
		''' </summary>
		Public Sub SetScenes(scenes As SceneInfoCollection) Implements ISurveillanceView.SetScenes
			For Each data As SceneData In _sceneData
				If data.Scene IsNot Nothing AndAlso data.Scene.Source IsNot Nothing Then
					RemoveHandler data.Scene.Source.PropertyChanged, AddressOf SourcePropertyChanged
				End If
			Next
			For Each data As SceneData In _sceneData
				data.Dispose()
			Next
			_sceneData.Clear()
			If scenes IsNot Nothing Then
				For Each scene As SceneInfo In scenes
					_sceneData.Add(New SceneData(scene))
					If scene IsNot Nothing AndAlso scene.Source IsNot Nothing Then
						AddHandler scene.Source.PropertyChanged, AddressOf SourcePropertyChanged
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Takes ownership of the new image. The old image and bitmap are swapped out before being
		''' disposed, so the fields never hold disposed objects. An index outside the current scene
		''' list throws from the List indexer.
		''' </summary>
		Public Sub SetImage(index As Integer, image As NImage) Implements ISurveillanceView.SetImage
			Dim data As SceneData = _sceneData(index)
			Dim oldImage As NImage = data.Image
			Dim oldBitmap As Bitmap = data.Bmp
			data.Image = image
			data.Bmp = Nothing
			If oldImage IsNot Nothing Then
				oldImage.Dispose()
			End If

			If oldBitmap IsNot Nothing Then
				oldBitmap.Dispose()
			End If

			If image IsNot Nothing Then
				SetViewSize(data, CInt(image.Width), CInt(image.Height))
			Else
				' With no frame, a 1x1 size is recorded and scaling runs from that size.
				SetViewSize(data, 1, 1)
			End If
			Invalidate()
		End Sub

	End Class
End Namespace
