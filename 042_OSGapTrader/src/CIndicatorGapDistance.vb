' Builds a per-bar gap distance, the close minus the value PrevClose returns for that bar, and
' offers it as a chart line and as entry-filter data. Plot and GetEntryFilterData each rebuild the
' series through indGapDistance over all bars. The constructor registers one line and no
' parameters, so there is nothing to validate or optimize.
Option Strict On

Imports System.Drawing
Imports EldeLin

''' <summary>
''' Gap Distance Indicator
''' </summary>
Public Class CIndicatorGapDistance
Inherits CIndicatorBase
    
    ''' <summary>
    ''' Every parameter array is empty, which matches the zero count that InitializeParameters
    ''' receives from asParamNames.Length.
    ''' </summary>
    Public Sub New()
        Dim sInstructions As String = "Gap Distance"
        Dim asLineNames() As String = {"Gap Distance"}
        Dim abLineColors() As Color = {Color.Blue}
        Dim aeLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim anLineWidths() As Short = {1, 1}
        Dim asParamNames() As String = {}
        Dim aeParamTypes() As enuParamType = {}
        Dim afDefaultParams() As Single = {}
        Dim afParamJump() As Single = {}
        Dim afParamStart() As Single = {}
        Dim afOptStart() As Single = {}
        Dim afParamStop() As Single = {}
        Dim afParamStep() As Single = {}
        Dim abParamOOS() As Boolean = {}
        Dim abFixedParams() As Boolean = {}
        
        'Initialization of indicator properties and optimization settings happens in the base class:
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("Gap Distance", "GAP-DIST", sInstructions)
        Call InitializeDisplaySettings(asLineNames.Length, asLineNames, abLineColors, _
                                       aeLineStyles, anLineWidths)
        Call InitializeParameters(asParamNames.Length, asParamNames, aeParamTypes, _
                                  afDefaultParams)
        Call InitializeParameterDisplaySettings(afParamJump, afParamStart, abFixedParams, _
                                                Nothing, Nothing, Nothing)
        Call InitializeOptimization(afOptStart, afParamStop, afParamStep, abParamOOS)
    End Sub
    
    ''' <summary>
    ''' One warm-up bar is enough because indGapDistance sets the first bar to 0 and computes every
    ''' later bar from it.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' If re-defining the base function - modify this function to 
    ''' match your paramters.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' With no parameters defined, the base check is used unchanged.
        Return MyBase.ValidParameters(sErrorDescription)
    End Function  
    
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotExBase, _
                              ByVal oSignals As CVoteLineBase)
        Dim afIndicator() As Single = Nothing
        
        ' A False result, such as a missing or short close array, leaves the chart without this
        ' line.
        If Not indGapDistance(oDP, 0, oDP.NumRec, oDP.ArrClose(), afIndicator) Then 
            Exit Sub
        Else
            Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, _
                                         manLineColor(0), manLineStyle(0), manLineWidth(0), _
                                         afIndicator, afIndicator)        
        End If
    End Sub

    ''' <summary>
    ''' Override is here just to make these arrays opaque
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim afTemp() As Single = Nothing
                        
        If Not indGapDistance(oDP, 0, oDP.NumRec, oDP.ArrClose(), afTemp) Then
            Return False
        Else
            ' Both filters share one array, and setting bSeperateArrays to False tells the caller
            ' that a single series serves long and short.
            afLongIndicator = afTemp
            afShortIndicator = afTemp
            bSeperateArrays = False
            Return True
        End If
        
    End Function
                                            
    Private Function indGapDistance(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, _
                     ByVal nNumRec As Integer, ByVal afClose() As Single, _
                     ByRef afGapDist() As Single) As Boolean
                   
        ' Fails when closes are missing or shorter than the requested range. Otherwise afGapDist
        ' is reallocated to nStartRec + nNumRec slots, which replaces whatever array the caller
        ' passed.
        If afClose Is Nothing OrElse afClose.Length < nStartRec + nNumRec Then
            Return False
        Else
            ReDim afGapDist(nStartRec + nNumRec - 1)
            afGapDist(nStartRec) = 0
        End If
        
        Dim nRec As Integer
        ' Starting one past nStartRec leaves that bar at 0. For example, a close of 101.5 with
        ' PrevClose 100 gives 1.5, and a lower close gives a negative value.
        For nRec = nStartRec + 1 To nStartRec + nNumRec - 1
            afGapDist(nRec) = afClose(nRec) - PrevClose(oDP, nRec)
        Next
        
        Return True
    End Function
    
End Class
