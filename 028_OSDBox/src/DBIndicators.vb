' Provides three chart indicators built on the Darvas box tops and bottoms from
' modGeneral.indDarvas: one draws both edges, one only the tops and one only the bottoms. Each
' Plot call recomputes the boxes over all records with the same arguments and draws its line or
' lines with the configured styles. Each class can also add fixed-style dashed warning lines
' placed a percentage of the box height inside the box. That percentage is the one parameter,
' validated to the range 0 to 100, and warning lines appear only strictly between those bounds.
' The single-edge classes also pass the raw box arrays to entry filters through
' GetEntryFilterData.
Imports System.Drawing
Imports EldeLin

''' <summary>
''' Draws both box edges as a price envelope, with an optional warning line inside each edge.
''' </summary>
Public Class CDSRInd
    Inherits CIndicatorBase

    Public Sub New()

        ' Registered as a price envelope, while the two single-line classes below register as
        ' price based.
        InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)

        InitializeDescription( _
            "Darvas Box Classic Support\Resistance", _
            "DBCSR", _
            "")

        ' Two style slots: 0 for the tops and 1 for the bottoms.
        InitializeDisplaySettings( _
            2, Nothing, _
            New Color() {Color.DarkGoldenrod, Color.DarkGoldenrod}, _
            New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}, Nothing)

        ' The default of 0 means no warning lines are drawn until the user sets a value.
        InitializeParameters( _
            1, _
            New String() {"Warning Line Percent"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat}, _
            New Single() {0.0!})

        ' Limits the parameter's display range to 0 to 100.
        InitializeParameterDisplaySettings( _
            New Single() {0}, _
            New Single() {100}, _
            Nothing, Nothing, Nothing, Nothing)

        ' Optimization range 0 to 100 in steps of 1; the final flag is False here, while the
        ' trailing stop passes True.
        InitializeOptimization( _
            New Single() {0}, _
            New Single() {100}, _
            New Single() {1.0!}, _
            New Boolean() {False})
    End Sub

    ' ********************************************************
    ' ValidParameters
    ' ********************************************************
    ''' <include path='docs/CIndicatorBase.xml' path="//MyMember[@name='ValidParameters']"/>
    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Values outside 0 to 100 are rejected with a message. Both ends are accepted, although
        ' Plot draws no warning line at either.
        If mafParamValue(0) < 0 Or mafParamValue(0) > 100 Then
            sErrorDescription = "The warning line percentage must be a value from 0 to 100"
            Return False
        Else
            Return True
        End If

    End Function


    ' ********************************************************
    ' Plot
    ' ********************************************************
    ''' <include path='docs/CIndicatorBase.xml' path="//MyMember[@name='Plot']"/>
    Public Overloads Overrides Sub Plot( _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotExBase, _
            ByVal oSignals As CVoteLineBase)

        ' lBuySell and bTopLineComplete only receive indDarvas outputs; this Plot reads just the
        ' tops and bottoms.
        Dim lBuySell() As Integer
        Dim bTopLineComplete() As Boolean

        Dim afTops() As Single
        Dim afBottoms() As Single
        Dim afTopWarning() As Single
        Dim afBottomsWarning() As Single

        ' **********************************************************************
        ' Calculate the DB indicators
        ' **********************************************************************
        If Not modGeneral.indDarvas(oDP, 0, oDP.NumRec, True, True, _
            3, afTops, afBottoms, lBuySell, bTopLineComplete) Then Exit Sub

        ' **********************************************************************
        ' Plot the support and Resistance Lines
        ' **********************************************************************
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afTops, manLineColor(0), manLineStyle(0), manLineWidth(0))
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afBottoms, manLineColor(1), manLineStyle(1), manLineWidth(1))

        ' **********************************************************************
        ' Plot the warning lines
        ' **********************************************************************
        If mafParamValue(0) > 0 And mafParamValue(0) < 100 Then
            ' Warning lines need a percentage strictly between 0 and 100. With top 110, bottom 100
            ' and 25 percent, the top warning is 110 - 10 * 0.25 = 107.5 and the bottom warning is
            ' 100 + 2.5 = 102.5, so each moves inward from its own edge.
            ReDim afTopWarning(oDP.NumRec - 1)
            ReDim afBottomsWarning(oDP.NumRec - 1)

            Dim x As Integer
            For x = 0 To oDP.NumRec - 1
                afTopWarning(x) = afTops(x) - (afTops(x) - afBottoms(x)) * (mafParamValue(0) / 100)
                afBottomsWarning(x) = afBottoms(x) + (afTops(x) - afBottoms(x)) * (mafParamValue(0) / 100)
            Next x

            ' The warning colors, dash style and width of 1 are fixed rather than taken from the
            ' display settings; ColorTranslator.ToOle turns the colors into OLE color integers.
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afTopWarning, ColorTranslator.ToOle(Color.Green), enuLineStyle.enuLineStyleDash, 1)
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afBottomsWarning, ColorTranslator.ToOle(Color.Red), enuLineStyle.enuLineStyleDash, 1)
        End If
    End Sub

    ''' <include path='docs/CIndicatorBase.xml' path="//MyMember[@name='GetEntryFilterData']"/>
    Public Overloads Overrides Function GetEntryFilterData( _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByRef afLongIndicator() As Single, _
            ByRef afShortIndicator() As Single, _
            ByRef bSeperateArrays As Boolean) As Boolean

        ' Returns False without filling either array, so this class supplies no entry-filter data.
        Return False

    End Function


