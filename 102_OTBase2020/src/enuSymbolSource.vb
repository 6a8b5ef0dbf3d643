' Where symbols come from: portfolio 0, symbol list 1, or a single symbol 2.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("8D4BA227-0CA0-47FE-B5E7-C7A9F0DB47DA")>
Public Enum enuSymbolSource
	enuPortfolio = 0
	enuSymbolList = 1
	enuSymbol = 2
End Enum
