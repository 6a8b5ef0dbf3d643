' Declares a COM-visible description of a bar period: periodicity and compression, a base
' periodicity and compression, flags for intraday, time-based and calculated periods, and a
' parameter string. The description texts come in plain and TL pairs at three lengths, and
' NumBarsToLoad is the only other writable member.
#If COMPILED Then
	Imports OTInterfaces2015
#End If

Imports System
Imports System.Runtime.InteropServices

''' <EXCLUDE />
<Guid("02355FD1-25A3-4C70-BCB5-C5C373557183")> _
Public Interface IPeriod
	ReadOnly Property Periodicity() As enuPeriodicity
	ReadOnly Property Compression() As Short
	ReadOnly Property BasePeriodicity() As enuPeriodicity
	ReadOnly Property BaseCompression() As Short
	ReadOnly Property Intraday() As Boolean
	ReadOnly Property TimeBased() As Boolean
	ReadOnly Property Calculated() As Boolean
	ReadOnly Property Parameters() As String
	Property Description() As String
	Property DescriptionTL() As String
	Property ShortDescription() As String
	Property ShortDescriptionTL() As String
	Property XShortDescription() As String
	Property XShortDescriptionTL() As String
	Property NumBarsToLoad() As Integer
End Interface
