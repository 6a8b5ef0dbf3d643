' Two chart contracts. INSChartMenuEvents is a listener with one RightClick method, keyed by the
' enuChartRightClick value it declares. INSChart is the chart's own surface for driving other
' code. It covers the visible record count, the right-hand date and backtest start/end dates. It
' also gives data providers for the chart's own or another periodicity and compression, autoscale
' state, the template and the expanded and selected layout settings. Several setters take an extra
' sSource string alongside the value. The menu listener is attached through SetMenuEvent.
Imports System.Runtime.InteropServices

''--------------------------------------------------------------------------------------------------
'' CHART INTERFACE
''--------------------------------------------------------------------------------------------------
<Guid("7E0267A2-7574-4259-B034-11BD6B1C2AC9")> _
Public Interface INSChartMenuEvents

#Region "Menu" ' --------------------------------------------

  ''' <summary>
  ''' The values are numbered explicitly from 0 to 8. A value passed across COM as a number keeps
  ''' its meaning only while these numbers stay fixed, so new entries should get new numbers rather
  ''' than shifting existing ones.
  ''' </summary>
  <Guid("06CA62C8-4AD2-4E6F-9807-A235569C90AE")> _
  Enum enuChartRightClick
    enuChartRightClickMain = 0
    enuChartRightClickTemplates = 1
    enuChartRightClickTimeFrame = 2
    enuChartRightClickLockLeftDate = 3
    enuChartRightClickSymbol = 4
    enuChartRightClickSynchronization = 5
    enuChartRightClickAutoScale = 6
    ''' <summary>
    ''' The last two entries lack the enuChartRightClick prefix, but they belong to the same
    ''' numbering.
    ''' </summary>
    enuChevronRightClick = 7
    enuStopsRightClick = 8
  End Enum

#End Region

#Region "Methods"

  ''' <summary>
  ''' fX and fY are Singles giving the click position, and nMenu is one of the enuChartRightClick
  ''' values.
  ''' </summary>
  Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)

#End Region

End Interface

''--------------------------------------------------------------------------------------------------
'' INTERFACE FOR ACCESS CHART METHODS - WITHOUT NEC, VTPS, etc...
''--------------------------------------------------------------------------------------------------
<Guid("AE7EC434-A694-4493-8549-D748A321639E")> _
Public Interface INSChart

#Region "Properties and Methods" ' --------------------------------------------

  ''--------------------------------------------------------------------------------------------------
  '' MAX NUMBER OF AVAILABLE RECORDS
  ''--------------------------------------------------------------------------------------------------
  Function GetNumRec() As Integer

  ''--------------------------------------------------------------------------------------------------
  '' SET NUMBER OF RECORDS VISIBLE
  ''--------------------------------------------------------------------------------------------------
  Sub SetNumRec(ByVal nNumRec As Integer, ByVal sSource As String)

  ''--------------------------------------------------------------------------------------------------
  '' GET RIGHT DATE
  ''--------------------------------------------------------------------------------------------------
  Function GetRightDate() As Date

  ''--------------------------------------------------------------------------------------------------
  '' SET RIGHT DATE
  ''--------------------------------------------------------------------------------------------------
  Sub SetRightDate(ByVal dRightDate As Date, ByVal sSource As String)

  ''--------------------------------------------------------------------------------------------------
  '' SET AND GET BACKTEST STARTDATE
  ''--------------------------------------------------------------------------------------------------
  Property BTStartDate() As Date
  ''' <summary>
  ''' Paired with BTStartDate, the read/write dates bound the backtest range.
  ''' </summary>
  Property BTEndDate() As Date

	''' <summary>
	''' Read-only data provider for the chart as it is currently set up.
	''' </summary>
	ReadOnly Property DP() As IOTDP
	''' <summary>
	''' Marked Default, so a caller can write oChart(nPeriodicity, nCompression) to get the IOTDP
	''' for another timeframe without naming DPEx.
	''' </summary>
	Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

	''--------------------------------------------------------------------------------------------------
	'' SET CHART DIRTY
	''--------------------------------------------------------------------------------------------------
	Sub SetDirty(ByVal sReason As String)

	''--------------------------------------------------------------------------------------------------
	'' SET PERIOD COMPRESSION
	''--------------------------------------------------------------------------------------------------
	Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

  ''' <summary>
  ''' Takes one INSChartMenuEvents object. Its RightClick receives the menu kind and the click
  ''' coordinates.
  ''' </summary>
  Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)

  ''--------------------------------------------------------------------------------------------------
  '' AUTO SCALE
  ''--------------------------------------------------------------------------------------------------
	Sub SetAutoScale(ByVal bAutoScale As Boolean, ByVal sSource As String)
	''' <summary>
	''' Getter paired with SetAutoScale. Unlike the setter, it takes no sSource.
	''' </summary>
	Function GetAutoScale() As Boolean
  ''' <summary>
  ''' A read/write property, separate from the SetAutoScale and GetAutoScale pair.
  ''' </summary>
  Property AutoScaleLockVisible() As Boolean

	''--------------------------------------------------------------------------------------------------
	'' TEMPLATE
	''--------------------------------------------------------------------------------------------------
	Property Template() As Object
	''' <summary>
	''' Read-only Integer, the same type Initialize in IMoneyZoneModuleBase takes for a parent
	''' handle.
	''' </summary>
	ReadOnly Property ChartHandle() As Integer

	''--------------------------------------------------------------------------------------------------
	'' GET SETTINGS OF CHART
	''--------------------------------------------------------------------------------------------------
	Property ExpandedTop() As Boolean
	''' <summary>
	''' ExpandedTop, ExpandedSide and SelectedTab are all read/write, so the chart's layout can be
	''' both read and restored.
	''' </summary>
	Property ExpandedSide() As Boolean
	Property SelectedTab() As Integer

#End Region

End Interface
