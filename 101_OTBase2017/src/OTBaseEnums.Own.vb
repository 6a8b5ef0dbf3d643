Option Explicit On 
' The types of OTBaseEnums.vb that EldeLin does not hold. The rest of OTBaseEnums.vb is EldeLin's copy and stays out of this build.

'
'Identifies certain time frame options
'
<System.Runtime.InteropServices.GuidAttribute("C6E39DD6-9E1F-11D4-8E42-5254AB1C5407")> Public Enum enuTimeframeType
    ''' <summary>
    ''' Zero is Invalid, so an unassigned value reads as Invalid.
    ''' </summary>
    enuInvalid = 0
    enuActiveTimeframe = 1
    enuEndTimeframe = 2
    enuStartTimeFrame = 3
End Enum
