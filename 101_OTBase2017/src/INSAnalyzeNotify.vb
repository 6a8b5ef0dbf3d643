Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' Interfaces used by classes which listen to vote and analysis information from all components.
<Guid("39144177-5776-4AED-B23E-DECC1406D27E")> Public Interface INSAnalyzeNotify

    ''' <summary>
    ''' The signal arguments are OR-ed bit sets, so test a bit with And rather than =. With bits 2
    ''' and 32 set the value is 34: 34 = 32 is False, but (34 And 32) &lt;&gt; 0 is True. NotifyVote
    ''' can arrive several times for the same symbol, timeframe and date while votes are still being
    ''' added, and the last call is the most complete. Listeners should therefore replace the
    ''' earlier value for that key instead of adding to it. sCountry has no ByVal keyword, but VB
    ''' passes arguments ByVal by default, so it behaves like the other strings. tPatternInfo is
    ''' ByRef, so a listener that changes it changes the caller's array.
    ''' </summary>
    ReadOnly Property Name() As String

    ''' This is the interface used by objects that listen to any vote plot information.
    ''' 
    ''' Suppose that you have two strategies creating the same symbol and timeframe from different
    '''     profiles but run both using different strategies. The sStrategy parameter does take
    '''     care of that information. The nCurrentSignal is the OR-ed bits of all votes from all 
    '''     indicators using this strategy and upon construction of the votes. All votes have been added
    '''     up ot the best of our knowledge.
    ''' Suppose that not all votes or components of the strategy was created during analysis
    '''     at the time of the notification and that this method is called N, N+1, N+2,... 
    '''     with the same oHeader.Datd each time. The difference between all postings of 
    '''     the oHeader.Date average would either be
    '''     1. enuSignalConflictingNoAction - When no signals have posted
    '''     2. enuSignalUpNoAction to enuSignalNeutralBullishCorrection to enuSignalStrongUp 
    '''         to enuSignalConfirmationUp - The UP signal gets strengthened as more signals 
    '''         are being posted. Even though the signals confirm or add confidence
    '''         to the trend, the overall signal remains bullish.  
    ''' Need code to detect enuSignalDownNoAction to enuSignalNeutralBearishCorrection 
    '''     to enuSignalStrongDown to enuSignalConfirmationDown
    ''' Need code to detect enuSignalConfirmationUp to enuSignalTopDivergence to 
    '''     enuSignalTopBreakout to enuSignalDownNoAction than back do different degrees 
    '''     towards the uptrend. Same concept for going from an confirmed uptrend to a 
    '''     divergence to a breakout to a top on the neutral side then back to bullish 
    '''     or bearish state before eventually getting neutral again and exiting trade then 
    '''     back to its neutral state.
    ''' Suppose that the sStrategy is not complete after analysing each temporary price increment,
    '''     the last NotifyVote of the oHeader.Date is the most precise and may differ from the 
    '''     first post. The average of the post is in case you would like to display such information
    '''     such as the time it takes for a confirmed uptrend to form (time domain)
    ''' </summary>
    ''' <param name="nCurrentSignal">Suppose the fomula "2|32" using enuSignalDownCorrectionComplete or enuSignalNeutralBearishCorrection then nCurrentSignal = 32</param>
    Sub NotifyVote(ByVal sSymbol As String, sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals)

    ''' This is the interface used by objects that listen to any pattern firing information.
    ''' This method is called indirectly by plotting pattern if used in formula or NotifyPattern2
    '''   plot for strategy. Hence, the caller object can also put that same plotting object in the formula
    '''   in case the 
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)


    ''' If listening objects process information too slow, a notify throttle is activated and listening 
    '''   objects get informed of such situation. Listening objects should finish current processing and
    '''   wait for all notifications and uncheck the notification throttle. ALL notifcations are always triggered.
    Sub NotifyThrottle()

End Interface
