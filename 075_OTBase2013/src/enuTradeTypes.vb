''' <summary>
''' Trade side flags: Shorts 1 and Longs 2 Or together into Both, 3.
''' </summary>
<System.Runtime.InteropServices.Guid("ECD6364D-2F57-49BE-A38F-1397B64093CD")> _
Public Enum enuTradeTypes
    enuShorts = 1
    enuLongs = 2
    enuBoth = (enuShorts Or enuLongs)
End Enum
