' Broker-side callbacks to plot a security and to set or reset per-symbol positions in FL.
Imports System.Runtime.InteropServices

<GuidAttribute("91912D9B-D2C6-450E-A8D5-1050F13BA94E")> _
Public Interface INSBrokerComm

#Region "Methods"

    Sub PlotSecurity(ByVal oSymbol As INSSymbol)
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)
    Sub ResetAllPositionsInFL()

#End Region

End Interface
