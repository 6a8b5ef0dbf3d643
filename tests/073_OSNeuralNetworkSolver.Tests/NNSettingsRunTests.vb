' Builds a throwaway strategy database of long and short training samples, then drives the NN
' Score dialog and training the way the host does. SetUp runs the settings control to size two
' fresh networks; frmNNRun trains both from the database tables; the saved networks are then found
' and reloaded, and they predict. Each test assigns the host process to the shared
' modMain.goProcess before any network code runs. Each temp file is deleted in a Finally. The
' assembly attribute turns off parallel runs, so tests never share that global at the same time.
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The NN Score block's dialog and training as 098 drives them: ctlNNSettings shows the two
''' networks, takes the block's input count and hands the settings back; frmNNRun trains both
''' networks on the samples collected in the strategy database and saves them; the saved long
''' network is loaded and predicts.
''' </summary>
Public Class NNSettingsRunTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets a fresh host process in the
    ''' shared global.
    ''' </summary>
    Public Sub New()
        modMain.goProcess = New Host.CHostProcess()
    End Sub

    ''' <summary>
    ''' 200 samples per side of two inputs on [-1, 1]: the long target is 0.6 x1 - 0.3 x2, the
    ''' short one its negative.
    ''' </summary>
    Private Shared Function MakeStrategy(ByVal sUniqueID As String, ByVal nSamples As Integer) As String
        ' A GUID file name keeps runs apart; the file is created empty before the connection opens
        ' it as its data source.
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "nn" & Guid.NewGuid().ToString("N") & ".ots")
        IO.File.WriteAllBytes(sPath, New Byte() {})
        Using oConn As New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
            oConn.Open()
            For Each sSide As String In New String() {"-L", "-S"}
                Dim sTable As String = sUniqueID & "_Data" & sSide
                ' Each side gets its own table, ID & "_Data-L" or "_Data-S", whose Input1 and
                ' Input2 columns match the two inputs that SetUp gives the networks.
                oConn.ExecuteNonQuery("CREATE TABLE [" & sTable & "] ([Rec] INT, [Symbol] TEXT(255), [Date] DATE, [TargetDate] DATE, [Use] INT, [Target] FLOAT, [Input1] FLOAT, [Input2] FLOAT)")
                Dim sSelect As String = "SELECT * FROM [" & sTable & "]"
                ' Loading the empty table gives NewRow its columns; the Update after the loop
                ' writes the added rows back through the same SELECT.
                Dim dtData As DataTable = oConn.GetDataTable(sSelect, sTable)
                ' With nSamples 0 both tables exist but stay empty, which
                ' RunWithoutSamplesTrainsNothing relies on.
                For i As Integer = 0 To nSamples - 1
                    Dim oRow As DataRow = dtData.NewRow()
                    ' Worked case i = 0: x1 = sin 0 = 0 and x2 = cos 0 = 1, so the long target is
                    ' -0.3 and the short one is 0.3.
                    Dim fX1 As Single = CSng(Math.Sin(i * 0.7)), fX2 As Single = CSng(Math.Cos(i * 1.3))
                    oRow("Rec") = i + 1
                    oRow("Symbol") = "AAA"
                    oRow("Date") = #1/1/2020#.AddDays(i)
                    oRow("TargetDate") = #1/1/2020#.AddDays(i + 1)
                    oRow("Use") = 0
                    oRow("Input1") = fX1
                    oRow("Input2") = fX2
                    oRow("Target") = If(sSide = "-L", 1, -1) * (0.6F * fX1 - 0.3F * fX2)
                    dtData.Rows.Add(oRow)
                Next
                oConn.Update(dtData, sSelect)
            Next
            oConn.Close()
        End Using
        Return sPath
    End Function

    ''' <summary>
    ''' nInputs is 0 for networks the dialog sizes (SetUp passes 2 to ChangeInput), and 2 for
    ''' networks loaded straight from the database.
    ''' </summary>
    Private Shared Function NewNetwork(ByVal sPath As String, ByVal nInputs As Short) As CNeuralNetwork
        Dim oNN As New CNeuralNetwork()
        oNN.Inputs = nInputs
        oNN.InitializeSettings()
        oNN.Path = sPath
        oNN.Global = True
        oNN.Epochs = 400
        oNN.Precision = 4
        Return oNN
    End Function

    ''' <summary>The dialog's part: the settings control sized for two inputs per side.</summary>
    Private Shared Sub SetUp(ByVal oLongNN As CNeuralNetwork, ByVal oShortNN As CNeuralNetwork, ByRef bShowLong As Boolean)
        ' Dirty must be False straight after Initialize and True after these calls, and
        ' ValidateInput must pass before GetValues copies the control's values into both networks
        ' and into bShowLong.
        Using oSettings As New ctlNNSettings()
            oSettings.Initialize(oLongNN, oShortNN, True, True, False, Nothing)
            Assert.False(oSettings.Dirty)
            oSettings.ChangeInput(2, 2)
            oSettings.SaveSettings(2, 2)
            oSettings.SetAutomaticSettings(2, True)
            oSettings.SetAutomaticSettings(2, False)
            Assert.True(oSettings.Dirty)
            Assert.True(oSettings.ValidateInput(False))
            oSettings.GetValues(oLongNN, oShortNN, bShowLong)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsTrainAndPredict()
        Dim sPath As String = MakeStrategy("NN1", 200)
        Try
            Dim oLongNN As CNeuralNetwork = NewNetwork(sPath, 0)
            Dim oShortNN As CNeuralNetwork = NewNetwork(sPath, 0)
            Dim bShowLong As Boolean
            SetUp(oLongNN, oShortNN, bShowLong)
            ' bShowLong follows the third Initialize argument in both tests here: True from SetUp,
            ' False in SettingsRejectAHiddenLayerOfNoNeurons.
            Assert.True(bShowLong)
            ' Automatic sizes: 1.5 hidden neurons per input, at least 500 samples.
            Assert.Equal(2S, oLongNN.Inputs)
            ' 2 inputs x 1.5 = 3 hidden neurons; MaxSamples is 500 even though each table holds
            ' only 200 rows.
            Assert.Equal(3S, oLongNN.HiddenNeurons)
            Assert.Equal(3S, oShortNN.HiddenNeurons)
            Assert.Equal(500, oShortNN.MaxSamples)
            Assert.True(oLongNN.Global)

            Dim bTrained As Boolean
            Using oTrainingDlg As New frmNNRun()
                oTrainingDlg.Show()
                ' The ID passed to Run is the same one used for the table names, so Run trains on
                ' those samples and saves both networks under it.
                bTrained = oTrainingDlg.Run("NN1", Nothing, Nothing, oLongNN, oShortNN, New Integer() {0, 0}, New Integer() {0, 0}, True)
            End Using
            Assert.True(bTrained)

            ' Both networks are in the database; the long one loads and predicts x1 = 0.5,
            ' x2 = -0.5 as 0.6 * 0.5 + 0.3 * 0.5 = 0.45, the short one its negative.
            Dim oConn As New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
            Dim bLong, bShort, bLongT, bShortT, bCluster, bDynamic As Boolean
            oConn.Open()
            ' The result comes back through the ByRef flags, and only the long and short flags are
            ' checked.
            oLongNN.CheckNetworkExistance(oConn, "NN1", bLong, bShort, bLongT, bShortT, bCluster, bDynamic)
            oConn.Close()
            Assert.True(bLong)
            Assert.True(bShort)

            For Each bSide As Boolean In New Boolean() {True, False}
                Dim oLoaded As CNeuralNetwork = NewNetwork(sPath, 2)
                Dim bData, bRegression As Boolean
                ' Both sides are loaded at the long network's LastDate; Rescale and InvRescale are
                ' then called on the loaded network, with index 0 and 1 for the inputs and 2 for
                ' the target.
                Assert.True(oLoaded.LoadNetwork(bSide, "NN1", "", oLongNN.LastDate, 0, New Integer() {0, 0}, bData, bRegression))
                Dim afIn() As Single = {oLoaded.Rescale(0.5, 0), oLoaded.Rescale(-0.5, 1)}
                ' The long side expects 0.45 inside [0.4, 0.5]; the short side expects -0.45
                ' inside [-0.5, -0.4].
                Assert.InRange(oLoaded.InvRescale(oLoaded.RunNetwork(afIn), 2), If(bSide, 0.4, -0.5), If(bSide, 0.5, -0.4))
            Next
        Finally
            IO.File.Delete(sPath)
        End Try
    End Sub

    <Fact>
    Public Sub RunWithoutSamplesTrainsNothing()
        Dim sPath As String = MakeStrategy("NN2", 0)
        Try
            Dim oLongNN As CNeuralNetwork = NewNetwork(sPath, 0)
            Dim oShortNN As CNeuralNetwork = NewNetwork(sPath, 0)
            ' Only the long side is asked for, and with empty tables Run returns False.
            oLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuLong
            Dim bShowLong As Boolean
            SetUp(oLongNN, oShortNN, bShowLong)
            Using oTrainingDlg As New frmNNRun()
                oTrainingDlg.Show()
                Assert.False(oTrainingDlg.Run("NN2", Nothing, Nothing, oLongNN, oShortNN, New Integer() {0, 0}, New Integer() {0, 0}, True))
            End Using
        Finally
            IO.File.Delete(sPath)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsRejectAHiddenLayerOfNoNeurons()
        ' An empty path: these networks are only set and read back, never saved.
        Dim oLongNN As CNeuralNetwork = NewNetwork("", 0)
        Dim oShortNN As CNeuralNetwork = NewNetwork("", 0)
        oLongNN.Automatic = False
        Using oSettings As New ctlNNSettings()
            oSettings.Initialize(oLongNN, oShortNN, False, True, False, Nothing)
            ' Find searches nested controls by name and takes the first match; 0 hidden neurons
            ' fails validation and 7 passes.
            oSettings.Controls.Find("txtHidden", True)(0).Text = "0"
            Assert.False(oSettings.ValidateInput(False))
            oSettings.Controls.Find("txtHidden", True)(0).Text = "7"
            Assert.True(oSettings.ValidateInput(False))
            Dim bShowLong As Boolean = True
            ' bShowLong starts as True so that the False read back after the call is shown to come
            ' from GetValues.
            oSettings.GetValues(oLongNN, oShortNN, bShowLong)
            Assert.False(bShowLong)
            Assert.Equal(7S, oShortNN.HiddenNeurons)
        End Using
    End Sub

End Class
