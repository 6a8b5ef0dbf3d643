' Unit a position size is expressed in: dollars 0 or shares 1.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("F2C866A3-C9B1-4F94-BBD3-AD6147641D38")>
Public Enum enuPositionUnit
	enuDollars
	enuShares
End Enum
