' Holds one equity order as public fields with no behavior of its own. Every value is set and read
' directly by the calling code, and nothing here checks the fields or keeps them consistent with
' each other.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices


''' <summary>
''' The fixed Guid attribute gives the class a stable identity when it is exposed through COM
''' interop.
''' </summary>
<Guid("CD5C3CB8-27DD-4579-AAD6-1EAC622AE7ED")> Public Class CEquityOrder

    Public nTradeID As Integer

    Public sSymbol As String
    Public sBaseSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public nBaseSymbolType As enuSymbolType
    Public oTradeOnSymbolX As CSymbolX

    Public nLegID As Integer
    Public sStrategy As String
    Public nTradeplanOrderIndex As Integer
    Public nADV As Integer
    Public tBTStats As TSTATS
    Public dPriceFactor As Double
    Public dMargin As Double

    Public dDate As Date
    Public bLong As Boolean
    Public bNewPosition As Boolean
    Public bExit As Boolean

    Public fQuantity As Single
    Public fCommissions As Single

    Public fCurrentPrice As Single
    Public fUnderlyerPrice As Single
    Public fCurrentExchangeRate As Single

    Public fPreviousPrice As Single
    Public fPreviousExchangeRate As Single

    Public fInvestment As Single
    Public bCash As Boolean
    Public nUniqueStepID As Integer


End Class
