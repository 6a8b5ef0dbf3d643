' Price target method: Fibonacci 0, Tirone 1, Fibonacci extensions 2, or custom 3.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("611DD7B1-0D78-4D05-96CE-89D1200C28B2")>
Public Enum enuTargetMethod
	enuTargetFibonacci
	enuTargetTirone
	enuTargeFibExtensions
	enuTargetCustom
End Enum
