' Generates long signals from a swing-pivot pattern. CreateSignals asks PivotBars to score each
' record, then adds a long signal where the score is positive and the record lies at least 100
' records past nStartRec. PivotBars computes a 10-bar Wilder volatility and seeds the pivot state
' with CPivots.bInitializePivots at record 21. It then passes every later record through
' CPivots.bCalculatePivots, which tracks a candidate extreme and confirms it as a pivot once the
' close reverses by more than one volatility unit. Each confirmation sets bSignalOK, which
' PivotBars consumes to score the latest run of pivots.
#Region " Imports "

Imports System.Math
Imports System.Drawing

Imports EldeLin
Imports EldeLin.CConversionLib

#End Region

Public Class CNSP33System
    Inherits CSystemBase

#Region " Parameter Array Indexes "

#End Region

#Region " Private Member Variables "


#End Region

#Region " Construction "

    ''' <summary>
    ''' This uses the same empty-parameter setup as the filter system. The differences are that it
    ''' registers as a pattern system and takes its display and parameter counts from the array
    ''' lengths, 1 and 0.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        Dim sPropietary As String = "Contoso Proprietary"

        Dim asDisplayName() As String = {"Indicator"}
        Dim acolLineColors() As Color = {Color.Blue}
        Dim aenuLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim anLineWidth() As Int16 = {3}

        Dim asParamName() As String = {}
        Dim aenuParamType() As enuParamType = {}
        Dim afParamValue() As Single = {}
        Dim afParamDisplayIncrement() As Single = {}
        Dim afParamDisplayMinValue() As Single = {}
        Dim afParamIncrement() As Single = {}
        Dim afParamMinValue() As Single = {}
        Dim afParamMaxValue() As Single = {}
        Dim abParamActive() As Boolean = {}
        Dim abParamShow() As Boolean = {}

        MakeProperietary()

        InitializeSystem(enuSystemClass.enuSystemClassPattern)

        InitializeDescription(220, _
          "NSP33 System", _
          "NSP33", _
          sPropietary)

        InitializeDisplaySettings(asDisplayName.Length, _
                                  asDisplayName, _
                                  acolLineColors, _
                                  aenuLineStyle, _
                                  anLineWidth)

        InitializeParameters(asParamName.Length, _
                             asParamName, _
                             aenuParamType, _
                             afParamValue)

        InitializeParameterDisplaySettings(afParamDisplayIncrement, _
                             afParamDisplayMinValue, _
                             abParamShow)

        InitializeOptimization(afParamIncrement, _
                               afParamMinValue, _
                               afParamMaxValue, _
                               abParamActive)


    End Sub

#End Region

