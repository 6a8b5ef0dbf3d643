' Trade directions start at 1, so a zero value matches neither.
Imports System.Runtime.InteropServices

<Guid("795BD369-DC96-4800-A702-A79F98A94C3E")> _
Public Enum enuTradeDirection
    enuTradeDirectionUp = 1
    enuTradeDirectionDown = 2
End Enum
