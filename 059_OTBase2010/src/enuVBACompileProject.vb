' Selects which script group to compile, from all groups down to one category; zero marks an
' invalid choice.
Option Strict Off
Option Explicit On
<Runtime.InteropServices.Guid("CCC7CAE9-9343-48D0-8FA8-2B4D96CCD0DF")> _
Public Enum enuVBACompileProject
	enuCompileInvalid = 0
	enuCompileAll = 1
	enuCompileAllUserDefined = 2
	''' <summary>
	''' Unnumbered members count up from 2, so this is 3 and enuCompileSetups is 16.
	''' </summary>
	enuCompileAllUserDefinedGlobal
	enuCompileAllLists
	enuCompileAllStrategies
	enuCompileAllColorCharts
	enuCompileAllTradePlans
	enuCompileAllSetups
	enuCompileGlobal
	enuCompileOuterloop
	enuCompileUserDefined
	enuCompileLists
	enuCompileStrategies
	enuCompileColorCharts
	enuCompileTradePlans
	enuCompileSetups
End Enum
