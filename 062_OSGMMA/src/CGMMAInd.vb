' Draws twelve exponential moving averages of the closing prices over the price chart, split into
' a short group and a long group. The constructor sets up twelve display slots from parallel
' colour, style and label arrays, and registers the overlay as price-based. Plot reads each line's
' colour, style and width from manLineColor, manLineStyle and manLineWidth by slot index. It
' computes every average over the whole record range before it draws any of them. Parameter checks
' always pass, and no entry-filter data is offered.
Option Explicit On

Imports EldeLin

''' <summary>
''' Chart overlay that draws all twelve exponential moving averages of the close on the price
''' chart. It provides no entry-filter data.
''' </summary>
Public Class CGMMAInd : Inherits CIndicatorBase

#Region " Class initialization "
    Public Sub New()

        ' Entries 0 to 5 are the short group (periods 3 to 15) in blue, and entries 6 to 11
        ' are the long group (periods 30 to 60) in red. This order must match asLabel and the
        ' display index used in each Plot call.
        Dim aColor() As Drawing.Color = {Drawing.Color.Blue, _
                                            Drawing.Color.Blue, _
                                            Drawing.Color.Blue, _
                                            Drawing.Color.Blue, _
                                            Drawing.Color.Blue, _
                                            Drawing.Color.Blue, _
                                            Drawing.Color.Red, _
                                            Drawing.Color.Red, _
                                            Drawing.Color.Red, _
                                            Drawing.Color.Red, _
                                            Drawing.Color.Red, _
                                            Drawing.Color.Red}
        ' Every line starts out solid. Like the colour array, this array needs exactly one entry
        ' per slot.
        Dim aeStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid}
        ' Each label names the period of the average drawn in its slot. For example, slot 3 is
        ' labelled Exp-10, and Plot draws afExpMovAvg10 with index 3.
        Dim asLabel() As String = {"Exp-3", _
                                    "Exp-5", _
                                    "Exp-8", _
                                    "Exp-10", _
                                    "Exp-12", _
                                    "Exp-15", _
                                    "Exp-30", _
                                    "Exp-35", _
                                    "Exp-40", _
                                    "Exp-45", _
                                    "Exp-50", _
                                    "Exp-60"}


        ' The price-based type matches Plot, which draws every line with PlotPriceIndicator on the
        ' price scale.
        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        ' The overlay gets a long name and a short name, and the third text is left empty.
        MyBase.InitializeDescription("GMMA Indicator", "GMMA", "")
        ' The count of 12 sizes the display settings. Adding or removing a line needs a
        ' matching colour, style, label and Plot call.
        MyBase.InitializeDisplaySettings(12, asLabel, aColor, aeStyle, Nothing)
    End Sub

    ''' <summary>
    ''' There are no user-set parameters to check, so this returns True and never writes to
    ''' sErrorDescription.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

#End Region

#Region " Indicator plotting "
    ''' <summary>
    ''' Each average is computed over .ArrClose from record 0 across .NumRec records and then drawn
    ''' from index 0 to .NumRec - 1. With 200 records, for example, every line covers indexes 0 to
    ''' 199.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        ' Each array is filled by indExpMovAvg through its last argument, so nothing is sized
        ' here.
        Dim afExpMovAvg3() As Single
        Dim afExpMovAvg5() As Single
        Dim afExpMovAvg8() As Single
        Dim afExpMovAvg10() As Single
        Dim afExpMovAvg12() As Single
        Dim afExpMovAvg15() As Single
        Dim afExpMovAvg30() As Single
        Dim afExpMovAvg35() As Single
        Dim afExpMovAvg40() As Single
        Dim afExpMovAvg45() As Single
        Dim afExpMovAvg50() As Single
        Dim afExpMovAvg60() As Single

        With oDP

            ' Calculate Indicator values
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 60, afExpMovAvg60) Then Exit Sub
            ' Any failed average ends Plot before anything is drawn, so the overlay shows
            ' either all twelve lines or none.
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 3, afExpMovAvg3) Then Exit Sub
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 5, afExpMovAvg5) Then Exit Sub
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 8, afExpMovAvg8) Then Exit Sub
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 10, afExpMovAvg10) Then Exit Sub
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 12, afExpMovAvg12) Then Exit Sub
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 15, afExpMovAvg15) Then Exit Sub
            ' The long group starts here. Its 60-period member was already computed at the top,
            ' ahead of the short group.
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 30, afExpMovAvg30) Then Exit Sub
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 35, afExpMovAvg35) Then Exit Sub
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 40, afExpMovAvg40) Then Exit Sub
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 45, afExpMovAvg45) Then Exit Sub
            ' This is the last average computed. The drawing below uses fixed slots 0 to 11 in the
            ' same period order as asLabel.
            If Not oIndicators.indExpMovAvg(0, .NumRec, .ArrClose, 50, afExpMovAvg50) Then Exit Sub

            ' Plot the indicator array
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg3, manLineColor(0), manLineStyle(0), manLineWidth(0))
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg5, manLineColor(1), manLineStyle(1), manLineWidth(1))
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg8, manLineColor(2), manLineStyle(2), manLineWidth(2))
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg10, manLineColor(3), manLineStyle(3), manLineWidth(3))
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg12, manLineColor(4), manLineStyle(4), manLineWidth(4))
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg15, manLineColor(5), manLineStyle(5), manLineWidth(5))
            ' Slots 6 to 11 hold the long group, which is red by default.
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg30, manLineColor(6), manLineStyle(6), manLineWidth(6))
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg35, manLineColor(7), manLineStyle(7), manLineWidth(7))
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg40, manLineColor(8), manLineStyle(8), manLineWidth(8))
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg45, manLineColor(9), manLineStyle(9), manLineWidth(9))
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg50, manLineColor(10), manLineStyle(10), manLineWidth(10))
            ' The 60-period average was computed first but is drawn last, into slot 11, to keep
            ' slot order equal to label order.
            oPlot.PlotPriceIndicator(0, .NumRec - 1, afExpMovAvg60, manLineColor(11), manLineStyle(11), manLineWidth(11))

        End With
    End Sub

    ''' <summary>
    ''' None of the parameters is read here, and bSeperateArrays is not set either.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Always returns False because the overlay offers no data to entry filters, and the
        ' output arrays are left untouched.
        Return False
    End Function
#End Region


End Class
