' Names where symbols come from: a portfolio, a symbol list or one symbol.
Imports System.Runtime.InteropServices

<Guid("077AED70-BA0F-4F46-9F79-94E5DBF01EAE")> Public Enum enuSymbolSource
    enuPortfolio = 0
    enuSymbolList = 1
    enuSymbol = 2
End Enum
