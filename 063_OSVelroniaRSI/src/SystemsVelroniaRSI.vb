Imports System.Drawing
Imports EldeLin

Partial Public Class CSystemVelroniaRSI
    Inherits CSystemBase

    ''' <summary>
    ''' RSI variant with five parameters in this order: Periods, Streak Periods, Percentile
    ''' Periods, Low Level, High Level. The three periods are whole numbers and the two levels
    ''' are Single.
    ''' </summary>
    Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim saDisplayNames() As String
        Dim sacDisplayColors() As System.Drawing.Color
        Dim staDisplayStyle() As enuLineStyle
        Dim saDisplayWidth() As Short
        Dim satParameterType() As enuParamType
        Dim sParameterNames() As String
        Dim safParameterValue() As Single
        Dim safParamMin() As Single
        Dim safParamMax() As Single
        Dim safOptParamMin() As Single
        Dim safOptParamStep() As Single
        Dim safOptParamMax() As Single
        Dim saOptUse() As Boolean

        'The description should briefly describe what the system is and what the  
        'user can expect of it. This description will show up on the help dialog.
        sDescription = "This system fires signals based on the Velronia RSI indicator."

        'Each system (CSystem) must contain at least one line (CDisplayLine). A line consists of various 
        'DisplayLine properties such as the plotted data. The line contains a collection of multiple vertical bar (CDisplayVb) 
        'properties. A vertical bar determines an individual point on the line.
        saDisplayNames = {"Velronia RSI"}

        ' One entry each, because saDisplayNames names a single line.
        sacDisplayColors = {Color.Orange}

        staDisplayStyle = {enuLineStyle.enuLineStyleSolid}

        saDisplayWidth = {1}

        'The system parameters are indicated next. If there are no parameters, you
        'will want to make the array sParameterNames empty, and the number of 
        'parameters 0. If parameters do exist then fill in that array and make sure
        'the array numbers match the total number of parameters.
        sParameterNames = {"Periods", "Streak Periods", "Percentile Periods", "Low Level", "High Level"}
        ' Same order as sParameterNames. Every parameter array in this constructor needs one
        ' entry per name, five here.
        satParameterType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}

        'These are the default values for the parameters
        safParameterValue = {3, 2, 100, 20, 80}

        'These are the minimum and maximum values shown for the parameters
        safParamMin = {1, 1, 1, 0, 0}
        ' The levels span 0 to 100, the same span the percentile rank term covers.
        safParamMax = {100, 100, 250, 100, 100}

        'If you have parameters defined which allow the user to enter in specific parameters
        'in an optimization process, then fill in these arrays for the minimum value,
        'the maximum value, and the parameter step value as a single.
        safOptParamMin = {1, 1, 1, 0, 0}
        safOptParamMax = {100, 100, 250, 100, 100}
        ' Steps are in parameter units: 5 for Periods and Streak Periods, 20 for Percentile
        ' Periods, 5 for each level.
        safOptParamStep = {5, 5, 20, 5, 5}

        'If you have parameters then set the array below to False otherwise you can leave
        'this code in place so the system doesn't get OPTIMIZED across combinations of zeros
        'for parameters.
        saOptUse = {False, False, False, False, False}

        'Call all the initialization routines to set up the system and allow it to actually
        'work with the OmniTrader software.
        MyBase.InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        MyBase.InitializeDescription("Velronia RSI System", "C-RSI", sDescription)
        ' The count comes from saDisplayNames.Length, so the color, style and width arrays
        ' must hold at least that many entries.
        MyBase.InitializeDisplaySettings(saDisplayNames.Length, saDisplayNames, sacDisplayColors, staDisplayStyle, saDisplayWidth)
        ' Likewise the parameter count comes from sParameterNames.Length, which the type,
        ' value, range and optimization arrays must match.
        MyBase.InitializeParameters(sParameterNames.Length, sParameterNames, satParameterType, safParameterValue)
        MyBase.InitializeParameterDisplaySettings(safParamMin, safParamMax)
        MyBase.InitializeOptimization(safOptParamMin, safOptParamMax, safOptParamStep, saOptUse)
    End Sub

    ''' <summary>
    ''' Returns the largest of the three period parameters and leaves out the levels at indices
    ''' 3 and 4. Defaults 3, 2 and 100 give 100. Math.Max returns a Single, and the return
    ''' converts it to Integer. A fractional value would round, with halves going to the even
    ''' number.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        'This routine returns the number of records (say, X bars/points/etc.) that
        'you want to move forward into the dataset before the system actually begins
        'to calculate signals. If you want the system to truly begin on the first bar/point
        'then return the value of 0, otherwise if you have a moving average of 50 periods
        'then you will want to start the system at least on the 50th or greater bar or point.
        'You can use one or more of the parameters to make this value dynamic based on the
        'parameters assigned to that value at runtime. You can "max out" multiple parameters
        'by filling in the afMaxParm array and returning the maximum value; as too in all 
        'routines below you should use the max param value for a more complex system.

        'Example: Return mafParamValue(0) + 1 'Assuming mafParamValue(0) is the number of
        'days passed to one of the Technical analysis functions, then you would return
        'the value+1 so the system has at least that number of days to calculate the values
        'for that Technical Analysis function.
        Return Math.Max(mafParamValue(0), Math.Max(mafParamValue(1), mafParamValue(2)))
    End Function

    ''' <summary>
    ''' Signals cover only lStartRec to lEndRec, with no plot object and False as the last
    ''' argument.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        'This routine is responsible for creating the buy/short/sell/cover signals.
        'Each routine can be filled in as the user desires but normally you will want 
        'to put the main system logic here.
        'Do not forget that your pointers given to you below by the software are
        'relative, but the values in the TA functions you call will be absolute. For 
        'example, do not be confused by the oSignal.Signal(lCurrentRec), if you 
        'access the oDP.ArrOpen(lCurrentRec) then it will be relative but if you access 
        'the oDP.ArrLow(8) then it will be absolute. The TA functions are all absolute 
        'meaning they require absolute pointers, while the retSigValue is relative because 
        'of the underlying structure of the openTrader software system. In other words, a
        'moving average function will call for a vector with start rec, end rec pointers
        'that will be absolute.

        RunSignals(oDP, oIndicators, lStartRec, lEndRec, oSignals, Nothing, False)
    End Sub

    ''' <summary>
    ''' The plot pass runs over every record, 0 to NumRec - 1, with the plot object and True.
    ''' This lets the line be filled for the whole dataset, as the note below asks. With NumRec
    ''' 0 the end record is -1.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        'This routine is optional depending on how you want to display data in the system.
        'If you are creating a plot, OmniTrader automatically builds a signal set, but also
        'creates the plot so you can see signals matched to actual technical values you
        'put on the screen. This is very cool because you can see the moving average
        'signal cross exactly when it happens, you can see an RSI cross exactly when it happens.
        'If you don't define this plot, then OmniTrader will just show the raw data as no
        'explicit values were provided.

        'Be sure when using plots to set the LineEx 0 (or more) line to the size and number
        'of records in the original dataset. In other words, if you want to display the plot
        'on the chart for every record in the dataset you actually need to create an array
        'of that same record size and make sure the LineEx.Values array is set for every lineex
        'in your plot. If you only do 50 records in a 5000 length data set then account for that
        'in your own arrays. The system will just plot the info it gets so you must "fill in"
        'the values you wish to see.

        RunSignals(oDP, oIndicators, 0, oDP.NumRec - 1, oSignals, oPlot, True)
    End Sub

End Class

Partial Public Class CSystemVelroniaStoch
    Inherits CSystemBase

    ''' <summary>
    ''' Stochastics variant with six parameters: %K Periods, %K Long Periods, Streak Periods,
    ''' Percentile Periods, Low Level, High Level. Because of the extra %K Long Periods entry,
    ''' every index from Streak Periods on is one higher than in the other two variants.
    ''' </summary>
    Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim saDisplayNames() As String
        Dim sacDisplayColors() As System.Drawing.Color
        Dim staDisplayStyle() As enuLineStyle
        Dim saDisplayWidth() As Short
        Dim satParameterType() As enuParamType
        Dim sParameterNames() As String
        Dim safParameterValue() As Single
        Dim safParamMin() As Single
        Dim safParamMax() As Single
        Dim safOptParamMin() As Single
        Dim safOptParamStep() As Single
        Dim safOptParamMax() As Single
        Dim saOptUse() As Boolean

        'The description should briefly describe what the system is and what the  
        'user can expect of it. This description will show up on the help dialog.
        sDescription = "This system fires signals based on the Velronia Stochastics indicator."

        'Each system (CSystem) must contain at least one line (CDisplayLine). A line consists of various 
        'DisplayLine properties such as the plotted data. The line contains a collection of multiple vertical bar (CDisplayVb) 
        'properties. A vertical bar determines an individual point on the line.
        saDisplayNames = {"Velronia Stochastics"}

        sacDisplayColors = {Color.Green}

        staDisplayStyle = {enuLineStyle.enuLineStyleSolid}

        saDisplayWidth = {1}

        'The system parameters are indicated next. If there are no parameters, you
        'will want to make the array sParameterNames empty, and the number of 
        'parameters 0. If parameters do exist then fill in that array and make sure
        'the array numbers match the total number of parameters.
        sParameterNames = {"%K Periods", "%K Long Periods", "Streak Periods", "Percentile Periods", "Low Level", "High Level"}
        ' Six entries, matching sParameterNames. The four periods are whole numbers and the
        ' two levels are Single.
        satParameterType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}

        'These are the default values for the parameters
        safParameterValue = {5, 3, 3, 100, 20, 80}

        'These are the minimum and maximum values shown for the parameters
        safParamMin = {3, 2, 3, 1, 0, 0}
        ' The lowest %K Periods is 3 and the lowest %K Long Periods is 2. Level maximums here
        ' are 150, against 100 in the other variants.
        safParamMax = {100, 100, 100, 250, 150, 150}

        'If you have parameters defined which allow the user to enter in specific parameters
        'in an optimization process, then fill in these arrays for the minimum value,
        'the maximum value, and the parameter step value as a single.
        safOptParamMin = {3, 2, 3, 1, 0, 0}
        safOptParamMax = {100, 100, 100, 250, 100, 100}
        ' Steps are in parameter units: 5 for the three shorter periods, 20 for Percentile
        ' Periods, 5 for each level.
        safOptParamStep = {5, 5, 5, 20, 5, 5}

        'If you have parameters then set the array below to False otherwise you can leave
        'this code in place so the system doesn't get OPTIMIZED across combinations of zeros
        'for parameters.
        saOptUse = {False, False, False, False, False, False}

        'Call all the initialization routines to set up the system and allow it to actually
        'work with the OmniTrader software.
        MyBase.InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        MyBase.InitializeDescription("Velronia Stochastics System", "C-STO", sDescription)
        ' The count comes from saDisplayNames.Length, so the color, style and width arrays
        ' must hold at least that many entries.
        MyBase.InitializeDisplaySettings(saDisplayNames.Length, saDisplayNames, sacDisplayColors, staDisplayStyle, saDisplayWidth)
        ' The parameter count comes from sParameterNames.Length, so all six parameter arrays
        ' must keep six entries in the same order.
        MyBase.InitializeParameters(sParameterNames.Length, sParameterNames, satParameterType, safParameterValue)
        MyBase.InitializeParameterDisplaySettings(safParamMin, safParamMax)
        MyBase.InitializeOptimization(safOptParamMin, safOptParamMax, safOptParamStep, saOptUse)
    End Sub

    ''' <summary>
    ''' Compares all four period parameters, indices 0 to 3, and leaves out the levels at 4 and
    ''' 5. Defaults 5, 3, 3 and 100 give 100. Lowering Percentile Periods to 20 gives 20. The
    ''' Single result is converted to Integer on return.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        'This routine returns the number of records (say, X bars/points/etc.) that
        'you want to move forward into the dataset before the system actually begins
        'to calculate signals. If you want the system to truly begin on the first bar/point
        'then return the value of 0, otherwise if you have a moving average of 50 periods
        'then you will want to start the system at least on the 50th or greater bar or point.
        'You can use one or more of the parameters to make this value dynamic based on the
        'parameters assigned to that value at runtime. You can "max out" multiple parameters
        'by filling in the afMaxParm array and returning the maximum value; as too in all 
        'routines below you should use the max param value for a more complex system.

        'Example: Return mafParamValue(0) + 1 'Assuming mafParamValue(0) is the number of
        'days passed to one of the Technical analysis functions, then you would return
        'the value+1 so the system has at least that number of days to calculate the values
        'for that Technical Analysis function.
        Return Math.Max(mafParamValue(0), Math.Max(mafParamValue(1), Math.Max(mafParamValue(2), mafParamValue(3))))
    End Function

    ''' <summary>
    ''' Signals cover only lStartRec to lEndRec, with no plot object and False as the last
    ''' argument.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        'This routine is responsible for creating the buy/short/sell/cover signals.
        'Each routine can be filled in as the user desires but normally you will want 
        'to put the main system logic here.
        'Do not forget that your pointers given to you below by the software are
        'relative, but the values in the TA functions you call will be absolute. For 
        'example, do not be confused by the oSignal.Signal(lCurrentRec), if you 
        'access the oDP.ArrOpen(lCurrentRec) then it will be relative but if you access 
        'the oDP.ArrLow(8) then it will be absolute. The TA functions are all absolute 
        'meaning they require absolute pointers, while the retSigValue is relative because 
        'of the underlying structure of the openTrader software system. In other words, a
        'moving average function will call for a vector with start rec, end rec pointers
        'that will be absolute.

        RunSignals(oDP, oIndicators, lStartRec, lEndRec, oSignals, Nothing, False)
    End Sub

    ''' <summary>
    ''' Runs over every record, 0 to NumRec - 1, with the plot object and True, so the plotted
    ''' line can span the whole dataset.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        'This routine is optional depending on how you want to display data in the system.
        'If you are creating a plot, OmniTrader automatically builds a signal set, but also
        'creates the plot so you can see signals matched to actual technical values you
        'put on the screen. This is very cool because you can see the moving average
        'signal cross exactly when it happens, you can see an RSI cross exactly when it happens.
        'If you don't define this plot, then OmniTrader will just show the raw data as no
        'explicit values were provided.

        'Be sure when using plots to set the LineEx 0 (or more) line to the size and number
        'of records in the original dataset. In other words, if you want to display the plot
        'on the chart for every record in the dataset you actually need to create an array
        'of that same record size and make sure the LineEx.Values array is set for every lineex
        'in your plot. If you only do 50 records in a 5000 length data set then account for that
        'in your own arrays. The system will just plot the info it gets so you must "fill in"
        'the values you wish to see.

        RunSignals(oDP, oIndicators, 0, oDP.NumRec - 1, oSignals, oPlot, True)
    End Sub

