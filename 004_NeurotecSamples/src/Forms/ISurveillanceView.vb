Imports Neurotec.Images
Imports Neurotec.Samples.Code

Namespace Forms
	''' <summary>
	''' A view of the scenes, one a source: the GDI+ and the OpenGL views.
	''' </summary>
	Public Interface ISurveillanceView
		Sub SetScenes(ByVal scenes As SceneInfoCollection)
		Sub SetImage(ByVal index As Integer, ByVal image As NImage)
	End Interface
End Namespace
