Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Inherits IDisposable, so the manager can be released with a Using block or an explicit Dispose
''' call.
''' </summary>
<Guid("F684051E-3845-4545-BB4B-27A757907E35")> Public Interface IFulcrumManager : Inherits System.IDisposable

    ''' Used by the Online Broker to determine if a trade plan is allowed to be plotted and traded 
    '''   on a Fulcrum. There is one Fulcrum per symbol even if many trade plans are open. The 
    '''   TradePlan may be stopped but the fulcrum stays active. This method indicates whether a
    '''   Fulcrum exists in either this state.
    Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' Adds a fulcrum to the manager
    ''' <param name="oGraph"> Chart to add actual or auto fulcrum to. </param>
    ''' <param name="oSymbol"> Symbol to add actual or auto fulcrum to. </param>
    ''' <remarks>When user creates a fulcrum on the active symbol, the object was not created when the symbol
    ''' has gone through through resymbolize process. We do not want to add this to the base oSymbol but rather
    ''' to the newly created parent object. </remarks>
    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)
    Sub BringEditorToFront()

    ''' Call the fulcrum manager's UpdateFulcrum() method when
    '''   - price moves by increment (Dependent on whether notification emmitted by data manager or not)
    '''   - when fulcrum is initially added (coded above)
    '''   - when fulcrum's properties have been updated by the user (within fulcrum editor)
    '''   - when screen is resized on a synched time domain chart
    ''' <returns>returns TRUE if the Fulcrum is tradable and FALSE otherwise</returns>
    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean
    ''' <summary>
    ''' oFulcrum, oTemplate, nEntryType and both position strings are ByRef, so the editor may
    ''' replace them; read them after the call rather than keeping earlier references. The delegate
    ''' type comes from CStrategyBlockBase.
    ''' </summary>
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
    Function InitializeFulcrum() As IFulcrum

    ''' This function determines whether the fulcrum is active or not. If it is active,
    '''   the determine if price action fires the order.
    '''   The --  Step 1  -- determines whether or not the Fulcrum is Active per enuFulcrumState.
    '''   The --  Step 2  -- determine if price action armes the Fulcrum.
    '''   The --  Step 3  -- determines if price action fires order, it then notifies 
    '''                      its associated trade plan (via OTBaseNS.TradePlan oTradePlan object)  
    '''                      to place and position trade or activate a stop or target.
    '''   If oginal state is return before completion of function, state is Active. Changes from active only in step 2
    '''   or in step 3. It can not go back once in armed or fired state. Same as attribute changes from called
    '''   function to caller function.
    ''' If there is a state change, there is always a price movement but there may be price
    '''   movement without a state change.</summary>
    ''' <param name="fOrderCushionLevel">In the case where RespectTradingCondition is true then we take on the 
    '''   OrderCushionLevel into account.</param>
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction

    ''' PRIVATE: This function determines if the Fulcrum became armed. If the FulcrumArmedPrice is not
    '''   within the fulcrum price Band. Could be a price that's fired or about to fire in current period
    '''   then immidiately fire the fulcrum. If the fulcrum price is between upper price and lower price
    '''   then use predefined method to determine fire or do not fire.
    Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean

    ''' Call after daily prices has been downloaded, oGraph is a reference to the graph for which the DP is original.
    Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean
    ''' <summary>
    ''' oFulcrum is ByRef, so the caller's variable may refer to a different object after this call.
    ''' </summary>
    Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)

    ''' Delete and Fulcrum based on Unique Key
    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean
    Function ClearFulcrums() As Boolean

    ''' Shows Message Box with offset in this class
    Sub ShowFulcrumList()

    ''' Closes edits objects properties and restore to SortedList object.
    '''   before saving to Database.
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    ''' <summary>
    ''' The state comes back through tStateInfo, which has the same ITradePlan.TypeTradePlanState
    ''' type that INSBrokerage.TradeplanState returns.
    ''' </summary>
    Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState)

    ''' This functions returns a fulcrum object by symbol if not already created into the Fulcrum
    '''   SortedList object. This fuction is very useful testing at different points in the
    '''   application to see if the object has been created into the DB if the object does not
    '''   exist in the editor object yet. It is used to control proper opening of Fulcrum dialog
    '''   boxes as well as test methods. sProfile is the Strategy profile name.
    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean

    ''' The symbol add into fulcrum manager from OTBaseApp.Analyzing only in the active graph 
    '''   and from the adding private procedure when violent market increases a jump in lastPeriod
    ''' The redraw_all is added to redraw all register's graph if true, obviously 
    '''   the SymbolPlotLast is complete and cntDataEvent.run = false.  Update one and redraw all or
    '''   redraw the DP only that have different symbol of other register.
    ''' Updates the Fulcrum object when the symbol is pulling and plotting chronologically
    ''' New Version, InsideBack DB by Symbol not by FulcrumID.
    Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    ''' Sort the SortedList based on FulcrumID.
    Function Fulcrums() As System.Collections.SortedList

End Interface
