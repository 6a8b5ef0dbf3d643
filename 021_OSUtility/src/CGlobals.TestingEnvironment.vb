' Gives CGlobals a private four-value enumeration, usable only inside the class.
Partial Public Class CGlobals

	Private Enum enuTestingEnvironment
		''' <summary>
		''' This first member is 0, so an unset variable of this type holds it.
		''' </summary>
		enuTestingEnvironmentDefault
		enuTestingEnvironmentLab
		enuTestingEnvironmentGame
		enuTestingEnvironmentTestProfile
	End Enum

End Class
