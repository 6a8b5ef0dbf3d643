' Round-trips a line drawing tool's settings through a byte array and checks an async
' option-update result completed from a worker thread. CTrendLineSettings extends the line base by
' appending one periodicity byte after the base fields, and reading it back in the same order;
' WriteToBinary and LoadFromBinary on the base call these overrides. In the async test the worker
' stores an error, signals the wait handle, then runs the callback while the test thread waits.
Imports System.Threading

''' <summary>
''' A drawing tool's settings kept as bytes in the chart file (CDrawSettingsLineBase), and the result object of an
''' asynchronous option-data update (CUpdateOptionableAsyncResult); both built in EldeLin.
''' </summary>
Public Class SettingsAndAsyncTests

    ''' <summary>A trend-line tool's settings, as a drawing library writes them: the line plus its bar periodicity.</summary>
    Private Class CTrendLineSettings
        Inherits CDrawSettingsLineBase
        ''' <summary>
        ''' The base does not store this field; it travels as the single byte from
        ''' PeriodicityToByte.
        ''' </summary>
        Public nPeriodicity As enuPeriodicity
        Public Sub New()
            ' Graph type segment and version 3 are set here; header byte 4 holds the graph type.
            mnGraphType = enuGraphType.enuGraphTypeSegment
            mnVersion = 3
        End Sub
        Protected Overrides Function CheckGraphType() As Boolean
            Return mnGraphType = enuGraphType.enuGraphTypeSegment
        End Function
        ''' <summary>
        ''' Base fields go first and the byte last; FromBinary must read in that same order, or the
        ''' periodicity would come from line data.
        ''' </summary>
        Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
            MyBase.ToBinary(oWriter)
            oWriter.Write(PeriodicityToByte(nPeriodicity))
        End Sub
        Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
            MyBase.FromBinary(oReader)
            nPeriodicity = ByteToPeriodicity(oReader.ReadByte())
        End Sub
    End Class

    <Fact>
    Public Sub ALineToolsSettingsComeBackFromTheirBytes()
        Dim oLine As New CTrendLineSettings With {.dX1 = #3/4/2024#, .dX2 = #3/28/2024 4:00:00 PM#, .fY1 = 101.25F, .fY2 = 98.5F,
                                                 .lLineStyle = 2, .lLineWidth = 3, .lColor = &HFF0000, .nPeriodicity = enuPeriodicity.enuPeriodRenko}
        Dim abyData As Byte() = oLine.WriteToBinary()
        ' 7-byte header, 36 bytes of line, 1 byte of periodicity.
        Assert.Equal(44, abyData.Length)
        Assert.Equal(CByte(enuGraphType.enuGraphTypeSegment), abyData(4))

        ' Starting from Daily and GraphType Other shows that the asserted values come from the
        ' bytes.
        Dim oBack As New CTrendLineSettings With {.nPeriodicity = enuPeriodicity.enuPeriodDaily}
        oBack.GraphType = enuGraphType.enuGraphTypeOther
        Assert.True(oBack.LoadFromBinary(abyData))
        Assert.Equal(enuGraphType.enuGraphTypeSegment, oBack.GraphType)
        Assert.Equal(#3/28/2024 4:00:00 PM#, oBack.dX2)
        Assert.Equal({101.25F, 98.5F}, {oBack.fY1, oBack.fY2})
        Assert.Equal({2, 3, &HFF0000}, {oBack.lLineStyle, oBack.lLineWidth, oBack.lColor})
        ' A special bar type (negative) survives the one-byte form.
        Assert.Equal(enuPeriodicity.enuPeriodRenko, oBack.nPeriodicity)
        ' A Nothing array gives False rather than an exception.
        Assert.False(oBack.LoadFromBinary(Nothing))
    End Sub

    <Fact>
    Public Sub AnOptionUpdateOnAnotherThreadSignalsItsWaiterAndHandsBackItsError()
        Dim oCalledBack As CUpdateOptionableAsyncResult = Nothing
        ' The callback records the result it is handed, and "chain 1" comes back as AsyncState.
        Dim oResult As New CUpdateOptionableAsyncResult("IBM", "US", "", enuSymbolType.enuSymbolTypeStock, "chain 1",
                                                        Sub(r) oCalledBack = r)
        ' The Exception is set before SignalCompletion, so a waiter woken by the handle already
        ' sees the error.
        Dim oWorker As New Thread(Sub()
                                      Thread.Sleep(100)
                                      oResult.Exception = New TimeoutException("option chain not received")
                                      oResult.SignalCompletion()
                                      oResult.InvokeCallback()
                                  End Sub)
        Assert.False(oResult.IsCompleted)
        oWorker.Start()
        ' The five-second bound makes a missing signal fail instead of hang; Join ensures the
        ' callback has run before oCalledBack is checked.
        Assert.True(oResult.AsyncWaitHandle.WaitOne(5000))
        oWorker.Join()

        Assert.True(oResult.IsCompleted)
        Assert.False(oResult.CompletedSynchronously)
        Assert.Same(oResult, oCalledBack)
        Assert.Equal("chain 1", oResult.AsyncState)
        Assert.Equal("option chain not received", Assert.Throws(Of TimeoutException)(Sub() oResult.CheckForError()).Message)
    End Sub

End Class
