Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' These notes use a single quote rather than three, so they do not appear in generated XML
''' documentation.
''' </summary>
<Guid("358C96BC-7064-4B43-8A32-9F8CBAF43460")> Public Interface INSBrokerComm
    'It is used to plot the security or option on the Graph(s).
    Sub PlotSecurity(ByVal oSymbol As INSSymbol)

    'It is used to set the position in Chart's Fulcrum List object for the particular symbol.
    '   It is used for displaying .
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)

    'It is used to clear all the flag positions in the Chart's Fulcrum List object.
    '   This is again used for displaying Position in the Chart's Fulcrum List object.
    Sub ResetAllPositionsInFL()
End Interface
