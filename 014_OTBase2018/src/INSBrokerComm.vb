' Callbacks to plot a symbol, set one symbol's position in FL, or reset all.
Imports System.Runtime.InteropServices

<Guid("0C59951A-C237-4CA5-AF92-1F352B955997")> _
Public Interface INSBrokerComm

    Sub PlotSecurity(ByVal oSymbol As INSSymbol)
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)
    Sub ResetAllPositionsInFL()

End Interface
