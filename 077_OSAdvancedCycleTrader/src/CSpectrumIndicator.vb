' Draws a cycle-period heatmap from an autoregressive power spectrum of a weighted-smoothed close,
' and as an entry filter returns for each record the period with the highest power. CreatePlot
' smooths the closes. It packs them with the window, fit order and period range into one
' CSpectrumParam that every worker shares, then queues CalculateBar on the thread pool once for
' each record with enough history. Each worker fits lag coefficients by least squares over its
' window, evaluates power at 100 evenly spaced periods, and writes normalized powers and the peak
' period into its own CSpectrumThread before raising bRecordDone. CreatePlot polls those flags in
' record order and only then reads the results, either blending the three line colors into heatmap
' rows or copying the peak period out.
Imports System.Drawing
Imports System.Threading
Imports EldeLin


Public Class CSpectrumIndicator
    Inherits CIndicatorBase

    ''' <summary>
    ''' Inputs shared by every worker of one CreatePlot call; all fields are ReadOnly and set only
    ''' in the constructor, and the price array is held by reference, so the workers read one array.
    ''' </summary>
    Private Class CSpectrumParam
        Public ReadOnly mafClose() As Single              ' data for calculating the spectrum
        Public ReadOnly mnWindow As Integer                 ' window length for calculating spectrum
        Public ReadOnly mnParamCount As Integer             ' number parameters in window
        Public ReadOnly mnLines As Integer                  ' number of lines for calculating spectrum
        ''' <summary>
        ''' In CreatePlot the minimum is fixed at 6 and the maximum is the Max Cycles parameter,
        ''' which is also used as mnParamCount.
        ''' </summary>
        Public ReadOnly mnMinPeriod As Integer
        Public ReadOnly mnMaxPeriod As Integer

        Public Sub New(ByVal afClose() As Single, ByVal nWindow As Integer, ByVal nParamCount As Integer, ByVal nLines As Integer, ByVal nMinPeriod As Integer, ByVal nMaxPeriod As Integer)

            mafClose = afClose
            mnWindow = nWindow
            mnParamCount = nParamCount
            mnLines = nLines
            mnMinPeriod = nMinPeriod
            mnMaxPeriod = nMaxPeriod

        End Sub
    End Class

    ' thread class 
    Private Class CSpectrumThread
        ''' <summary>
        ''' Per-record work item and result slot: CreatePlot sets nRec and oParam and sizes afPower
        ''' before queuing; the worker fills afPower and fMaxPeriod, and its Finally sets
        ''' bRecordDone.
        ''' </summary>
        Public nRec As Integer
        Public afPower() As Single
        Public fMaxPeriod As Single
        Public bRecordDone As Boolean
        Public oParam As CSpectrumParam
    End Class

    ''' <summary>
    ''' The three line colors are not drawn as lines; CreatePlot reads manLineColor(0), (1) and (2)
    ''' as the hot, medium and cold ends of the heatmap gradient.
    ''' </summary>
    Public Sub New()

        Dim asParamNames() As String = {"Periods", "Max Cycles"}
        Dim aeParamTypes() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}
        Dim afParamDefaultValue() As Single = {50, 20}
        Dim asLineNames() As String = {"Hot", "Medium", "Cold"}
        Dim aclrLineColors() As Color = {Color.White, Color.Pink, Color.Blue}
        Dim aeLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anLineWidth() As Int16 = {1, 1, 1}
        Dim afParamStepValue() As Single = {2, 2}
        Dim afParamWidth() As Single = {100, 50}
        Dim afOptMinValue() As Single = {2, 2}
        Dim afOptMaxValue() As Single = {20, 50}
        Dim afOptStepValue() As Single = {1, 1, 1, 1}
        Dim abCanOptimize() As Boolean = {False, False}

        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        MyBase.InitializeDescription("Spectrum", "Spec", "Spectrum")
        MyBase.InitializeDisplaySettings(3, asLineNames, aclrLineColors, aeLineStyles, anLineWidth)
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aeParamTypes, afParamDefaultValue)
        MyBase.InitializeParameterDisplaySettings(afParamStepValue, afParamWidth)
        MyBase.InitializeOptimization(afOptMinValue, afOptMaxValue, afOptStepValue, abCanOptimize)
    End Sub


    ''' <summary>
    ''' Only Periods is checked here; Max Cycles is accepted as given.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If CInt(ParameterValue(0)) < 2 Then
            sErrorDescription = EldeLin.modLocalize.TL("Periods cannot be less than two.")
            Return False
        End If
        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        CreatePlot(oDP, Nothing, True, oPlot)
    End Sub

    ''' <summary>
    ''' The long and short outputs are the same array of peak periods per record, filled by
    ''' CreatePlot with bPlot False; records that were never queued hold 0.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        If CreatePlot(oDP, afLongIndicator, False, Nothing) = False Then
            Return False
        End If
        afShortIndicator = afLongIndicator
        Return True
    End Function

    ''' <summary>
    ''' Runs on a thread-pool thread for one record. It fits mnParamCount lag coefficients that
    ''' predict each smoothed price from the mnParamCount prices before it, then evaluates that
    ''' fitted model as a power spectrum.
    ''' </summary>
    Public Shared Sub CalculateBar(ByVal oObject As Object)
        Dim oThread As CSpectrumThread = CType(oObject, CSpectrumThread)
        Dim oParam As CSpectrumParam = oThread.oParam


        ' apply lse to find highest power
        Dim aadM(oParam.mnWindow - 1, oParam.mnParamCount - 1) As Double
        Dim adY(oParam.mnWindow - 1) As Double
        Try

            For i As Integer = 0 To oParam.mnWindow - 1
                ' assemble matrix to get extimated close from
                For j As Integer = 0 To oParam.mnParamCount - 1
                    ' Row i holds the prices 0 to mnParamCount - 1 steps before target i + 1. The
                    ' lowest index read is nRec - mnWindow - mnParamCount + 1, which the queuing
                    ' threshold keeps at 2 or more. Example: nRec 71, window 50, count 20 gives 71
                    ' - 50 + 0 - 19 = 2.
                    aadM(i, j) = oParam.mafClose(oThread.nRec - oParam.mnWindow + i - j)
                Next
                ' At i = mnWindow - 1 the target is nRec itself, so each fit uses prices up to and
                ' including its own record.
                adY(i) = oParam.mafClose(oThread.nRec - oParam.mnWindow + i + 1)
            Next

            Dim aadT As Double(,) = Matrix.SpecialMultiply(Matrix.Transpose(aadM), CType(aadM.Clone, Double(,)))
            Dim dDet As Double = Matrix.Det(aadT)
            ' A determinant below 1e-8, a negative one included, scales the diagonal up by 0.001
            ' percent to move the matrix away from singularity before the Cholesky step.
            If dDet < 0.00000001 Then
                ' avoid singularities
                For i As Integer = 0 To oParam.mnParamCount - 1
                    aadT(i, i) = aadT(i, i) * 1.00001
                Next
            End If
            Dim aadR As Double(,) = Matrix.CholeskyDecomp(aadT)
            ' Solves for the coefficients with the factor from CholeskyDecomp, LowerSolve on the
            ' factor applied to the transposed M times adY, then UpperSolve on its transpose;
            ' adX(j - 1) is the coefficient of lag j.
            Dim adX As Double() = Matrix.UpperSolve(Matrix.Transpose(aadR), Matrix.LowerSolve(aadR, Matrix.Multiply(Matrix.Transpose(aadM), adY)))

            Dim dMaxPower As Double = 0
            Dim fZ As Single
            Dim fMaxPeriod As Single = oParam.mnMinPeriod
            Dim adSpect(oParam.mnLines - 1) As Double
            Dim dReal As Double
            Dim dImag As Double
            Dim dWeight As Double
            For i As Integer = 0 To oParam.mnLines - 1
                ' get spectral power at each line
                dReal = 0
                dImag = 0
                dWeight = 1 / (oParam.mnMinPeriod + i * (oParam.mnMaxPeriod - oParam.mnMinPeriod) / oParam.mnLines)
                For j As Integer = 1 To oParam.mnParamCount
                    ' 6.28 approximates two pi, so each term is the lag-j coefficient projected
                    ' onto this frequency.
                    dReal += adX(j - 1) * System.Math.Cos(6.28 * dWeight * j)
                    dImag += adX(j - 1) * System.Math.Sin(6.28 * dWeight * j)
                Next
                dReal = 1 - dReal
                ' Power is the reciprocal of the squared distance of 1 minus the summed terms from
                ' zero; where the fitted model resonates the denominator is small and the power
                ' large.
                fZ = CSng(1 / (dReal * dReal + dImag * dImag))
                ' Ties keep the earlier, shorter period because the test is strictly greater.
                If fZ > dMaxPower Then
                    dMaxPower = fZ
                    fMaxPeriod = CSng(oParam.mnMinPeriod + i * (oParam.mnMaxPeriod - oParam.mnMinPeriod) / oParam.mnLines)
                End If
                dMaxPower = System.Math.Max(dMaxPower, fZ)
                adSpect(i) = fZ
            Next
            oThread.fMaxPeriod = fMaxPeriod

            ' Normalize power in range 0->1   '
            For i As Integer = 0 To oParam.mnLines - 1
                ' Dividing by the peak gives 1 at the strongest line and fractions elsewhere;
                ' anything below zero is raised to zero.
                oThread.afPower(i) = CSng(System.Math.Max(adSpect(i) / dMaxPower, 0))
            Next

        Catch ex As Exception
            ' A failed fit leaves this record's outputs at their initial values.
        Finally
            ' Runs whether or not the fit threw, so the polling loop in CreatePlot sees every
            ' queued record finish.
            oThread.bRecordDone = True
        End Try
    End Sub

    ''' <summary>
    ''' Does the whole computation in one pass. With bPlot True it draws through oPlot; with bPlot
    ''' False it returns the peak period per record in afSpectrum. Plot passes Nothing for
    ''' afSpectrum, and the ReDim below gives it a new array.
    ''' </summary>
    Private Function CreatePlot(ByRef oDP As CNSDPBase, ByRef afSpectrum() As Single, ByVal bPlot As Boolean, ByRef oPlot As CSystemPlotExBase) As Boolean

        Dim afEMA(oDP.NumRec - 1) As Single
        Dim anData(oDP.NumRec - 1) As Integer
        Dim afLimitMax(oDP.NumRec - 1) As Single
        Dim afLimitMin(oDP.NumRec - 1) As Single

        ' get line parameters
        Dim clrHi As Color = Color.FromArgb(manLineColor(0))
        Dim clrMdl As Color = Color.FromArgb(manLineColor(1))
        Dim clrLo As Color = Color.FromArgb(manLineColor(2))


        ReDim afSpectrum(oDP.NumRec - 1)
        Dim afPrice(oDP.NumRec - 1) As Single
        ' get smoothed price
        For i As Integer = 3 To oDP.NumRec - 1
            ' Weighted average of the last four closes, 4-3-2-1 over 10; records 0 to 2 stay at
            ' zero. Example: closes 10, 11, 12, 13 ending at i give (52 + 36 + 22 + 10) / 10 = 12.
            afPrice(i) = (4 * oDP.ArrClose(i) + 3 * oDP.ArrClose(i - 1) + 2 * oDP.ArrClose(i - 2) + oDP.ArrClose(i - 3)) / 10
        Next

        ' set parameters
        Dim oParam As New CSpectrumParam(afPrice, _
            CInt(Me.ParameterValue(0)), _
            CInt(Me.ParameterValue(1)), _
            100, 6, _
            CInt(Me.ParameterValue(1)))            ' limit cycle lenth by periods

        ' run parallel threads to calculate power and max period 
        Dim aoThread(oDP.NumRec - 1) As CSpectrumThread
        ' Every record gets a result object so the color pass can index aoThread(j1) directly.
        ' Records below mnParamCount + mnWindow + 1, which is 71 with defaults, are never queued
        ' and keep zero powers and a zero peak period.
        For i As Integer = 0 To oDP.NumRec - 1
            aoThread(i) = New CSpectrumThread
            aoThread(i).nRec = i
            aoThread(i).oParam = oParam
            ReDim aoThread(i).afPower(oParam.mnLines - 1)

            If i >= oParam.mnParamCount + oParam.mnWindow + 1 Then
                ' All workers share one oParam and one price array, which they only read; each
                ' writes only to its own CSpectrumThread.
                ThreadPool.QueueUserWorkItem(AddressOf CalculateBar, aoThread(i))
            End If
        Next

        ' wait for threads to complete
        ' some delay is necessary because the production of output is faster
        ' than calculating the power
        Dim nThread As Integer = oParam.mnParamCount + oParam.mnWindow + 1
        ' Walks the records in order and sleeps 5 ms whenever the next one is unfinished, so the
        ' loop ends only after every queued record has set bRecordDone.
        Do While nThread <= oDP.NumRec - 1
            If aoThread(nThread).bRecordDone Then
                nThread += 1
            Else
                Thread.Sleep(5)
            End If
        Loop


        Dim nRed As Integer, nGrn As Integer, nBlu As Integer
        For i As Integer = 0 To oParam.mnLines - 1
            ' create heatmap and max period
            Dim fPeriod As Single = oParam.mnMinPeriod + i * (oParam.mnMaxPeriod - oParam.mnMinPeriod) / oParam.mnLines
            For j1 As Integer = 0 To oDP.NumRec - 1
                afLimitMax(j1) = oParam.mnMaxPeriod
                afLimitMin(j1) = oParam.mnMinPeriod
                afEMA(j1) = fPeriod
                ' Normalized power is doubled to the range 0 to 2. Below 1 it blends cold toward
                ' medium; at 1 or more it subtracts 1 and blends medium toward hot. Example: power
                ' 0.75 gives 1.5, then 0.5, halfway between medium and hot.
                Dim fVal As Single = 2 * aoThread(j1).afPower(i)

                If bPlot Then

                    ' create color
                    If fVal < 1 Then
                        nRed = CInt(fVal * clrMdl.R + (1 - fVal) * clrLo.R)
                        nGrn = CInt(fVal * clrMdl.G + (1 - fVal) * clrLo.G)
                        nBlu = CInt(fVal * clrMdl.B + (1 - fVal) * clrLo.B)
                    Else
                        fVal = fVal - 1
                        nRed = CInt(fVal * clrHi.R + (1 - fVal) * clrMdl.R)
                        nGrn = CInt(fVal * clrHi.G + (1 - fVal) * clrMdl.G)
                        nBlu = CInt(fVal * clrHi.B + (1 - fVal) * clrMdl.B)
                    End If
                    ' Packs the channels as 0xRRGGBB.
                    anData(j1) = &H10000 * nRed + &H100 * nGrn + nBlu
                Else
                    ' The same peak period is written once per line, so every write leaves the
                    ' same value.
                    afSpectrum(j1) = aoThread(j1).fMaxPeriod
                End If
            Next

            If bPlot Then
                ' One call per line draws that period's row across all records.
                oPlot.PlotFullHeatmap(fPeriod, oParam.mnMinPeriod, oParam.mnMaxPeriod, oParam.mnLines, 0, oDP.NumRec - 1, anData)
            End If
        Next
        ' Sets the vertical scale to run from the minimum period to the maximum period.
        If bPlot Then oPlot.PlotFullScaleAuto(afLimitMin, afLimitMax)

        Return True
    End Function

End Class
