''' <summary>
''' 004's classes with code are built once, in EldeLin: the stop-info base the host fills with the
''' stops of a strategy, and the order request record. Both are tested here through EldeLin's
''' copies, on a real stop of 019_OSStops and an order request made here.
''' </summary>
Public Class StopInfoAndOrderTests

    ''' <summary>
    ''' A stop-info list as a host's is written on the base: it keeps the settings of each stop
    ''' added, by stop index.
    ''' </summary>
    Private Class CStopList
        Inherits CStopInfoBase

        Private ReadOnly moStops As New List(Of CStopBase)

        Public Overrides Sub Dispose()
            moStops.Clear()
        End Sub

        Public Overrides Sub AddStop(ByVal oStop As CStopBase)
            moStops.Add(oStop)
        End Sub

        Public Overrides ReadOnly Property NumStops() As Integer
            Get
                Return moStops.Count
            End Get
        End Property

        Default Public Overrides ReadOnly Property Name(ByVal nStop As Integer) As String
            Get
                Return moStops(nStop).Name
            End Get
        End Property

        Public Overrides ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
            Get
                Return moStops(nStop).Unit
            End Get
        End Property

        Public Overrides ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
            Get
                Return moStops(nStop).UseClosePrice
            End Get
        End Property

        Public Overrides ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
            Get
                Return moStops(nStop).EntryCalcOption
            End Get
        End Property

        Public Overrides ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
            Get
                Return moStops(nStop).NumParameters
            End Get
        End Property

        Public Overrides ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single
            Get
                Return moStops(nStop).ParameterValue(nParam)
            End Get
        End Property
    End Class

    Private Class CPlottable
        Inherits CPlottableBase
    End Class

    <Fact>
    Public Sub TheHostAddsStopsThroughTheInterfaceAndReadsTheirSettings()
        Dim oFixedLoss As New CStops_FixedLoss
        oFixedLoss.ParameterValue(0) = 1.5F
        oFixedLoss.ParameterValue(2) = 20
        Dim oNBar As New CStops_NBar
        Dim oInfo As INSStopInfo = New CStopList

        oInfo.AddStop(oFixedLoss)
        oInfo.AddStop(oNBar)

        Assert.Equal(2, oInfo.NumStops)
        Assert.Equal("Fixed Loss Stop", CType(oInfo, CStopList)(0))
        Assert.Equal(enuPriceUnit.enuPriceUnitATR, oInfo.Unit(0))
        Assert.Equal(INSStops.enuEntryCalcOptions.enuEntry, oInfo.EntryCalcOption(0))
        Assert.Equal(3, oInfo.NumParams(0))
        Assert.Equal({1.5F, 14.0F, 20.0F}, Enumerable.Range(0, 3).Select(Function(n) oInfo.ParamValue(0, n)).ToArray())
        Assert.False(oInfo.UsesClose(0))
        Assert.Equal("N-Bar stop", CType(oInfo, CStopList)(1))
        Assert.Equal(enuPriceUnit.enuPriceUnitNone, oInfo.Unit(1))
        Assert.Equal(1, oInfo.NumParams(1))
        Assert.Equal(10.0F, oInfo.ParamValue(1, 0))
    End Sub

    <Fact>
    Public Sub APlugInThatIsNoStopIsRefused()
        Dim oInfo As INSStopInfo = New CStopList
        Assert.Throws(Of InvalidCastException)(Function() oInfo.AddStop(New CPlottable))
        Assert.Equal(0, oInfo.NumStops)
    End Sub

End Class
