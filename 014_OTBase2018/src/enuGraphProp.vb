''' <summary>
''' Values are consecutive negative numbers, from -9999 (enuGraphPropChartZone) to -9992
''' (enuGraphPropShowAcrossAllTimeframes). The member enuGraphType shares its name with the
''' enuGraphType enum, so code outside must write enuGraphProp.enuGraphType to get the property id
''' -9996. enuGraphPoints here is -9994, while enuOutRangeProp.enuGraphPoints is 12.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("F0BA3E1A-165F-493D-A612-97037BA02660")> _
Public Enum enuGraphProp

    ''' <summary>
    ''' "GraphPropChartZone" - Gets/Sets if this drawing should be drawn on the price zone or the volume zone.
    ''' </summary>
    ''' <remarks>Returns the Chart Zone.  CommonTypes.enuPCDChartZone</remarks>
    enuGraphPropChartZone = -9999

    ''' <summary>
    ''' "GraphPropDataPeriod" - Gets/Sets the Data Period that this drawing applies to.
    ''' </summary>
    ''' <remarks>Returns the Data Period.  CommonTypes.enuTimeFrame</remarks>
    enuGraphPropDataPeriod = -9998

    ''' <summary>
    ''' "GraphPropDataCompression" - Gets/Sets the Data Compression that this drawing applies to.
    ''' </summary>
    ''' <remarks>Returns the Data Compression.  CommonTypes.enuTimeFrame</remarks>
    enuGraphPropDataCompression = -9997

    ''' <summary>
    ''' "GraphPropType" - Gets the Drawing type.
    ''' </summary>
    ''' <remarks>Returns the Drawing Type.  CommonTypes.enuGraphType</remarks>
    enuGraphType = -9996

    ''' <summary>
    ''' "GraphPropActive" - Gets/Sets if the drawing is active or expired.
    ''' </summary>
    ''' <remarks>Returns Boolean.  Note that all drawings are active by default.  A setting of False
    ''' deactivates the drawing, and in addition, causes the ColorExpired Color (if not -1 and if this is
    ''' a line-type drawing) to become the foreground color, thus providing a distinct visual difference on
    ''' the screen.
    ''' </remarks>
    enuGraphActive = -9995

    ''' <summary>
    ''' "GraphPoints" - Gets/Sets the collection of points.
    ''' </summary>
    ''' <remarks>Returns a GraphPoints Collection.  Note that key * OrdNum of each point must be unique, e.g.,
    ''' you cannot have two points having the same key or the same OrdNum.  The first point is numbered 1 (one).</remarks>
    enuGraphPoints = -9994

    ''' <summary>
    ''' "GraphPropTPExchange" - Gets/Sets the new exchange.
    ''' </summary>
    ''' <remarks>Returns the Exchange.  CommonTypes.enuExchanges.
    ''' </remarks>
    enuGraphTPExchange = -9993

    ''' <summary>
    ''' Flag indicating if the drawing show be shared across all timeframes.  That
    ''' is, only one instance of the drawing exists in the collection for all
    ''' timeframes and compressions.  Any changes to the drawing are visible across
    ''' any data point in the collection.
    ''' </summary>
    ''' <remarks>Returns Boolean</remarks>
    enuGraphPropShowAcrossAllTimeframes = -9992
End Enum
