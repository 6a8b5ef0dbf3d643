Option Strict Off
Option Explicit On

#Region "Base interface for plottable objects (Stops,Bands,Bars)"

   'PARAMETER SETTINGS INTERFACE
<Runtime.InteropServices.Guid("9B401ED2-FF55-4683-937B-AD0856F607D7")> _
Public Interface INSPlottableSettings

	' Parameter array accessors
	ReadOnly Property ArrParameterValue() As Single()

       ''' <summary>
       ''' Each setting comes as a whole array and as an indexed accessor; ArrParameterValue has no
       ''' indexed counterpart.
       ''' </summary>
       ReadOnly Property ArrParameterValueString() As String()
	ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String

	ReadOnly Property ArrParameterType() As enuParamType()
	ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType

	' Display Settings
	ReadOnly Property ArrLineColor() As Integer()
	ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer

	ReadOnly Property ArrLineStyle() As enuLineStyle()
	ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle

	ReadOnly Property ArrLineWidth() As Short()
	ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short

End Interface

#End Region

''' <summary>
''' Summary of INSStops.
''' </summary>
   <Runtime.InteropServices.Guid("43A13BFB-9AE0-4F5A-8B9D-57D2287AFDBA")> _
   Public Interface INSStops

       '--------------------PUBLIC ENUMS -----------------------------
       <Runtime.InteropServices.Guid("B5074672-4DCD-4C6A-A62A-CCC88F26E51E")> _
       Enum enuEntryCalcOptions As Integer
           ''' <summary>
           ''' Implicit values 0 to 3 in this order; they cross COM, so add new members at the end.
           ''' </summary>
           enuHighLow
           enuClose
           enuEntry
           enuOpen
       End Enum

       '--------------------PUBLIC TYPES -----------------------------
       ' STOP PARAMETER CALCULATION AND EXIT (Trade Module Interface)

       <Runtime.InteropServices.Guid("8789AA18-3DB3-4FD3-9483-B3A2C4A52278")> _
       Structure TypeExitInfo
           'Exit Info
           Dim nExitBar As Integer
           ''' <summary>
           ''' Field order sets the layout when the structure is marshalled; reordering makes COM
           ''' callers read the wrong fields.
           ''' </summary>
           Dim nSigExit As enuStops
           'Updated Thresholds
           Dim fCurrentLossLevel As Single
           Dim fNextLossLevel As Single
           Dim fCurrentProfitLevel As Single
           Dim fNextProfitLevel As Single
           Dim fThreshold As Single
           Dim bActive As Boolean
           Dim nActiveBar As Integer
           Dim bDirection As Boolean ' True=Long False=Short
       End Structure


       '--------------------PUBLIC PROPERTIES------------------------
       ' Indicates the type of stop (ie Stop Loss or Profit Target)
       ReadOnly Property StopLossType() As Boolean

       ' Stop Performance
       Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As TypeExitInfo)

       ' Plot stops on chart
       Sub Plot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)

       '--------------------CONSTRUCTED PROPERTIES----------
       Property UseClosePrice() As Boolean

       '-- Option for calculating the entry parameter,it's called Entry Calc.
       Property Unit() As enuPriceUnit
       Property EntryCalcOption() As enuEntryCalcOptions
       Property Term() As enuTerm
       ReadOnly Property TermUsed() As Boolean
       ReadOnly Property CalcOptionUsed() As Boolean
       ''' <summary>
       ''' The result comes back through the ByRef fStopLevel.
       ''' </summary>
       Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)

       ' PARAMETERS PROPERTIES (and Thresholds)
       ReadOnly Property PriceBased() As Boolean

       '-- Some Stops have a Threshold
       ReadOnly Property ActiveOptionUsed() As Boolean
       ''' <summary>
       ''' Active is writable, while ActiveOptionUsed is read-only.
       ''' </summary>
       Property Active() As Boolean

       '-- Always above or below market depending on direction of trade
       ReadOnly Property AlwaysBelow As Boolean
       ''' <summary>
       ''' AlwaysBelow and AlwaysAbove are separate flags; nothing here makes them exclusive.
       ''' </summary>
       ReadOnly Property AlwaysAbove As Boolean

   End Interface
