' Builds a per-bar series of how many symbols a saved scan matched on each day, for plotting or
' for use as an entry filter. Plot and GetEntryFilterData both go through PlotIndicator, which
' reads the scan name and period from the parameters and calls the shared CalcIndicator.
' CalcIndicator resolves the scan's list id and works out a daily date window ending at the last
' bar. It reads counts cached in the profile database's DynamicScanCounts table, and first runs
' the scan dynamically when the cache is stale or does not cover that window. GetScanCountsFromDB
' then maps each dated count onto bars, leaving unmatched bars at FLT_FLOOR and spreading counts
' across intraday bars.
Option Strict On
Option Explicit On
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility

Public NotInheritable Class CScanCount
    Inherits CIndicatorBase

    ''' <summary>
    ''' Registers the indicator as a custom filter with one blue "Count" line and two parameters.
    ''' The scan name is a string parameter at index 0 with an empty default, and the period is at
    ''' index 1 with a default of 20. Only the period is flagged for optimization.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        Call InitializeDescription("Scan Count", "SCAN_COUNT", "Number of symbols the saved scan matched per day")
        Call InitializeDisplaySettings(1, New String() {"Count"}, New Color() {Color.Blue})
        Call InitializeParameters(2, New String() {"Scan", "Period"}, New enuParamType() {enuParamType.enuParamTypeString, enuParamType.enuParamTypeInteger}, New Single() {0, 20})
        Call InitializeParametersString(1, New Integer() {0}, New String() {""})
        Call InitializeParameterDisplaySettings(New Single() {0, 1}, New Single() {0, 200})
        Call InitializeOptimization(New Single() {0, 1}, New Single() {0, 200}, New Single() {0, 1}, New Boolean() {False, True})
    End Sub
    ''' <summary>
    ''' These indexes must match the order of the names passed to InitializeParameters in the
    ''' constructor: scan first, then period.
    ''' </summary>
    Private Const mnPARAM_SCAN As Integer = 0
    Private Const mnPARAM_PERIOD As Integer = 1

    ''' <summary>
    ''' Equal to Single.MinValue; it marks bars for which no scan count was found, so they can be
    ''' told apart from a real count of zero.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.4028235E+38F


    ''' <summary>
    ''' Only the period is checked. Any value below 1 sets sErrorDescription and leaves through Exit
    ''' Function, so the function returns its default of False.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Const sPROC As String = "CScanCount.ValidParameters"
        
        Dim nPeriods As Integer
        Dim sNativeErrInfo As String = String.Empty
        
        Try
            nPeriods = CInt(Me.ParameterValue(mnPARAM_PERIOD))
            
            If (nPeriods < 1) Then
                sErrorDescription = "Period must be greater than one (1)."
                Exit Function
            End If
                        
            ValidParameters = True
            
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The local array is filled through PlotIndicator's ByRef parameter and drawn there; a failed
    ''' calculation draws nothing.
    ''' </summary>
    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
        Const sPROC As String = "CScanCount.Plot"

        Dim sNativeErrInfo As String = String.Empty
        Dim afIndicator() As Single
        
        Try
            Call PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Long and short filters share one array, so bSeperateArrays is False and afShortIndicator
    ''' points at the same array as afLongIndicator. Returns False when CalcIndicator finds no
    ''' counts.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Const sPROC As String = "CScanCount.GetEntryFilterData"
        
        Dim sNativeErrInfo As String = String.Empty
        
        Try
            bSeperateArrays = False
            If (PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) = False) Then Exit Function
            afShortIndicator = afLongIndicator
            
            Return True
                        
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        Finally
        End Try
        
    End Function

    ''' <summary>
    ''' Draws only when bShouldPlot is set and a plot object was given; GetEntryFilterData passes
    ''' Nothing and False to get just the values. Errors here are logged and reported as False.
    ''' </summary>
    Private Function PlotIndicator(oDP As CNSDPBase, ByRef afIndicator() As Single, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bShouldPlot As Boolean) As Boolean
        Const sPROC As String = "CScanCount.PlotIndicator"

        Dim nIndex As Integer
        Dim sNativeErrInfo As String = String.Empty

        Try
            If (CalcIndicator(oDP, Me.ParameterValueString(mnPARAM_SCAN), CInt(Me.ParameterValue(mnPARAM_PERIOD)), afIndicator) = False) Then Exit Function

            '
            ' Draw the picture
            '
            If (bShouldPlot And (IsNothing(oPlot) = False)) Then
                Call oPlot.PlotFullIndicator(nIndex, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                Call oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
            End If

            Return True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Shared, so counts can be computed without an instance. Every early Exit Function returns the
    ''' default False. That happens with no bars, with a period not smaller than the bar count, when
    ''' goLanraFen is not initialized, when the batch download is not installed, or when the
    ''' CountrySymbolsDB option is anything but "US" (compared case-insensitively).
    ''' </summary>
    Public Shared Function CalcIndicator(oDP As CNSDPBase, sScanName As String, nPeriods As Integer, ByRef afIndicator() As Single) As Boolean
        Const sPROC As String = "CScanCount.CalcIndicator"
        
        Dim sSQL As String
        Dim dStartDate As Date
        Dim dEndDate As Date
        Dim sListId As String
        Dim dBatchStartDate As Date
        Dim dBatchEndDate As Date
        Dim dDataStartDate As Date
        Dim dDataEndDate As Date
        Dim dScanLastEdited As Date
        Dim dLastScanRunDate As Date
        Dim sNativeErrInfo As String = String.Empty
        
        Try
            If (oDP.NumRec <= 0) Then Exit Function
            If (nPeriods >= oDP.NumRec) Then Exit Function

            If (goLanraFen.IsInitialized = False) Then Exit Function

            If (goOmniDataBatchDownload.IsInstalled() = False) Then Exit Function

            If (String.Compare(goGlobals.goIni.LoadData("Options", "CountrySymbolsDB", "US"), "US", True) <> 0) Then Exit Function

            '
            ' Get the listid for this scan
            '
            sListId = goLanraFen.ListIdFromListName(sScanName)
            ' An empty list id means the scan name did not resolve, so there is nothing to read or
            ' run.
            If (sListId = String.Empty) Then Exit Function

            '
            ' Get start and end dates - these are the dates only...in terms
            ' of the requested time periods
            '
            dStartDate = oDP.TradePeriod(enuPeriodicity.enuPeriodDaily, 1).DateBarsAfter(oDP.Date(oDP.NumRec - 1), -nPeriods).Date
            ' Both ends use the daily trade period whatever the chart's own period is. The end is
            ' the trade date of the last bar, and the start is nPeriods daily bars before it. Only
            ' the date parts are kept, so the SQL range below covers whole days.
            dEndDate = oDP.TradePeriod(enuPeriodicity.enuPeriodDaily, 1).MakeTradeDate(oDP.Date(oDP.NumRec - 1)).Date
            
            '
            ' Get the scan data from the DB. If all necessary data
            ' doesn't exist, then run the scan to fill it in
            '
            dScanLastEdited = goLanraFen.GetLastEdited(sListId)
            dLastScanRunDate = goProfile.DynamicScanLastRunDate(sListId)

            ' If the scan was edited after its last dynamic run, the cached counts may not match
            ' the current scan. In that case the cached range is treated as empty, which sends the
            ' code to the full-window run below.
            If (dScanLastEdited > dLastScanRunDate) Then
                dDataStartDate = Nothing
                dDataEndDate = Nothing
            Else
                ' Opens the profile database through a Jet connection; the Using block closes it
                ' before any scan run.
                Using oDB As New CADOConnection(CADOConnection.FormatDSNJET(goProfile.ProfileDatabase))
                    Call oDB.Open()

                    '
                    ' Check min & max dates of data in the DB
                    '
                    sSQL = String.Format("SELECT MIN(Date) AS MinDate, MAX(Date) AS MaxDate FROM [DynamicScanCounts] WHERE [List]='{0}'", SQLFixup(sListId))

                    ' MIN and MAX over no matching rows still return one row with nulls, so a null
                    ' MinDate means nothing is cached for this list.
                    Using oRS As Common.DbDataReader = oDB.GetDataReader(sSQL)
                        oRS.Read()
                        If (IsDBNull(oRS("MinDate"))) Then
                            dDataStartDate = Nothing
                            dDataEndDate = Nothing
                        Else
                            dDataStartDate = CDate(oRS("MinDate"))
                            dDataEndDate = CDate(oRS("MaxDate"))
                        End If
                    End Using

                    '
                    ' If we've got all of this data, get the counts out of the DB
                    ' for this scan/dates
                    '
                    If ((dDataStartDate <> Nothing) AndAlso (dDataEndDate <> Nothing)) Then
                        ' The cache is used only when it covers the whole window. For example, a
                        ' cache spanning 1 Jan to 30 Jun serves a 1 Jun to 30 Jun window directly,
                        ' but a window ending 2 Jul falls through to a scan run.
                        If (dDataStartDate.Date <= dStartDate.Date) Then
                            If (dDataEndDate.Date >= dEndDate.Date) Then
                                Return GetScanCountsFromDB(oDB, sListId, oDP, oDP.NumRec - nPeriods, dStartDate, dEndDate, afIndicator)
                            End If
                        End If
                    End If
                End Using
            End If

            '
            ' Get the scan history
            '
            If ((dDataStartDate <> Nothing) AndAlso (dDataEndDate <> Nothing)) AndAlso (dDataStartDate <= dStartDate) Then
                ' When the cache starts early enough and only its end falls short, the scan runs
                ' just from the last cached date to the window's end. Otherwise (nothing cached,
                ' stale data, or a cache starting after the window) the whole window is run.
                Call goLanraFen.RunScanDynamically(sListId, dDataEndDate.Date, dEndDate.Date, False, False, True, Nothing)
            Else
                Call goLanraFen.RunScanDynamically(sListId, dStartDate.Date, dEndDate.Date, True, True, True, Nothing)
            End If

            '
            ' Re-query now that we should definitely have the data we need
            '
            Using oDB As New CADOConnection(CADOConnection.FormatDSNJET(goProfile.ProfileDatabase))
                Call oDB.Open()

                ' Reads again on a fresh connection after the run; the result is False if no
                ' stored row lands on a bar.
                Return GetScanCountsFromDB(oDB, sListId, oDP, oDP.NumRec - nPeriods, dStartDate, dEndDate, afIndicator)
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Allocates one slot per bar, starts every slot at FLT_FLOOR, then fills slots from the stored
    ''' counts dated between the two dates inclusive. Returns True only if at least one row matched
    ''' a bar.
    ''' </summary>
    Private Shared Function GetScanCountsFromDB(oDB As CADOConnection, sScanId As String, oDP As CNSDPBase, nStartRec As Integer, dStartDate As Date, dEndDate As Date, ByRef afIndicator() As Single) As Boolean
        Dim sSQL As String
        Dim dDate As Date
        Dim nDPRec As Integer
        Dim nLastDPRec As Integer = -1
        Dim nCount As Integer
        Dim bFound As Boolean = False

        ' Size
        ReDim afIndicator(oDP.NumRec - 1)
        For nRec As Integer = 0 To oDP.NumRec - 1
            afIndicator(nRec) = FLT_FLOOR
        Next nRec

        ' Jet reads date literals between # signs in US month/day order, hence DateFormatToUS.
        ' Ordering by date makes the last matched row the latest one, which the forward fill below
        ' relies on.
        sSQL = String.Format("SELECT [Date], [Count] AS SymCount " &
                "FROM [DynamicScanCounts] " &
                "WHERE [List]='{0}' AND [Date] >=#{1}# AND [Date] <=#{2}# " &
                "ORDER BY [Date]",
            SQLFixup(sScanId), DateFormatToUS(dStartDate.Date), DateFormatToUS(dEndDate.Date))

        Using oRS As Common.DbDataReader = oDB.GetDataReader(sSQL)
            Do While (oRS.Read)
                dDate = CDate(oRS("Date"))

                '
                ' Find the date in the DP
                '
                nDPRec = oDP.FindRecordByDate(dDate.AddMinutes(1439))
                ' The lookup uses 23:59 on the row's date (1439 minutes past midnight), so bars
                ' stamped later in that day can match. Rows whose lookup gives no bar in range are
                ' skipped.
                If (nDPRec < 0) Then Continue Do
                If (nDPRec >= oDP.NumRec) Then Continue Do

                '
                ' Set the count
                '
                afIndicator(nDPRec) = CInt(oRS("SymCount"))

                '
                ' If intraday data, work backwards - if the date part matches then
                ' set it to the value from the above date
                '
                If (oDP.Period.Intraday) Then
                    ' Copies the count back over earlier bars of the same calendar day and stops
                    ' at the first bar from another day. For example, with bars at 10:00, 11:00
                    ' and 12:00 and the 12:00 bar matched with 42, all three get 42.
                    For nDPIntraday As Integer = nDPRec - 1 To 0 Step -1
                        If (oDP.Date(nDPIntraday).Date <> dDate.Date) Then Exit For
                        afIndicator(nDPIntraday) = afIndicator(nDPRec)
                    Next nDPIntraday
                End If

                nLastDPRec = nDPRec
                bFound = True
            Loop
        End Using

        '
        ' Disperse the data forward # of days until EOF
        '
        If (oDP.Period.Intraday) Then
            ' Intraday bars after the last matched day repeat its count up to the end of the data;
            ' on daily data those bars stay at FLT_FLOOR.
            If (nLastDPRec >= 0) Then
                For nDPIntraday As Integer = nLastDPRec + 1 To oDP.NumRec - 1
                    afIndicator(nDPIntraday) = afIndicator(nLastDPRec)
                Next nDPIntraday
            End If
        End If

        Return bFound
    End Function

    ''' <summary>
    ''' Reports that the indicator does not support a separate timeframe.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Const sPROC As String = "CScanCount.SupportsTimeframe"

            Dim sNativeErrInfo As String = String.Empty

            Try
                Return False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            Finally
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reports no MarketVision support.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Const sPROC As String = "CScanCount.SupportsMarketVision"

            Dim sNativeErrInfo As String = String.Empty

            Try
                Return False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            Finally
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reports no heatmap support.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsHeatmap As Boolean
        Get
            Const sPROC As String = "CScanCount.SupportsHeatmap"

            Dim sNativeErrInfo As String = String.Empty

            Try
                Return False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            Finally
            End Try
        End Get
    End Property
End Class
