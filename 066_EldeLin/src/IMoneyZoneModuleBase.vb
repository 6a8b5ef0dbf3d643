' Declares a COM-visible module contract. Initialize takes a parent handle and a settings-load
' flag, and ShowUI and Analyze each identify an instrument by symbol, country, exchange and symbol
' type.
Imports System.Runtime.InteropServices

<Guid("73254FE8-3D0B-4289-8BEC-DC207B974093")> _
Public Interface IMoneyZoneModuleBase
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)

    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Sub Dispose()

    Sub Analyze(ByVal sSymbol As String, _
            ByVal sCountry As String, _
            ByVal sExchange As String, _
            ByVal nSymbolType As enuSymbolType, _
            ByVal bReloadData As Boolean)

End Interface
