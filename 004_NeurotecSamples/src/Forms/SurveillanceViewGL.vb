' Draws up to four surveillance scenes in one OpenGL control, each in its own cell: the latest
' frame as a texture, then zones, a status line, tracked subjects' boxes, labels and fading track
' lines. Callers pass the scenes to SetScenes and then push frames through SetImage by scene
' index; both paths only store data and invalidate, and OnPaint redraws everything. Shapes go
' through GL while text is drawn with GDI+ into a window-sized bitmap, which TextRenderer uploads
' and lays over the finished scenes at the end of each paint. Resizing sets a flag so the next
' paint rebuilds the projection and the text renderer. Source state changes arrive through
' PropertyChanged and are queued to the UI thread before the cached state is updated.
Option Strict On

Imports Neurotec.Biometrics
Imports Neurotec.Images
Imports Neurotec.IO
Imports Neurotec.Media
Imports Neurotec.Samples.Code
Imports Neurotec.Surveillance
Imports OpenTK.Graphics
Imports OpenTK.Graphics.OpenGL
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Text

Namespace Forms

Partial Public Class SurveillanceViewGL
	Inherits OpenTK.GLControl
	Implements ISurveillanceView

#Region "Private types"

	''' <summary>
	''' Per-scene holder that pairs a SceneInfo with its latest frame, the GL texture built from
	''' that frame, and the frame size used to fit the scene into its cell.
	''' </summary>
	Private Class SceneData

		Implements IDisposable

#Region "Private fields"

		Private _scene As SceneInfo

#End Region

#Region "Public constructor"

		Public Sub New(info As SceneInfo)
			Scene = info
		End Sub

#End Region

#Region "Public properties"

		Public Property Scene As SceneInfo
			Get
				Return _scene
			End Get
			Private Set(value As SceneInfo)
				_scene = value
			End Set
		End Property

		''' <summary>
		''' Owned here: SetImage disposes the frame it replaces, and PaintScenes may swap in a
		''' recoloured copy and dispose the original.
		''' </summary>
		Public Property Image As NImage

		Public Property SourceState As NMediaState

		''' <summary>
		''' GL texture name, where 0 means none exists yet. PaintScenes creates it once Image is set
		''' and deletes it once Image is cleared.
		''' </summary>
		Public Property Texture As UInteger

		''' <summary>
		''' Set by SetImage when a new frame arrives and cleared by PaintScenes after the upload, so
		''' an unchanged frame is not uploaded again.
		''' </summary>
		Public Property UpdateTexture As Boolean

		Public Property Width As Integer

		Public Property Height As Integer

		''' <summary>
		''' Frame width divided by 640, set by SetViewSize; a 1280-pixel-wide frame gives 2.0.
		''' </summary>
		Public Property TextScale As Double

#End Region

#Region "IDisposable"

		''' <summary>
		''' Each resource is reset after release, so a second call finds nothing to free.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			If Texture <> 0 Then
				GL.DeleteTexture(Texture)
				Texture = 0
			End If

			If Image IsNot Nothing Then
				Image.Dispose()
				Image = Nothing
			End If
		End Sub

#End Region

	End Class

#End Region

#Region "Private types"

	''' <summary>
	''' Draws text with GDI+ into an ARGB bitmap the size of the control, then End copies it into
	''' one texture and draws it as a quad over the whole view. Begin clears the bitmap to
	''' transparent, so only the text covers the GL scene. Its transform stack mirrors GL push and
	''' pop, so labels land on the same frame coordinates as the shapes.
	''' </summary>
	Private Class TextRenderer
		Implements IDisposable

#Region "Private fields"

		Private _bmp As Bitmap = Nothing
		Private _graphics As Graphics = Nothing
		Private _width As Integer = 0
		Private _height As Integer = 0
		Private _texture As Integer = 0
		''' <summary>
		''' Stack of saved Graphics transforms: PushMatrix appends and PopMatrix takes the last one.
		''' </summary>
		Private _matrices As New List(Of Drawing2D.Matrix)

#End Region

#Region "Public constructor"

		Public Sub New(width As Integer, height As Integer)
			_bmp = New Bitmap(width, height, Imaging.PixelFormat.Format32bppArgb)
			_graphics = Graphics.FromImage(_bmp)
			_graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
			_width = width
			_height = height
			' Texture storage is allocated once with no data, and End refills it each frame with
			' TexSubImage2D. Nearest filtering fits here because the quad maps bitmap pixels one
			' to one onto window pixels.
			_texture = GL.GenTexture()
			GL.BindTexture(TextureTarget.Texture2D, _texture)
			GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMinFilter, CInt(TextureMinFilter.Nearest))
			GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMagFilter, CInt(TextureMagFilter.Nearest))
			GL.TexImage2D(TextureTarget.Texture2D, 0, PixelInternalFormat.Rgba8, width, height, 0, OpenTK.Graphics.OpenGL.PixelFormat.Rgba, PixelType.UnsignedByte, IntPtr.Zero)
			GL.BindTexture(TextureTarget.Texture2D, 0)
		End Sub

