' Lets broker code plot a security, set one symbol's position in FL, or reset all of them.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("D30E55E7-FCCA-456C-879D-0D5499CB3992")> _
Public Interface INSBrokerComm
    Sub PlotSecurity(ByVal oSymbol As INSSymbol)
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)
    Sub ResetAllPositionsInFL()
End Interface
