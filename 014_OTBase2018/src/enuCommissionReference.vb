' Charges commission per share or contract (1) or per trade (2).
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("8A632CCF-709A-46AD-8F86-52F72C1549D5")> _
Public Enum enuCommissionReference
    enuShareContract = 1
    enuTrade = 2
End Enum
