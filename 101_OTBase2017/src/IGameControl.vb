Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Inherits IDisposable, so a Using block or an explicit Dispose call releases the session object.
''' </summary>
<Guid("5BFD97C0-1983-4D77-8222-28016D2D2CED")> Public Interface IGameControl : Inherits IDisposable
    ''' <param name="dGameDate">passes the previously saved game session tracking date and time into this function call before running composite files</param>
    ''' <param name="dStartingCapital">used for initial startup</param>
    ''' <remarks>The delegate procedure is assigned a call back reference
    '''   to allow the user interface to be aware when the game act object
    '''   changes the qYear and nMonthEnum date properties; especially when the user
    '''   interface is working with the analysis components run the object vars.</remarks>
    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)

    ''' called when quitting game and when user does not select continue button for preview mode.
    Sub EndGameSession()
    ''' <summary>
    ''' Money is Double, a binary type: 0.1 + 0.2 gives 0.30000000000000004, so round to cents or
    ''' compare with a tolerance.
    ''' </summary>
    Sub MakeDeposit(ByVal dDeposit As Double)

    ''' <summary>
    ''' All five values come back ByRef. Pass variables to receive them, since an expression
    ''' argument gets a temporary copy that is discarded.
    ''' </summary>
    Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double)

    ''' HACK: Here is a rather errorneuos implementation used to solve a problem substitution.
    '''   When an order executes, the trade plan object substitutes itself to the game
    ''' act object which has been already started during end results reporting.
    '''  It is during statistical reporting that the OrderExecuted event fires after 
    '''  selective execution (if the user does not chose to unbatch the order instead
    '''  of selective execution) and we find our selves in the circumstance of 
    '''  executing a full TradePlan.Execute() stack with order transactions executed
    '''  without mathing trade plan in the trade plan list object of the game act. 
    '''  This function reverse substitutes itself to the reference positon that existed
    '''  just before the selective context was created with IOTActSelectionContext.
    ''' Should put a wrapper class somewhere to check for the running state of either
    '''  the selective contch before it sets the trade plan object with the original.
    '''  In order for this to work, we must make sure that both the trade plan is installed
    '''  and the original trade plan installed do exist in the new trade plan list object.
    '''  In this case, the original trade plan object is misssing.</summary>
    Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

    Property AutoTPExecution() As Boolean
    ''' <summary>
    ''' Single holds whole quantities exactly only up to 2^24, that is 16,777,216.
    ''' </summary>
    Property DefaultQuantity() As Single


    ''' This function encaptures the GameModeAccountName variable for use to find
    '''   the account name dynamically either during game mode or real time broker mode
    ''' Account name used in Game Mode and Backtesing. For Game mode, the user may create
    '''   multiple game mode sessions each one attached to a unique name. By default, the
    '''   name is "Game Mode". For backtesting, it is always "BackTesting".
    ReadOnly Property GameModeAccountName() As String


    ''' Retrieves the current client and the class and all derived classes behind it in the hierarchy
    ReadOnly Property Client() As IBrokerClient
End Interface
