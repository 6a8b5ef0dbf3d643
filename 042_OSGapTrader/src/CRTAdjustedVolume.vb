Imports System.Drawing
Imports System.Math
Imports Microsoft.VisualBasic
Imports EldeLin

''' <summary>
''' Volume indicator that divides each bar's volume by the average share of daily volume seen at
''' that time of day over the last Periods sessions.
''' </summary>
Public Class CRTAdjustedVolume
    Inherits CIndicatorBase

#Region "Constructor"
    Public Sub New()

        Dim sName As String = "Adjusts Volume for Seasonal Factors"
        Dim sDescription As String = sName

        '---these are the names for the indicators, change as necessary for the number
        'of indicators plotted by this OSGT and the names you wish to give them
        Dim asIndicatorName() As String = {"Adjusted Volume"}

        Dim aclrIndicatorColor() As Color = {Color.Black}
        Dim aenuIndicatorStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim anIndicatorWidth() As Short = {1}

        '---names for parameters: change as necessary for the number
        'of parameters for your OSGT and the names you wish to give them
        Dim asParamName() As String = {"Periods"}

        '---Types and default values for your parameters
        Dim aenuParamType() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeFloat}
        Dim afDefault() As Single = {14}

        '---Defaults are used for min and max for de-optimization
        Dim afDefaultMin() As Single = {2}

        '---Defaults are used for min and max for de-optimization
        Dim afDefaultMax() As Single = {100}

        '---Other defaults used for optimization
        Dim afMin() As Single = {2}
        Dim afMax() As Single = {100}
        Dim afStep() As Single = {1}
        Dim abIsKeyWord() As Boolean = {False}
        Dim abIsActive() As Boolean = {False}

        '****************************************************************************
        '  USERS SHOULD NOT MODIFY THE PORTION OF CODE BELOW
        '****************************************************************************

        MyBase.SeparateArrays = False
        '---Finalize the settings
        MyBase.InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypeVolumeBased)
        MyBase.InitializeDescription("RT Adjusted Volume", "RT-AdjVol", sDescription)
        MyBase.InitializeDisplaySettings(asIndicatorName.Length, asIndicatorName, _
                                        aclrIndicatorColor, aenuIndicatorStyle, _
                                        anIndicatorWidth)
        MyBase.InitializeParameters(asParamName.Length, asParamName, aenuParamType, _
                                  afDefault)
        MyBase.InitializeParameterDisplaySettings(afDefaultMin, afDefaultMax, _
                                                abIsKeyWord)
        MyBase.InitializeOptimization(afMin, afMax, afStep, abIsActive)

    End Sub
#End Region

#Region "Method - Validate User Parameters"
    Public Overrides Function ValidParameters( _
        ByRef sErrorDescription As String) As Boolean

        ' At least two sessions are required to average each time-of-day slot.
        If Me.ParameterValue(0) >= 2 Then
            Return True
        Else
            sErrorDescription = "Periods cannot be less than two."
            Return False
        End If

    End Function
#End Region

#Region "Method - Plot"
    Public Overrides Sub Plot( _
        ByVal oDP As EldeLin.CNSDPBase, _
        ByVal oIndicators As EldeLin.CIndicatorLibBase, _
        ByVal oPlot As EldeLin.CSystemPlotExBase, _
        ByVal oSignals As EldeLin.CVoteLineBase)

        ' Sized to the full series. Bars that SeasonalAdj never writes, including all of the first
        ' Periods full sessions, stay 0.
        Dim afSeas() As Single = New Single(oDP.ArrDate.Length - 1) {}

        Dim nLag As Integer

        '1) Volume is adjusted over a 390 minute (6.5 hour) period
        '2) Relevant periodicities are listed below (others don't make sense to me)
        If oDP.Periodicity = enuPeriodicity.enuPeriodMinutes Then
            ' nLag is the number of bars per 390-minute session. For example, 5-minute bars give
            ' 78. CInt rounds when 390 is not a multiple: 7-minute bars give 55.71, which rounds
            ' to 56.
            nLag = CInt(390 / oDP.Compression)
        Else
            Exit Sub
        End If

        If Not SeasonalAdj(oDP.ArrVolume, oDP.ArrDate, Me.ParameterValue(0), _
            nLag, afSeas) Then
            Exit Sub
        End If

        oPlot.PlotFullHistogram(0, oDP.ArrDate.Length - 1, 1, afSeas, _
            manLineColor(0), enuLineStyle.enuLineStyleSolid, 1, afSeas, afSeas)

    End Sub
