Imports System.Runtime.InteropServices

''' <summary>
''' These ListRun Options signify the current list and also for all Watchlists in a given profile in a batch process
''' </summary>

<GuidAttribute("1EFDA0E8-4885-4889-AFAB-06E1D45A554E")>
Public Enum enuListRunOptions
    ''' <summary>
    ''' Single bits, so both options together are 3; there is no zero member.
    ''' </summary>
    enuCurrentList = &H1
    enuAllListsInProfile = &H2
End Enum

''' <summary>
''' Explicit 0 to 12 in a Short. enuGraphPoints here is 12, while enuGraphProp.enuGraphPoints is
''' -9994.
''' </summary>
<GuidAttribute("2575E597-57B8-4474-A1DD-C82CD6E3C15B")>
Public Enum enuOutRangeProp As Short
    enuLinePropStyle = 0
    enuLinePropWidth = 1
    enuLinePropColor = 2
    enuLinePropDate1 = 3
    enuLinePropDate2 = 4
    enuLinePropPrice1 = 5
    enuLinePropPrice2 = 6
    enuLinePropPriceR1 = 7
    enuLinePropPriceR2 = 8
    enuLinePropTag = 9
    enuLinePropAlert = 10
    enuLinePropAlertEnabled = 11
    enuGraphPoints = 12
End Enum