End Class

''' <summary>
''' Draws only the box tops, with an optional green dashed warning line below them.
''' </summary>
Public Class CDSRIndResistance
    Inherits CIndicatorBase

    Public Sub New()

        InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)

        InitializeDescription( _
            "Darvas Box Classic Resistance", _
            "DBCR", _
            "")

        ' One style slot, used for the tops line.
        InitializeDisplaySettings( _
            1, Nothing, _
            New Color() {Color.DarkGoldenrod}, _
            New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, Nothing)

        InitializeParameters( _
            1, _
            New String() {"Warning Line Percent"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat}, _
            New Single() {0.0!})

        InitializeParameterDisplaySettings( _
            New Single() {0}, _
            New Single() {100}, _
            Nothing, Nothing, Nothing, Nothing)

        InitializeOptimization( _
            New Single() {0}, _
            New Single() {100}, _
            New Single() {1.0!}, _
            New Boolean() {False})
    End Sub

    ' ********************************************************
    ' ValidParameters
    ' ********************************************************
    ''' <include path='docs/CIndicatorBase.xml' path="//MyMember[@name='ValidParameters']"/>
    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Same 0 to 100 rule as the envelope class; Plot again ignores both end values.
        If mafParamValue(0) < 0 Or mafParamValue(0) > 100 Then
            sErrorDescription = "The warning line percentage must be a value from 0 to 100"
            Return False
        Else
            Return True
        End If

    End Function


    ' ********************************************************
    ' Plot
    ' ********************************************************
    ''' <include path='docs/CIndicatorBase.xml' path="//MyMember[@name='Plot']"/>
    Public Overloads Overrides Sub Plot( _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotExBase, _
            ByVal oSignals As CVoteLineBase)

        ' The bottoms are still computed because the warning line needs the box height.
        Dim lBuySell() As Integer
        Dim bTopLineComplete() As Boolean

        Dim afTops() As Single
        Dim afBottoms() As Single
        Dim afTopWarning() As Single

        ' **********************************************************************
        ' Calculate the DB indicators
        ' **********************************************************************
        If Not modGeneral.indDarvas(oDP, 0, oDP.NumRec, True, True, _
            3, afTops, afBottoms, lBuySell, bTopLineComplete) Then Exit Sub

        ' **********************************************************************
        ' Plot the support and Resistance Lines
        ' **********************************************************************
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afTops, manLineColor(0), manLineStyle(0), manLineWidth(0))

        ' **********************************************************************
        ' Plot the warning lines
        ' **********************************************************************
        If mafParamValue(0) > 0 And mafParamValue(0) < 100 Then
            ' Example: top 110, bottom 100 and 30 percent give a warning at 110 - 10 * 0.3 = 107.
            ReDim afTopWarning(oDP.NumRec - 1)

            Dim x As Integer
            For x = 0 To oDP.NumRec - 1
                afTopWarning(x) = afTops(x) - (afTops(x) - afBottoms(x)) * (mafParamValue(0) / 100)
            Next x

            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afTopWarning, ColorTranslator.ToOle(Color.Green), enuLineStyle.enuLineStyleDash, 1)
        End If
    End Sub

    ''' <include path='docs/CIndicatorBase.xml' path="//MyMember[@name='GetEntryFilterData']"/>
    Public Overloads Overrides Function GetEntryFilterData( _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByRef afLongIndicator() As Single, _
            ByRef afShortIndicator() As Single, _
            ByRef bSeperateArrays As Boolean) As Boolean

        Dim alTurningPointIndex() As Integer
        Dim abCompleteLine() As Boolean
        ' Tops go to the short array and bottoms to the long array, reported as separate arrays;
        ' the result is the success flag from indDarvas.
        bSeperateArrays = True
        Return indDarvas( _
            oDP, 0, oDP.NumRec, True, True, _
            3, _
            afShortIndicator, _
            afLongIndicator, _
            alTurningPointIndex, _
            abCompleteLine)
    End Function


