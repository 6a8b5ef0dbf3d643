' Unit a price distance is measured in: none, ATR, percent, points or pip, numbered 0 to 4.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("7F8DE2ED-3789-45C3-9C5E-B1BD8A921963")>
Public Enum enuPriceUnit
	enuPriceUnitNone
	enuPriceUnitATR
	enuPriceUnitPercent
	enuPriceUnitPoints
	enuPriceUnitPip
End Enum
