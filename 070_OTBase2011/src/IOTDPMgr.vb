Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity of the data manager interface. tDPSymbol is ByRef in the lookup
''' methods, so the caller's tSymbol can be updated by the call.
''' </summary>
<Guid("1E15D94A-9684-49C0-B3F4-5A032F8A6923")> _
Public Interface IOTDPMgr

    'Caching facilities
    'In TS IOTRTData is a pointer to the DP or dMemProcDescriptor, in NS a pointer to the RTData object
    Function GetDPEx(ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, _
                     ByRef tDPSymbol As Global.OTBase2011.tSymbol, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short, _
                     ByVal bUselDP As Boolean) _
                     As Global.OTBase2011.IOTDP


    ''' <summary>
    ''' Same as GetDPEx plus bKeepReference.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, _
                     ByRef tDPSymbol As Global.OTBase2011.tSymbol, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short, _
                     ByVal bUselDP As Boolean, _
                     ByVal bKeepReference As Boolean) _
                     As Global.OTBase2011.IOTDP


    ''' <summary>
    ''' Hands out oRTData through a ByRef parameter. Release it with FreeDataReference when done.
    ''' </summary>
    Function GetDataReference(ByVal sSymbol As String, _
                              ByVal sCountry As String, _
                              ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType, _
                              ByRef tDPSymbol As Global.OTBase2011.tSymbol, _
                              ByVal nPeriodicity As enuPeriodicity, _
                              ByVal nCompression As Short, _
                              ByVal bUselDP As Boolean, _
                              ByRef oRTData As IOTRTData) _
                              As IOTDP


    'RTData: pointer to the DP or dMemProcDescriptor in TS, RTData in NS
    Sub FreeDataReference(ByVal oRTData As IOTRTData)

    'Trading Day Simulator - these are kept in trading calendar using local times for saving
    Function GetTradePeriod(ByVal sSymbol As String, _
            ByVal sCountry As String, _
            ByVal sExchange As String, _
            ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short _
            ) As INSTradePeriodPC

    'Check symbol resolution for a DP
    Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, _
                              ByVal sDPSymbol As String, _
                              ByVal sDPCountry As String, _
                              ByVal sDPExchange As String, _
                              ByVal nDPSymbolType As enuSymbolType, _
                              ByRef sSymbol As String, _
                              ByRef sCountry As String, _
                              ByRef sExchange As String, _
                              ByRef nSymbolType As enuSymbolType)
    'Returns symbol object used to initialize the DP
    Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol

    'Returns an OT DP created on the fly - for example when OT deals with underlying
    'TS does not implement this method
    Function CreateDP(ByVal sSymbol As String, _
              ByVal sCountry As String, _
              ByVal sExchange As String, _
              ByVal nSymbolType As enuSymbolType, _
              ByVal nPeriodicity As enuPeriodicity, _
              ByVal nCompression As Short) _
              As IOTDP

    'To resolve - confirm symbol back and forth
    ' - tDPSymbol: Symbol of DP tp resolve
    ' - tSymbolRef: Symbol to which to confirm to
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean

    'Check if symbol is in a list
    Function InList(ByVal sList As String, _
                    ByVal sSymbol As String, _
                    ByVal sCountry As String, _
                    ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType) _
                    As Boolean

End Interface
