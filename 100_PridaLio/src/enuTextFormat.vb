' Text layout bit flags combined with Or. LeftTop, Left and Top are all 0, so they add no bits and
' act as the default.
Imports System.Runtime.InteropServices

<Guid("84B0F448-2EB8-43CA-BC66-DB8E814E9C53")> Public Enum enuTextFormat
    enuTextFormatLeftTop = &H0
    enuTextFormatLeftBottom = &H8
    enuTextFormatLeft = &H0
    enuTextFormatTop = &H0
    enuTextFormatRightTop = &H2
    ''' <summary>
    ''' Compound values are unions of single flags: RightBottom &amp;HA is Right &amp;H2 Or Bottom
    ''' &amp;H8.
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
