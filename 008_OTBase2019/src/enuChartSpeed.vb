Imports System.Runtime.InteropServices

''' <summary>
''' Chart's speed
''' </summary>
<Guid("AB2200E7-CFD0-4F78-A2C0-7998BC3F1B96")> _
Public Enum enuChartSpeed
    ''' <summary>
    ''' analyze chart signals from the first record to the last all the time
    ''' </summary>
    enuAnalyzeEntireChart = 1

    ''' <summary>
    ''' analyze chart signals only from the record at the focus line to the last
    ''' </summary>
    enuVoteLineOnly = 2

    ''' <summary>
    ''' analyze chart signals only from the record at the focus line to the last,
    ''' but keep a buffer that permits to vote fast
    ''' </summary>
    enuCacheSignals = 3

    ''' <summary>
    ''' analyze only the stuff needed to plot on the "focus list" chart.
    ''' </summary>
    enuFocusListSignalOnly = 4
End Enum
