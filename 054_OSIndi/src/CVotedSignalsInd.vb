Option Explicit On

Imports EldeLin
Imports OSUtility
Imports OSUtility.modSignals
Imports OSUtility.modUtilityMain
Imports OSUtility.CSignals
Imports System.Runtime.InteropServices.Marshal

'** IND_NAME: Voted Signals **
'Displays the buy/sell signals for Genetic System
'
'  INPUTS
'   ' NONE
'  OUTPUTS
'   ' NONE
'  
Public NotInheritable Class CVotedSignalsInd
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        Call InitializeDescription("Voted Signals", "VOTED", "Signals of the voting engine")
        Call InitializeDisplaySettings(0)
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    '
    ' GetEntryFilterData
    '
    Public Overloads Overrides Function GetEntryFilterData( _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByRef afLongIndicator() As Single, _
            ByRef afShortIndicator() As Single, _
            ByRef bSeperateArrays As Boolean _
            ) As Boolean

        ' This indicator supplies no entry filter data. The result is always False, and the
        ' output arrays and flag are left untouched.
        Dim bRetVal As Boolean
        Dim sKey As String = String.Empty

        Try

            bRetVal = False

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

        Return bRetVal

    End Function

    Public Overloads Overrides Sub Plot( _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotExBase, _
            ByVal oSignals As CVoteLineBase _
            )

        Dim sKey As String = String.Empty

        Try

            ' Without a vote source there are no markers to draw.
            If oSignals Is Nothing Then Exit Sub

            ' A fresh collection is made on each call, so markers from an earlier plot are not
            ' carried over.
            Dim fisigVotedSignals As New CSignals
            If (indVotedSignals(oDP, oSignals, fisigVotedSignals)) Then
                Call oPlot.PlotPriceSignals(fisigVotedSignals)
            End If

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

    End Sub

    '
    ' Validates Paramets
    '
    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim bRetVal As Boolean

        Dim sKey As String = String.Empty

        Try

            bRetVal = True

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

        Return bRetVal '-- return the result of the function

    End Function 'ValidParameters

    ''' <summary>
    ''' Turns the voted signals for the data's periodicity and compression into markers in the
    ''' price zone. Returns False when there are no votes, and Plot then draws nothing.
    ''' </summary>
    Public Function indVotedSignals( _
                    ByVal oDP As COTDPBase, _
                    ByVal oSignals As CVoteLineBase, _
                    ByVal oPlotSignals As CSignalsBase _
                    ) As Boolean

        '
        '   DESCRIPTION:
        '       Plots the Buy/Sell Signals of the GenSys Voted System
        '
        '   INPUTS
        '       oDP         - Data Array
        '       oSignals    - Signal Array
        '       oPlotSignals - Plotting Signal Array
        '
        '   -- Default value
        Dim bRetVal As Boolean

        '   -- Misc
        Dim nCount As Integer
        Dim anDateNum() As Integer
        Dim anSignal() As Integer
        Dim nVotes As Integer
        Dim afLow() As Single
        Dim afHigh() As Single
        Dim SiDir As enuSignals

        Dim sKey As String = String.Empty

        Try

            '   -- Setup to loop through accumulation signals in genetic array
            nVotes = oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anSignal, anDateNum)

            '   -- quit if no signals
            If nVotes = 0 Then Exit Function

            '   -- Store Low and High Data arrays
            afLow = oDP.ArrLow()
            ' The low and high arrays are read only after at least one vote exists.
            afHigh = oDP.ArrHigh()

            '   -- loop through the signals and add signals to plotting collection
            For nCount = 0 To nVotes - 1

                ' Signal codes that map to neither BUY nor SELL are skipped without a marker.
                SiDir = modSignals.SignalEnum(anSignal(nCount))

                If SiDir = enuSignals.enuSignalsLong Then '   -- look for buy signals

                    ' Buy markers sit at the bar low and sell markers at the bar high, both at
                    ' the signal's bar: anDateNum holds the record of each vote.
                    oPlotSignals.AddSignalToPlot(enuSignals.enuSignalsLong, anDateNum(nCount), afLow(anDateNum(nCount)), enuPCDChartZone.enuChartZonePricePlot)

                ElseIf SiDir = enuSignals.enuSignalsShort Then '   -- look for sell signals

                    oPlotSignals.AddSignalToPlot(enuSignals.enuSignalsShort, anDateNum(nCount), afHigh(anDateNum(nCount)), enuPCDChartZone.enuChartZonePricePlot)

                End If

            Next nCount

            ' This is set only after every vote is handled. An exception caught mid-loop
            ' leaves the result False, but markers already added stay in oPlotSignals.
            bRetVal = True

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

        Return bRetVal

    End Function 'indVotedSignals

End Class ' CVotedSignalsInd