End Class

Partial Public Class CSystemVelroniaWilliamsR
    Inherits CSystemBase

    ''' <summary>
    ''' Williams %R variant. It uses the same five parameters, defaults and ranges as the RSI
    ''' variant, in the same order: Periods, Streak Periods, Percentile Periods, Low Level, High
    ''' Level.
    ''' </summary>
    Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim saDisplayNames() As String
        Dim sacDisplayColors() As System.Drawing.Color
        Dim staDisplayStyle() As enuLineStyle
        Dim saDisplayWidth() As Short
        Dim satParameterType() As enuParamType
        Dim sParameterNames() As String
        Dim safParameterValue() As Single
        Dim safParamMin() As Single
        Dim safParamMax() As Single
        Dim safOptParamMin() As Single
        Dim safOptParamStep() As Single
        Dim safOptParamMax() As Single
        Dim saOptUse() As Boolean

        'The description should briefly describe what the system is and what the  
        'user can expect of it. This description will show up on the help dialog.
        sDescription = "This system fires signals based on the Velronia Williams % R indicator."

        'Each system (CSystem) must contain at least one line (CDisplayLine). A line consists of various 
        'DisplayLine properties such as the plotted data. The line contains a collection of multiple vertical bar (CDisplayVb) 
        'properties. A vertical bar determines an individual point on the line.
        saDisplayNames = {"Velronia Williams % R"}

        sacDisplayColors = {Color.Brown}

        staDisplayStyle = {enuLineStyle.enuLineStyleSolid}

        saDisplayWidth = {1}

        'The system parameters are indicated next. If there are no parameters, you
        'will want to make the array sParameterNames empty, and the number of 
        'parameters 0. If parameters do exist then fill in that array and make sure
        'the array numbers match the total number of parameters.
        sParameterNames = {"Periods", "Streak Periods", "Percentile Periods", "Low Level", "High Level"}
        ' Five entries, matching sParameterNames. The three periods are whole numbers and the
        ' two levels are Single.
        satParameterType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}

        'These are the default values for the parameters
        safParameterValue = {3, 2, 100, 20, 80}

        'These are the minimum and maximum values shown for the parameters
        safParamMin = {1, 1, 1, 0, 0}
        safParamMax = {100, 100, 250, 100, 100}

        'If you have parameters defined which allow the user to enter in specific parameters
        'in an optimization process, then fill in these arrays for the minimum value,
        'the maximum value, and the parameter step value as a single.
        safOptParamMin = {1, 1, 1, 0, 0}
        safOptParamMax = {100, 100, 250, 100, 100}
        ' Steps are in parameter units: 5 for Periods and Streak Periods, 20 for Percentile
        ' Periods, 5 for each level.
        safOptParamStep = {5, 5, 20, 5, 5}

        'If you have parameters then set the array below to False otherwise you can leave
        'this code in place so the system doesn't get OPTIMIZED across combinations of zeros
        'for parameters.
        saOptUse = {False, False, False, False, False}

        'Call all the initialization routines to set up the system and allow it to actually
        'work with the OmniTrader software.
        MyBase.InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        MyBase.InitializeDescription("Velronia WillR System", "C-WillR", sDescription)
        ' The count comes from saDisplayNames.Length, so the color, style and width arrays
        ' must hold at least that many entries.
        MyBase.InitializeDisplaySettings(saDisplayNames.Length, saDisplayNames, sacDisplayColors, staDisplayStyle, saDisplayWidth)
        ' The parameter count comes from sParameterNames.Length, so all five parameter arrays
        ' must keep five entries in the same order.
        MyBase.InitializeParameters(sParameterNames.Length, sParameterNames, satParameterType, safParameterValue)
        MyBase.InitializeParameterDisplaySettings(safParamMin, safParamMax)
        MyBase.InitializeOptimization(safOptParamMin, safOptParamMax, safOptParamStep, saOptUse)
    End Sub

    ''' <summary>
    ''' Largest of the three period parameters, with the levels at indices 3 and 4 left out.
    ''' Defaults 3, 2 and 100 give 100. The Single result is converted to Integer on return.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        'This routine returns the number of records (say, X bars/points/etc.) that
        'you want to move forward into the dataset before the system actually begins
        'to calculate signals. If you want the system to truly begin on the first bar/point
        'then return the value of 0, otherwise if you have a moving average of 50 periods
        'then you will want to start the system at least on the 50th or greater bar or point.
        'You can use one or more of the parameters to make this value dynamic based on the
        'parameters assigned to that value at runtime. You can "max out" multiple parameters
        'by filling in the afMaxParm array and returning the maximum value; as too in all 
        'routines below you should use the max param value for a more complex system.

        'Example: Return mafParamValue(0) + 1 'Assuming mafParamValue(0) is the number of
        'days passed to one of the Technical analysis functions, then you would return
        'the value+1 so the system has at least that number of days to calculate the values
        'for that Technical Analysis function.
        Return Math.Max(mafParamValue(0), Math.Max(mafParamValue(1), mafParamValue(2)))
    End Function

    ''' <summary>
    ''' Signals cover only lStartRec to lEndRec, with no plot object and False as the last
    ''' argument.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        'This routine is responsible for creating the buy/short/sell/cover signals.
        'Each routine can be filled in as the user desires but normally you will want 
        'to put the main system logic here.
        'Do not forget that your pointers given to you below by the software are
        'relative, but the values in the TA functions you call will be absolute. For 
        'example, do not be confused by the oSignal.Signal(lCurrentRec), if you 
        'access the oDP.ArrOpen(lCurrentRec) then it will be relative but if you access 
        'the oDP.ArrLow(8) then it will be absolute. The TA functions are all absolute 
        'meaning they require absolute pointers, while the retSigValue is relative because 
        'of the underlying structure of the openTrader software system. In other words, a
        'moving average function will call for a vector with start rec, end rec pointers
        'that will be absolute.

        RunSignals(oDP, oIndicators, lStartRec, lEndRec, oSignals, Nothing, False)
    End Sub

    ''' <summary>
    ''' Runs over every record, 0 to NumRec - 1, with the plot object and True, so the plotted
    ''' line can span the whole dataset.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        'This routine is optional depending on how you want to display data in the system.
        'If you are creating a plot, OmniTrader automatically builds a signal set, but also
        'creates the plot so you can see signals matched to actual technical values you
        'put on the screen. This is very cool because you can see the moving average
        'signal cross exactly when it happens, you can see an RSI cross exactly when it happens.
        'If you don't define this plot, then OmniTrader will just show the raw data as no
        'explicit values were provided.

        'Be sure when using plots to set the LineEx 0 (or more) line to the size and number
        'of records in the original dataset. In other words, if you want to display the plot
        'on the chart for every record in the dataset you actually need to create an array
        'of that same record size and make sure the LineEx.Values array is set for every lineex
        'in your plot. If you only do 50 records in a 5000 length data set then account for that
        'in your own arrays. The system will just plot the info it gets so you must "fill in"
        'the values you wish to see.

        RunSignals(oDP, oIndicators, 0, oDP.NumRec - 1, oSignals, oPlot, True)
    End Sub

End Class
