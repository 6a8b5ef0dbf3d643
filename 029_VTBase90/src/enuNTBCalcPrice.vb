''' <summary>
''' Price basis choices 1 to 3, with 0 invalid.
''' </summary>
<System.Runtime.InteropServices.Guid("3EC711D1-CB03-4433-A8E6-9C94D0D5A39C")> _
Public Enum enuNTBCalcPrice
    enuInvalid = 0
    enuClose = 1
    enuHighLow = 2
    enuOpenHighLowClose = 3

End Enum
