' Text layout options held as bit flags that are combined with Or; each value equals the Win32
' DrawText format flag of the same name.
Option Strict Off
Option Explicit On
<Runtime.InteropServices.Guid("60CBC4C5-792B-4796-9FAB-E8DBE8104DD5")> _
Public Enum enuTextFormat
	''' <summary>
	''' Left and top are zero, so they are the default and adding them with Or changes nothing.
	''' </summary>
	enuTextFormatLeftTop = 0
	enuTextFormatLeftBottom = &H8
	enuTextFormatLeft = enuTextFormatLeftTop
	enuTextFormatTop = enuTextFormatLeftTop
	enuTextFormatRightTop = &H2
	''' <summary>
	''' &amp;HA is right (&amp;H2) Or bottom (&amp;H8).
	''' </summary>
	enuTextFormatRightBottom = &HA
	enuTextFormatRight = &H2
	enuTextFormatBottom = &H8
	enuTextFormatHCenter = &H1
	enuTextFormatVCenter = &H4
	''' <summary>
	''' This evaluates to &amp;H5.
	''' </summary>
	enuTextFormatCenter = enuTextFormatHCenter Or enuTextFormatVCenter
	enuTextFormatWordBreak = &H10
	enuTextFormatSingleLine = &H20
	enuTextFormatExpandTabs = &H40
	enuTextFormatTabStop = &H80
	enuTextFormatNoClip = &H100
	enuTextFormatExternalLeading = &H200
	enuTextFormatCalcRect = &H400
	enuTextFormatNoPrefix = &H800
	enuTextFormatPathEllipsis = &H4000
	enuTextFormatEndEllipsis = &H8000
	enuTextFormatWordEllipsis = &H40000
End Enum
