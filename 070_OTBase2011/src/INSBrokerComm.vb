' Declares callbacks to plot a security and to set or reset positions; SetPositionInFL keys a
' position by the symbol string alone.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("9D9036CB-3901-42B1-A081-C809D7A87BED")> _
Public Interface INSBrokerComm

    Sub PlotSecurity(ByVal oSymbol As INSSymbol)
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)
    Sub ResetAllPositionsInFL()
End Interface
