Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Records are addressed by Integer lRec. FindRecordByDate and FindRecordByCloseDate return 0 for a
''' date not found, so test for 0 before using the result as a record.
''' </summary>
<Guid("054B66C3-21BE-4481-9570-993078E1F070")> Public Interface INSDP
    Property OptionData() As IOptionable
    ReadOnly Property SupportsOptions() As Boolean

#Region "OHLC dates"
    ReadOnly Property Period() As IPeriod
    ''' <summary>
    ''' Prices are Single, about seven significant digits, so a price such as 1234.56 is held as the
    ''' nearest binary value rather than exactly; compare prices with a tolerance, not =.
    ''' </summary>
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()

    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property ArrDate() As Date()
#End Region

    ''' No blank dates... can not distinguish blank dates from real dates
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
    ReadOnly Property ATR(lRec As Integer) As Single
    ''' <summary>
    ''' lRec and lPeriods have no ByVal keyword, which VB treats as ByVal, so these properties
    ''' cannot change the caller's values.
    ''' </summary>
    ReadOnly Property ATREx(lRec As Integer, lPeriods As Integer) As Single

#Region "GetDP and GetDPEx()"
    ''' Retrieves a modified DP object either different periodicity or different symbol.
    '''   No matter what, as long as we give the name of a symbol within OTBase, we will get the
    '''   correct digit, and so on. This function is there to easily access data from
    '''   different securities without the user knowing where the requested data is
    '''   located. Does insides að ITicker -> IPeriod -> IDP,() so we need
    '''   to info from the ticker representation to get its periods, 
    '''   and finally use those information to build a DP to request from the 
    '''   TelvoDexager.
    ''' ITicker to the ticker to be used - Default to 0 symbol in case our object is a ticker
    '''   object instead of a ticker group ref. Default to 0 symbol in case our
    '''   object is a ticker object instead of a ticker group ref.
    ''' Originally created for indicator to make the indicator independent of the
    '''   order of symbols and symbolization.
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP

#Region "GetDPEx and keeping a reference and transforming"
    ''' Get DPEx with 6 parameters. This function calls the GetDPExEx method with bKeepReference param set to enuTypeNoCallBack
    '''   To be used by NSCalculations objects to avoid programming to plumming... cross referencing
    '''   Recalculations are very intensive and NSCalculations programmer prefer to have a low level 
    '''   language to extract DP or retrieves values from regular indicators and makes it easy to
    '''   programm the calculation without having to re-program what doesn't need to be re-programmed.
    ''' ''' Refer to above description
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
#End Region

#End Region

    ''' Returns record if date found in DP timeframe; returns 0 if not found.
    Function FindRecordByDate(ByVal dDate As Date) As Integer

    ''' Returns record if date found in DP timeframe; returns 0 if not found.
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer

    ''' <summary>
    ''' Open interest is Single like the prices, so whole counts above 16,777,216 are no longer
    ''' exact.
    ''' </summary>
    ReadOnly Property ArrOpenInt() As Single()
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
	
	''' TradePeriod for per symbol Periodicity-Compression given.
    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
	
End Interface
