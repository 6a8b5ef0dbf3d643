Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization

''' <summary>
''' The consensus matrix: a fuzzy-logic rule matrix with one row per input and one column per bin
''' of that input. Each input's value falls in one bin of its grid (NumBins - 1 ascending bounds),
''' and the coefficient of that bin is the input's vote for the target. RunFuzzyLogic averages the
''' votes of the inputs whose condition holds (the consensus, in target units), and RescaleScore
''' places that prediction on the 101-point output grid, giving a score from 0 to 100.
''' The 098 Consensus block and 079's Market Timing indicator use it; training, statistics and
''' persistence are in CMatrix.Training.vb and CMatrix.Persistence.vb.
''' </summary>
<Serializable()> _
Partial Public Class CMatrix
    Implements ISerializable

    ''' <summary>
    ''' Table suffixes, appended to the block's unique ID. L and S keep long and short apart.
    ''' </summary>
    Public Const LONG_DATA_TABLE As String = "_Data-L"
    Public Const SHORT_DATA_TABLE As String = "_Data-S"
    Public Const LONG_MATRIX_TABLE As String = "_Matrix-L"
    Public Const SHORT_MATRIX_TABLE As String = "_Matrix-S"
    Public Const LONG_GRID_TABLE As String = "_Grid-L"
    Public Const SHORT_GRID_TABLE As String = "_Grid-S"
    Public Const LONG_OUTPUTGRID_TABLE As String = "_OutputGrid-L"
    Public Const SHORT_OUTPUTGRID_TABLE As String = "_OutputGrid-S"
    Public Const LONG_INFO_TABLE As String = "_Certainty-L"
    Public Const SHORT_INFO_TABLE As String = "_Certainty-S"
    ''' <summary>
    ''' The output grid maps scores 0 to 100 in steps of 1, so it holds 101 values.
    ''' </summary>
    Public Const OUTPUT_GRID_POINTS As Integer = 100

    ''' <summary>
    ''' Values follow the fitness list of the target control (098 ctlAITarget), whose index is
    ''' stored as the block's target type.
    ''' </summary>
    Public Enum enuTargetType As Integer
        enuTargetTypeProfitPerTrade = 0
        enuTargetTypeProfitPYear = 1
        enuTargetTypeProfitPerTradeBinary = 2
        enuTargetTypeSignalToNoiseRatio = 3
        enuTargetTypeExcursion = 4
        enuTargetTypeWildersRisk = 5
        enuTargetTypeVBAScript = 6
    End Enum

    ''' <summary>
    ''' 0 (the block's default "TrainFor") trains both sides.
    ''' </summary>
    Public Enum enuTrainFor As Integer
        enuTrainForBoth = 0
        enuTrainForLong = 1
        enuTrainForShort = 2
    End Enum

    Public Delegate Sub EpochEventHandler(ByVal nEpoch As Integer, ByVal fCertainty As Single, ByVal fOOSCertainty As Single)

    ''' <summary>
    ''' Raised after each training epoch with the best individual's in-sample and out-of-sample
    ''' certainty.
    ''' </summary>
    Public Event Epoch As EpochEventHandler

    Private mnNumInputs As Short
    Private mnNumBins As Short
    Private mbGlobal As Boolean
    Private msPath As String
    Private mnTrainFor As enuTrainFor
    Private mbBackTest As Boolean
    Private mdLastDate As Date
    Private mnBarsPriorTo As Integer
    Private mbAutomatic As Boolean
    Private mbManual As Boolean
    Private mbDataMining As Boolean
    Private mnEpochs As Integer
    Private mnMaxSamples As Integer
    Private mnWarmUp As Integer
    Private mnPopulation As Integer
    Private mnSurvivors As Integer
    Private mnMutationRate As Integer
    Private mnConvergenceStop As Integer
    Private mbQuit As Boolean

    ''' <summary>Coefficients: row = input, column = bin.</summary>
    Private mafCoefficients(,) As Single
    ''' <summary>Bin bounds: row = input, column n = upper bound of bin n (NumBins - 1 columns).</summary>
    Private mafGrid(,) As Single
    ''' <summary>Prediction at each score 0 to 100.</summary>
    Private mafOutputGrid() As Single
    ''' <summary>Bins each input uses (2 for a filter, 3 for a system, NumBins otherwise).</summary>
    Private manBins() As Short
    Private mafCertainty() As Single
    Private mafOOSCertainty() As Single
    ''' <summary>
    ''' Data-mining statistics per input, filled by training or LoadMatrixStatistics.
    ''' </summary>
    Public matVariableStats() As OSUtility.modMiningUtils.tVariableStatistics

    Public Sub New()
        mnNumBins = 10
        mbGlobal = True
        mbBackTest = True
        mdLastDate = Today
        mnBarsPriorTo = 1000
        mbAutomatic = True
        mnEpochs = 1000
        mnMaxSamples = 10000
        mnPopulation = 100
        mnSurvivors = 5
        mnMutationRate = 10
        mnConvergenceStop = 100
    End Sub

    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        mnNumInputs = oData.GetInt16("mnNumInputs")
        mnNumBins = oData.GetInt16("mnNumBins")
        mbGlobal = oData.GetBoolean("mbGlobal")
        msPath = oData.GetString("msPath")
        mnTrainFor = CType(oData.GetInt32("mnTrainFor"), enuTrainFor)
        mbBackTest = oData.GetBoolean("mbBackTest")
        mdLastDate = oData.GetDateTime("mdLastDate")
        mnBarsPriorTo = oData.GetInt32("mnBarsPriorTo")
        mbAutomatic = oData.GetBoolean("mbAutomatic")
        mbManual = oData.GetBoolean("mbManual")
        mbDataMining = oData.GetBoolean("mbDataMining")
        mnEpochs = oData.GetInt32("mnEpochs")
        mnMaxSamples = oData.GetInt32("mnMaxSamples")
        mnWarmUp = oData.GetInt32("mnWarmUp")
        mnPopulation = oData.GetInt32("mnPopulation")
        mnSurvivors = oData.GetInt32("mnSurvivors")
        mnMutationRate = oData.GetInt32("mnMutationRate")
        mnConvergenceStop = oData.GetInt32("mnConvergenceStop")
        mafCoefficients = DirectCast(oData.GetValue("mafCoefficients", GetType(Single(,))), Single(,))
        mafGrid = DirectCast(oData.GetValue("mafGrid", GetType(Single(,))), Single(,))
        mafOutputGrid = DirectCast(oData.GetValue("mafOutputGrid", GetType(Single())), Single())
        manBins = DirectCast(oData.GetValue("manBins", GetType(Short())), Short())
        mafCertainty = DirectCast(oData.GetValue("mafCertainty", GetType(Single())), Single())
        mafOOSCertainty = DirectCast(oData.GetValue("mafOOSCertainty", GetType(Single())), Single())
    End Sub

    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        oData.AddValue("mnNumInputs", mnNumInputs)
        oData.AddValue("mnNumBins", mnNumBins)
        oData.AddValue("mbGlobal", mbGlobal)
        oData.AddValue("msPath", msPath)
        oData.AddValue("mnTrainFor", CInt(mnTrainFor))
        oData.AddValue("mbBackTest", mbBackTest)
        oData.AddValue("mdLastDate", mdLastDate)
        oData.AddValue("mnBarsPriorTo", mnBarsPriorTo)
        oData.AddValue("mbAutomatic", mbAutomatic)
        oData.AddValue("mbManual", mbManual)
        oData.AddValue("mbDataMining", mbDataMining)
        oData.AddValue("mnEpochs", mnEpochs)
        oData.AddValue("mnMaxSamples", mnMaxSamples)
        oData.AddValue("mnWarmUp", mnWarmUp)
        oData.AddValue("mnPopulation", mnPopulation)
        oData.AddValue("mnSurvivors", mnSurvivors)
        oData.AddValue("mnMutationRate", mnMutationRate)
        oData.AddValue("mnConvergenceStop", mnConvergenceStop)
        oData.AddValue("mafCoefficients", mafCoefficients, GetType(Single(,)))
        oData.AddValue("mafGrid", mafGrid, GetType(Single(,)))
        oData.AddValue("mafOutputGrid", mafOutputGrid, GetType(Single()))
        oData.AddValue("manBins", manBins, GetType(Short()))
        oData.AddValue("mafCertainty", mafCertainty, GetType(Single()))
        oData.AddValue("mafOOSCertainty", mafOOSCertainty, GetType(Single()))
    End Sub

#Region " Matrix "

    ''' <summary>
    ''' Sizes the coefficient, grid, output-grid and bin arrays for Inputs and NumBins; all values
    ''' start at 0 and every input uses NumBins bins until SetBinArray says otherwise.
    ''' </summary>
    Public Sub ResetMatrixDimension()
        Dim nInput As Integer

        ReDim mafCoefficients(mnNumInputs - 1, mnNumBins - 1)
        ReDim mafGrid(mnNumInputs - 1, Math.Max(mnNumBins - 2, 0))
        ReDim mafOutputGrid(OUTPUT_GRID_POINTS)
        ReDim manBins(mnNumInputs - 1)
        For nInput = 0 To mnNumInputs - 1
            manBins(nInput) = mnNumBins
        Next
    End Sub

    ''' <summary>
    ''' Drops the trained matrix (coefficients, grid, output grid, certainty and statistics) so the
    ''' matrix must be trained or loaded again before it scores.
    ''' </summary>
    Public Sub ResetMatrix()
        mafCoefficients = Nothing
        mafGrid = Nothing
        mafOutputGrid = Nothing
        mafCertainty = Nothing
        mafOOSCertainty = Nothing
        matVariableStats = Nothing
    End Sub

    Public Sub SetCoefficient(ByVal nInput As Integer, ByVal nBin As Integer, ByVal fValue As Single)
        mafCoefficients(nInput, nBin) = fValue
    End Sub

    Public Sub SetGridValue(ByVal nInput As Integer, ByVal nBound As Integer, ByVal fValue As Single)
        mafGrid(nInput, nBound) = fValue
    End Sub

    Public Sub SetOutputGridValue(ByVal nScore As Integer, ByVal fValue As Single)
        mafOutputGrid(nScore) = fValue
    End Sub

    ''' <summary>
    ''' Input types as 098 numbers them (modMiningUtils.enuAIMeasurementType): a filter (1) is true
    ''' or false and uses 2 bins, a system (2) gives no signal, long or short and uses 3; any other
    ''' type uses NumBins.
    ''' </summary>
    Public Sub SetBinArray(ByVal anInputTypes() As Integer)
        Dim nInput As Integer

        If manBins Is Nothing OrElse manBins.Length <> mnNumInputs Then ReDim manBins(mnNumInputs - 1)
        For nInput = 0 To mnNumInputs - 1
            Select Case anInputTypes(nInput)
                Case OSUtility.enuAIMeasurementType.enuFilter
                    manBins(nInput) = 2
                Case OSUtility.enuAIMeasurementType.enuSystem
                    manBins(nInput) = 3
                Case Else
                    manBins(nInput) = mnNumBins
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The bin of a value: the number of the input's bounds that lie at or below it.
    ''' </summary>
    Private Function GetBin(ByVal nInput As Integer, ByVal fValue As Single) As Integer
        Dim nBin As Integer

        For nBin = 0 To manBins(nInput) - 2
            If fValue < mafGrid(nInput, nBin) Then Return nBin
        Next
        Return manBins(nInput) - 1
    End Function

    ''' <summary>
    ''' True once the matrix has coefficients, bounds and an output grid to score with.
    ''' </summary>
    Public Function CheckGridExistance() As Boolean
        Return mafCoefficients IsNot Nothing AndAlso mafGrid IsNot Nothing AndAlso mafOutputGrid IsNot Nothing AndAlso manBins IsNot Nothing
    End Function

    ''' <summary>
    ''' The consensus prediction, in target units: the average coefficient of the bins the inputs
    ''' fall in, over the inputs whose abShow entry is True. NaN when no input takes part.
    ''' </summary>
    Public Function RunFuzzyLogic(ByVal afInputs() As Single, ByVal abShow() As Boolean) As Single
        Dim nInput As Integer
        Dim dSum As Double
        Dim nVotes As Integer

        For nInput = 0 To mnNumInputs - 1
            If abShow(nInput) Then
                dSum += mafCoefficients(nInput, GetBin(nInput, afInputs(nInput)))
                nVotes += 1
            End If
        Next
        If nVotes = 0 Then Return Single.NaN
        Return CSng(dSum / nVotes)
    End Function

    ''' <summary>
    ''' Places a prediction on the output grid: score n where the grid holds the prediction,
    ''' interpolated between grid points and extended beyond them along the end segments, so values
    ''' outside the grid give scores below 0 or above 100. NaN stays NaN.
    ''' </summary>
    Public Function RescaleScore(ByVal fPrediction As Single) As Single
        Dim n As Integer
        Dim fLow, fHigh As Single

        If Single.IsNaN(fPrediction) Then Return Single.NaN
        If fPrediction < mafOutputGrid(0) Then
            n = 0
        ElseIf fPrediction >= mafOutputGrid(OUTPUT_GRID_POINTS) Then
            n = OUTPUT_GRID_POINTS - 1
        Else
            n = 0
            Do While fPrediction >= mafOutputGrid(n + 1)
                n += 1
            Loop
        End If
        fLow = mafOutputGrid(n)
        fHigh = mafOutputGrid(n + 1)
        If fHigh = fLow Then Return n
        Return CSng(n + (CDbl(fPrediction) - fLow) / (CDbl(fHigh) - fLow))
    End Function

    ''' <summary>
    ''' The coefficient an input value selects (0-based input), with that bin's number and its
    ''' bounds: the grid bounds below and above it, or the bin's lowest and highest sample value at
    ''' the open ends when statistics are loaded.
    ''' </summary>
    Public Function GetCoefficient(ByVal nInput As Integer, ByVal fValue As Single, ByRef fLowRange As Single, ByRef fHighRange As Single, ByRef nBin As Integer) As Single
        nBin = GetBin(nInput, fValue)
        If nBin > 0 Then
            fLowRange = mafGrid(nInput, nBin - 1)
        ElseIf HasStats(nInput) Then
            fLowRange = matVariableStats(nInput).afBinLow(0)
        Else
            fLowRange = fValue
        End If
        If nBin < manBins(nInput) - 1 Then
            fHighRange = mafGrid(nInput, nBin)
        ElseIf HasStats(nInput) Then
            fHighRange = matVariableStats(nInput).afBinHigh(nBin)
        Else
            fHighRange = fValue
        End If
        Return mafCoefficients(nInput, nBin)
    End Function

    Private Function HasStats(ByVal nInput As Integer) As Boolean
        Return matVariableStats IsNot Nothing AndAlso nInput < matVariableStats.Length AndAlso matVariableStats(nInput).anSamples IsNot Nothing AndAlso matVariableStats(nInput).anSamples.Length = manBins(nInput)
    End Function

    ''' <summary>
    ''' The lowest and highest score one input (numbered from 1) can give, clamped to 0 to 100.
    ''' </summary>
    Public Sub GetMatrixRange(ByVal nInput As Integer, ByRef fMin As Single, ByRef fMax As Single)
        Dim nBin As Integer
        Dim fScore As Single

        If Not CheckGridExistance() OrElse nInput < 1 OrElse nInput > mnNumInputs Then Exit Sub
        fMin = 100
        fMax = 0
        For nBin = 0 To manBins(nInput - 1) - 1
            fScore = Math.Max(0, Math.Min(100, RescaleScore(mafCoefficients(nInput - 1, nBin))))
            fMin = Math.Min(fMin, fScore)
            fMax = Math.Max(fMax, fScore)
        Next
    End Sub

    ''' <summary>
    ''' Per bin of one input (0-based): the score the matrix gives and the score of the bin's
    ''' average sample target. False without a matrix or statistics for the input.
    ''' </summary>
    Public Function GetScores(ByVal nInput As Integer, ByRef afBinScores() As Single, ByRef afTargets() As Single) As Boolean
        Dim nBin As Integer

        If Not CheckGridExistance() OrElse Not HasStats(nInput) Then Return False
        ReDim afBinScores(manBins(nInput) - 1)
        ReDim afTargets(manBins(nInput) - 1)
        For nBin = 0 To manBins(nInput) - 1
            afBinScores(nBin) = RescaleScore(mafCoefficients(nInput, nBin))
            afTargets(nBin) = RescaleScore(matVariableStats(nInput).afAvg(nBin))
        Next
        Return True
    End Function

    ''' <summary>
    ''' Per bin of one input (0-based): the predicted target (coefficient) in afTargets and the
    ''' actual average target from afAvg in afBinScores; fTarget and fTargetStdDev are the mean and
    ''' standard deviation of the actual averages over the bins that hold samples.
    ''' </summary>
    Public Function GetMatrixPrediction(ByVal nInput As Integer, ByVal afAvg() As Single, ByRef afBinScores() As Single, ByRef afTargets() As Single, ByRef fTarget As Single, ByRef fTargetStdDev As Single) As Boolean
        Dim nBin As Integer
        Dim nCount As Integer
        Dim dSum, dSumSq As Double

        If Not CheckGridExistance() OrElse afAvg Is Nothing OrElse Not HasStats(nInput) Then Return False
        ReDim afBinScores(manBins(nInput) - 1)
        ReDim afTargets(manBins(nInput) - 1)
        For nBin = 0 To manBins(nInput) - 1
            afTargets(nBin) = mafCoefficients(nInput, nBin)
            afBinScores(nBin) = afAvg(nBin)
            If matVariableStats(nInput).anSamples(nBin) > 0 Then
                dSum += afAvg(nBin)
                dSumSq += CDbl(afAvg(nBin)) * afAvg(nBin)
                nCount += 1
            End If
        Next
        If nCount = 0 Then Return False
        fTarget = CSng(dSum / nCount)
        fTargetStdDev = CSng(Math.Sqrt(Math.Max(0, dSumSq / nCount - (dSum / nCount) ^ 2)))
        Return True
    End Function

    Public Sub Quit()
        mbQuit = True
    End Sub

