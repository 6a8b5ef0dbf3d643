''' <summary>
''' Volume flow of the Volume Systems 2 indicators. The divergence routines of the same name
''' (GetWTPivots, VolumeSystemsDivergence) are OSDivergenceTradingModule's.
''' </summary>
Public Module modVolumeSystemSignals

    ''' <summary>
    ''' Volume flow strength per record. afVFO(i) is the volume of the last nPeriods bars signed by
    ''' each bar's close against the one before (up +, down -, unchanged 0) over their whole volume,
    ''' -1..1, from record nPeriods on. afStrength is its simple average over nSmoothing records
    ''' (afVFO itself when nSmoothing is below 2). Records before a value is known hold 0.
    ''' False when there are not more than nPeriods records or nPeriods is below 1.
    ''' </summary>
    Public Function GetStrength(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                ByVal nPeriods As Integer, ByVal nSmoothing As Integer, _
                                ByRef afStrength() As Single, ByRef afVFO() As Single) As Boolean
        Dim afClose() As Single = oDP.ArrClose
        Dim afVolume() As Single = oDP.ArrVolume
        Dim nRec, nBar As Integer
        Dim fFlow, fVolume, fSum As Single

        If nPeriods < 1 OrElse oDP.NumRec <= nPeriods Then Return False
        ReDim afStrength(oDP.NumRec - 1)
        ReDim afVFO(oDP.NumRec - 1)

        For nRec = nPeriods To oDP.NumRec - 1
            fFlow = 0
            fVolume = 0
            For nBar = nRec - nPeriods + 1 To nRec
                fFlow += Math.Sign(afClose(nBar) - afClose(nBar - 1)) * afVolume(nBar)
                fVolume += afVolume(nBar)
            Next
            If fVolume <> 0 Then afVFO(nRec) = fFlow / fVolume
        Next

        If nSmoothing < 2 Then
            Array.Copy(afVFO, afStrength, afVFO.Length)
            Return True
        End If
        For nRec = nPeriods + nSmoothing - 1 To oDP.NumRec - 1
            fSum = 0
            For nBar = nRec - nSmoothing + 1 To nRec
                fSum += afVFO(nBar)
            Next
            afStrength(nRec) = fSum / nSmoothing
        Next
        Return True
    End Function

End Module
