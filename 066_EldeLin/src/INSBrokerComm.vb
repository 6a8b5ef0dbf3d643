' Declares a COM-visible contract to plot a security and to set or reset per-symbol positions in
' FL.
Imports System.Runtime.InteropServices

<Guid("381473C7-A979-430A-9339-A08341FA7644")> _
Public Interface INSBrokerComm
    Sub PlotSecurity(ByVal oSymbol As INSSymbol)
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)
    Sub ResetAllPositionsInFL()
End Interface
