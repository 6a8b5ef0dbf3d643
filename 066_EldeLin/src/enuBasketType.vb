' Basket weighting, equal or individual. Members start at 1, so zero is unnamed.
Imports System.Runtime.InteropServices

<Guid("31DDCA49-FDE4-499A-9195-BF4EA69FDBF2")> _
Public Enum enuBasketType As Integer
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual = 2
End Enum