#End Region

#Region "Method - GetEntryFilterData"
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, _
        ByVal oIndicators As EldeLin.CIndicatorLibBase, _
        ByRef afLongIndicator() As Single, _
        ByRef afShortIndicator() As Single, _
        ByRef bSeperateArrays As Boolean) As Boolean

        Dim nLag As Integer

        '1) Volume is adjusted over a 390 minute (6.5 hour) period
        '2) Relevant periodicities are listed below (others don't make sense to me)
        If oDP.Periodicity = enuPeriodicity.enuPeriodMinutes Then
            nLag = CInt(390 / oDP.Compression)
        Else
            Return False
        End If

        ' SeasonalAdj writes into afSeason without resizing it, so the array must be sized here
        ' first.
        ReDim afLongIndicator(oDP.ArrDate.Length - 1)

        If Not SeasonalAdj(oDP.ArrVolume, oDP.ArrDate, Me.ParameterValue(0), _
            nLag, afLongIndicator) Then
            Return False
        End If

        afShortIndicator = afLongIndicator

        Return True

    End Function

#End Region


    ' Seasonally adjust volume using the ratio method.
    '
    ' We assume that the periodicity is fixed, without gaps in
    ' the data. The lag over which we seasonally adjust is a
    ' constant, nLag. We assume that we have enough data
    ' (periods) for nPeriods or more observations at each lagged
    ' data point.
    Public Function SeasonalAdj(ByVal afData() As Single, _
        ByVal adDate() As DateTime, _
        ByVal nPeriods As Integer, _
        ByVal nLag As Integer, _
        ByRef afSeason() As Single) As Boolean

        Dim nBarCount As Integer
        Dim bFullBar() As Boolean
        Dim fDailySum As Single
        Dim nSubI As Integer
        Dim fRawSeasonal() As Single
        Dim fShortAvg() As Single
        Dim fLongAvg() As Single
        Dim nStartI As Integer
        Dim anBarIndex() As Integer

        ' adDate is indexed over the same positions as afData, so both series must have the same
        ' length.
        ReDim bFullBar(afData.Length - 1)

        '
        ' Read in the data. Process only if we have a uniform periodicity.
        '
        If Not bIsFullBar(adDate, nLag, bFullBar) Then
            Return (False)
        End If

        ReDim fRawSeasonal(afData.Length - 1)
        ReDim fShortAvg(afData.Length - 1)
        ' One running average ratio per bar position within a session. The slots accumulate with
        ' +=, so they rely on starting at zero from ReDim.
        ReDim fLongAvg(nLag - 1)
        ' Start bars of the last nPeriods full sessions, with the oldest at index 0.
        ReDim anBarIndex(nPeriods - 1)

        '
        ' Fill up the long averages using the first nPeriods * nLag
        ' bars. The nBarCount is the nth observation at each lagged
        ' point. The nStartI is the first bar used in calculating
        ' the long average.
        '
        nBarCount = 0
        nStartI = 0

        Do While nBarCount < nPeriods

            ' If the data runs out before nPeriods full sessions are found, the function returns
            ' False and afSeason is left untouched.
            If nStartI >= afData.Length - 1 Then
                Return (False)
            End If

            If bFullBar(nStartI) Then

                '
                ' Find the short averages of the first nLag
                ' bars. Then apply the ratio method to the first
                ' nLag bars.
                '
                fDailySum = 0
                anBarIndex(nBarCount) = nStartI

                For nSubI = nStartI To nStartI + nLag - 1
                    ' Session mean: volumes 30, 60 and 90 with nLag 3 give 60. The ratios are then
                    ' 0.5, 1 and 1.5, and with nPeriods 2 each slot gains ratio/2.
                    fDailySum += afData(nSubI) / nLag
                Next

                For nSubI = nStartI To nStartI + nLag - 1
                    fShortAvg(nSubI) = fDailySum
                    fRawSeasonal(nSubI) = afData(nSubI) / fDailySum
                    fLongAvg(nSubI - nStartI) += fRawSeasonal(nSubI) / nPeriods
                Next

                nStartI += nLag
                nBarCount += 1

            Else
                nStartI += 1
            End If

        Loop

        '
        ' Apply the long averages, and at the same time continue
        ' to build new averages. 
        '
        Do While nStartI < afData.Length - 1

            If bFullBar(nStartI) Then

                '
                ' Apply the ratio method to the nLag bars.
                '
                fDailySum = 0
                For nSubI = nStartI To nStartI + nLag - 1
                    ' Each bar is adjusted by the slot averages from the previous nPeriods
                    ' sessions, before this session is folded in.
                    afSeason(nSubI) = afData(nSubI) / fLongAvg(nSubI - nStartI)
                    fDailySum += afData(nSubI) / nLag
                Next

                For nSubI = nStartI To nStartI + nLag - 1
                    fShortAvg(nSubI) = fDailySum
                    fRawSeasonal(nSubI) = afData(nSubI) / fDailySum
                    ' Rolling mean: this session's ratio is added and the oldest session's ratio
                    ' at the same slot is dropped. With ratios 0.8 and 1.2 (mean 1.0) and a new
                    ' ratio 1.0, the slot becomes 1.0 + (1.0-0.8)/2 = 1.1.
                    fLongAvg(nSubI - nStartI) += _
                        (fRawSeasonal(nSubI) - _
                        fRawSeasonal(anBarIndex(0) + nSubI - nStartI)) / nPeriods
                Next


                ' Shifts the window so that index 0 is the next session to drop.
                For nSubI = 1 To nPeriods - 1
                    anBarIndex(nSubI - 1) = anBarIndex(nSubI)
                Next
                anBarIndex(nPeriods - 1) = nStartI
                nStartI += nLag
                nBarCount += 1

            Else
                ' Not a full bar.
                For nSubI = nStartI To adDate.Length - 2
                    If bFullBar(nSubI) Then
                        Exit For
                    Else
                        afSeason(nSubI) = afData(nSubI) / _
                            fLongAvg((nSubI - nStartI) Mod nLag)
                    End If
                Next
                ' Resumes at the next full bar, or at the end of the data.
                nStartI = nSubI

            End If

        Loop

        Return (True)

    End Function

    '
    ' Verify that we have full bars.
    '
    Private Function bIsFullBar( _
        ByVal adDate() As DateTime, _
        ByVal nLag As Integer, _
        ByRef abFullBar() As Boolean) As Boolean

        Dim nI As Integer
        Dim nLastBar As Integer
        Dim nJ As Integer

        nLastBar = adDate.Length - 1
        bIsFullBar = False
        ' Every bar of the first date is marked not full. If the whole series is one date, the
        ' function returns False.
        Do While adDate(nI).ToShortDateString() = _
            adDate(nI + 1).ToShortDateString()

            abFullBar(nI) = False
            nI += 1

            If nI = nLastBar Then
                Return False
            End If
        Loop

        ' Moves to the first bar of the second date.
        nI += 1

        ' A block whose matching bar would reach the last bar is not checked, so the final session
        ' stays not full.
        Do While nI + nLag < nLastBar

            ' nLag bars count as one full session when the bar nLag positions later has the same
            ' time of day.
            If adDate(nI).ToShortTimeString() = _
                adDate(nI + nLag).ToShortTimeString() Then

                For nJ = nI To nI + nLag - 1
                    abFullBar(nJ) = True
                Next

                nI += nLag

            Else

                ' Otherwise the rest of this date is skipped, leaving it not full, and checking
                ' restarts at the next date's first bar.
                Do While nI < nLastBar AndAlso _
                    adDate(nI).ToShortDateString() = _
                    adDate(nI + 1).ToShortDateString()
                    nI += 1
                    abFullBar(nI) = False
                Loop

                nI += 1

            End If
        Loop

        ' Returns True even when no full block was found. SeasonalAdj then fails on its own check.
        bIsFullBar = True

    End Function

End Class
