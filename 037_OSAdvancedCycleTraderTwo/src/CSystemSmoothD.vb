Option Strict On
Option Explicit On

Imports System.Drawing
Imports EldeLin

''' <summary>
''' Trading system that derives a SmoothD line and its trigger line from closing prices, issuing
''' a buy where SmoothD crosses above the trigger and a sell where it crosses below.
''' </summary>
Public Class CSystemSmoothD
    Inherits CSystemBase

    ' Initialization routine
    Public Sub New()

        '-------------------------------------------------------------------------------------------
        '                    Description
        '-------------------------------------------------------------------------------------------

        Dim sVersion As String = " "   ' Set it to " " and don't have to think about it!

        '-------------------------------------------------------------------------------------------
        '                  Optimization Settings
        '-------------------------------------------------------------------------------------------

        ' Use the GA defaults, or enter your own settings.
        Dim afGADefaultStep() As Single = {2, 3, 2}         ' The Parameter defaults
        ' The optimization arrays are parallel to the parameter arrays, one entry each for
        ' Short, Long and Trigger in that order, so each must hold exactly lNumParms items.
        Dim afGADefaultMax() As Single = {50, 100, 50}
        Dim abGADefaultSelect() As Boolean = {False, False, False}  ' Do not Change
        Dim afGADefaultMin() As Single = {1, 1, 1}

        ' Use the default Search, or enter your own settings.
        Dim afSearchDefaultStep() As Single = {2, 3, 2}     ' The Parameter defaults
        ' Same Short, Long, Trigger order as the parameter arrays below.
        Dim afSearchDefaultMax() As Single = {50, 100, 50}

        '-------------------------------------------------------------------------------------------
        '                  Parameters Settings
        '-------------------------------------------------------------------------------------------

        ' Number of parameters
        Dim lNumParms As Integer = 3
        ' VB array bounds are upper indices, so lNumParms - 1 gives lNumParms elements,
        ' indexed 0 to 2.
        Dim asParamNames(lNumParms - 1) As String             ' Do Not Change
        Dim aeParamTypes(lNumParms - 1) As enuParamType       ' Do Not Change
        Dim afParamDefaults(lNumParms - 1) As Single             ' Do Not Change

        ' Names of the parameters, each element in this array is the name of the parameter
        asParamNames(0) = "Short Periods"
        ' This order fixes the mafParamValue indices used throughout: 0 is Short, 1 is Long, 2
        ' is Trigger.
        asParamNames(1) = "Long Periods"
        asParamNames(2) = "Trigger Periods"

        ' Choose either tRange or tEnum for the type of parameter
        aeParamTypes(0) = enuParamType.enuParamTypeInteger
        aeParamTypes(1) = enuParamType.enuParamTypeInteger
        aeParamTypes(2) = enuParamType.enuParamTypeInteger

        ' Parameter default values
        afParamDefaults(0) = 12
        ' These defaults pass ValidParameters: 12 is at least 1, 26 is at least 2, and 12 is
        ' less than 26.
        afParamDefaults(1) = 26
        afParamDefaults(2) = 9

        '-------------------------------------------------------------------------------------------
        '                  Display Settings
        '-------------------------------------------------------------------------------------------

        ' Set lAvailableDisplays to 2 for full control over the appearance of your indicator
        ' lines on each of the charts available. (Not recommended)
        Dim lAvailableDisplays As Integer = 2

        ' Line Widths, used to set the lWidth on all created plots to the value in aeLineWidths()
        ' The values are 1, 2, 3 ,4 , 5, 6, 7, 8, and 9. If lAvailableDisplays is 1 then you can
        ' set one entry for multiple charts. If lAvailableDisplays is 2 then you can set a line width
        ' for each chart available, and if lAvailableDisplays is 3 then you will have a high degree of
        ' control - setting a line width for every available DataSeries on each chart
        Dim aeLineWidths() As Short = Nothing         ' Must set if lAvailableDisplays = 3

        ' Set the color to be used when creating each indicator line. (Overrides color in
        ' in the GUI). In Figure dimensions refer to the number of indicator lines available.
        ' If lAvailableDisplays = 1, then one array item is available for every indicator line.
        ' If lAvailableDisplays = 2, then you can set an array item for each
        ' DataSeries on each chart. lDisplaysWindowItemCount is set for you automatically
        Dim aclLineColors() As Color = New Color() {Color.Blue, Color.Red}

        ' Set the line style for each indicator line, (must appear in same order as aclLineColors():
        ' No of available DataSeries
        Dim aenLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDash}

        '-------------------------------------------------------------------------------------------
        '                  System Setup
        '-------------------------------------------------------------------------------------------

        ' Set this value to your system class type. (usually always Trading)
        Me.InitializeSystem(enuSystemClass.enuSystemClassOscillator)

        ' Give the system a name. 
        Me.InitializeDescription("SmoothD System", "SmoothD", sVersion)

        ' Initialize the graphic display settings by passing the Display settings variables, in the
        ' order dictated by their comments
        Me.InitializeDisplaySettings(lAvailableDisplays, Nothing, aclLineColors, aenLineStyle, aeLineWidths)

        ' Initialize the parameter settings of the system by passing the parameter variables, in the
        ' order dictated by their comments
        Me.InitializeParameters(lNumParms, asParamNames, aeParamTypes, afParamDefaults)

        ' Initialize the parameter Statistics window settings by passing the StatsParmSettings
        ' variables, in the order dictated by their comments
        Me.InitializeParameterDisplaySettings(afSearchDefaultStep, afSearchDefaultMax, Nothing, Nothing, Nothing, Nothing)

        ' Initialize the optimization settings of the system by passing the Optimization
        ' variables, or the Search variables depending on desired optimization routine, in the
        ' order dictated by their comments
        Me.InitializeOptimization(afGADefaultMin, afGADefaultMax, afGADefaultStep, abGADefaultSelect)

    End Sub

    ' This property is used in conjuction with the OSplot.dll, and the Plotting routines to
    ' make fancy on-screen advisory text. All that needs to be done is to set this property
    ' equal to a string(s) that you want appended to the standard advisory text. All special
    ' formatting is handled by the host application. It is suggested that the starting clause be either
    ' "is a", "is with", "is in", "with", etc.
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            'For Example: "is a " & " moving average"
            Return "a SmoothD Signal"
        End Get
    End Property

    ' WarmupPeriod is called when creating Plots and Signals. If the value returned is > 0 then
    ' the value returned is used to determine if there is enough data to create Plots or Signals.
    ' Some indicators require some beginning data in order to get a valid first value, WarmupPeriod
    ' can be used to return this number so that when making calls to create new Plots and Signals
    ' the calling program will not make a request for a starting value before there is enough data
    ' to calculate the initial value.
    ' e.g. a 50 day moving average would require 50 days of data to get a valid first value.
    '      Returning this value tells the calling program to wait until it makes
    '      a query to create a plot at least 50 data places into the data before calling for the
    '      first calculated value. In this case not waiting would result in an index out of range
    '      type error since GenerateSignalsSmoothD() requires prior data to begin its calculations.
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' The longer of the two periods plus the trigger periods
        Dim lDummy As Integer

        ' With the defaults this is Max(12, 26) + 9 = 35 records. CInt rounds the Single sum
        ' to the nearest integer instead of truncating it.
        lDummy = CInt(Math.Max(mafParamValue(0), mafParamValue(1)) + mafParamValue(2))
        Return lDummy
    End Function

    ' We make sure our system parameter values specified do not cause a runtime error
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Make sure that the short period is at least 1
        If CInt(mafParamValue(0)) < 1 Then
            ' CInt rounds before the test, so 0.4 becomes 0 and is rejected, while 0.6 becomes
            ' 1 and passes. The checks run in order, and only the first failure's message is
            ' returned.
            sErrorDescription = "Min Periods cannot be less than one (1)."
            Return False
        End If

        ' Make sure that the long period is at least 2
        If CInt(mafParamValue(1)) < 2 Then
            sErrorDescription = "Max Periods cannot be less than two (2)."
            Return False
        End If

        ' Make sure that the long period is greater than the short period
        If CInt(mafParamValue(0)) >= CInt(mafParamValue(1)) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
            Return False
        End If

        ' If we got here, everything is fine
        Return True
    End Function

    ' Use this function to create only the signals. For Portfolio systems. The parameter 
    ' oSignals is the CSignals instance which should be used to create 
    ' the actual signals by calling the AddSignalToPlot (in this case)member of the 
    ' CSignals object.
    '-------------------------------------------------------------------------------
    ' In SignalsAndDisplays mode, all signals go to the current plot/NS.
    ' In Portfolio mode, signals go to each NS according to the IncludeInSignals
    ' setting made by the user in the Dialog. This setting is made available to
    ' the system through various CSignals() methods.
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        'Call RunSignals ... and create the indicator, without plotting
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    ' Sub to create all the plots
    ' Each plot will be created in all if the possible instances of CPlotWindow and OsPlot.ocx -
    ' One instance for each NS/DP combination present in the combination, selected on the NS/TA Tree-view on screen

    '-------------------------------------------------------------------------------
    ' In SignalsAndDisplays mode, the plot goes to the current plot/NS.
    ' In Portfolio mode, signals go to all (checked) NSs.
    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

        'Call RunSignals as to create both the SmoothD indicator and the buy/sell signals
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    'Call to create all the signals, or create all the plots is passed as the bPlot argument
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

        '-------------------------------------------------------------------------------
        'Will create the two SmoothD lines, and also create all the long and short signals.
        '-------------------------------------------------------------------------------
        'Collect the data needed by indicator, calculate the indicator values according
        'to user preference, and if bPlot = True, plot the SmoothD line and Trigger
        '-------------------------------------------------------------------------------

        Dim afAdditionalParms() As Single = New Single(3) {} 'this array isn't used here
        ' msData and msTrigger are only read after indSmoothD has returned True.
        Dim msData, msTrigger As Single(), ssErrLabel(3) As String, lCtr As Integer

        Dim oIndLib As CACT2IndicatorLib


        'Open a CACT2IndicatorLib instance and get the parameters used to calculate
        'SmoothD from the indicator calculator
        oIndLib = New CACT2IndicatorLib

        'Get the parameters used to calculate SmoothD
        Dim iMin As Integer = CInt(mafParamValue(0))
        ' Parameters are held as Single and are rounded to whole periods here, the same way
        ' ValidParameters rounds them.
        Dim iMax As Integer = CInt(mafParamValue(1))
        Dim iTrig As Integer = CInt(mafParamValue(2))

        'Calculate the number of data elements
        lCtr = lEndRec - lStartRec + 1

        'If the requested range holds no data, exit before processing starts
        If lCtr <= 0 Or lStartRec < 0 Then Exit Sub

        'Call CACT2IndicatorLib to calculate the values used in the indicator
        If Not oIndLib.indSmoothD(lStartRec, lCtr, iMin, iMax, iTrig, oDP.ArrClose(), msData, msTrigger) Then Exit Sub
        ' If indSmoothD returns False, the sub exits before this point, so no signals or plots
        ' are created for the range.
        oIndLib = Nothing

        '-------------------------------------------------------------------------------
        '                       Create the Signals
        '-------------------------------------------------------------------------------
        'Call GenerateSignalsSmoothD to create signals from the values returned
        Dim lStart As Integer = GenerateSignalsSmoothD(msData, msTrigger, oSignals, lStartRec, lEndRec)

        '-------------------------------------------------------------------------------
        '                       Plot the Indicator 
        '-------------------------------------------------------------------------------
        If bPlot = True Then
            'Plot the indicator and the trigger line; the buy/sell signals will be added
            'to the chart that contains msData.
            oPlot.PlotFullIndicator(lStartRec + lStart, lEndRec, msData, manLineColor(0), manLineStyle(0), manLineWidth(0), msData, msData)
            ' lStart is the record where the data stops being Single.MinValue. CreatePlot
            ' always passes lStartRec = 0, so there the plot starts at that record. Both lines
            ' share the same start so they stay aligned.
            oPlot.PlotFullIndicator(lStartRec + lStart, lEndRec, msTrigger, manLineColor(1), manLineStyle(1), manLineWidth(1), msData, msData)
            'Plot the signals
            Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), msData, msData) 'Must do!
        End If

    End Sub

    'Create all the buy/sell signals in the indicator
    Private Shared Function GenerateSignalsSmoothD(ByRef afData() As Single, ByRef afTrigger() As Single, ByVal oSignals As EldeLin.CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer) As Integer
        'used to mark all of the long and short signals for the SmoothD system. Returns the
        'index of the first non-null data point in the array. 

        Dim II As Integer, lFirstProcessed As Integer = 0

        'find the first non-null value in the array
        For II = lStartRec To lEndRec
            ' Single.MinValue marks records with no computed value. If every record holds it,
            ' the loop ends with II = lEndRec + 1, lFirstProcessed stays 0, and the signal
            ' loop below runs zero times.
            If afData(II) <> Single.MinValue Then Exit For
        Next II

        'Signals cannot be generated on the first data value in the array
        If II <= lEndRec Then
            ' The first valid record has no valid predecessor, so crossing checks start one
            ' record after it.
            lFirstProcessed = II
            II += 1
        End If

        'Run through the array, creating the buy/sell signals as needed
        For II = II To lEndRec
            ' Buy on an upward cross: the previous bar was at or below the trigger and the
            ' current bar is strictly above it. With prior values 1.0 vs 1.2 and current
            ' values 1.3 vs 1.25, this is a buy. A bar that only touches the trigger gives no
            ' signal, but the next bar can complete the cross from it. The marker is placed at
            ' the trigger value of the crossing record.
            If afData(II - 1) <= afTrigger(II - 1) AndAlso afData(II) > afTrigger(II) Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, II, afTrigger(II), enuPCDChartZone.enuChartZoneSystemPlot)

            ElseIf afData(II - 1) >= afTrigger(II - 1) AndAlso afData(II) < afTrigger(II) Then
                ' Mirror of the buy test: at or above the trigger before, strictly below it
                ' now.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, II, afTrigger(II), enuPCDChartZone.enuChartZoneSystemPlot)

            End If
        Next II

        'Return the index of the first non-null value in the array
        Return lFirstProcessed
    End Function

End Class
