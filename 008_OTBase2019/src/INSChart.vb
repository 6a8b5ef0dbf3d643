' Declares several chart-side contracts. INSChart covers record count, right-edge date, timeframe,
' autoscale and layout state. INSChartMenuEvents handles right-click menus, and INSCollection is a
' keyed and indexed collection. INSDP covers open, high, low, close, volume and date series, with
' lookups into other symbols and timeframes. Small sinks cover bar notifications, generic
' callbacks, display settings and stored results.
Option Strict On
Imports System.Runtime.InteropServices
Imports System.IO

<Guid("C975A3C5-A64E-47F6-B510-91E8B6ECCE4B")> _
Public Interface INSChart
    Function GetNumRec() As Integer
    ''' <summary>
    ''' Setters such as this take an sSource string that the getter does not need, so record count,
    ''' right date and autoscale are exposed as method pairs rather than properties.
    ''' </summary>
    Sub SetNumRec(ByVal nNumRec As Integer, ByVal sSource As String)
    Function GetRightDate() As Date
    Sub SetRightDate(ByVal dRightDate As Date, ByVal sSource As String)
    Property BTStartDate() As Date
    Property BTEndDate() As Date
    ReadOnly Property DP() As IOTDP
    ''' <summary>
    ''' Default lets callers write oChart(nPeriodicity, nCompression) to get the IOTDP for another
    ''' timeframe, while DP takes no arguments.
    ''' </summary>
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Sub SetDirty(ByVal sReason As String)
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)
    Sub SetAutoScale(ByVal bAutoScale As Boolean, ByVal sSource As String)
    Function GetAutoScale() As Boolean
    Property AutoScaleLockVisible() As Boolean
    ''' <summary>
    ''' Template is typed As Object, so under Option Strict On callers must cast it, for example
    ''' with DirectCast, before using any member.
    ''' </summary>
    Property Template() As Object
    ReadOnly Property ChartHandle() As Integer

    Property ExpandedTop() As Boolean
    Property ExpandedSide() As Boolean
    Property SelectedTab() As Integer

End Interface

<Guid("65C73D32-351C-47D8-9F7D-339A3BDA6355")> _
Public Interface INSChartMenuEvents
    ''' <summary>
    ''' The values are explicit and contiguous from 0 to 8. Outside the interface, the enum is
    ''' referenced as INSChartMenuEvents.enuChartRightClick.
    ''' </summary>
    <Guid("9F4D1651-E2A7-4A43-AD6A-854552EB429F")> Enum enuChartRightClick
        enuChartRightClickMain = 0
        enuChartRightClickTemplates = 1
        enuChartRightClickTimeFrame = 2
        enuChartRightClickLockLeftDate = 3
        enuChartRightClickSymbol = 4
        enuChartRightClickSynchronization = 5
        enuChartRightClickAutoScale = 6
        enuChevronRightClick = 7
        enuStopsRightClick = 8
    End Enum

    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)
End Interface

<Guid("10E13685-A998-4869-B94A-28407A83084F")> _
Public Interface INSCollection

    ReadOnly Property Count() As Integer
    Sub Add(ByVal oKey As Object, ByVal oValue As Object)
    Sub Clear()
    Function Contains(ByVal oValue As Object) As Boolean
    ''' <summary>
    ''' There are two default Item overloads. An Integer argument binds to this index form at
    ''' compile time, so oColl(3) reads position 3, and an Integer key must be passed as CObj(3) to
    ''' reach the key form.
    ''' </summary>
    Default Property Item(ByVal nIndex As Integer) As Object
    Default Property Item(ByVal oKey As Object) As Object
    ReadOnly Property Key(ByVal nIndex As Integer) As Object
    Sub Remove(ByVal nIndex As Integer)
    ''' <summary>
    ''' Remove has the same overload split as Item: Remove(2) removes by position and
    ''' Remove(CObj(2)) removes by key.
    ''' </summary>
    Sub Remove(ByVal oKey As Object)
    ''' <summary>
    ''' Bridges the two addressing modes: the Integer it returns can be passed to the index forms of
    ''' Item, Key or Remove.
    ''' </summary>
    Function IndexOfKey(ByVal oKey As Object) As Integer
    ReadOnly Property Values() As System.Collections.ICollection
    ReadOnly Property Keys() As System.Collections.ICollection

End Interface

<Guid("8F7CA461-4987-4F9E-AC61-CB04C9D98E35")> _
Public Interface INSDP

    'Public Properties
    ReadOnly Property Period() As IPeriod
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()
    ''' <summary>
    ''' These per-record accessors mirror the Arr arrays, except that opens are available only as
    ''' the ArrOpen array, with no per-record Open property.
    ''' </summary>
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' Date is bracketed because it is a VB keyword; callers still write oDP.Date(lRec).
    ''' </summary>
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
    ReadOnly Property ATR(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' ATREx adds a period count lPeriods, while ATR takes only the record.
    ''' </summary>
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single


    'Public Methods
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    ''' <summary>
    ''' GetDPExEx is GetDPEx plus bKeepReference and is the only variant that takes that flag.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer

    ReadOnly Property ArrOpenInt() As Single()
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
    Property OptionData() As IOptionable
    ReadOnly Property SupportsOptions() As Boolean

    ''' <summary>
    ''' Indexed by periodicity and compression like INSChart.DPEx, but not marked Default, so it
    ''' must be named.
    ''' </summary>
    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

End Interface

<Guid("475DA112-A68F-4F4A-845E-E4B926B9C2A0")> _
Public Interface INSDataNotify
    ReadOnly Property Name() As String
    ''' <summary>
    ''' Carries symbol, country, exchange and timeframe but, unlike most symbol-keyed calls in these
    ''' files, no symbol type.
    ''' </summary>
    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface

<Guid("DC075729-9E8B-4A82-8B72-F6E2C373D00C")> _
Public Interface INSGenericCallback
    Sub MyCallback(ByVal nID As Integer)
End Interface

<Guid("E5D86ED3-9EF7-4C0C-A935-8FCA4727C930")> _
Public Interface INSDisplaySettings
    ''' <summary>
    ''' Each lookup is keyed by section and item and takes a default of the same type it returns: a
    ''' Short width, an Integer color and an enuLineStyle style.
    ''' </summary>
    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle
End Interface

<Guid("2B6C6F2D-2747-43FE-AB01-826FEA50EB13")> _
Public Interface IDataStoreResult
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ''' <summary>
    ''' Compression is Integer here, while most signatures in these files carry it as a Short, so
    ''' assigning it to a Short under Option Strict On needs CShort.
    ''' </summary>
    ReadOnly Property Compression() As Integer
    ReadOnly Property Id() As String
    ''' <summary>
    ''' Paired with FromBinary. Because BinaryReader reads sequentially, FromBinary has to consume
    ''' the same fields, in the same order and types, that ToBinary wrote.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oBin As BinaryReader)
End Interface
