Option Explicit On
Option Strict On

#Region " CSystemNSP31 "
''' <summary>
''' CCI-based trading system. Its combined parameter array holds the indicator parameters first,
''' then the trendline user parameters, then the system parameters. Lines follow the same order.
''' </summary>
Public Class CSystemNSP31
    Inherits EldeLin.CSystemBase

#Region " Declarations "

    ' Declare variables that hold information on the parameters and
    '   component lines.
    Private mnSystemParms As Integer
    ''' <summary>
    ''' Index of the first system line within the combined line arrays, set in New. mnSystemParms
    ''' plays the same role for parameters.
    ''' </summary>
    Private mnSystemLines As Integer
    ''' <summary>
    ''' These counts are passed to PrepTLBParms before any array size is derived from them.
    ''' </summary>
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Declare constants for prepping system parameters.  These should
    '   be set for the majority of pivot range bound systems, but
    '   unique parameters can also be instantiated with a custom
    '   PrepParms call.  See PrepParms in the TL Developer's guide.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Const mfLOWEST_VALUE As Single = -100
    ''' <summary>
    ''' From -100 to 100 in steps of 20 gives eleven levels. Short above 80 and long below -80 are
    ''' the outer two bands.
    ''' </summary>
    Private Const mfCENTER_VALUE As Single = 0
    Private Const mfHIGHEST_VALUE As Single = 100
    Private Const mfINCREMENT_VALUE As Single = 20
    Private Const mfSHORT_ABOVE As Single = 80
    Private Const mfLONG_BELOW As Single = -80

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Declare the indicators, trendlines, chart patterns, exit, signal 
    '   filters, veto filters.  These should be created for a rule
    '   based system or system with a range.  An advisory system will 
    '   generally just have parameters, lines and the base system. 
    '   Below is an example for a trendline & pivot system with
    '   veto overrides.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private moInd As New MilaRex.CCCI
    Private moTrendlines As New CPatternTrendlines

#End Region

#Region " New System Code "

    ''' <summary>
    ''' The load order fixes the indexes: CreateSignals and CreatePlot read the system values at
    ''' mnSystemParms + 0 and + 1. These sit after every indicator and trendline parameter.
    ''' </summary>
    Public Sub New()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Prepare Parameters.  This is going to include indicators, 
        '   trendlines and chart patterns.  It also uses the structure
        '   declaration in modTLBSystemUtils to prep global system 
        '   parameters.  The values should be set below.  
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim parms As modTLBSystemUtils.structParms
        Dim lines As modTLBSystemUtils.structLines

        ' First, prep the strictly system parameters.  You can either
        '   use a generic pivot range bound prepparms or create your
        '   own as indicated at the prepparms call.
        Call PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, _
                          mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, _
                          mnNumSystemParms, mnNumSystemLines, parms, lines)

        ' Next, load the parms for the trendline system with veto overrides
        Call OverrideEditableParameters(moTrendlines)

        ' Prep arrays to receive parameters
        Dim nParmCount As Integer = moInd.NumParameters + _
                                    moTrendlines.NumUserParms + _
                                    mnNumSystemParms
        ' VB array bounds are upper indexes, so nParmCount - 1 gives exactly nParmCount slots. For
        ' example, counts of 2, 3 and 2 give indexes 0 to 6.
        Dim sParamNames(nParmCount - 1) As String
        Dim naParamTypes(nParmCount - 1) As EldeLin.enuParamType
        Dim afParamValues(nParmCount - 1) As Single
        Dim afParamLowerBounds(nParmCount - 1) As Single
        Dim afParamUpperBounds(nParmCount - 1) As Single
        Dim abUseParam(nParmCount - 1) As Boolean
        Dim abOptEnabled(nParmCount - 1) As Boolean
        Dim afOptInitValue(nParmCount - 1) As Single
        Dim asParamOptions(nParmCount - 1)() As String
        Dim anParamCategories(nParmCount - 1)() As Integer
        Dim anParamRows(nParmCount - 1) As Integer

        ' Next load target parameters.  First, prep a parm count that
        '   includes everything except the system specific ones.  These
        '   will be loaded after all others.
        mnSystemParms = nParmCount - mnNumSystemParms

        ' It's also time to prepare the lines.
        Dim nLineCount As Integer = moInd.NumLines + _
                                    moTrendlines.NumLines + _
                                    mnNumSystemLines
        Dim sLineNames(nLineCount - 1) As String
        Dim avLineColors(nLineCount - 1) As System.Drawing.Color
        Dim anLineStyles(nLineCount - 1) As EldeLin.enuLineStyle

        ' Set the start boundary of the system lines.  It is not important to
        '   set the system parameters yet because the lines are loaded below
        '   before the system paramters are loaded.
        mnSystemLines = nLineCount - mnNumSystemLines

        ' Now that things are prepped, load them.  Always load the parameters
        '   and lines from the base class first.  
        modTLBSystemUtils.LoadParameters(moInd, moTrendlines, nParmCount, _
                                         sParamNames, naParamTypes, _
                                         afParamValues, afParamLowerBounds, _
                                         afParamUpperBounds, abUseParam, _
                                         abOptEnabled, afOptInitValue, _
                                         asParamOptions, anParamCategories, _
                                         anParamRows, parms)
        ' The loaders must run before the fixed values below. Those values then overwrite whatever
        ' the loaders put at indexes 0 to 4.
        Call LoadLines(moInd, moTrendlines, nLineCount, sLineNames, _
                       avLineColors, anLineStyles, lines)

        ' Set the default minimum values for all parameters, using the
        '   natural order for the array indexes.  Make sure that the
        '   value does not fall outside of parameter range.
        afParamLowerBounds(0) = 6
        afParamLowerBounds(1) = 1
        afParamLowerBounds(2) = 2
        afParamLowerBounds(3) = 0
        ' Index 3 covers 0 to 100 and index 4 covers -100 to 0. The two meet at 0, so each default
        ' must stay inside its own pair.
        afParamLowerBounds(4) = mfLOWEST_VALUE

        ' Set the default maximum values for all parameters, using the
        '   same order as the index.  Make sure that the value does not
        '   fall out of pararameter range.
        afParamUpperBounds(0) = 38
        afParamUpperBounds(1) = 7
        afParamUpperBounds(2) = 4
        afParamUpperBounds(3) = mfHIGHEST_VALUE
        afParamUpperBounds(4) = 0

        ' Set the default values for all parameters.  Make sure that the
        '   value falls within the increment.
        afParamValues(0) = 14
        ' Each default lies inside its bounds: 14 in 6 to 38, 7 in 1 to 7, 2 in 2 to 4, 0 in 0 to
        ' 100 and 0 in -100 to 0.
        afParamValues(1) = 7
        afParamValues(2) = 2
        afParamValues(3) = 0
        afParamValues(4) = 0

        ' Set the booleans for whether or not the system is to be
        '   incorporated into a standard optimization.
        abOptEnabled(0) = False
        ' With every flag False, none of these five entries is swept in a standard optimization.
        abOptEnabled(1) = False
        abOptEnabled(2) = False
        abOptEnabled(3) = False
        abOptEnabled(4) = False

        ' Set up the incremental loop values
        afOptInitValue(0) = 4
        ' As increments, 4 divides the 6 to 38 span into 8 steps, and 20 divides each 100-wide
        ' range into 5.
        afOptInitValue(1) = 1
        afOptInitValue(2) = 1
        afOptInitValue(3) = mfINCREMENT_VALUE
        afOptInitValue(4) = mfINCREMENT_VALUE

        ' Prepare the system descriptions.  These should be as descriptive
        '   as possible.  
        Call MakeProperietary()
        ' Uses the same 215 that CSystemsLib returns as LibraryID.
        Call InitializeDescription(215, _
                                   "Contoso Proprietary - 31", _
                                   "NSP-31", _
                                   "NSP-31")

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Initialize everything.  Each of the parameter arrays should
        '   have 1 entry for each parameter and it has to be set up
        '   using the rows below.  If the parameter uses the same
        '   editing device as another, parameter options can guide the 
        '   interface to instantiate the right editing type.  It is 
        '   possible to reuse both categories and options arrays.  See
        '   the user guide for options settings.
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Call InitializeParameters(nParmCount, sParamNames, naParamTypes, _
                                  afParamValues)
        Call InitializeDisplaySettings(nLineCount, sLineNames, avLineColors, _
                                       anLineStyles, Nothing)
        Call InitializeParameterDisplaySettings(afParamLowerBounds, _
                                                afParamUpperBounds, _
                                                abUseParam, anParamRows, _
                                                anParamCategories, _
                                                asParamOptions)
        ' The same bounds arrays feed both the parameter display and the optimizer, so both see
        ' identical ranges.
        Call InitializeOptimization(afParamLowerBounds, afParamUpperBounds, _
                                    afOptInitValue, abOptEnabled)
    End Sub

#End Region

#Region " CreateSignals "

    ''' <summary>
    ''' Signals are generated for nStartRec to nEndRec, but the CCI is computed over every record
    ''' from 0 to NumRec.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                       ByVal nEndRec As Integer, _
                                       ByVal oDP As EldeLin.CNSDPBase, _
                                       ByVal oSignals As EldeLin.CSignalsBase, _
                                       ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim bLong As Boolean = False
        Dim bFilter As Boolean = True

        ' Write the parameters back to the objects.
        Call WriteParametersBack(Me, moInd, moTrendlines)

        ' Get the system specific parameters
        Dim nTrigger As Integer = CInt(moInd.ParameterValue(0))
        ' The system parameters follow all indicator and trendline entries: + 0 is the entry level
        ' and + 1 is the exit level.
        Dim fEntry As Single = ParameterValue(mnSystemParms + 0)
        Dim fExit As Single = ParameterValue(mnSystemParms + 1)

        ' Calculate the indicators
        Dim afCCI() As Single
        With oIndicators
            ' If the CCI cannot be computed, this returns before any signal is run, filtered or
            ' recorded. The period is entry 0 of the combined parameter array.
            If Not .indCCIDalriza(0, oDP.NumRec, _
                                  oDP.ArrHigh, _
                                  oDP.ArrLow, _
                                  oDP.ArrClose, _
                                  CInt(mafParamValue(0)), _
                                  afCCI) _
                                  Then Exit Sub
        End With

        ' Call the signals
        Dim atPatterns() As EldeLin.CPatternBase.TypePatternResult
        ' The order is fixed: run, then filter, then record. RecordSignals only sees patterns that
        ' survive FilterSignals.
        atPatterns = RunSignals(nStartRec, nEndRec, oDP, oSignals, _
                                oIndicators, Nothing, False, moTrendlines, _
                                moInd, afCCI)

        ' Call the generic filters for general veto filters and signal 
        '   compression
        atPatterns = FilterSignals(nStartRec, nEndRec, fEntry, fExit, _
                                   0, bFilter, oDP, afCCI, atPatterns)

        ' Record the signals.
        Call RecordSignals(atPatterns, oDP, oSignals, afCCI)
    End Sub

