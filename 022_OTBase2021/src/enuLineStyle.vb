Imports System.Runtime.InteropServices

''' <summary>
''' Used to categorize the PropertyGrid content.
''' </summary>
''' <remarks>
''' The ranges should follow the One-two rule. Hex numbers will help us achieve this goal.
''' 0X10, 0X20, 0X40, 0X80 should be ok.
''' </remarks>
<GuidAttribute("AE845E06-D17C-4AB5-B706-27C086E62952")>
Public Enum enuLineStyle
    ' Constants used by the PSGetDisplayData 
    enuLineStyleFirst = &H0
    ''' <summary>
    ''' Solid shares 0 with enuLineStyleFirst and DashDotDot shares 4 with enuLineStyleLast, so
    ''' a First-to-Last loop visits five styles. A new style needs enuLineStyleLast moved.
    ''' </summary>
    enuLineStyleSolid = &H0
    enuLineStyleDash = &H1
    enuLineStyleDot = &H2
    enuLineStyleDashDot = &H3
    enuLineStyleDashDotDot = &H4
    enuLineStyleLast = &H4
End Enum
