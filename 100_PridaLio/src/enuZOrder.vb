Imports System.Runtime.InteropServices

''' <summary>
''' Stacking layer from back (0) to the front-most layer (3).
''' </summary>
<Guid("613141C7-77EC-49F1-8D87-7A76732E0967")> Public Enum enuZOrder
    enuZOrderBack = 0
    enuZOrderMiddle = 1
    enuZOrderFront = 2
    enuZOrderFrontFront = 3
End Enum