#Region " Implementation "

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ValidParameters = True

    End Function

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
      ByVal oSignals As CSignalsBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal oPlot As CSystemPlotBase)


    End Sub

    ''' <summary>
    ''' This returns a fixed 100 records, whatever afMaxParam holds.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        Return 100

    End Function

    ''' <summary>
    ''' This function creates signals for the pivot system during the specified time period 
    ''' of record indexes (from startRec to endRec).
    ''' A long signal is added for each record where the pivot indicator is positive.
    ''' </summary>
    ''' <param name="nStartRec">Start record index</param>
    ''' <param name="nEndRec">End record index</param>
    ''' <param name="oDP">Data points</param>
    ''' <param name="oSignals">Array of type of signal arrays</param>
    ''' <param name="oIndicators">Indicator functions</param>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                       ByVal nEndRec As Integer, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oSignals As CSignalsBase, _
                                       ByVal oIndicators As CIndicatorLibBase)

        ' Define the long indicator array.
        Dim afLongIndicator(oDP.NumRec - 1) As Single

        ' Calculate warmup period.
        Dim nWarmupPeriod As Integer = WarmupPeriod(mafParamValue)
        Dim nRec As Integer

        ' If asked for invalid range --> return.
        If nEndRec < nStartRec Then
            Return
        End If

        ' If there are 21 records or fewer --> return.
        If oDP.NumRec <= 21 Then
            Return
        End If

        ' Calculate the pivot system long indicator.
        If Not PivotBars(oDP, oIndicators, afLongIndicator, True, -1, 40) Then
            Return
        End If

        ' Loop through all records from start record to end record.
        For nRec = nStartRec To nEndRec

            ' Long signal if the indicator is positive after the warmup period.
            If ((afLongIndicator(nRec) > 0) AndAlso (nRec >= nStartRec + nWarmupPeriod) AndAlso (nRec <= nEndRec)) Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, nRec)
            End If

        Next nRec

    End Sub

    ''' <summary>
    ''' Writes a score into afLongIndicator at records where a fresh pivot confirmation passes the
    ''' pattern test, and returns False only if the volatility indicator fails. anPivotRecs and
    ''' anPivotType are passed to CPivots as the low-bar and high-bar arrays. Both therefore hold
    ''' record indexes, with the newest at index 0.
    ''' </summary>
    Private Function PivotBars(ByVal oDP As CNSDPBase, _
                             ByVal oIndicators As CIndicatorLibBase, _
                             ByRef afLongIndicator() As Single, _
                             ByVal bAnchor As Boolean, _
                             ByVal fHump As Single, _
                             ByVal nLookback As Integer) As Boolean

        ' Set pivot type required.
        Const PivotCount As Int32 = 3

        ' Input variables.
        Dim fPivotSense As Single = 1
        ' Each history array has upper bound PivotCount, which gives four slots. bInitializePivots
        ' fills slots 1 and 2, while bCalculatePivots shifts through all four because it takes its
        ' count from afLowPivot.Length.
        Dim anPivotRecs() As Int32 = New Int32(PivotCount) {}
        Dim anPivotType() As Int32 = New Int32(PivotCount) {}
        Dim afVolatility() As Single = New Single(oDP.NumRec - 1) {}
        Dim afLowPivot() As Single = New Single(PivotCount) {}
        Dim afHighPivot() As Single = New Single(PivotCount) {}
        Dim nStart As Int32 = 21
        Dim afHigh() As Single = oDP.ArrHigh()
        Dim afLow() As Single = oDP.ArrLow()
        Dim afClose() As Single = oDP.ArrClose()

        ' Calculated variables.
        Dim fNewPivot As Single
        Dim nNewPivotBar As Int32
        Dim bSignalOK As Boolean
        Dim nPivotType As Int32
        Dim nRec As Int32

        ' afVolatility is passed to bCalculatePivots as afATR to scale the reversal threshold, and
        ' it is also the unit for the hump test below.
        If Not oIndicators.indWildersVolatility(0, _
                                                             oDP.NumRec, _
                                                             afHigh, _
                                                             afLow, _
                                                             afClose, _
                                                             10, _
                                                             afVolatility) Then
            Return False
        End If

        ' Initialize the pivot system.
        CPivots.bInitializePivots(afHigh, afLow, afClose, nPivotType, fNewPivot, nNewPivotBar, anPivotRecs, afLowPivot, anPivotType, afHighPivot, bSignalOK, PivotCount, nStart)

        ' Loop through all records from start record to end record.
        For nRec = nStart To oDP.NumRec - 1

            CPivots.bCalculatePivots(afHigh(nRec), afLow(nRec), afClose(nRec), afClose, nRec, nPivotType, fNewPivot, nNewPivotBar, anPivotRecs, afLowPivot, anPivotType, afHighPivot, fPivotSense, bSignalOK, afVolatility)

            ' Long pivot signal.
            If (bSignalOK) Then
                ' nPivotType 1 means the newest confirmed pivot is a low. Example with lows,
                ' newest first, of 92, 90 and 95: 92 > 90 is a higher low and 90 < 95 makes the
                ' middle low a trough. If the earlier low lies within 40 records and the hump test
                ' passes, the score is 92 - 90 = 2. With fHump at -1, the hump test passes
                ' whenever the latest high minus the latest low exceeds minus the volatility.
                If ((nPivotType = 1) And (afLowPivot(0) > afLowPivot(1)) And ((Not bAnchor) Or (afLowPivot(1) < afLowPivot(2))) And (anPivotRecs(1) > nRec - nLookback) And (afHighPivot(0) - afLowPivot(0) > fHump * afVolatility(nRec))) Then
                    afLongIndicator(nRec) = afLowPivot(0) - afLowPivot(1)
                    bSignalOK = False
                ElseIf ((nPivotType = -1) And (afHighPivot(0) < afHighPivot(1)) And ((Not bAnchor) Or (afHighPivot(1) > afHighPivot(2))) And (anPivotType(1) > nRec - nLookback) And (afHighPivot(0) - afLowPivot(0) > fHump * afVolatility(nRec))) Then
                    afLongIndicator(nRec) = afHighPivot(0) - afHighPivot(1)
                    bSignalOK = False
                Else
                    afLongIndicator(nRec) = 0
                End If
            End If
        Next nRec

        Return True

    End Function

#End Region

End Class


#Region " Internal Class "

