' Selects which date a symbol-pair ratio is taken at, coded 0 to 3.
Option Strict Off
Option Explicit On

Public Enum enuPairRatioDateType
	BacketestEnd = 0
	FloatDate = 1
	Current = 2
	Dynamic = 3
End Enum
