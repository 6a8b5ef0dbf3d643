Imports System.Runtime.InteropServices

'this is used to define what the source of populating the symbols
'list to run will be.  it can be from my list, from the whole
'database, or from portfolios.  it can also be refined to use only
'ranges defined in ranges.ini
<Guid("6574EAAA-D6EF-43D1-85DD-09A8E23B2582")> Public Enum enuSymbolSource
  ''' <summary>
  ''' enuPortfolio is 0; enuSymbolList and enuSymbol follow implicitly as 1 and 2.
  ''' </summary>
  enuPortfolio = 0
  enuSymbolList
  enuSymbol
End Enum
