''' <summary>
''' Declares game-session control. StartGameSession takes a date, starting capital, quantity and
''' auto-execution flag, and EndGameSession takes no arguments. GetAccountValues fills five ByRef
''' Doubles. The display methods have no arguments except ShowEndResults, which takes the four-part
''' symbol key. The interface inherits IDisposable and exposes its IBrokerClient through Client.
''' </summary>
<System.Runtime.InteropServices.Guid("E235C2C1-92EB-4A7A-BE5E-109AF58A332F")> _
Public Interface IGameControl
    Inherits IDisposable

    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)
    Sub EndGameSession()
    Sub MakeDeposit(ByVal dDeposit As Double)
    Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double)
    Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()
    Property AutoTPExecution() As Boolean
    Property DefaultQuantity() As Single
    ReadOnly Property GameModeAccountName() As String
    ReadOnly Property Client() As IBrokerClient
End Interface
