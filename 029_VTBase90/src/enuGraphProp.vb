''' <summary>
''' Graph property ids as offsets from -9999, running from -9999 to -9992, so they stay apart from
''' the non-negative ids of the other property enums.
''' </summary>
<System.Runtime.InteropServices.Guid("E535FECF-8982-4B6A-AF97-B9ED42F1FD9F")> _
Public Enum enuGraphProp
    ' static graph props
    enuGraphPropChartZone = -9999
    enuGraphPropDataPeriod = enuGraphPropChartZone + 1
    enuGraphPropDataCompression = enuGraphPropChartZone + 2

    ''' <summary>
    ''' The offsets continue past the blank line; this member, -9996, is a property id, not the
    ''' enuGraphType enum.
    ''' </summary>
    enuGraphType = enuGraphPropChartZone + 3
    enuGraphActive = enuGraphPropChartZone + 4
    enuGraphPoints = enuGraphPropChartZone + 5
    enuGraphTPExchange = enuGraphPropChartZone + 6
    enuGraphPropShowAcrossAllTimeframes = enuGraphPropChartZone + 7
End Enum