#End Region

#Region " CreatePlot "

    ''' <summary>
    ''' Unlike CreateSignals, this always recomputes over the full series, 0 to NumRec - 1, before
    ''' plotting.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, _
                                    ByVal oSignals As EldeLin.CSignalsBase, _
                                    ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                    ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim bPlotLines As Boolean = False
        Dim bFilter As Boolean = True

        ' Write the parameters and lines back to the objects
        Call WriteParametersBack(Me, moInd, moTrendlines)
        ' Line settings are written back here as well because the plotting calls below use them.
        Call WriteLinesBack(Me, moInd, moTrendlines)

        ' Get the global system specific parameters
        Dim nTrigger As Integer = CInt(moInd.ParameterValue(0))
        Dim fEntry As Single = ParameterValue(mnSystemParms + 0)
        Dim fExit As Single = ParameterValue(mnSystemParms + 1)

        ' Run this for the current traded number only - valid records
        '   are greater than 0 and less than or equal to the number
        '   of traded bars.
        If moInd.ParameterValue(0) <= 0 Or _
           moInd.ParameterValue(0) > oDP.NumRec _
           Then Exit Sub
        If oDP.NumRec <= 0 Then Exit Sub

        ' Finally, create the system data.  Always run the indicators
        '   first.  Then prep the trendline and veto data.  Run the 
        '   system signals and lines, and then the filters.  Finally 
        '   record the signals, write back the lines and send the lines 
        '   to the system output.   Get the indicators into the 
        '   DataLibrary.  These will be sent into the signals and 
        '   plotting functions right away.  
        Dim afIndicator() As Single
        With oIndicators
            If Not .indCCIDalriza(0, oDP.NumRec, _
                                  oDP.ArrHigh, _
                                  oDP.ArrLow, _
                                  oDP.ArrClose, _
                                  CInt(mafParamValue(0)), _
                                  afIndicator) _
                                  Then Exit Sub
        End With

        ' Next, prep the target arrays.  These will be sent along with the 
        '   traditional signals.  High and low lines have to be segregated 
        '   for time base series.  In pivot or price value series, these 
        '   will be set to the same value.  The passthru arrays are needed 
        '   for filtering.
        Dim afHighTargetLine() As Single = afIndicator
        ' Arrays are reference types, so both target lines share the afIndicator storage. A write
        ' through any one of the three is seen by all.
        Dim afLowTargetLine() As Single = afIndicator

        ' Run the signals and filters.
        Dim atPatterns() As EldeLin.CPatternBase.TypePatternResult
        ' Always the full range, independent of the range CreateSignals last used.
        atPatterns = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, _
                                oIndicators, oPlot, True, moTrendlines, _
                                moInd, afIndicator)
        atPatterns = FilterSignals(0, oDP.NumRec - 1, fEntry, fExit, 0, _
                                   bFilter, oDP, afIndicator, atPatterns)

        ' Record the signals
        Call RecordSignals(atPatterns, oDP, oSignals, afIndicator)

        ' Move on to plotting the lines.
        ' Then plot the indicator lines
        Call moInd.Plot(oDP, oIndicators, CType(oPlot, EldeLin.CSystemPlotExBase), Nothing)

        ' Plot the rest of the signals and add the trendline target
        '   line to the return.
        Call PlotSignals(atPatterns, oDP, oSignals, oIndicators, _
                         oPlot, True, moTrendlines, moInd, _
                         afIndicator, afHighTargetLine, afLowTargetLine, False)

        ' Lastly, plot the lines if they are meant to be seen.
        If bPlotLines Then
            ' mnSystemLines is passed as both line indexes, so one system line entry serves the
            ' high and low targets.
            Call PlotPivots(afIndicator, _
                            CType(moTrendlines.ParameterValue(0), CTrendline.enuPivotTerms), _
                            mnSystemLines, mnSystemLines, _
                            oPlot, oDP, manLineColor, manLineStyle, manLineWidth, _
                            afHighTargetLine, afLowTargetLine, oIndicators)
        End If
    End Sub

#End Region

End Class
#End Region
