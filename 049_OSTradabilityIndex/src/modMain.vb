' Holds project name constants for the tradability index library, visible within the assembly.
Option Explicit On
Option Strict ON

Module modMain

    '   Project constants.
	Friend Const PROJECT_NAME = "Tradability Index Library"
	Friend Const PROJECT_NAME_SHORT = "TradabilityIndex"
	Friend Const PROJECT_NAMESPACE = "OSTradabilityIndex"

End Module
