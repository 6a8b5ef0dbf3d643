' Lists the simulation period choices, numbered upward from 0.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' A fixed GUID keeps this enum's COM identity stable.
''' </summary>
<Guid("7ACA1184-3693-4905-9987-073A89567F26")>
Public Enum enuSimulationPeriod
	enuBackTest = 0
	enuForwardTest
	enuBoth
	enuDateRange
End Enum
