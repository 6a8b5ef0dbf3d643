Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
''' <summary>
''' The Guid fixes this interface's COM identity. Every method that takes tDPSymbol passes it ByRef,
''' so the call may change the caller's value; keep a separate copy if the original must stay.
''' FreeDataReference takes only the IOTRTData, so keep the object GetDataReference returned in
''' oRTData to release the reference later.
''' </summary>
<Guid("78141314-29F3-41A1-944A-F9A99DB116F1")> _
Public Interface IOTDPMgr

    'IOTDPMgr

    ' Non-default interface

    ' Description : This method will return a pointer to a DP. The caller must realize
    '   that this DP is being kept in memory for use by OneTick. Making any changes without
    '   notifying OT will have unpredic ed results.

    ' Comment : Added Use lDP - Nova251

    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, _
                     ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                     ByRef tDPSymbol As OTBase2013.tSymbol, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short, _
                     ByVal bUselDP As Boolean) As IOTDP

    ' Description : This method will return a pointer to a DP. The caller must realize
    '   that this DP is being kept in memory for use by OneTick. Making any changes without
    '   notifying OT will have unpredic ed results.

    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, _
                       ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                       ByRef tDPSymbol As OTBase2013.tSymbol, _
                       ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, _
                       ByVal bUselDP As Boolean, _
                       ByVal bKeepReference As Boolean) As IOTDP

    ' Description : This method will obtain the DP and return a IOTRTData
    '   object, which can be used by the object receiving the notifications
    '   in order to determine what it is getting notification on.

    ' Comment : Added Use lDP - Nova251

    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, _
                              ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                              ByRef tDPSymbol As OTBase2013.tSymbol, _
                              ByVal nPeriodicity As enuPeriodicity, _
                              ByVal nCompression As Short, _
                              ByVal bUselDP As Boolean, _
                              ByRef oRTData As IOTRTData) As IOTDP

    ' Description : This method will deallocate the specific object
    Sub FreeDataReference(ByVal oRTData As IOTRTData)

    ' Description: Gets the trade period
    '              GetTradePeriodPC was moved to tradeperiod class.
    Function GetTradePeriod(ByVal sSymbol As String, _
                          ByVal sCountry As String, _
                          ByVal sExchange As String, _
                          ByVal nPeriodicity As enuPeriodicity, _
                          ByVal nCompression As Short) As INSTradePeriodPC



    ''' <summary>
    ''' The sDP arguments and nDPSymbolType are ByVal inputs, so the caller's DP symbol variables
    ''' are left as they were. The confirming symbol comes back through the four ByRef arguments.
    ''' </summary>
    Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, _
        ByVal sDPSymbol As String, ByVal sDPCountry As String, _
        ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, _
        ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, _
        ByRef nSymbolType As enuSymbolType)

    ' Description: Gets a symbol object
    ' Parameters: asSymbol, asCountry, asExchange - the confirm symbol
    ' Parameters: asChartMgrSymbol, asChartMgrCountry, asChartMgrExchange - the ChartMgr symbol
    ' Returns: INSSymbol - the symbol object
    ' Throws: None
    Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol

    ' Description: Creates a DP with all the vendor requirements
    ' Parameters : asSymbol, asCountry, asExchange. The symbol info. (_SYMBOL.txt)
    ' Parameters : anSymbolType. Symbol type.
    ' Parameters : oTimeframe. Class containing information about the periodicty.
    ' Returns    : Dp object.
    Function CreateDP(ByVal sSymbol As String, _
                      ByVal sCountry As String, _
                      ByVal sExchange As String, _
                      ByVal nSymbolType As enuSymbolType, _
                      ByVal oTimeframe As IPeriod) As IOTDP


    ' Description: Validates the symbol and returns the resolved symbol
    ' Parameters: oRefSymbol - the reference symbol (can be passed currently requested symbol)
    '             asSymbolResolved - the resolved symbol
    ' Returns: True if successful
    Function ResolveSymbol(ByRef tSymbolToResolve As OTBase2013.tSymbol, _
                          ByRef tRefSymbol As OTBase2013.tSymbol, _
                          ByRef tSymbolResolved As OTBase2013.tSymbol) As Boolean


    ' Description: Return if symbol is in given list
    Function InList(ByVal sList As String, _
                    ByVal sSymbol As String, _
                    ByVal sCountry As String, _
                    ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType) As Boolean


End Interface
