' Lets brokerage code plot a security and set or reset per-symbol positions through one interface.
Imports System.Runtime.InteropServices

<Guid("08FBC588-9D53-4131-92DF-83FF5343AD3D")> _
Public Interface INSBrokerComm
    Sub PlotSecurity(ByVal oSymbol As INSSymbol)
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)
    Sub ResetAllPositionsInFL()

End Interface
