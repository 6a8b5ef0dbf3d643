' Callback contract that lets a broker component plot a security and set or reset recorded
' positions.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("8634BC08-9964-4567-8C40-8D600DA979B2")> _
Public Interface INSBrokerComm
    Sub PlotSecurity(ByVal oSymbol As INSSymbol)
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)
    Sub ResetAllPositionsInFL()
End Interface
