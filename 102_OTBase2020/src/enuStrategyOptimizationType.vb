' Strategy optimization filter: any 0, non-optimized 1, or optimized 2.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("483BCFBB-228C-4000-B6BB-590BAC38D989")>
Public Enum enuStrategyOptimizationType
	enuAny
	enuNonOptimized
	enuOptimized
End Enum