''' <summary>
''' Holds the swing-pivot state machine as shared functions over caller-owned ByRef state. The
''' caller must keep the same variables and arrays from bInitializePivots through every
''' bCalculatePivots call.
''' </summary>
Friend Class CPivots

    ''' <summary>
    ''' Seeds history slots 1 to PivotCount - 1 with the close at nStart, then picks the starting
    ''' direction by comparing that bar's high with the previous bar's, so nStart must be at least
    ''' 1. A rising high starts with slot 0 of the lows set to this bar's low and the bar's high as
    ''' the candidate; otherwise the mirror applies. bSignalOK starts False, so the seed itself
    ''' never signals.
    ''' </summary>
    Public Shared Function bInitializePivots(ByRef afHigh() As Single, _
                                       ByRef afLow() As Single, _
                                       ByRef afClose() As Single, _
                                       ByRef nPivotType As Int32, _
                                       ByRef fNewPivot As Single, _
                                       ByRef nNewPivotBar As Int32, _
                                       ByRef anLowBar() As Int32, _
                                       ByRef afLowPivot() As Single, _
                                       ByRef anHighBar() As Int32, _
                                       ByRef afHighPivot() As Single, _
                                       ByRef bSignalOK As Boolean, _
                                       ByVal PivotCount As Int32, _
                                       ByVal nStart As Int32) As Boolean

        Dim nPivot As Int32

        For nPivot = 1 To PivotCount - 1
            afHighPivot(nPivot) = afClose(nStart)
            afLowPivot(nPivot) = afClose(nStart)
            anLowBar(nPivot) = nStart
            anHighBar(nPivot) = nStart
        Next nPivot

        If afHigh(nStart) > afHigh(nStart - 1) Then
            nPivotType = 1
            anLowBar(0) = nStart
            afLowPivot(0) = afLow(nStart)
            fNewPivot = afHigh(nStart)
            nNewPivotBar = nStart
        Else
            nPivotType = -1
            anHighBar(0) = nStart
            afHighPivot(0) = afHigh(nStart)
            fNewPivot = afLow(nStart)
            nNewPivotBar = nStart
        End If

        bSignalOK = False

    End Function

    ''' <summary>
    ''' Advances the pivot state by one bar. While nPivotType is positive, the highest high is the
    ''' candidate. When the close at nRec falls more than fPivotSense times afATR(nRec) below the
    ''' close at the candidate bar, the candidate is pushed onto the high history, the direction
    ''' flips and this bar's low becomes the new candidate. Example: with a candidate close of 110,
    ''' afATR 3 and sense 1, a close of 106.9 confirms but 107.5 does not.
    ''' </summary>
    Public Shared Function bCalculatePivots(ByVal fHigh As Single, _
                                            ByVal fLow As Single, _
                                            ByVal fClose As Single, _
                                            ByRef afMeasure() As Single, _
                                            ByVal nRec As Int32, _
                                            ByRef nPivotType As Int32, _
                                            ByRef fNewPivot As Single, _
                                            ByRef nNewPivotBar As Int32, _
                                            ByRef anLowBar() As Int32, _
                                            ByRef afLowPivot() As Single, _
                                            ByRef anHighBar() As Int32, _
                                            ByRef afHighPivot() As Single, _
                                            ByVal fPivotSense As Single, _
                                            ByRef bSignalOK As Boolean, _
                                            ByRef afATR() As Single) As Boolean

        ' Here the count comes from the array length rather than from the caller's constant.
        Dim PivotCount As Int32 = afLowPivot.Length

        Dim nPivot As Int32

        bCalculatePivots = False

        ' An nPivotType of zero leaves all state unchanged.
        If nPivotType > 0 Then
            ' A bar that makes a new extreme only moves the candidate, so a reversal is checked
            ' only on bars that do not extend it.
            If (fHigh > fNewPivot) Then
                fNewPivot = fHigh
                nNewPivotBar = nRec
            ElseIf (afMeasure(nRec) < afMeasure(nNewPivotBar) - fPivotSense * afATR(nRec)) Then
                ' Shifting from the oldest slot downward keeps the newest pivot at index 0 and
                ' drops the oldest value.
                For nPivot = PivotCount - 1 To 1 Step -1
                    afHighPivot(nPivot) = afHighPivot(nPivot - 1)
                    anHighBar(nPivot) = anHighBar(nPivot - 1)
                Next nPivot
                afHighPivot(0) = fNewPivot
                anHighBar(0) = nNewPivotBar
                nPivotType = -1
                fNewPivot = fLow
                nNewPivotBar = nRec
                bSignalOK = True
            End If
        ElseIf nPivotType < 0 Then
            If fLow < fNewPivot Then
                fNewPivot = fLow
                nNewPivotBar = nRec
            ElseIf afMeasure(nRec) > afMeasure(nNewPivotBar) + fPivotSense * afATR(nRec) Then
                For nPivot = PivotCount - 1 To 1 Step -1
                    afLowPivot(nPivot) = afLowPivot(nPivot - 1)
                    anLowBar(nPivot) = anLowBar(nPivot - 1)
                Next nPivot
                afLowPivot(0) = fNewPivot
                anLowBar(0) = nNewPivotBar
                nPivotType = 1
                fNewPivot = fHigh
                nNewPivotBar = nRec
                bSignalOK = True
            End If
        End If

        ' Returns True only when the two oldest slots of both the low and high histories hold
        ' different records.
        If (anLowBar(PivotCount - 1) <> anLowBar(PivotCount - 2)) And _
           (anHighBar(PivotCount - 1) <> anHighBar(PivotCount - 2)) Then
            bCalculatePivots = True
        End If

    End Function

End Class

#End Region