#End Region

#Region "Public methods"

		Public Sub PushMatrix()
			' Saves the current transform so PopMatrix can undo the Translate and Scale applied
			' for one scene.
			_matrices.Add(_graphics.Transform)
		End Sub

		Public Sub PopMatrix()
			' Calls must pair with PushMatrix; on an empty stack the index is -1 and the list
			' lookup throws.
			Dim index As Integer = _matrices.Count - 1
			Dim matrix As Drawing2D.Matrix = _matrices(index)

			_graphics.Transform = matrix

			_matrices.RemoveAt(index)
		End Sub

		Public Sub Translate(x As Double, y As Double)
			_graphics.TranslateTransform(CSng(x), CSng(y))
		End Sub

		Public Sub Scale(x As Double, y As Double)
			_graphics.ScaleTransform(CSng(x), CSng(y))
		End Sub

		Public Sub Begin()
			' A fully transparent clear, together with blending in End, lets pixels without text
			' leave the GL scene visible.
			_graphics.Clear(Color.FromArgb(0, 0, 0, 0))
		End Sub

		Public Sub [End]()
			' Format32bppArgb keeps its bytes in B, G, R, A order in memory on little-endian
			' machines, which is why the upload uses Bgra.
			Dim data As BitmapData = _bmp.LockBits(New Rectangle(0, 0, _width, _height), ImageLockMode.[ReadOnly], Imaging.PixelFormat.Format32bppArgb)

			GL.BindTexture(TextureTarget.Texture2D, _texture)
			GL.TexSubImage2D(TextureTarget.Texture2D, 0, 0, 0, _width, _height, OpenTK.Graphics.OpenGL.PixelFormat.Bgra, PixelType.UnsignedByte, data.Scan0)

			_bmp.UnlockBits(data)

			GL.Enable(EnableCap.Blend)
			' Replace mode takes texel colours unchanged, ignoring the current GL colour. The
			' alpha blending configured in Initialize then mixes the text over the scene.
			GL.TexEnv(TextureEnvTarget.TextureEnv, TextureEnvParameter.TextureEnvMode, CInt(TextureEnvMode.Replace))
			GL.Begin(PrimitiveType.Quads)

			' Bitmap row 0 is its top row, and the projection puts y = 0 at the top of the window,
			' so the text appears upright.
			GL.TexCoord2(0, 0)
			GL.Vertex2(0, 0)
			GL.TexCoord2(1, 0)
			GL.Vertex2(_width, 0)
			GL.TexCoord2(1, 1)
			GL.Vertex2(_width, _height)
			GL.TexCoord2(0, 1)
			GL.Vertex2(0, _height)

			GL.End()
			GL.Disable(EnableCap.Blend)
			GL.BindTexture(TextureTarget.Texture2D, 0)
		End Sub

		Public Function MeasureString(text As String, font As Font) As SizeF
			Return _graphics.MeasureString(text, font)
		End Function

		Public Sub DrawString(text As String, font As Font, brush As Brush, x As Single, y As Single)
			DrawString(text, font, brush, New PointF(x, y))
		End Sub

		Public Sub DrawString(text As String, font As Font, brush As Brush, point As PointF)
			_graphics.DrawString(text, font, brush, point)
		End Sub

#End Region

#Region "IDisposable"

		Public Sub Dispose() Implements IDisposable.Dispose
			If _bmp IsNot Nothing Then
				_bmp.Dispose()
				_bmp = Nothing
			End If

			If _graphics IsNot Nothing Then
				_graphics.Dispose()
				_graphics = Nothing
			End If

			If _texture <> 0 Then
				GL.DeleteTexture(_texture)
				_texture = 0
			End If
		End Sub

#End Region

	End Class

#End Region

#Region "Private constants"

	''' <summary>
	''' Gap in pixels between cells; GetQuadrant may widen it by one so the two halves are equal.
	''' </summary>
	Private Const SeparatorTargetSize As Integer = 5

#End Region

#Region "Private static fields"

	''' <summary>
	''' Palette built by the shared constructor. Subjects index it by UniqueId Mod its length, so a
	''' subject keeps the same colour across frames.
	''' </summary>
	Private Shared ReadOnly ColorTable As Color() = Nothing

#End Region

#Region "Private fields"

	''' <summary>
	''' One entry per scene, in the order given to SetScenes; the list index is both the SetImage
	''' index and the cell index.
	''' </summary>
	Private _sceneData As New List(Of SceneData)
	Private _textRenderer As TextRenderer = Nothing
	''' <summary>
	''' Starts True, so the first paint builds the projection and creates _textRenderer before
	''' OnPaint uses it.
	''' </summary>
	Private _updateMatrix As Boolean = True
	''' <summary>
	''' Guards the one-time GL state set in Initialize.
	''' </summary>
	Private _initDone As Boolean = False

#End Region

