' Lets broker code ask for a security to be plotted and set or reset the positions held in FL.
Option Strict On
Option Explicit On 

Imports System
Imports System.Runtime.InteropServices

<Guid("D4A5153F-EDEB-42CD-868D-DBDF3E7B7505")> Public Interface INSBrokerComm
    Sub PlotSecurity(ByVal oSymbol As INSSymbol)
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)
    Sub ResetAllPositionsInFL()
End Interface