#End Region

#Region " Properties "

    Public Property Inputs() As Short
        Get
            Return mnNumInputs
        End Get
        Set(ByVal value As Short)
            mnNumInputs = value
        End Set
    End Property

    Public Property NumBins() As Short
        Get
            Return mnNumBins
        End Get
        Set(ByVal value As Short)
            mnNumBins = value
        End Set
    End Property

    Public Property [Global]() As Boolean
        Get
            Return mbGlobal
        End Get
        Set(ByVal value As Boolean)
            mbGlobal = value
        End Set
    End Property

    Public Property Path() As String
        Get
            Return msPath
        End Get
        Set(ByVal value As String)
            msPath = value
        End Set
    End Property

    Public Property TrainFor() As enuTrainFor
        Get
            Return mnTrainFor
        End Get
        Set(ByVal value As enuTrainFor)
            mnTrainFor = value
        End Set
    End Property

    Public Property BackTest() As Boolean
        Get
            Return mbBackTest
        End Get
        Set(ByVal value As Boolean)
            mbBackTest = value
        End Set
    End Property

    Public Property LastDate() As Date
        Get
            Return mdLastDate
        End Get
        Set(ByVal value As Date)
            mdLastDate = value
        End Set
    End Property

    Public Property BarsPriorTo() As Integer
        Get
            Return mnBarsPriorTo
        End Get
        Set(ByVal value As Integer)
            mnBarsPriorTo = value
        End Set
    End Property

    ''' <summary>
    ''' Population, survivors, mutation rate and sample limit follow the number of inputs
    ''' (ctlMatrixSettings sets them) instead of being typed in.
    ''' </summary>
    Public Property Automatic() As Boolean
        Get
            Return mbAutomatic
        End Get
        Set(ByVal value As Boolean)
            mbAutomatic = value
        End Set
    End Property

    ''' <summary>
    ''' Training runs until it converges or is stopped, ignoring Epochs.
    ''' </summary>
    Public Property Manual() As Boolean
        Get
            Return mbManual
        End Get
        Set(ByVal value As Boolean)
            mbManual = value
        End Set
    End Property

    ''' <summary>
    ''' Training only bins the samples and stores their statistics; no matrix is fitted.
    ''' </summary>
    Public Property DataMining() As Boolean
        Get
            Return mbDataMining
        End Get
        Set(ByVal value As Boolean)
            mbDataMining = value
        End Set
    End Property

    Public Property Epochs() As Integer
        Get
            Return mnEpochs
        End Get
        Set(ByVal value As Integer)
            mnEpochs = value
        End Set
    End Property

    Public Property MaxSamples() As Integer
        Get
            Return mnMaxSamples
        End Get
        Set(ByVal value As Integer)
            mnMaxSamples = value
        End Set
    End Property

    Public Property WarmUp() As Integer
        Get
            Return mnWarmUp
        End Get
        Set(ByVal value As Integer)
            mnWarmUp = value
        End Set
    End Property

    Public Property Population() As Integer
        Get
            Return mnPopulation
        End Get
        Set(ByVal value As Integer)
            mnPopulation = value
        End Set
    End Property

    Public Property Survivors() As Integer
        Get
            Return mnSurvivors
        End Get
        Set(ByVal value As Integer)
            mnSurvivors = value
        End Set
    End Property

    ''' <summary>
    ''' Percent chance that a coefficient of a new individual is mutated.
    ''' </summary>
    Public Property MutationRate() As Integer
        Get
            Return mnMutationRate
        End Get
        Set(ByVal value As Integer)
            mnMutationRate = value
        End Set
    End Property

    ''' <summary>
    ''' Training stops after this many epochs without a better individual.
    ''' </summary>
    Public Property ConvergenceStop() As Integer
        Get
            Return mnConvergenceStop
        End Get
        Set(ByVal value As Integer)
            mnConvergenceStop = value
        End Set
    End Property

#End Region

End Class
