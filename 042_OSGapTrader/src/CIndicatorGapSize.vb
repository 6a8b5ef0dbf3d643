' Measures each bar's opening gap as a fraction of the previous close, then plots it as a full
' indicator or hands it out as entry filter data. Plot and GetEntryFilterData both run indGapSize
' over every bar. The indicator has no parameters, so all parameter and optimization arrays are
' empty.
Imports System.Drawing

Public Class CIndicatorGapSize
    Inherits EldeLin.CIndicatorBase

    Public Sub New()

        Dim sName As String = "Gap Size"
        Dim sDescription As String = sName

        '---these are the names for the indicators, change as necessary for the number
        'of indicators plotted by this OSGT and the names you wish to give them
        Dim asIndicatorName() As String = {sName}

        Dim aclrIndicatorColor() As Color = {Color.Blue}
        Dim aenuIndicatorStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim anIndicatorWidth() As Short = {1}

        '---names for parameters: change as necessary for the number
        'of parameters for your OSGT and the names you wish to give them
        Dim asParamName() As String = {}

        '---Types and default values for your parameters
        Dim aenuParamType() As EldeLin.enuParamType = {}
        ' All parameter arrays are empty, so InitializeParameters receives a count of 0 and
        ' ParameterValue is never read.
        Dim afDefault() As Single = {}

        '---Defaults are used for min and max for de-optimization
        Dim afDefaultMax() As Single = {}

        '---Defaults are used for min and max for de-optimization
        Dim afDefaultMin() As Single = {}

        '---Other defaults used for optimization
        Dim afMin() As Single = {}
        Dim afMax() As Single = {}
        Dim afStep() As Single = {}
        Dim abIsKeyWord() As Boolean = {}
        Dim abIsActive() As Boolean = {}

        '****************************************************************************
        '  USERS SHOULD NOT MODIFY THE PORTION OF CODE BELOW
        '****************************************************************************

        '---Finalize the settings
        Call InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription(sName, "GAP-SIZE", sDescription)
        Call InitializeDisplaySettings(asIndicatorName.Length, asIndicatorName, _
                                        aclrIndicatorColor, aenuIndicatorStyle, _
                                        anIndicatorWidth)
        Call InitializeParameters(asParamName.Length, asParamName, aenuParamType, _
                                  afDefault)
        Call InitializeParameterDisplaySettings(afDefaultMin, afDefaultMax, _
                                                abIsKeyWord, CType(Nothing, Integer()), _
                                                CType(Nothing, Integer()()), _
                                                CType(Nothing, String()()))
        Call InitializeOptimization(afMin, afMax, afStep, abIsActive)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' No warmup of its own is declared, so the base class decides the warmup.
        Return MyBase.WarmupPeriod(afMaxParam)

    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) _
                                              As Boolean

        Return MyBase.ValidParameters(sErrorDescription)

    End Function


    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                              ByVal oPlot As EldeLin.CSystemPlotExBase, _
                              ByVal oSignals As EldeLin.CVoteLineBase)

        Dim afGapSize() As Single = Nothing

        If Not indGapSize(oDP, 0, oDP.NumRec, oDP.ArrOpen, oDP.ArrClose, afGapSize) _
            Then
            Exit Sub
        End If

        ' The same gap array is passed as the value series and as both further series arguments of
        ' PlotFullIndicator.
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afGapSize, _
            manLineColor(0), manLineStyle(0), manLineWidth(0), afGapSize, afGapSize)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                              ByRef afLongIndicator() As Single, _
                              ByRef afShortIndicator() As Single, _
                              ByRef bSeperateArrays As Boolean) As Boolean

        Dim afGapSize() As Single = Nothing
        If Not indGapSize(oDP, 0, oDP.NumRec, oDP.ArrOpen, oDP.ArrClose, afGapSize) _
            Then
            Return False
        End If

        ' Both outputs reference one array, so the long and short filters see identical values.
        afLongIndicator = afGapSize
        afShortIndicator = afGapSize
        bSeperateArrays = True

        Return True

    End Function

    ''' <summary>
    ''' Returns False without allocating when afClose is shorter than nStartRec + nNumRec. Otherwise
    ''' it returns True with one ratio per bar.
    ''' </summary>
    Private Function indGapSize(ByVal oDP As EldeLin.CNSDPBase, _
                             ByVal nStartRec As Integer, _
                             ByVal nNumRec As Integer, _
                             ByVal afOpen() As Single, _
                             ByVal afClose() As Single, _
                             ByRef afGapSize() As Single) As Boolean

        If afClose Is Nothing OrElse afClose.Length < nStartRec + nNumRec Then
            Return False
        End If

        ' ReDim zero-fills the array, so any bar skipped in the loop keeps a gap of 0.
        ReDim afGapSize(nStartRec + nNumRec - 1)
        ' The first bar has no previous close, so its gap is fixed at 0.
        afGapSize(nStartRec) = 0
        Dim fPrevClose As Single

        For i As Integer = nStartRec + 1 To nStartRec + nNumRec - 1

            ' The previous close is read once per bar because it is used both for the zero check
            ' and as the divisor.
            fPrevClose = PrevClose(oDP, i)

            ' A zero previous close would cause division by zero, so that bar is skipped and keeps
            ' its 0.
            If fPrevClose = 0 Then
                Continue For
            End If

            ' The result is a fraction, not a percent. With a previous close of 50 and an open of
            ' 51, (51 - 50) / 50 = 0.02, and an open of 49 gives -0.02.
            afGapSize(i) = (DailyOpen(oDP, i) - fPrevClose) / fPrevClose

        Next

        Return True

    End Function

End Class
