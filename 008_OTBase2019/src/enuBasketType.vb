' Basket weighting, equal (1) or individual (2); 0 is not a member.
Imports System.Runtime.InteropServices

<Guid("3E873B02-5B43-4726-BBEC-DEE840A7E22C")> _
Public Enum enuBasketType
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual = 2
End Enum
