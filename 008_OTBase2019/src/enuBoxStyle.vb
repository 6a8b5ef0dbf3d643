' Box drawing styles from none (0) through simple and X to both (3).
Imports System.Runtime.InteropServices

<Guid("AB0E4886-8E6E-4885-B1E1-7D2943352161")> _
Public Enum enuBoxStyle
    enuBoxStyleNone
    enuBoxStyleSimple
    enuBoxStyleX
    enuBoxStyleBoth
End Enum
