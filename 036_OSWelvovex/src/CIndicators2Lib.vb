Option Strict Off
Option Explicit On

Imports EldeLin

''' <summary>
''' The indicators of this library that the host's indicator library does not hold, built from its
''' routines (passed in as oIndicators). Each fills its output from nStartRec for nNumRec records;
''' bars before the first full value stay 0.
''' </summary>
Public Class CIndicators2Lib

    ''' <summary>
    ''' Know Sure Thing: the rates of change over nROC1..nROC4 bars, the first three smoothed by an
    ''' SMA of nSMA1 bars and the fourth by an SMA of nSMA2 bars, weighted 1, 2, 3 and 4 and added.
    ''' The first value is at nStartRec + max(nROC1..3 + nSMA1, nROC4 + nSMA2) - 1.
    ''' </summary>
    Public Function indKnowSureThing(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, _
                                     ByVal nROC1 As Integer, ByVal nROC2 As Integer, ByVal nROC3 As Integer, ByVal nROC4 As Integer, _
                                     ByVal nSMA1 As Integer, ByVal nSMA2 As Integer, ByRef afKST() As Single, _
                                     ByVal oIndicators As CIndicatorLibBase) As Boolean

        Dim anROC() As Integer = {nROC1, nROC2, nROC3, nROC4}
        Dim anSMA() As Integer = {nSMA1, nSMA1, nSMA1, nSMA2}
        Dim afSum(nStartRec + nNumRec - 1) As Single
        Dim nFirst As Integer = nStartRec
        Dim afROC() As Single
        Dim afRCMA() As Single

        For i As Integer = 0 To 3
            If anROC(i) < 1 Or anSMA(i) < 1 Or anROC(i) + anSMA(i) > nNumRec Then Return False
            afROC = Nothing
            afRCMA = Nothing
            If Not oIndicators.indPriceRateOfChange(nStartRec, nNumRec, afClose, anROC(i), afROC) Then Return False
            If Not oIndicators.indSimpleMovAvg(nStartRec + anROC(i), nNumRec - anROC(i), afROC, anSMA(i), afRCMA) Then Return False
            nFirst = Math.Max(nFirst, nStartRec + anROC(i) + anSMA(i) - 1)
            For nRec As Integer = nStartRec + anROC(i) + anSMA(i) - 1 To nStartRec + nNumRec - 1
                afSum(nRec) += (i + 1) * afRCMA(nRec)
            Next
        Next

        ReDim Preserve afKST(nStartRec + nNumRec - 1)
        For nRec As Integer = nStartRec To nStartRec + nNumRec - 1
            afKST(nRec) = If(nRec < nFirst, 0, afSum(nRec))
        Next
        Return True

    End Function

    ''' <summary>
    ''' The RSI over nRSIPeriods bars smoothed by an SMA of nMAPeriods bars, which starts as soon as
    ''' the RSI has values: the first value is at nStartRec + nRSIPeriods + nMAPeriods - 1.
    ''' </summary>
    Public Function indRelativeStrengthIndexMovingAverage(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, _
                                                          ByVal nRSIPeriods As Integer, ByVal nMAPeriods As Integer, ByRef afRSIMA() As Single, _
                                                          ByVal oIndicators As CIndicatorLibBase) As Boolean

        Dim afRSI() As Single = Nothing

        If nRSIPeriods < 1 Or nMAPeriods < 1 Or nRSIPeriods + nMAPeriods > nNumRec Then Return False
        If Not oIndicators.indRelStrengthIndex(nStartRec, nNumRec, afClose, nRSIPeriods, afRSI) Then Return False

        ReDim Preserve afRSIMA(nStartRec + nNumRec - 1)
        Return oIndicators.indSimpleMovAvg(nStartRec + nRSIPeriods, nNumRec - nRSIPeriods, afRSI, nMAPeriods, afRSIMA)

    End Function

End Class
