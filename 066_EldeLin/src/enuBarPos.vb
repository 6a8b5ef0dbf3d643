Imports System.Runtime.InteropServices

''' <summary>
''' An unset field reads as 0, which is enuBarPosLeft.
''' </summary>
<Guid("B92D77CB-5BDC-4CCF-A3E2-0E373F319E47")> _
Public Enum enuBarPos As Integer
    enuBarPosLeft = 0
    enuBarPosMiddle = 1 'barpos is at the middle of the bar
    enuBarPosRight = 2 'barpos is at the close of the bar
End Enum
