Namespace Code
	''' <summary>
	''' Who may be in a zone or cross it, and in which direction.
	''' </summary>
	Public Enum ZoneAccess
		AnyOne
		NoOne
		AllowCrossForward
		AllowCrossBackwards
	End Enum
End Namespace
