' Values are numbered from 1, so an unset value of 0 is neither basket type.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("C54FFDEA-32F9-48D0-A354-5E1A147C29E9")> _
Public Enum enuBasketType
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual = 2
End Enum
