' Contract kinds numbered 0 to 5 in declaration order; 0 is the undefined kind.
Imports System.Runtime.InteropServices

<GuidAttribute("2A842A23-AC08-40F6-AA64-0C2628C902B8")>
Public Enum enuContractType
    enuUndefinedContractType
    enuU_S_Option
    enuEuropeanSPXOption
    enuU_S_Future
    enuE_Mini_Future
    enuF_OREX_Future
End Enum
