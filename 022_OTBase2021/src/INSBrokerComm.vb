Imports System.Runtime.InteropServices

' This interface defines the methods that the broker dialog (executing in the same
' process as the broker client) implements so that the broker client can send it
' commands.
'


<GuidAttribute("04CEA19C-34C1-4103-A330-CC3D6AFF8FA0")> _
Public Interface INSBrokerComm

    ' Method to call the OneTick chart page to plot the current Symbol
    Sub PlotSecurity(ByVal oSymbol As INSSymbol)

    ' Method to turn on checkmarks in the Favorites List
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)

    ' Method to reset all checkmarks in the favoite list
    ' used when a Profile is switched, or a broker is removed
    ' or a broker is changed to off-line
    Sub ResetAllPositionsInFL()


End Interface
