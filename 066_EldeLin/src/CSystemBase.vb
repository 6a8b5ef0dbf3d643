' Base for trading systems. The IOTSystem calls arrive at private adapters, which cast the
' interface objects to concrete base classes, pass the data provider through AdjustDP, and call
' the abstract or overridable subclass method only when that succeeds. The protected
' InitializeSystem and InitializeSystemMeasurements set the system class and the measurement names
' that the lookup members read. The signal and measurement adapters skip all work when the record
' range is empty.
Partial Public MustInherit Class CSystemBase
    Inherits CPlottableBase
    Implements IOTSystem

    Sub New()
    End Sub

    Public MustOverride Sub CreatePlot( _
      ByVal oDP As CNSDPBase, _
      ByVal oSignals As CSignalsBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal oPlot As CSystemPlotBase)

    Public MustOverride Sub CreateSignals( _
      ByVal lStartRec As Integer, _
      ByVal lEndRec As Integer, _
      ByVal oDP As CNSDPBase, _
      ByVal oSignals As CSignalsBase, _
      ByVal oIndicators As CIndicatorLibBase)

    Private mnClass As enuSystemClass
    ''' <summary>
    ''' Count of measurements that GetMeasurementIndex scans. It must not exceed the length of
    ''' masSystemMeasurements.
    ''' </summary>
    Protected mnNumMeasurements As Integer
    Protected masSystemMeasurements() As String

    Protected Sub InitializeSystem(ByVal nClass As enuSystemClass)
        mnClass = nClass
    End Sub

    Protected Sub InitializeSystemMeasurements( _
      ByVal nNumber As Integer, _
      ByVal asMeasurementNames() As String)
        mnNumMeasurements = nNumber
        ' Stores the caller's array reference, so later changes to that array show through
        ' MeasurementName.
        masSystemMeasurements = asMeasurementNames
    End Sub


    ''' <summary>
    ''' Picks the article from the first character of Name, which must be non-empty. Only upper-case
    ''' vowels match, so "Average" gives "an Average" and "Breakout" gives "a Breakout".
    ''' </summary>
    Public Overridable ReadOnly Property AdvisorText() As String
        Get

            Select Case Name.Chars(0)
                Case "A"c, "E"c, "I"c, "O"c, "U"c
                    Return "an " & Name
                Case Else
                    Return "a " & Name
            End Select

        End Get
    End Property


    ReadOnly Property [Class]() As enuSystemClass
        Get
            Return mnClass
        End Get
    End Property

    ReadOnly Property NumMeasurements() As Integer
        Get
            Return mnNumMeasurements
        End Get
    End Property

    ReadOnly Property MeasurementName(ByVal nIndex As Integer) As String
        Get
            Return masSystemMeasurements(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Linear search that returns the first matching index, or -1 when none of the first
    ''' mnNumMeasurements entries matches.
    ''' </summary>
    Function GetMeasurementIndex(ByVal sMeasurementName As String) As Integer
        Dim nItem As Integer

        For nItem = 0 To mnNumMeasurements - 1
            If masSystemMeasurements(nItem) = sMeasurementName Then
                Return nItem
            End If
        Next

        Return -1
    End Function

    Public Overridable Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, _
      ByVal lEndRec As Integer, _
      ByVal oDP As CNSDPBase, _
      ByVal oSignals As CSignalsBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal nIndex As Integer, _
      ByRef afMeasurement() As Single)

    End Sub

#Region " Base Class Overrides Here "
#End Region

    Private Sub IOTSystem_CreatePlot( _
       ByVal oDP As EldeLin.INSDP, _
      ByVal oSignals As EldeLin.IOTSignals, _
      ByVal oIndicators As EldeLin.INSIndicatorLib, _
      ByVal oPlot As EldeLin.IOTSystemPlot) Implements EldeLin.IOTSystem.CreatePlot

        Dim oDotNetDP As CNSDPBase

        oDotNetDP = CType(oDP, CNSDPBase)
        ' When AdjustDP returns False, the plot is not built and the call returns without notice.
        If Not AdjustDP(oDotNetDP) Then Exit Sub

        Call CreatePlot(oDotNetDP, _
            CType(oSignals, CSignalsBase), _
            CType(oIndicators, CIndicatorLibBase), _
            CType(oPlot, CSystemPlotBase))
    End Sub

    Private Sub IOTSystem_CreateSignals( _
    ByVal lStartRec As Integer, _
    ByVal lEndRec As Integer, _
    ByVal oDP As EldeLin.INSDP, _
      ByVal oSignals As EldeLin.IOTSignals, _
      ByVal oIndicators As EldeLin.INSIndicatorLib) Implements EldeLin.IOTSystem.CreateSignals

        Dim oDotNetDP As CNSDPBase
        ' An end before the start means no records, so AdjustDP and CreateSignals are both
        ' skipped.
        If lEndRec >= lStartRec Then

            oDotNetDP = CType(oDP, CNSDPBase)
            If Not AdjustDP(oDotNetDP) Then Exit Sub

            Call CreateSignals(lStartRec, lEndRec, CType(oDotNetDP, CNSDPBase), _
                CType(oSignals, CSignalsBase), CType(oIndicators, CIndicatorLibBase))
        End If
    End Sub

    Private Sub IOTSystem_CalculateSystemMeasurements( _
     ByVal lStartRec As Integer, _
     ByVal lEndRec As Integer, _
     ByVal oDP As EldeLin.INSDP, _
     ByVal oSignals As EldeLin.IOTSignals, _
     ByVal oIndicators As EldeLin.INSIndicatorLib, _
     ByVal nIndex As Integer, _
     ByRef afMeasurement() As Single) Implements EldeLin.IOTSystem.CalculateSystemMeasurements

        Dim oDotNetDP As CNSDPBase
        ' Uses the same empty-range guard and AdjustDP gate as the signal adapter. afMeasurement
        ' is ByRef, so an array reassigned by the override reaches the caller.
        If lEndRec >= lStartRec Then

            oDotNetDP = CType(oDP, CNSDPBase)
            If Not AdjustDP(oDotNetDP) Then Exit Sub

            Call CalculateSystemMeasurements(lStartRec, lEndRec, CType(oDotNetDP, CNSDPBase), _
                CType(oSignals, CSignalsBase), CType(oIndicators, CIndicatorLibBase), _
                nIndex, afMeasurement)
        End If
    End Sub

    ''' <summary>
    ''' Sealed, so every system reports the system plot type.
    ''' </summary>
    Public NotOverridable Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Return enuPlotType.enuPlotTypeSystem
        End Get
    End Property

End Class
