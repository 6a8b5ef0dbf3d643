''' <summary>
''' The ways an input to track is made: from the server's list, from a row of the tracking table,
''' and from an input of the GA editor.
''' </summary>
Partial Public Class CInputTracking

    ''' <summary>
    ''' An input as the server lists it, with its ranks and run counts for profit per trade, hit
    ''' rate and equity curve.
    ''' </summary>
    Public Sub New(ByVal sCondition As String, ByVal bLong As Boolean, ByVal sInputHash As String, ByVal sInput As String, ByVal sSymbol As String,
                   ByVal nType As Integer, ByVal fRankPPT As Single, ByVal nNumRunsPPT As Integer, ByVal fRankHR As Single, ByVal nNumRunsHR As Integer,
                   ByVal fRankEC As Single, ByVal nNumRunsEC As Integer)
        msInputCondition = sCondition
        mbLong = bLong
        mnSignal = If(bLong, enuAISignalType.enuLong, enuAISignalType.enuShort)
        msInputHash = sInputHash
        msInput = sInput
        msInputSymbol = sSymbol
        mnInputType = CType(nType, enuAIMeasurementType)
        mfServerRankPPT = fRankPPT
        mnServerNumRunsPPT = nNumRunsPPT
        mfServerRankHR = fRankHR
        mnServerNumRunsHR = nNumRunsHR
        mfServerRankEC = fRankEC
        mnServerNumRunsEC = nNumRunsEC
        mdDateTested = #1/1/1970#
    End Sub

    ''' <summary>
    ''' A row of the tracking table (CreateInputTrackingTable's columns).
    ''' </summary>
    Public Sub New(ByVal oRow As IDataRecord)
        msInputHash = CStr(oRow("InputHash"))
        msInput = CStr(oRow("Input"))
        msInputSymbol = CStr(oRow("InputSymbol"))
        msInputCondition = CStr(oRow("InputCondition"))
        mnInputType = CType(CInt(oRow("InputType")), enuAIMeasurementType)
        mbLong = CBool(oRow("Long"))
        mnSignal = If(mbLong, enuAISignalType.enuLong, enuAISignalType.enuShort)
        mfServerRankPPT = CSng(oRow("ServerRankPPT"))
        mnServerNumRunsPPT = CInt(oRow("ServerNumRunsPPT"))
        mfServerRankHR = CSng(oRow("ServerRankHR"))
        mnServerNumRunsHR = CInt(oRow("ServerNumRunsHR"))
        mfServerRankEC = CSng(oRow("ServerRankEC"))
        mnServerNumRunsEC = CInt(oRow("ServerNumRunsEC"))
        mbBeenTested = CBool(oRow("BeenTested"))
        mdDateTested = CDate(oRow("DateTested"))
        mfDeltaFitness = CSng(oRow("DeltaFitness"))
        mfStdDevDeltaFitness = CSng(oRow("StdDevDeltaFitness"))
        mfDeltaFitnessPPT = CSng(oRow("DeltaFitnessPPT"))
        mfStdDevDeltaFitnessPPT = CSng(oRow("StdDevDeltaFitnessPPT"))
        mfDeltaFitnessHR = CSng(oRow("DeltaFitnessHR"))
        mfStdDevDeltaFitnessHR = CSng(oRow("StdDevDeltaFitnessHR"))
        mfDeltaFitnessEC = CSng(oRow("DeltaFitnessEC"))
        mfStdDevDeltaFitnessEC = CSng(oRow("StdDevDeltaFitnessEC"))
    End Sub

    ''' <summary>
    ''' An input of the GA editor; an input for both sides is tracked as a long one.
    ''' </summary>
    Public Sub New(ByVal tInput As TypeInput)
        msInput = tInput.sFormula
        msInputSymbol = tInput.sSymbol
        msInputCondition = tInput.sCondition
        mnInputType = tInput.nType
        mnSignal = tInput.nSignal
        moSystem = TryCast(tInput.oSystem, CSystemBase)
        mbLong = tInput.nSignal <> enuAISignalType.enuShort
        msInputHash = CalculateInputHash(msInput, msInputSymbol, msInputCondition, mnInputType, mbLong)
        mdDateTested = #1/1/1970#
    End Sub

End Class
