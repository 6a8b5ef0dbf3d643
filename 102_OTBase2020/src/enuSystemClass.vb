' System categories numbered 0 to 4: oscillator, moving average, trend, pattern and divergence.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("0B0E8968-533F-41CB-AFC0-A57F0C753207")>
Public Enum enuSystemClass
	enuSystemClassOscillator
	enuSystemClassMovingAverage
	enuSystemClassTrend
	enuSystemClassPattern
	enuSystemClassDivergence
End Enum
