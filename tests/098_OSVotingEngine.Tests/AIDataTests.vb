Imports OSUtility

''' <summary>
''' The NN Score block's inputs (its NNInputs table: Number, Measurement, Symbol, Timeframe, Dynamic, Tolerance, Signal,
''' Type) as the engine loads, runs and saves them, and the AI helpers' binning columns, which only an inputs table that
''' holds them keeps. The inputs are MV2C's signal (the Turtle plug-in), held 0 and 2 bars.
''' </summary>
Public Class AIDataTests

    Private Shared Function Connect(ByVal sPath As String) As CADOConnection
        Dim oConn As New CADOConnection(CADOConnection.FormatDSNJET(sPath))
        oConn.Open()
        Return oConn
    End Function

    Private Shared Sub AddInputs(ByVal sPath As String, ByVal sUniqueID As String)
        Using oConn As CADOConnection = Connect(sPath)
            For nInput As Integer = 1 To 2
                oConn.ExecuteNonQuery("INSERT INTO [" & sUniqueID & "_NNInputs] ([Number], [Measurement], [Symbol], [Timeframe], [Dynamic], [Tolerance], [Signal], [Type]) " &
                                      "VALUES (" & nInput & ", 'MV2C', '', 0, False, " & (2 * (nInput - 1)) & ", " & CInt(enuAISignalType.enuBoth) & ", " & CInt(enuAIMeasurementType.enuSystem) & ")")
            Next
            oConn.Close()
        End Using
    End Sub

    Private Shared Function InputRows(ByVal sPath As String, ByVal sUniqueID As String) As String()
        Using oConn As CADOConnection = Connect(sPath)
            Dim dtInputs As DataTable = oConn.GetDataTable("SELECT [Number], [Measurement], [Symbol], [Timeframe], [Dynamic], [Tolerance], [Signal], [Type] FROM [" & sUniqueID & "_NNInputs] ORDER BY [Number]", "Inputs")
            oConn.Close()
            Return dtInputs.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(",", r.ItemArray.Select(Function(o) Convert.ToString(o, Globalization.CultureInfo.InvariantCulture)))).ToArray()
        End Using
    End Function

    ''' <summary>Runs the blocks as a strategy on HostEngine's bars in a folder of its own, MV2C enabled at periods 1, 3.</summary>
    Private Shared Function RunStrategy(ByVal sFolder As String, ByVal sBlocks As String) As String
        HostEngine.Bars()
        Dim sDir As String = Path.Combine(HostEngine.Root, sFolder)
        Directory.CreateDirectory(Path.Combine(sDir, "Plugins"))
        File.Copy(GetType(OSTurtle.CTurtleDualSMA).Assembly.Location, Path.Combine(sDir, "Plugins", "OSTurtle.nsl.dll"), True)
        File.Copy(Path.Combine(HostEngine.Root, "bars.csv"), Path.Combine(sDir, "bars.csv"), True)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CVotingEngineLib).Assembly.Location, sBlocks, Path.Combine(sDir, "bars.csv"),
                                               "MV2C.Enabled=True", "MV2C.Periods 1.DefaultValue=1", "MV2C.Periods 2.DefaultValue=3"}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub NNScoreRunsOnItsTwoInputsUpToTheLicenceCheck()
        ' The first run makes the strategy with the block's empty inputs table; the strategy maker's editor adds two.
        Assert.Contains("block B2 CBlockScoring ""NN Score"" (Not Trained; Not Configured):", RunStrategy("NNScore", "CBlockSystemTesting+CBlockScoring"))
        AddInputs(Path.Combine(HostEngine.Root, "NNScore", "bars.ots"), "B2")
        ' The block loads both inputs (and MV2C's parameters for them); scoring needs the ARM2 licence, which nothing here
        ' grants: the vote line stays empty.
        Dim sOut As String = RunStrategy("NNScore", "CBlockSystemTesting+CBlockScoring")
        Assert.Matches("block B2 CBlockScoring ""NN Score"" \(Not Trained; 2 Inputs; Orders\):\r?\n  voted: 0 signals", sOut)
    End Sub

    <Fact>
    Public Sub NNScoreSavesItsInputRowsWithTheStrategy()
        HostEngine.Bars()
        Dim sPath As String = Path.Combine(HostEngine.Root, "NNSave.ots")
        Dim sCopy As String = Path.Combine(HostEngine.Root, "NNSaveCopy.ots")
        Call New CIni(sPath, "NN1").Dispose()
        Dim oBlock As CStrategyBlockBase = CVotingEngineLib.CreateStrategyBlock(GetType(CVotingEngineLib).Assembly.Location, "OSVotingEngine.CBlockScoring")
        oBlock.UniqueID = "NN1"
        oBlock.LoadSettings(sPath, "", "", "")
        oBlock.SaveSettings(sPath, False)
        AddInputs(sPath, "NN1")

        ' The block loaded with its inputs is saved into another strategy file, as the strategy maker saves a copy.
        oBlock = CVotingEngineLib.CreateStrategyBlock(GetType(CVotingEngineLib).Assembly.Location, "OSVotingEngine.CBlockScoring")
        oBlock.UniqueID = "NN1"
        oBlock.LoadSettings(sPath, "", "", "")
        Call New CIni(sCopy, "NN1").Dispose()
        oBlock.SaveSettings(sCopy, True)
        Assert.Equal({"1,MV2C,,0,False,0,3,2", "2,MV2C,,0,False,2,3,2"}, InputRows(sCopy, "NN1"))
    End Sub

    ''' <summary>The NN inputs table's 8 fields, as the block keeps them.</summary>
    Private Shared Function NNInputsTable() As DataTable
        Dim dtInputs As New DataTable("NN1_NNInputs")
        For Each sColumn As String In {"Number", "Measurement", "Symbol", "Timeframe", "Dynamic", "Tolerance", "Signal", "Type"}
            dtInputs.Columns.Add(sColumn, If(sColumn = "Measurement" OrElse sColumn = "Symbol", GetType(String), If(sColumn = "Dynamic", GetType(Boolean), GetType(Integer))))
        Next
        Return dtInputs
    End Function

    Private Shared Function SystemParamsTable() As DataTable
        Dim dtParams As New DataTable("NN1_SystemParams")
        dtParams.Columns.Add("Number", GetType(Integer))
        dtParams.Columns.Add("Parameter", GetType(Integer))
        dtParams.Columns.Add("ParameterName", GetType(String))
        dtParams.Columns.Add("Value", GetType(Single))
        Return dtParams
    End Function

    <Fact>
    Public Sub NeuralNetInputsAreWrittenToATableWithoutBinningColumns()
        Dim tInput As New TypeInput With {.nNumber = 3, .sFormula = "Close > Open", .sSymbol = "SPY", .nTimeframe = 1, .bDynamic = True,
                                          .nTolerance = 4, .nSignal = enuAISignalType.enuLong, .nType = enuAIMeasurementType.enuBoolean}
        Dim colInputs As New Collection From {tInput}
        Dim dtInputs As DataTable = NNInputsTable()
        modAIUtils.UpdateAIDataTables(colInputs, enuAIType.eNeuralNet, False, dtInputs, SystemParamsTable())
        Assert.Equal("3,Close > Open,SPY,1,True,4,1,4", String.Join(",", Assert.Single(dtInputs.Rows.Cast(Of DataRow)()).ItemArray))
    End Sub

    <Fact>
    Public Sub NeuralNetInputsReadTheBinningWhereTheTableHoldsIt()
        Dim dtInputs As DataTable = NNInputsTable()
        dtInputs.Rows.Add(1, "Close > Open", "", 0, False, 0, CInt(enuAISignalType.enuBoth), CInt(enuAIMeasurementType.enuBoolean))
        Dim colInputs As Collection = Nothing
        modAIUtils.InitInputs(dtInputs, SystemParamsTable(), enuAIType.eNeuralNet, False, colInputs)
        Assert.Equal(0, CType(colInputs(1), TypeInput).tBinSettings.nNumBinsSamples)

        For Each sColumn As String In {"Method", "BinsSamples", "BinsSize"}
            dtInputs.Columns.Add(sColumn, GetType(Integer))
        Next
        dtInputs.Columns.Add("Min", GetType(Single))
        dtInputs.Columns.Add("Max", GetType(Single))
        dtInputs.Columns.Add("Custom", GetType(String))
        With dtInputs.Rows(0)
            .Item("Method") = CInt(enuBinningMethod.enuSize)
            .Item("BinsSamples") = 5
            .Item("BinsSize") = 4
            .Item("Min") = -1.5F
            .Item("Max") = 2.5F
            .Item("Custom") = ""
        End With
        modAIUtils.InitInputs(dtInputs, SystemParamsTable(), enuAIType.eNeuralNet, False, colInputs)
        With CType(colInputs(1), TypeInput).tBinSettings
            Assert.Equal(enuBinningMethod.enuSize, .nBinningMethod)
            Assert.Equal({5, 4}, {.nNumBinsSamples, .nNumBinsSize})
            Assert.Equal({-1.5F, 2.5F}, {.fMinBin, .fMaxBin})
        End With
    End Sub

    ''' <summary>
    ''' A measurement input (a float formula) and a boolean one, as an AI block keeps them: their scripts saved and compiled in
    ''' the strategy's project (SaveInputScripts), the inputs loaded (InitInputs) and their values uploaded over the engine's
    ''' data provider of HostEngine's bars (UploadData), as the GA Signals and NN Score blocks collect and score them.
    ''' </summary>
    <Fact>
    Public Sub MeasurementInputIsComputedByItsFloatScriptOnTheBars()
        Dim oBars As Host.CBarsDP = HostEngine.Bars()
        Dim oDP As New CDP()
        oDP.Initialize(oBars.Symbol, oBars.Country, oBars.Exchange, oBars.SymbolType, oBars.TickSize, oBars.Period, oBars.TradePeriodPC, oBars.GetDPMgr(), oBars.COTCmdtyData(), oBars.SeasonalityData(), True)
        oDP.AddBarsToDP(oBars.NumRec, oBars.ArrOpen(), oBars.ArrHigh(), oBars.ArrLow(), oBars.ArrClose(), oBars.ArrVolume(), oBars.ArrDate(), oBars.ArrOpenInt(), False, True)
        Dim dtInputs As DataTable = NNInputsTable()
        dtInputs.Rows.Add(1, "(C + C[1]) / 2", "", 0, False, 0, CInt(enuAISignalType.enuBoth), CInt(enuAIMeasurementType.enuMeasurement))
        dtInputs.Rows.Add(2, "C > C[1]", "", 0, False, 0, CInt(enuAISignalType.enuBoth), CInt(enuAIMeasurementType.enuBoolean))
        Dim sRoot As String = OSVBA.CIDE.ScriptNameFix("AIData_NN1_")
        Assert.True(modAIUtils.SaveInputScripts(dtInputs, "", "", sRoot, sRoot & "Input", "AIData", enuAIType.eNeuralNet, True, True, New HashSet(Of String)))

        Dim colInputs As Collection = Nothing
        modAIUtils.InitInputs(dtInputs, SystemParamsTable(), enuAIType.eNeuralNet, False, colInputs)
        ' The measurement stays a measurement: it has no system to read.
        Assert.Equal(enuAIMeasurementType.enuMeasurement, CType(colInputs(1), TypeInput).nType)
        Assert.Null(CType(colInputs(1), TypeInput).oSystem)
        Dim afData(,) As Single = Nothing
        Assert.True(modAIUtils.UploadData(colInputs, "AIData", oDP, 1, oDP.NumRec - 1, sRoot & "Input", afData, Nothing, enuAIType.eNeuralNet, False, New SortedList()))

        ' Closes 10 11 12 13 12 11 10 9 10 11: the mean of each close and the one before it, and whether it rose (1) or not.
        Assert.Equal({10.5F, 11.5F, 12.5F, 12.5F, 11.5F, 10.5F, 9.5F, 9.5F, 10.5F}, Enumerable.Range(1, 9).Select(Function(n) afData(1, n)).ToArray())
        Assert.Equal({1.0F, 1, 1, 0, 0, 0, 0, 1, 1}, Enumerable.Range(1, 9).Select(Function(n) afData(2, n)).ToArray())
    End Sub

End Class
