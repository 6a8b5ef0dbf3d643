'V3.25 (10/23/01) Completely new.

#Region " Structures "

''' <summary>
''' Plain Boolean fields and those marked Bool both map to a four-byte BOOL inside a structure, so
''' the layout stays uniform.
''' </summary>
<System.Runtime.InteropServices.Guid("78D01F03-C633-441A-904D-1C6D337625DB")> _
Public Structure TypeAnalyzeSettings

    'These are set by the host application:
    Dim bFixedMarketDate As Boolean
    Dim dMarketDate As Date
    Dim dStatsDate As Date 	    'Sets the date at which the P/L statistics start accumulating (used to produce alerts).
    Dim bStatsAtLastBar As Boolean 'The system stats start accumulating at the last bar.
    Dim dLastOptimized As Date    'v4.2j (11/9/03)
    Dim dBTEndDate As Date        'The birthday of the System, i.e. the last date where system was completely buildt (T-1 30:02 AM).
    Dim dBTRunDate As Date					                    'Current BT run date
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> _
    Dim bFloatingBacktest As Boolean 'Is the BT date automatically adjusted?
    Dim dBTFixedStartDate As Date 'For a fixed BT, the date the test started.
    Dim dBTFixedEndDate As Date		                    'For a fixed BT, the date the test ended.
    Dim nLenBT As Integer		                        'Until dBT end date.

    'Forward Test dates (if at_LastBar, then dStats ln 1 bar after dFT dates):
    Dim nLenFT As Integer		                        'Number of bars for test period.
    Dim bFloatingForwadTest As Boolean 'Is the FT date automatically adjusted?
    Dim dFTFixedStartDate As Date		                'For a fixed FT
    Dim dFTFixedEndDate As Date
    Dim dFTStartDate As Date		'Is dBT end date for dynamic FT and dFTFixedStartDate otherwise.
    Dim dFTEndDate As Date		    'Is Last Bar of data for dynamic FT and dFTFixedEndDate otherwise.

    'Period Control extension:
    Dim nUpdatePeriodicity As enuPeriodicity	        'Last Periodicity analyzed when update from period.
    Dim nUpdateCompression As Short	                        'Last Compression analyzed when update from period.

    'V3.51 3/19/02 Neural Network pass 
    Dim nPass As enuNeuralNetworkPass

    'V4.97 5/11/04 Commissions Calculation Method extension
    ' Holds all Commission related information
    Dim tCommissions As TypeTradeCommissions

    'V7.0.31 (9/14/07)
    <System.Runtime.InteropServices.MarshalAs( _
          System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bAnalyzeFormingBars As Boolean 'True = Analyze forming bar for current dMarketDate, False = Stop Analysis at dMarketDate-1 bar.
    <System.Runtime.InteropServices.MarshalAs( _
          System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bAnalyzePriorBarCompletion As Boolean	 'True = Analyze bar previous to dMarketDate+nSecondsPriorBarCompletion (EOD analysis, but must analysis only one confirmation), False = Stop Analysis at dMarketDate-1 bar.

    <System.Runtime.InteropServices.MarshalAs( _
        System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bOptimized As Boolean	 	'   V7.0.68 (7/11/08)

    <System.Runtime.InteropServices.MarshalAs( _
                    System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bFullRun As Boolean
    Dim dSymBTStartDate As Date
    Dim dSymBTEndDate As Date
    <System.Runtime.InteropServices.MarshalAs( _
                    System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bOptimizeAsNeeded As Boolean	 	

    ''' <summary>
    ''' The default is 0, enuNone, which the enum marks as not supported, so this field has to be
    ''' set explicitly.
    ''' </summary>
    Dim nAnalyzedStrategies As enuAnalyzedStrategies
    ''' <summary>
    ''' Nothing in a new structure. It is only consulted when nAnalyzedStrategies is enuSpecified.
    ''' </summary>
    Dim asStrategies() As String

    <System.Runtime.InteropServices.MarshalAs( _
                               System.Runtime.InteropServices.UnmanagedType.Bool)> _
    Dim bDynamicBacktest As Boolean
    Dim nDynamicConfirmId As Integer

    <System.Runtime.InteropServices.MarshalAs( _
                               System.Runtime.InteropServices.UnmanagedType.Bool)> _
    Dim bForceFullOptimization As Boolean

    <System.Runtime.InteropServices.MarshalAs( _
                             System.Runtime.InteropServices.UnmanagedType.Bool)> _
    Dim bDSSEnabled As Boolean
    <System.Runtime.InteropServices.MarshalAs( _
                             System.Runtime.InteropServices.UnmanagedType.Bool)> _
    Dim bDynamicScans As Boolean
    <System.Runtime.InteropServices.MarshalAs( _
                            System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sDynamicScansList As String
	''' <summary>
	''' Typed as Object, so the collection's actual type is not checked here.
	''' </summary>
	Dim colDynamicScansSymbols As Object

    ' V7.1.68
    Dim nSecondsPriorBarCompletion As Integer
    ''' <summary>
    ''' A value of 60 means one update per minute.
    ''' </summary>
    Dim nFormingBarsEODFrequency As Integer         ' Update frequency in seconds
    Dim nFormingBarsIntradayFrequency As Integer    ' Update frequency in seconds
    ''' <summary>
    ''' Object reference, so copies of the structure share the same window object.
    ''' </summary>
    Dim oParentWindow As Object
    Dim GAMaxTotalIterations As Integer


End Structure

#End Region
