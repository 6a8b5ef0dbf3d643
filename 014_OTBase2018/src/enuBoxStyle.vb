' Lists four box styles, from none (0) through simple and X to both (3).
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("A1BD69DB-656D-4820-A583-EBAA08510FE8")> _
Public Enum enuBoxStyle
    enuBoxStyleNone
    enuBoxStyleSimple
    enuBoxStyleX
    enuBoxStyleBoth
End Enum
