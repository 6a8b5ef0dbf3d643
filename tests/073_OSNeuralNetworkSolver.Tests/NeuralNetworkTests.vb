''' <summary>
''' The network as 098's scoring block and its run form drive it: settings, InitializeNetwork,
''' PerformBatchTrain, RunNetwork, SaveNetwork / LoadNetwork on the strategy's database file.
''' </summary>
Public Class NeuralNetworkTests

    ''' <summary>
    ''' Each test again gets a fresh host process in the shared global before it builds a network.
    ''' </summary>
    Public Sub New()
        modMain.goProcess = New Host.CHostProcess()
    End Sub

    ''' <summary>40 samples of target = 0.6 x1 - 0.3 x2 on [-1, 1].</summary>
    Private Shared Sub MakeData(ByRef afData(,) As Single, ByRef afTarget() As Single)
        ' Worked case i = 0: row 0 is (0, 1) and its target is 0.6 x 0 - 0.3 x 1 = -0.3.
        ReDim afData(39, 1)
        ReDim afTarget(39)
        For i As Integer = 0 To 39
            afData(i, 0) = CSng(Math.Sin(i * 0.7))
            afData(i, 1) = CSng(Math.Cos(i * 1.3))
            afTarget(i) = 0.6F * afData(i, 0) - 0.3F * afData(i, 1)
        Next
    End Sub

    ''' <summary>
    ''' Pass an empty path for networks that are trained and run but never saved.
    ''' </summary>
    Private Shared Function NewNetwork(ByVal sPath As String) As CNeuralNetwork
        Dim oNN As New CNeuralNetwork()
        oNN.Inputs = 2
        oNN.InitializeSettings()
        oNN.Epochs = 400
        oNN.Precision = 4
        oNN.Path = sPath
        oNN.Global = True
        Return oNN
    End Function

    ''' <summary>
    ''' The parameter is an Object so that Nothing can leave Global True and Dynamic untouched;
    ''' False or True sets both flags to that value.
    ''' </summary>
    Private Shared Function Trained(ByVal sPath As String, Optional ByVal bPerSymbolOrDynamic As Object = Nothing) As CNeuralNetwork
        Dim afData(,) As Single = Nothing, afTarget() As Single = Nothing
        MakeData(afData, afTarget)
        Dim oNN As CNeuralNetwork = NewNetwork(sPath)
        ' False: one network per symbol; True: a global network per end date.
        If bPerSymbolOrDynamic IsNot Nothing Then
            oNN.Global = CBool(bPerSymbolOrDynamic)
            oNN.Dynamic = CBool(bPerSymbolOrDynamic)
        End If
        ' Scaling is fitted on all 40 rows before InitializeNetwork and training; later calls use
        ' index 0 and 1 for the inputs and 2 for the target.
        oNN.RescaleDataSet(2, afData, afTarget, Nothing, Nothing, Nothing, Nothing, 40, New Integer() {0, 0}, False)
        oNN.InitializeNetwork()
        Dim afCert() As Single = Nothing, nLast As Integer
        ' nLast comes back as the last epoch run, and afCert holds a certainty for each epoch
        ' (read as afCert(nLast) in BatchTrainingLearnsTheTargets); SetCertainty is then given
        ' that epoch and the array.
        oNN.PerformBatchTrain(afData, afTarget, Nothing, Nothing, Nothing, Nothing, afCert, Nothing, Nothing, nLast, False, True, "NN Score", "", Today, 0)
        oNN.SetCertainty(nLast, afCert, Nothing, Nothing)
        Return oNN
    End Function

    <Fact>
    Public Sub SavedNetworkLoadsAndScoresTheSame()
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "nn" & Guid.NewGuid().ToString("N") & ".ots")
        IO.File.WriteAllBytes(sPath, New Byte() {})
        Try
            Dim oNN As CNeuralNetwork = Trained(sPath)
            ' The save key is the long side (True), the name, the symbol ("" here), the date and
            ' the last argument; LoadNetwork below uses the same key.
            oNN.SaveNetwork(True, "NN Score", "", #1/1/2020#, 0)

            Dim oLoaded As CNeuralNetwork = NewNetwork(sPath)
            Dim bData, bRegression As Boolean
            Assert.True(oLoaded.LoadNetwork(True, "NN Score", "", #1/1/2020#, 0, New Integer() {0, 0}, bData, bRegression))
            Dim afIn() As Single = {oNN.Rescale(0.5, 0), oNN.Rescale(-0.5, 1)}
            ' The outputs must agree to 5 decimal places, and the InvRescale check does the same
            ' for the restored target scaling.
            Assert.Equal(oNN.RunNetwork(afIn), oLoaded.RunNetwork(afIn), 5)
            Assert.Equal(oNN.InvRescale(0.3, 2), oLoaded.InvRescale(0.3, 2), 5)
        Finally
            IO.File.Delete(sPath)
        End Try
    End Sub

    <Fact>
    Public Sub PerSymbolDynamicAndClusterNetworksAreSavedAndListed()
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "nn" & Guid.NewGuid().ToString("N") & ".ots")
        IO.File.WriteAllBytes(sPath, New Byte() {})
        Try
            ' One network per symbol, each saved with its own key (the table's added constraint).
            Dim oIBM As CNeuralNetwork = Trained(sPath, False)
            oIBM.SaveNetwork(True, "NN Score", "IBM", #1/1/2020#, 0)
            ' The second network is trained and saved in one line, under its own symbol key.
            Trained(sPath, False).SaveNetwork(True, "NN Score", "MSFT", #1/1/2020#, 0)

            Dim oLoaded As CNeuralNetwork = NewNetwork(sPath)
            ' Global is False here, to match how the two symbol networks were saved.
            oLoaded.Global = False
            Dim asSymbols() As String = Nothing, adDates() As Date = Nothing, anIndividuals() As Integer = Nothing
            Dim oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sPath))
            oConn.Open()
            ' The results come back through the ByRef arrays; for enuSymbol they come back in
            ' asSymbols, and here they list in the order they were saved.
            Assert.True(oLoaded.GetTrainedNets(oConn, "NN Score", CNeuralNetwork.enuNetworkType.enuSymbol, asSymbols, adDates, anIndividuals))
            oConn.Close()
            Assert.Equal(New String() {"IBM", "MSFT"}, asSymbols)
            Dim bData, bRegression As Boolean
            Assert.True(oLoaded.LoadNetwork(True, "NN Score", "IBM", #1/1/2020#, 0, New Integer() {0, 0}, bData, bRegression))
            Dim afIn() As Single = {oIBM.Rescale(0.5, 0), oIBM.Rescale(-0.5, 1)}
            Assert.Equal(oIBM.RunNetwork(afIn), oLoaded.RunNetwork(afIn), 5)

            ' A dynamic network is saved per end date.
            Dim oDynamic As CNeuralNetwork = Trained(sPath, True)
            ' The same trained network is saved twice, and only the end date differs, so the
            ' enuDate listing returns both dates.
            oDynamic.SaveNetwork(True, "NN Dyn", "", #3/2/2020#, 0)
            oDynamic.SaveNetwork(True, "NN Dyn", "", #3/9/2020#, 0)
            oConn = New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sPath))
            oConn.Open()
            Assert.True(oDynamic.GetTrainedNets(oConn, "NN Dyn", CNeuralNetwork.enuNetworkType.enuDate, asSymbols, adDates, anIndividuals))
            oConn.Close()
            Assert.Equal(New Date() {#3/2/2020#, #3/9/2020#}, adDates)

            ' A cluster network is saved per individual.
            Dim oCluster As CNeuralNetwork = Trained(sPath)
            ' Cluster is set after training and before saving; the last SaveNetwork argument, 1
            ' and then 2, is what enuIndividual lists.
            oCluster.Cluster = True
            oCluster.SaveNetwork(True, "NN Clu", "", #1/1/2020#, 1)
            oCluster.SaveNetwork(True, "NN Clu", "", #1/1/2020#, 2)
            oConn = New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sPath))
            oConn.Open()
            Assert.True(oCluster.GetTrainedNets(oConn, "NN Clu", CNeuralNetwork.enuNetworkType.enuIndividual, asSymbols, adDates, anIndividuals))
            oConn.Close()
            Assert.Equal(New Integer() {1, 2}, anIndividuals)
        Finally
            IO.File.Delete(sPath)
        End Try
    End Sub

    <Fact>
    Public Sub DivergedWeightsFailConvergenceInAnyCulture()
        ' ru-RU writes decimals with a comma, so the check is also made under a culture other than
        ' the invariant one; the thread's own culture is restored in Finally.
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU")
        Try
            Dim afData(,) As Single = Nothing, afTarget() As Single = Nothing
            MakeData(afData, afTarget)
            Dim oNN As CNeuralNetwork = NewNetwork("")
            ' Adaptive is off so the huge rate is used as it stands; training still returns True,
            ' but CheckConvergence reports failure and nLast stops short of 400.
            oNN.LearningRate = 1.0E+38F
            oNN.Adaptive = False
            oNN.RescaleDataSet(2, afData, afTarget, Nothing, Nothing, Nothing, Nothing, 40, New Integer() {0, 0}, False)
            oNN.InitializeNetwork()
            Dim afCert() As Single = Nothing, nLast As Integer
            Assert.True(oNN.PerformBatchTrain(afData, afTarget, Nothing, Nothing, Nothing, Nothing, afCert, Nothing, Nothing, nLast, False, True, "NN Score", "", Today, 0))
            Assert.False(oNN.CheckConvergence())
            Assert.True(nLast < 400)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCulture
        End Try
    End Sub

    <Fact>
    Public Sub BinaryCloneScoresTheSame()
        Dim oNN As CNeuralNetwork = Trained("")
        Dim oCopy As CNeuralNetwork
        Using oStream As New IO.MemoryStream()
            ' After Serialize the stream position is set back to 0, so Deserialize reads from the
            ' start of the stream.
            Dim oFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            oFormatter.Serialize(oStream, oNN)
            oStream.Position = 0
            oCopy = CType(oFormatter.Deserialize(oStream), CNeuralNetwork)
        End Using
        ' Both networks get the inputs as scaled by the original, so only the weights are
        ' compared.
        Dim afIn() As Single = {oNN.Rescale(0.5, 0), oNN.Rescale(-0.5, 1)}
        Assert.Equal(oNN.RunNetwork(afIn), oCopy.RunNetwork(afIn), 5)
    End Sub

    <Fact>
    Public Sub BatchTrainingLearnsTheTargets()
        Dim afData(,) As Single = Nothing, afTarget() As Single = Nothing
        MakeData(afData, afTarget)
        Dim oNN As CNeuralNetwork = NewNetwork("")
        oNN.RescaleDataSet(2, afData, afTarget, Nothing, Nothing, Nothing, Nothing, 40, New Integer() {0, 0}, False)
        oNN.InitializeNetwork()
        Dim afCert() As Single = Nothing, afVal() As Single = Nothing, afGen() As Single = Nothing
        Dim nLast As Integer
        oNN.PerformBatchTrain(afData, afTarget, Nothing, Nothing, Nothing, Nothing, afCert, afVal, afGen, nLast, False, True, "NN Score", "", Today, 0)
        ' All 400 epochs run, the last certainty is over 95, and CalculateCertainty on the same
        ' data matches it to 2 decimals.
        Assert.Equal(400, nLast)
        Assert.True(afCert(nLast) > 95, "certainty " & afCert(nLast))
        Assert.Equal(oNN.CalculateCertainty(afData, afTarget), afCert(nLast), 2)
        Dim afIn() As Single = {oNN.Rescale(0.5, 0), oNN.Rescale(-0.5, 1)}
        ' 0.6 x 0.5 - 0.3 x (-0.5) = 0.45, inside [0.4, 0.5].
        Assert.InRange(oNN.InvRescale(oNN.RunNetwork(afIn), 2), 0.4, 0.5)
    End Sub
End Class
