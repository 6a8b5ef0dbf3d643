Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Represents which level or priority
''' </summary>
<Guid("4F855C3E-1534-4cde-8Fa5-A030B9AB5463")> _
Public Enum enumNotifyPriority
    enuLowest
    enuMedium
    ''' <summary>
    ''' Numerically Highest1 (3) is above Highest2 (2), whatever the names suggest.
    ''' </summary>
    enuHighest2
    enuHighest1
End Enum
