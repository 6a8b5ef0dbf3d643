Imports System.Runtime.InteropServices

''' <summary>
''' A trading system as the host runs it. CSystemBase implements it through Private adapters that
''' hand the objects on as their base classes.
''' </summary>
<Guid(IOTSystemGUID)> _
Public Interface IOTSystem
    Sub CreatePlot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot)
    Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib)
    Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal nIndex As Integer, ByRef afMeasurement() As Single)
End Interface

''' <summary>
''' The system a CollectionOfComboBoxItems belongs to; it is held, not called.
''' </summary>
Public Interface ISystem
End Interface

''' <summary>
''' The candle-tracking criteria an ICandleTracking object returns.
''' </summary>
Public Interface ICollectionOfCriteria
End Interface
