Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' Lab Control gives access to OTBase's lab functions.
''' </summary>
<Guid("DD93A63D-BDF5-4574-8CD9-18E42B80FEFF")> Public Interface ILabControl
    Inherits IDisposable

    ''' <summary>
    ''' Starts a lab session
    ''' </summary>
    ''' <remarks>Everything from a previous session is wiped out.</remarks>
    Sub StartLabSession(ByVal dStartDate As Date, ByVal dStartingCapital As Double)

    ''' <summary>
    ''' Takes no start date or capital, unlike StartLabSession, whose remarks say a previous session
    ''' is wiped out.
    ''' </summary>
    Sub ContinueLabSession()

    Sub EndLabSession()

    ''' <summary>
    ''' StartGameSession's remarks refer to AdvanceBar, but it is declared here on the lab interface
    ''' and not on IGameControl.
    ''' </summary>
    Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

    ''' <summary>
    ''' Returns the client that is used to communicate with a brokerage.
    ''' </summary>
    ''' <remarks>
    ''' Generally one would use the default broker, which can be defined under the Brokerage module.
    ''' </remarks>
    ReadOnly Property Client() As IBrokerClient

End Interface