#Region "Public constructor"

	Public Sub New()
		MyBase.New(New GraphicsMode(32, 24, 8, 4))

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
	End Sub

#End Region

#Region "Protected methods"

	''' <summary>
	''' Order matters: make the context current, apply one-time state, refresh the projection, then
	''' clear, begin text, draw scenes, end text (which overlays it) and swap. The design-mode
	''' return keeps GL out of the designer.
	''' </summary>
	Protected Overrides Sub OnPaint(e As PaintEventArgs)
		MyBase.OnPaint(e)
		If DesignMode Then
			Return
		End If
		MakeCurrent()
		Initialize()
		UpdateModelView()
		GL.Clear(ClearBufferMask.ColorBufferBit)
		GL.MatrixMode(OpenTK.Graphics.OpenGL.MatrixMode.Modelview)
		GL.LoadIdentity()
		' Runs even with no scenes, so text from an earlier frame is not uploaded again.
		_textRenderer.Begin()
		If _sceneData.Count > 0 Then
			PaintScenes()
		End If
		_textRenderer.[End]()
		SwapBuffers()
	End Sub

	Protected Overrides Sub OnSizeChanged(e As EventArgs)
		MyBase.OnSizeChanged(e)
		' The rebuild is deferred to OnPaint, where the GL context has been made current.
		_updateMatrix = True
		Invalidate()
	End Sub

#End Region

#Region "Private static methods"

	Private Shared Function CalculateCenterOfMass(rect As Rectangle) As Point
		' CInt rounds halves to even: Left 10 and Right 15 give 12.5, which becomes 12.
		Return New Point(CInt((rect.Left + rect.Right) / 2), CInt((rect.Top + rect.Bottom) / 2))
	End Function

	Private Shared Function IsExpressionOk(expression As NLExpression) As Boolean
		Return expression = NLExpression.Smile
	End Function

	Private Shared Function IsPropertySet(value As NLProperties, flag As NLProperties) As Boolean
		Return (value And flag) = flag
	End Function

	Private Shared Function IsConfidenceOk(confidence As Byte) As Boolean
		' Accepts only 1 to 100; a Byte cannot be negative, so the first test rejects just 0.
		Return Not (confidence <= 0 OrElse confidence > 100)
	End Function

	''' <summary>
	''' Joins with ", " every attribute whose confidence is 1 to 100: gender, age, the Smile
	''' expression only, glasses, mouth open, blink, dark glasses, and finally the single strongest
	''' emotion. Returns an empty string when nothing qualifies.
	''' </summary>
	Private Shared Function GetAttributesString(attributes As NLAttributes) As String
		Dim builder As New StringBuilder

		If SurveillanceViewGL.IsConfidenceOk(attributes.GenderConfidence) Then
			builder.Append(attributes.Gender.ToString())
		End If

		' Ages of 254 and above are left out.
		If attributes.Age < 254 Then
			If builder.Length > 0 Then
				builder.Append(", ")
			End If
			builder.AppendFormat("Age: {0}", attributes.Age)
		End If

		If SurveillanceViewGL.IsConfidenceOk(attributes.ExpressionConfidence) AndAlso SurveillanceViewGL.IsExpressionOk(attributes.Expression) Then
			If builder.Length > 0 Then
				builder.Append(", ")
			End If
			builder.Append(attributes.Expression.ToString())
		End If

		If SurveillanceViewGL.IsConfidenceOk(attributes.GlassesConfidence) AndAlso SurveillanceViewGL.IsPropertySet(attributes.Properties, NLProperties.Glasses) Then
			If builder.Length > 0 Then
				builder.Append(", ")
			End If
			builder.Append("Glasses")
		End If

		If SurveillanceViewGL.IsConfidenceOk(attributes.MouthOpenConfidence) AndAlso SurveillanceViewGL.IsPropertySet(attributes.Properties, NLProperties.MouthOpen) Then
			If builder.Length > 0 Then
				builder.Append(", ")
			End If
			builder.Append("Mouth Open")
		End If

		If SurveillanceViewGL.IsConfidenceOk(attributes.BlinkConfidence) AndAlso SurveillanceViewGL.IsPropertySet(attributes.Properties, NLProperties.Blink) Then
			If builder.Length > 0 Then
				builder.Append(", ")
			End If
			builder.Append("Blink")
		End If

		If SurveillanceViewGL.IsConfidenceOk(attributes.DarkGlassesConfidence) AndAlso SurveillanceViewGL.IsPropertySet(attributes.Properties, NLProperties.DarkGlasses) Then
			If builder.Length > 0 Then
				builder.Append(", ")
			End If
			builder.Append("Dark Glasses")
		End If

		' Strict > keeps the earlier emotion on a tie: Anger 60 and Happiness 60 yield Anger.
		' Because maxConfidence starts at 0, the first valid confidence always wins its test.
		Dim maxConfidence As Byte = 0
		Dim maxEmotion As String = Nothing
		Dim confidence As Byte

		confidence = attributes.EmotionAngerConfidence
		If IsConfidenceOk(confidence) AndAlso confidence > maxConfidence Then
			maxConfidence = confidence
			maxEmotion = "Anger"
		End If

		confidence = attributes.EmotionNeutralConfidence
		If IsConfidenceOk(confidence) AndAlso confidence > maxConfidence Then
			maxConfidence = confidence
			maxEmotion = "Neutral"
		End If

		confidence = attributes.EmotionDisgustConfidence
		If IsConfidenceOk(confidence) AndAlso confidence > maxConfidence Then
			maxConfidence = confidence
			maxEmotion = "Disgust"
		End If

		confidence = attributes.EmotionFearConfidence
		If IsConfidenceOk(confidence) AndAlso confidence > maxConfidence Then
			maxConfidence = confidence
			maxEmotion = "Fear"
		End If

		confidence = attributes.EmotionHappinessConfidence
		If IsConfidenceOk(confidence) AndAlso confidence > maxConfidence Then
			maxConfidence = confidence
			maxEmotion = "Happiness"
		End If

		confidence = attributes.EmotionSadnessConfidence
		If IsConfidenceOk(confidence) AndAlso confidence > maxConfidence Then
			maxConfidence = confidence
			maxEmotion = "Sadness"
		End If

		confidence = attributes.EmotionSurpriseConfidence
		If IsConfidenceOk(confidence) AndAlso confidence > maxConfidence Then
			maxConfidence = confidence
			maxEmotion = "Surprise"
		End If

		' maxEmotion stays Nothing when no emotion confidence is valid.
		If Not String.IsNullOrEmpty(maxEmotion) Then
			If builder.Length > 0 Then
				builder.Append(", ")
			End If
			builder.Append(maxEmotion)
		End If

		Return builder.ToString()
	End Function

