' Text format bit flags combined with Or; Left and Top are 0, and compound members are sums of the
' single bits.
Option Explicit On

<System.Runtime.InteropServices.Guid("5DFF30FA-E242-4AD1-BFB0-7D498D10986C")> _
Public Enum enuTextFormat

    enuTextFormatLeftTop = 0
    enuTextFormatLeftBottom = &H8
    enuTextFormatLeft = 0
    enuTextFormatTop = 0
    enuTextFormatRightTop = &H2
    ''' <summary>
    ''' RightBottom &amp;HA is Right &amp;H2 Or Bottom &amp;H8.
    ''' </summary>
    enuTextFormatRightBottom = &HA
    enuTextFormatRight = &H2
    enuTextFormatBottom = &H8
    enuTextFormatHCenter = &H1
    enuTextFormatVCenter = &H4
    ''' <summary>
    ''' Center &amp;H5 is HCenter &amp;H1 Or VCenter &amp;H4.
    ''' </summary>
    enuTextFormatCenter = &H5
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