End Class
''' <summary>
''' Draws only the box bottoms, with an optional red dashed warning line above them.
''' </summary>
Public Class CDSRIndSupport
    Inherits CIndicatorBase

    Public Sub New()

        InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)

        InitializeDescription( _
            "Darvas Box Classic Support", _
            "DBCS", _
            "")

        ' One style slot, used for the bottoms line.
        InitializeDisplaySettings( _
            1, Nothing, _
            New Color() {Color.DarkGoldenrod}, _
            New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, Nothing)

        InitializeParameters( _
            1, _
            New String() {"Warning Line Percent"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat}, _
            New Single() {0.0!})

        InitializeParameterDisplaySettings( _
            New Single() {0}, _
            New Single() {100}, _
            Nothing, Nothing, Nothing, Nothing)

        InitializeOptimization( _
            New Single() {0}, _
            New Single() {100}, _
            New Single() {1.0!}, _
            New Boolean() {False})
    End Sub

    ' ********************************************************
    ' ValidParameters
    ' ********************************************************
    ''' <include path='docs/CIndicatorBase.xml' path="//MyMember[@name='ValidParameters']"/>
    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Same 0 to 100 rule as the other two classes.
        If mafParamValue(0) < 0 Or mafParamValue(0) > 100 Then
            sErrorDescription = "The warning line percentage must be a value from 0 to 100"
            Return False
        Else
            Return True
        End If

    End Function

    ' ********************************************************
    ' Plot
    ' ********************************************************
    ''' <include path='docs/CIndicatorBase.xml' path="//MyMember[@name='Plot']"/>
    Public Overloads Overrides Sub Plot( _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotExBase, _
            ByVal oSignals As CVoteLineBase)

        ' lBuySell and bBottomLineComplete only receive indDarvas outputs; the tops are kept for
        ' the box height.
        Dim lBuySell() As Integer
        Dim bBottomLineComplete() As Boolean

        Dim afTops() As Single
        Dim afBottoms() As Single
        Dim afBottomWarning() As Single

        ' **********************************************************************
        ' Calculate the DB indicators
        ' **********************************************************************
        If Not modGeneral.indDarvas(oDP, 0, oDP.NumRec, True, True, _
            3, afTops, afBottoms, lBuySell, bBottomLineComplete) Then Exit Sub

        ' **********************************************************************
        ' Plot the support and Resistance Lines
        ' **********************************************************************
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afBottoms, manLineColor(0), manLineStyle(0), manLineWidth(0))

        ' **********************************************************************
        ' Plot the warning lines
        ' **********************************************************************
        If mafParamValue(0) > 0 And mafParamValue(0) < 100 Then
            ' Example: bottom 100, top 110 and 30 percent give a warning at 100 + 10 * 0.3 = 103.
            ReDim afBottomWarning(oDP.NumRec - 1)

            Dim x As Integer
            For x = 0 To oDP.NumRec - 1
                afBottomWarning(x) = afBottoms(x) + (afTops(x) - afBottoms(x)) * (mafParamValue(0) / 100)
            Next x

            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afBottomWarning, ColorTranslator.ToOle(Color.Red), enuLineStyle.enuLineStyleDash, 1)
        End If
    End Sub

    ''' <include path='docs/CIndicatorBase.xml' path="//MyMember[@name='GetEntryFilterData']"/>
    Public Overloads Overrides Function GetEntryFilterData( _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByRef afLongIndicator() As Single, _
            ByRef afShortIndicator() As Single, _
            ByRef bSeperateArrays As Boolean) As Boolean

        Dim alTurningPointIndex() As Integer
        Dim abCompleteLine() As Boolean
        ' The reverse of the resistance class: tops go to the long array and bottoms to the short
        ' array, again as separate arrays.
        bSeperateArrays = True
        Return indDarvas( _
            oDP, 0, oDP.NumRec, True, True, _
            3, _
            afLongIndicator, _
            afShortIndicator, _
            alTurningPointIndex, _
            abCompleteLine)
    End Function


End Class