#End Region

#Region "Private methods"

	''' <summary>
	''' For each scene: compute its cell and fit scale, fill the cell, apply one shared transform to
	''' GL and text, sync the texture with the image, draw the frame, draw overlays, then restore
	''' both transforms.
	''' </summary>
	Private Sub PaintScenes()
		For k As Integer = 0 To _sceneData.Count - 1
			Dim data As SceneData = _sceneData(k)
			Dim q As Rectangle = GetQuadrant(k, _sceneData.Count)
			Dim xscale As Double = 1.0
			Dim yscale As Double = 1.0
			' When the frame size or the control size is zero, scale stays 1, which avoids
			' dividing by zero.
			If (data.Width <> 0 AndAlso data.Height <> 0) AndAlso (Me.Width <> 0 AndAlso Me.Height <> 0) Then
				' Control size over frame size, divided by the number of cells across (integer
				' division). One scene in 800x600 with a 1280x480 frame gives xscale 0.625 and
				' yscale 1.25, so scale is 0.625.
				xscale = CDbl(Me.Width) / CDbl(data.Width) / (Me.Width \ q.Width)
				yscale = CDbl(Me.Height) / CDbl(data.Height) / (Me.Height \ q.Height)
			End If
			Dim scale As Double = Math.Min(xscale, yscale)

			' Centres the scaled frame in its cell. With the 0.625 example, the frame is 800x300,
			' so oy = (600 - 300) / 2 = 150 and ox = 0.
			Dim ox As Double = Math.Round((q.Width - data.Width * scale) / 2.0)
			Dim oy As Double = Math.Round((q.Height - data.Height * scale) / 2.0)

			GL.Color3(BackColor)
			GL.Rect(q.Left, q.Top, q.Right, q.Bottom)

			' GL and the text renderer receive the same translate and scale, so boxes and labels
			' use frame-pixel coordinates; both are popped at the end of the loop.
			GL.PushMatrix()
			GL.Translate(CDbl(q.X) + ox, CDbl(q.Y) + oy, 0)
			GL.Scale(scale, scale, 1)
			_textRenderer.PushMatrix()
			_textRenderer.Translate(CDbl(q.X) + ox, CDbl(q.Y) + oy)
			_textRenderer.Scale(scale, scale)

			' The frame was cleared by SetImage(index, Nothing), so its texture is released.
			If (data.Image Is Nothing) AndAlso (data.Texture <> 0) Then
				GL.DeleteTexture(data.Texture)
				data.Texture = 0
			End If

			If (data.Image IsNot Nothing) AndAlso (data.Texture = 0) Then
				data.Texture = CUInt(GL.GenTexture())
				GL.BindTexture(TextureTarget.Texture2D, data.Texture)
				GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMagFilter, CInt(TextureMinFilter.Linear))
				GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMinFilter, CInt(TextureMinFilter.Linear))
				' The block below converts the image and uploads it at its own size.
				data.UpdateTexture = True
			End If

			If (data.Texture <> 0) AndAlso data.UpdateTexture Then
				' Frames are converted to Rgb8U to match the Rgb upload. The converted copy
				' replaces data.Image, so later uploads of the same frame skip the conversion.
				If data.Image.PixelFormat <> NPixelFormat.Rgb8U Then
					Dim image As NImage = data.Image
					data.Image = NImages.RecolorImage(image, NPixelFormat.Rgb8U, Nothing, Nothing)
					image.Dispose()
				End If
				GL.BindTexture(TextureTarget.Texture2D, data.Texture)
				' The upload size comes from data.Width and data.Height, which SetViewSize took
				' from this image. The unpack alignment of 1 set in Initialize makes GL read rows
				' as packed 3-byte pixels.
				Using pixels As NBuffer = data.Image.GetPixels()
					GL.TexImage2D(TextureTarget.Texture2D, 0, PixelInternalFormat.Rgb8, data.Width, data.Height, 0, OpenTK.Graphics.OpenGL.PixelFormat.Rgb, PixelType.UnsignedByte, pixels.Ptr)
				End Using
				data.UpdateTexture = False
			End If

			If data.Texture <> 0 Then
				GL.Hint(HintTarget.PerspectiveCorrectionHint, HintMode.Fastest)
				GL.BindTexture(TextureTarget.Texture2D, data.Texture)
				GL.TexEnv(TextureEnvTarget.TextureEnv, TextureEnvParameter.TextureEnvMode, CInt(TextureEnvMode.Replace))
				GL.Begin(PrimitiveType.Quads)
				' Texture v = 0 maps to vertex y = 0, the top of the cell, so the image's first
				' row appears at the top.
				GL.TexCoord2(0, 0)
				GL.Vertex2(0, 0)
				GL.TexCoord2(0, 1)
				GL.Vertex2(0, data.Height)
				GL.TexCoord2(1, 1)
				GL.Vertex2(data.Width, data.Height)
				GL.TexCoord2(1, 0)
				GL.Vertex2(data.Width, 0)
				GL.[End]()
			End If
			GL.BindTexture(TextureTarget.Texture2D, 0)

			' Blending stays on only while overlays are drawn, so their faded alpha values take
			' effect.
			GL.Enable(EnableCap.Blend)
			PaintScene(data)
			data.Scene.CleanSceneInfo()
			GL.Disable(EnableCap.Blend)
			GL.PopMatrix()
			_textRenderer.PopMatrix()
		Next
	End Sub

	Private Sub PaintScene(data As SceneData)
		Dim scene As SceneInfo = data.Scene
		Dim isSourceStarted As Boolean = (data.SourceState = NMediaState.Started)

		For Each zoneInfo As ZoneRecord In scene.Zones
			zoneInfo.PaintZoneGL()
		Next

		Using font As New Font(Me.Font.FontFamily, 12, FontStyle.Bold)
			Using brush As New SolidBrush(If(isSourceStarted, Color.GreenYellow, Color.Red))
				If (isSourceStarted) Then
					Dim text As String = String.Empty

					Dim src As NSurveillanceSource = scene.Source

					If (scene.FramesInTime.Count > 0) Then
						' Both rates divide a frame count by FpsMeasureTime, real-time frames
						' first: 30 and 45 frames over a measure time of 3 read "10 / 15 fps".
						text = String.Format("{0:f0} / {1:f0} fps", scene.FramesInRealTime.Count / scene.FpsMeasureTime, scene.FramesInTime.Count / scene.FpsMeasureTime)
					End If

					' Motion-detection sources also show whether detection is tracking or still
					' adapting.
					If (src IsNot Nothing) AndAlso src.TrackingType = NSurveillanceTrackingType.MotionDetection Then
						If text <> String.Empty Then
							text = text & ", "
						End If

						If scene.IsMotionDetectionStarted Then
							text = text & "Tracking"
						Else
							text = text & "Adapting"
						End If
					End If

					_textRenderer.DrawString(text, font, brush, 5, 5)
				Else
					_textRenderer.DrawString("Stopped", font, brush, 5, 5)
				End If
			End Using
		End Using
		' Face subjects are passed on even after they disappear, and their boxes fade by age.
		' Motion subjects are skipped once they disappear, and other tracking types are never
		' drawn.
		For Each si As SubjectInfo In scene.Subjects.Values
			Dim t As NSurveillanceTrackingType = si.Type
			If t = NSurveillanceTrackingType.Faces Then
				PaintFacesSubject(data, si)
			ElseIf t = NSurveillanceTrackingType.MotionDetection AndAlso (Not si.Disappeared) Then
				PaintMotionDetectionSubject(data, si)
			End If
		Next
	End Sub

	Private Sub PaintSubjectTrackLine(scene As SceneInfo, col As Color, si As SubjectInfo)
		' Base opacity of the track line; it fades linearly once the subject has disappeared.
		Dim a As Integer = 171

		Dim lastTime As Date = scene.LastFrameTime
		If scene.DisplayTrackLine Then
			If si.Disappeared Then
				Dim d As TimeSpan = lastTime - si.TimeStamp
				' With DisplayTime 2000 and 500 ms elapsed, 171 × 1500/2000 = 128.25 becomes 128.
				' After DisplayTime has passed, the value is negative, clamps to 0 and no line is
				' drawn.
				a = CInt(Fix(a * ((scene.DisplayTime - d.TotalMilliseconds) / scene.DisplayTime)))
				a = Math.Max(0, Math.Min(255, a))
			End If

			If a > 0 Then
				Dim k As Integer = 0
				Dim tot As Integer = si.RectanglesInTime.Count
				Dim prev As New Point
				GL.LineWidth(1)
				GL.Begin(PrimitiveType.Lines)
				For Each tr As TrackedRectangle In si.RectanglesInTime
					If k > 0 Then
						' Opacity ramps along the list: with 4 rectangles and a = 171, the
						' segments for k = 1, 2, 3 get 42, 85 and 128, so later segments are more
						' opaque.
						Dim localAlpha As Integer = CInt(Fix(a * (CSng(k) / CSng(tot))))
						Dim alphaCol As Color = Color.FromArgb(localAlpha, col)
						Dim cur As Point = CalculateCenterOfMass(tr.Rectangle)
						GL.Color4(alphaCol)
						GL.Vertex2(prev.X, prev.Y)
						GL.Vertex2(cur.X, cur.Y)
						prev = cur
					Else
						prev = CalculateCenterOfMass(tr.Rectangle)
					End If
					k += 1
				Next
				GL.[End]()
			End If
		End If
	End Sub

	Private Sub PaintFacesSubject(data As SceneData, si As SubjectInfo)
		Dim scene As SceneInfo = data.Scene
		Dim alpha As Integer
		Dim selected As Boolean = (scene.Selected Is si)
		' The palette colour comes from UniqueId; a selected subject is drawn blue instead.
		Dim normalColor As Color = ColorTable(CInt(si.UniqueId Mod ColorTable.Length))
		Dim paintColor As Color = If(selected, Color.Blue, normalColor)

		If si.RectanglesInTime.Count > 0 Then
			Dim tr As TrackedRectangle = si.RectanglesInTime.Last()
			Dim d As TimeSpan = scene.LastFrameTime - tr.TimeStamp

			' Fades with the age of the newest rectangle: 255 at zero age and 0 at DisplayTime or
			' older. With DisplayTime 1000 and 250 ms elapsed, the result is 191.
			alpha = CInt(Fix(255 * ((scene.DisplayTime - d.TotalMilliseconds) / CSng(scene.DisplayTime))))
			alpha = Math.Max(0, Math.Min(255, alpha))

			' The box needs CurrentAttributes, while the label text comes from
			' LastDetailedAttributes.
			If (alpha > 0) AndAlso (si.CurrentAttributes IsNot Nothing) Then
				Dim r As Rectangle = tr.Rectangle
				paintColor = Color.FromArgb(alpha, paintColor)
				PaintRectangle(r, paintColor, paintColor.A, If(selected, 3, 2))

				Using font As New Font(Me.Font.FontFamily, 14.0F, FontStyle.Bold)
					Using brush As New SolidBrush(paintColor)
						Dim attributesString As String

						If si.LastDetailedAttributes IsNot Nothing Then
							attributesString = GetAttributesString(si.LastDetailedAttributes)
						Else
							attributesString = Nothing
						End If

						If Not String.IsNullOrEmpty(attributesString) Then
							Dim size As SizeF = _textRenderer.MeasureString(attributesString, font)
							' Centres the label horizontally over the box and places it 5 pixels
							' above the top edge.
							Dim x As Single = r.Left + r.Width / 2.0F - size.Width / 2.0F
							Dim y As Single = r.Top - size.Height - 5
							_textRenderer.DrawString(attributesString, font, brush, x, y)
						End If

						If Not String.IsNullOrEmpty(si.UserId) Then
							Dim size As SizeF = _textRenderer.MeasureString(si.UserId, font)
							Dim x As Single = r.Left + r.Width / 2.0F - size.Width / 2.0F
							Dim y As Single = r.Bottom + 5
							_textRenderer.DrawString(si.UserId, font, brush, x, y)
						End If
					End Using
				End Using
			End If
		End If

		' Called even when no box was drawn. PaintSubjectTrackLine replaces the colour's alpha, so
		' only its RGB matters here.
		PaintSubjectTrackLine(scene, paintColor, si)
	End Sub

	Private Sub PaintRectangle(rect As Rectangle, color As Color)
		PaintRectangle(rect, color, 255)
	End Sub

	Private Sub PaintRectangle(rect As Rectangle, color As Color, alpha As Byte)
		PaintRectangle(rect, color, alpha, 1)
	End Sub

	''' <summary>
	''' The alpha argument overrides color.A, and LineLoop closes the fourth side.
	''' </summary>
	Private Sub PaintRectangle(rect As Rectangle, color As Color, alpha As Byte, lineWidth As Integer)
		GL.LineWidth(lineWidth)
		GL.Color4(color.R, color.G, color.B, alpha)
		GL.Begin(PrimitiveType.LineLoop)
		GL.Vertex2(rect.Left, rect.Top)
		GL.Vertex2(rect.Right, rect.Top)
		GL.Vertex2(rect.Right, rect.Bottom)
		GL.Vertex2(rect.Left, rect.Bottom)
		GL.[End]()
	End Sub

	Private Sub PaintMotionDetectionSubject(data As SceneData, si As SubjectInfo)
		Dim scene As SceneInfo = data.Scene
		Dim selected As Boolean = (si Is scene.Selected)
		Dim insideZone As Boolean = (si.CurrentZones.Count <> 0)
		Dim normalColor As Color = ColorTable(CInt(si.UniqueId Mod ColorTable.Length))
		Dim paintColor As Color = If(selected, Color.Blue, normalColor)

		' Zone violations turn the subject red, but selection keeps it blue.
		If (Not si.ZoneViolationString Is Nothing) AndAlso Not selected Then
			paintColor = Color.Red
		End If

		If si.RectanglesInTime.Count > 0 Then
			Dim tr As TrackedRectangle = si.RectanglesInTime.Last()
			Dim d As TimeSpan = scene.LastFrameTime - tr.TimeStamp
			Dim alpha As Integer = CInt(Fix(255 * ((scene.DisplayTime - d.TotalMilliseconds) / CSng(scene.DisplayTime))))

			alpha = Math.Max(0, Math.Min(255, alpha))

			If alpha > 0 Then
				Dim r As Rectangle = tr.Rectangle
				' The outline is thicker while the subject is inside any zone.
				PaintRectangle(r, paintColor, CByte(alpha), If(insideZone, 2, 1))

				If Not String.IsNullOrEmpty(si.RecomendedObjectClass) Then
					Using font As New Font(Me.Font.FontFamily, 9.0F, FontStyle.Bold)
						Using brush As New SolidBrush(paintColor)
							Dim resultString As String = String.Format("{0}: {1}", si.RecomendedObjectClass, si.RecomendedObjectClassScore)
							_textRenderer.DrawString(resultString, font, brush, r.Left, r.Top - 14)
						End Using
					End Using
				End If

				If Not si.ZoneViolationString Is Nothing Then
					Using font As New Font(Me.Font.FontFamily, 10.0F, FontStyle.Bold)
						Using brush As New SolidBrush(paintColor)
							Dim y As Single = r.Bottom + 5
							Dim x As Single = (r.Left + r.Right) / 2.0F
							Dim size As SizeF = _textRenderer.MeasureString(si.ZoneViolationString, font)

							' Shifts x left by half the measured text width, using integer
							' halving, so the text is centred under the box.
							x -= CLng(size.Width) \ 2

							_textRenderer.DrawString(si.ZoneViolationString, font, brush, x, y)
						End Using
					End Using
				End If
			End If
		End If

		PaintSubjectTrackLine(scene, paintColor, si)
	End Sub

	''' <summary>
	''' Splits the control into cells. One scene uses the whole area and two sit side by side. With
	''' three, index 2 fills the top half and 0 and 1 split the bottom. With four, indices 2 and 3
	''' are on top and 0 and 1 at the bottom; 1 and 3 are on the right.
	''' </summary>
	Private Function GetQuadrant(index As Integer, total As Integer) As Rectangle
		If total > 4 Then
			Throw New ArgumentOutOfRangeException("total")
		End If

		Dim q As New Rectangle
		q.Width = Me.Width
		q.Height = Me.Height
		Dim wsep As Integer = SeparatorTargetSize
		Dim hsep As Integer = SeparatorTargetSize

		' The separator is widened so the remainder splits evenly: 800 - 5 = 795 is odd, so wsep
		' becomes 6 and the cells are 397 + 6 + 397 = 800 wide.
		If total >= 2 AndAlso ((q.Width - wsep) Mod 2 <> 0) Then
			wsep += 1
		End If

		If total > 2 AndAlso ((q.Height - hsep) Mod 2 <> 0) Then
			hsep += 1
		End If

		If total = 2 Then
			q.Width = CInt((q.Width - wsep) / 2.0)
			' In an 800x600 control with four scenes, this puts index 1 at (403, 303) in a 397x297
			' cell.
			If index = 1 Then q.X = q.Width + wsep
		ElseIf total = 3 Then
			q.Height = CInt((q.Height - hsep) / 2.0)
			If index <> 2 Then
				q.Width = CInt((q.Width - wsep) / 2.0)
				q.Y = q.Height + hsep
			End If
			If index = 1 Then q.X = q.Width + wsep
		ElseIf total = 4 Then
			q.Width = CInt((q.Width - wsep) / 2.0)
			q.Height = CInt((q.Height - hsep) / 2.0)
			If index = 1 OrElse index = 3 Then q.X = q.Width + wsep
			If index < 2 Then q.Y = q.Height + hsep
		End If

		Return q
	End Function

	Private Sub SetViewSize(data As SceneData, w As Integer, h As Integer)
		' Only a size change updates the fields; TextScale follows the width.
		If data.Width <> w OrElse data.Height <> h Then
			data.Width = w
			data.Height = h
			data.TextScale = CDbl(w) / 640.0
		End If
	End Sub

	''' <summary>
	''' Sets a pixel-space orthographic projection with y = 0 at the top, matching GDI+ coordinates.
	''' The text renderer is rebuilt because its bitmap and texture have a fixed size.
	''' </summary>
	Private Sub UpdateModelView()
		If _updateMatrix Then
			GL.Viewport(0, 0, Me.Width, Me.Height)
			GL.MatrixMode(MatrixMode.Projection)
			GL.LoadIdentity()
			GL.Ortho(0, Me.Width, Me.Height, 0, 1, -1)
			GL.MatrixMode(MatrixMode.Modelview)
			GL.LoadIdentity()
			If _textRenderer IsNot Nothing Then
				_textRenderer.Dispose()
			End If
			_textRenderer = New TextRenderer(Me.Width, Me.Height)
			_updateMatrix = False
		End If
	End Sub

	''' <summary>
	''' Sets one-time GL state. The blend function is configured here, but blending itself is
	''' enabled only around overlays and text.
	''' </summary>
	Private Sub Initialize()
		If Not _initDone Then
			_initDone = True
			GL.ClearColor(BackColor)
			GL.Enable(EnableCap.Texture2D)
			GL.BlendFunc(BlendingFactorSrc.SrcAlpha, BlendingFactorDest.OneMinusSrcAlpha)
			GL.PixelStore(PixelStoreParameter.UnpackAlignment, 1)
			GL.Disable(EnableCap.Blend)
		End If
	End Sub

	''' <summary>
	''' Only State changes matter. BeginInvoke queues the update onto the control's UI thread and
	''' needs a window handle, hence the IsHandleCreated check.
	''' </summary>
	Private Sub SourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
		If Me.IsHandleCreated AndAlso e.PropertyName = "State" Then
			BeginInvoke(CType(Sub(source As Object)
							  For Each data As SceneData In _sceneData
								  ' Sources are matched by reference, and only the first matching
								  ' scene is updated.
								  If data.Scene.Source Is source Then
									  data.SourceState = data.Scene.Source.State
									  Exit For
								  End If
							  Next
							  Invalidate()
						  End Sub, Action(Of Object)), sender)
		End If
	End Sub

#End Region

#Region "ISurveillanceView methods"

	''' <summary>
	''' Unsubscribes from the old sources and disposes the old entries, with their textures and
	''' images, before building the new list. A Nothing collection leaves the view empty.
	''' </summary>
	Public Sub SetScenes(scenes As SceneInfoCollection) Implements ISurveillanceView.SetScenes
		For Each item As SceneData In _sceneData
			If item.Scene IsNot Nothing AndAlso item.Scene.Source IsNot Nothing Then
				RemoveHandler item.Scene.Source.PropertyChanged, AddressOf SourcePropertyChanged
			End If
		Next
		For Each data As SceneData In _sceneData
			data.Dispose()
		Next
		_sceneData.Clear()
		If scenes IsNot Nothing Then
			For Each si As SceneInfo In scenes
				_sceneData.Add(New SceneData(si))
				If si IsNot Nothing AndAlso si.Source IsNot Nothing Then
					AddHandler si.Source.PropertyChanged, AddressOf SourcePropertyChanged
				End If
			Next
		End If
	End Sub

	Public Sub SetImage(index As Integer, image As NImage) Implements ISurveillanceView.SetImage
		' The index must exist in _sceneData, or the list lookup throws.
		Dim data As SceneData = _sceneData(index)
		Dim old As NImage = data.Image

		' The view takes ownership of image and disposes the frame it replaces.
		data.Image = image
		data.UpdateTexture = True

		If old IsNot Nothing Then
			old.Dispose()
		End If

		If image IsNot Nothing Then
			SetViewSize(data, CInt(image.Width), CInt(image.Height))
		Else
			' A cleared frame gets a 1x1 size, so no stale size remains; PaintScenes then deletes
			' the texture.
			SetViewSize(data, 1, 1)
		End If
		Invalidate()
	End Sub

#End Region

	''' <summary>
	''' Builds the palette from every KnownColor name containing neither "Blue" nor "Red", since
	''' those colours mark selection and zone violations. It keeps colours with brightness strictly
	''' between 0.3 and 0.9 and saturation above 0.5, in enum name order.
	''' </summary>
	Shared Sub New()
		ColorTable = [Enum].GetNames(GetType(KnownColor)) _
			.Where(Function(item) Not (item.Contains("Blue") OrElse item.Contains("Red"))) _
			.Select(Function(item) Color.FromName(item)) _
			.Where(Function(item) item.GetBrightness() > 0.3F AndAlso item.GetBrightness() < 0.9F AndAlso item.GetSaturation() > 0.5F) _
			.ToArray()
	End Sub
End Class
End Namespace
