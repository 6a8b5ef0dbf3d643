' Build release stages, from alpha 0 through beta, autobuild and prerelease to official 4.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("0D28ED74-6661-4B36-8D6F-80183EA0EA0E")>
Public Enum enuReleaseType
	ALPHARELEASE = 0
	BETARELEASE = 1
	AUTOBUILD = 2
	PRERELEASE = 3
	OFFICIALRELEASE = 4
End Enum
