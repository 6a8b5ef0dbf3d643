' Values start at 1, so a default value of 0 matches no named filter.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("5346F01F-6150-4867-9984-4A57313749F6")> _
Public Enum enuBadTicksFilter
    enuNone = 1
    enuDefault = 2
    enuVT7 = 3
    enuOT2008 = 4
End Enum
