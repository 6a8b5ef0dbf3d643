''' <summary>
''' The signal list a system fills and a stop or the host walks. CSignalsBase implements it.
''' </summary>
Public Interface IOTSignals
    ''' <summary>
    ''' The type is an enum nested in CSignalsBase, so this interface depends on that class.
    ''' </summary>
    Property AcceptableSignals() As CSignalsBase.enumAcceptableSignals
    ''' <summary>
    ''' Returns a Boolean and reports the trade through ByRef record numbers, the entry value and
    ''' bLong. GetNextTradeEx has the same shape without aoPositions.
    ''' </summary>
    Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean
    Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
    Sub Reset()
    ''' <summary>
    ''' The four AddSignal overloads vary by whether they take an fValue and whether they take an
    ''' aoPositions array. aoPositions is passed ByVal, so the callee receives the caller's array
    ''' reference.
    ''' </summary>
    Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer)
    Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
    Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer)
    Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
    ''' <summary>
    ''' The two plot overloads differ only in the TypePatternSystemInfo structure that the second
    ''' one carries.
    ''' </summary>
    Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
    Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
End Interface

''' <summary>
''' The signal list with its recorded arrays, as CSignalsExBase exposes it.
''' </summary>
Public Interface IOTSignalsEx
    ''' <summary>
    ''' The Arr properties return whole arrays, typed per field, rather than single elements by
    ''' index.
    ''' </summary>
    ReadOnly Property NumberOfSignals() As Integer
    ReadOnly Property ArrPlotAtValues() As Single()
    ReadOnly Property ArrRecordNumbers() As Integer()
    ReadOnly Property ArrPatternInfo() As TypePatternSystemInfo()
    ReadOnly Property ArrSignals() As enuSignals()
    ReadOnly Property ArrZone() As enuPCDChartZone()
    ReadOnly Property LastSignal() As enuSignals
    Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer)
    Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
    Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
    Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
    Sub Reset()
End Interface
