' Lets a caller plot a symbol, set one symbol's FL position to an order transaction value, or
' reset all FL positions.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices


<Guid("479D3C85-ADA3-498D-B9D9-AE45CACED8A8")>
Public Interface INSBrokerComm


#Region "Methods"

    Sub PlotSecurity(ByVal oSymbol As INSSymbol)

    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)

    Sub ResetAllPositionsInFL()


#End Region



End Interface
