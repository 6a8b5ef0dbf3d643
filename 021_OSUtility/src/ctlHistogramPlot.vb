''' <summary>
''' Draws a bar-chart plot on a white background using GDI+, with data supplied through one of two
''' Initialize overloads and drawn on each Paint. Initialize stores captions, scale limits, flags
''' and the caller's value arrays in shared fields. The Paint handler then either prints a large
''' centred message or calls CurvePlot. CurvePlot draws the grid, axis labels and titles, then
''' delegates the data to DrawHistogram, DrawRange or DrawCurve depending on the range and
''' regression flags. Element 0 of every value array is never plotted, and the drawing helpers may
''' shrink the shared sample count to fit the shortest array they receive.
''' </summary>
<System.Runtime.InteropServices.Guid("DA651F45-1374-435A-B81E-0D316496B4D9")> _
Public Class ctlHistogramPlot
    Inherits EldeLin.ctlBase

#Region "Constants"

    ''' <summary>
    ''' Plot margins in pixels. mnXLeft and mnXRight are both 50, so CurvePlot (which subtracts
    ''' mnXLeft) and the bar helpers (which subtract mnXRight) reach the same right edge.
    ''' </summary>
    Private Const mnXLeft As Integer = 50
    Private Const mnXRight As Integer = 50
    Private Const mnYTop As Integer = 10
    Private Const mnYBottom As Integer = 30
    ''' <summary>
    ''' Number of horizontal grid lines, including top and bottom, and the Y label count.
    ''' XAxisLabels also uses it as the stride for thinning dense X labels.
    ''' </summary>
    Private Const mnGridY As Integer = 5
    ''' <summary>
    ''' Rounding step used by DetermineScale. Values of 1 or more round up to a multiple of 4, and
    ''' smaller values round up to a multiple of 0.04.
    ''' </summary>
    Private Const mnStep As Integer = 4

#End Region

#Region "Member Variables"

    ''' <summary>
    ''' Chooses the colour of the first data set: green when True, red otherwise. The bars, range
    ''' bars and the left legend dash all use it.
    ''' </summary>
    Private mbShowlong As Boolean

    Private msYAxisCaption As String
    Private msYAxisCaption2 As String

    Private mbTwoYAxes As Boolean

    Private msXAxisCaption As String

    Private mfMaxScale As Single
    Private mfMinScale As Single

    Private mfMaxScale2 As Single
    Private mfMinScale2 As Single

    ''' <summary>
    ''' Highest plotted index, which is the array length minus 1. Bars use indices 1 through mnNumX.
    ''' The draw helpers lower it when an array is shorter, and the new value persists until the
    ''' next Initialize.
    ''' </summary>
    Private mnNumX As Integer
    Private mafValues() As Single
    Private mafValues2() As Single
    ''' <summary>
    ''' Set while Initialize copies its arguments, so a Paint arriving in between skips drawing
    ''' instead of using half-updated fields.
    ''' </summary>
    Private mbInitializing As Boolean

    ''' <summary>
    ''' When set, X labels are shifted down by 2, so the first bin reads "DC". With mnType 1 or 2,
    ''' the label text rather than the position picks the state name.
    ''' </summary>
    Private mbBin As Boolean
    Private mnType As Integer '1-bool, 2-sound/gap

    Private mbPerCent As Boolean
    Private mbPercent2 As Boolean

    ''' <summary>
    ''' Range mode draws each bar from the second array's value down to the first array's value, and
    ''' it suppresses the second Y axis and its caption.
    ''' </summary>
    Private mbRange As Boolean
    Private mbRegression As Boolean

    Private mbClear As Boolean

    ''' <summary>
    ''' When True, Paint shows msLabelMessage instead of the plot, regardless of the data.
    ''' </summary>
    Private mbCenterLabel As Boolean
    Private msLabelMessage As String

#End Region

#Region "Overrides"

    Protected Overrides Sub TranslateForm()

    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Sets up a single-axis plot. mfMinScale, mbRange and mbRegression are not assigned here, so
    ''' they keep whatever an earlier two-axis Initialize left. A fMaxScale of 0 makes the plot
    ''' scale itself from the data.
    ''' </summary>
    Public Sub Initialize(ByVal sYCaption As String, ByVal sXCaption As String, ByVal afValues() As Single, _
                          ByVal bLong As Boolean, ByVal bBin As Boolean, ByVal nType As Integer, _
                          ByVal bPerCent As Boolean, ByVal fMaxScale As Single)

        Dim sError As String = String.Empty

        Try

            mbInitializing = True
            mbTwoYAxes = False

            msYAxisCaption = sYCaption
            msXAxisCaption = sXCaption
            mbShowlong = bLong

            mbBin = bBin
            mnType = nType

            mbPerCent = bPerCent

            mfMaxScale = fMaxScale

            ' A missing array becomes an empty one with mnNumX 0, which makes CurvePlot draw only
            ' the white background.
            If afValues Is Nothing Then
                ReDim mafValues(-1)
                mnNumX = 0
            Else
                ' Keeps a reference to the caller's array. Index 0 is excluded from the count, so
                ' an 8-element array gives mnNumX 7 and seven bars.
                mafValues = afValues
                mnNumX = afValues.Length - 1
            End If

            mbInitializing = False

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Sets up a two-axis plot. The second array is drawn as thin black bars against the right
    ''' axis, as a regression curve, or as the upper ends of range bars, depending on bRange and
    ''' bRegression.
    ''' </summary>
    Public Sub Initialize(ByVal sYCaption1 As String, ByVal sYCaption2 As String, ByVal sXCaption As String, _
                          ByVal afValues1() As Single, ByVal afValues2() As Single, _
                          ByVal bLong As Boolean, ByVal bBin As Boolean, ByVal nType As Integer, _
                          ByVal bPerCent As Boolean, ByVal bPercent2 As Boolean, ByVal fMaxScale As Single, _
                          ByVal fMaxScale2 As Single, ByVal fMinScale As Single, ByVal fMinScale2 As Single, _
                          ByVal bRange As Boolean, ByVal bRegression As Boolean)

        Dim sError As String = String.Empty

        Try

            mbInitializing = True
            mbTwoYAxes = True

            msYAxisCaption = sYCaption1
            msYAxisCaption2 = sYCaption2
            msXAxisCaption = sXCaption
            mbShowlong = bLong

            mbBin = bBin
            mnType = nType

            mbPerCent = bPerCent
            mbPercent2 = bPercent2

            mfMaxScale = fMaxScale
            mfMinScale = fMinScale

            mfMaxScale2 = fMaxScale2
            mfMinScale2 = fMinScale2

            mbRange = bRange
            mbRegression = bRegression

            ' Only the first array decides the sample count. When it is Nothing, mafValues2 keeps
            ' its previous contents.
            If afValues1 Is Nothing Then
                ReDim mafValues(-1)
                mnNumX = 0
            Else
                mafValues = afValues1
                mafValues2 = afValues2
                mnNumX = afValues1.Length - 1
            End If

            mbInitializing = False

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try

    End Sub

#Region "Paint Methods"

    ''' <summary>
    ''' Chooses between the centred message and the full plot. Both branches are skipped while
    ''' Initialize is running.
    ''' </summary>
    Private Sub ctlCurvePlot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim sError As String = String.Empty

        Try

            If Not mbInitializing Then

                If mbCenterLabel Then

                    Dim oBrush As New SolidBrush(Color.Black)
                    Dim oText As New Font("Arial", 16)

                    ' The message starts a quarter of the width from the left and two-fifths of
                    ' the height down. It is not measured, so long text can run off the right
                    ' edge.
                    e.Graphics.DrawString(msLabelMessage, oText, oBrush, (Me.Width / 4), (Me.Height * 2 / 5))

                    oBrush.Dispose()
                    oText.Dispose()

                Else

                    CurvePlot(e.Graphics)
                End If
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Draws the complete plot: background, grid, labels, titles, legend dashes and then the data.
    ''' All pens, brushes and fonts created here are disposed at the end. The brush and font objects
    ''' are replaced partway through, so the disposal covers only the last ones.
    ''' </summary>
    Private Sub CurvePlot(ByVal oGraphics As Graphics)

        Dim oPen As New Pen(System.Drawing.Color.Black)
        Dim oBrush As Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim oFont As New Font("Arial", 8)
        Dim oStringFormat As New StringFormat(StringFormatFlags.DirectionVertical)
        Dim oTextSize As New SizeF
        Dim nBottom As Integer
        Dim nRight As Integer
        Dim sDashed As String = "-----       "
        Dim fScale As Single

        ' nBottom is the bottom edge of the plot area, and nRight is its right edge.
        nBottom = Me.Height - mnYBottom
        nRight = Me.Width - mnXLeft

        oGraphics.Clear(Color.White)

        If Not mbClear Then

            ' Rounded top of the first axis, taken from mfMaxScale or the largest plotted value.
            ' It gates drawing and sets the vertical scale of range bars.
            fScale = DetermineScale(mafValues, False)

            ' A zero scale leaves only the white background, for example when mfMaxScale is 0
            ' and no plotted value is positive.
            If mbTwoYAxes AndAlso fScale <> 0 Then

                DetermineScale(mafValues2, True)
            End If

            ' Plotting needs at least one bar and a non-zero scale. X labels run 1..mnNumX,
            ' centred under the bars. Y labels go from mfMaxScale at the top towards mfMinScale at
            ' the bottom.
            If (mnNumX > 0) And (Not fScale = 0) Then

                'Plot Grid
                DrawGrid(oGraphics, oPen, New Point(mnXLeft, mnYTop), _
                        New Point(nRight, mnYTop), New Point(mnXLeft, nBottom))

                'Plot X Axis Labels
                XAxisLabels(oGraphics, New Point(42, nBottom), _
                   New Point(nRight - 8, nBottom), 0, mnNumX, mnNumX + 1)

                'Plot Y Axis Labels
                YAxisLabels(oGraphics, New Point(18, 4), _
                    New Point(18, nBottom - 6), mfMaxScale, mfMinScale, mnGridY, False)

                ' The right axis labels and caption appear only in two-axis mode without range
                ' bars, because range bars share the left axis.
                If mbTwoYAxes And Not mbRange Then

                    YAxisLabels(oGraphics, New Point(nRight + 2, 4), _
                        New Point(nRight + 2, nBottom - 6), mfMaxScale2, mfMinScale2, mnGridY, True)
                End If

                'X title
                oTextSize = oGraphics.MeasureString(msXAxisCaption, oFont)
                oGraphics.DrawString(msXAxisCaption, oFont, oBrush, _
                    (mnXLeft + nRight) / 2 - oTextSize.Width / 2, Me.Height - oTextSize.Height * 1.2)

                'Y title
                oTextSize = oGraphics.MeasureString(msYAxisCaption, oFont)
                ' The caption is drawn vertically and centred on y = 100, not on the plot's actual
                ' height.
                oGraphics.DrawString(msYAxisCaption, oFont, oBrush, _
                        4, 100 - oTextSize.Width / 2, oStringFormat)

                If mbTwoYAxes And Not mbRange Then

                    oTextSize = oGraphics.MeasureString(msYAxisCaption2, oFont)
                    oGraphics.DrawString(msYAxisCaption2, oFont, oBrush, _
                            nRight + 35, 100 - oTextSize.Width / 2, oStringFormat)

                    'make the dash larger
                    oFont.Dispose()
                    ' The legend dashes use a 12 pt font. Measuring them together with the first
                    ' caption keeps both dashes at the same vertical offset.
                    oFont = New Font("Arial", 12)
                    oTextSize = oGraphics.MeasureString(sDashed & msYAxisCaption, oFont)
                    oGraphics.DrawString(sDashed, oFont, oBrush, _
                            nRight + 34, 100 - oTextSize.Width / 2, oStringFormat)

                    oBrush.Dispose()
                    ' Up to this point the dash next to the right caption was drawn in black. The
                    ' dash next to the left caption now uses the first data set's colour, matching
                    ' the bars.
                    oBrush = New System.Drawing.SolidBrush(CType(IIf(mbShowlong, Color.Green, Color.Red), Color))

                    oTextSize = oGraphics.MeasureString(sDashed & msYAxisCaption, oFont)
                    oGraphics.DrawString(sDashed, oFont, oBrush, _
                            3, 100 - oTextSize.Width / 2, oStringFormat)
                End If

                ' Range bars replace the first histogram, and the second histogram is not drawn in
                ' that mode, though a regression curve still is.
                If mbRange Then

                    DrawRange(oGraphics, mafValues, mafValues2, fScale)

                Else

                    'draw bars for first data set
                    DrawHistogram(oGraphics, mafValues, False)
                End If

                If mbTwoYAxes Then

                    If mbRegression Then

                        'draw regression curve
                        DrawCurve(oGraphics, Color.Black, 2, mafValues2, mnNumX, mfMaxScale, mfMinScale)

                    Else

                        'draw bars for second data set
                        If Not mbRange Then

                            DrawHistogram(oGraphics, mafValues2, True)
                        End If
                    End If

                End If
            End If

        End If

        oPen.Dispose()
        oBrush.Dispose()
        oFont.Dispose()
        oStringFormat.Dispose()

    End Sub

    ''' <summary>
    ''' Draws one bar per sample. The first axis gets filled bars one third of the slot wide. The
    ''' second axis gets 1-pixel black outlines, so they show as markers over the filled bars. For
    ''' example, with width 450, mnNumX 7, height 240 and scale 0..40, slots are 50 px wide. Bar 1
    ''' then spans x 67 to about 84, and a value of 12 gives a bar from y 150 down to 210.
    ''' </summary>
    Private Sub DrawHistogram(ByVal oGraphics As Graphics, ByVal afData() As Single, ByVal bSecondAxis As Boolean)

        Dim oPen As Pen
        Dim oBrush As SolidBrush
        Dim nBottom As Integer
        Dim nRight As Integer
        Dim dPixelsPerSample As Double
        Dim dPixelsPerPoint As Double
        Dim nStepPad As Single
        Dim i As Integer
        Dim afStep() As RectangleF
        Dim oColor As Color
        Dim fMinimum As Single
        Dim fMaximum As Single

        If afData Is Nothing Then
            Exit Sub
        End If

        ' An array shorter than expected lowers the shared mnNumX. Later helpers and the next
        ' paint then use the reduced count.
        If afData.Length <= mnNumX Then
            mnNumX = afData.Length - 1
        End If

        'Can't plot with only One sample
        If mnNumX < 1 Then
            Exit Sub
        End If

        If bSecondAxis Then

            fMinimum = mfMinScale2
            fMaximum = mfMaxScale2
        Else

            fMinimum = mfMinScale

            fMaximum = mfMaxScale

            ' A zero maximum means auto-scale, so the top comes from DetermineScale. For example,
            ' a largest value of 13 gives a top of 16.
            If mfMaxScale = 0 Then

                fMaximum = DetermineScale(afData, False)
            End If
        End If

        nBottom = Me.Height - mnYBottom
        nRight = Me.Width - mnXRight
        dPixelsPerSample = (nRight - mnXLeft) / (mnNumX - 0) 'Horizontal spacing
        ' An empty or inverted scale range falls back to 1 pixel per unit, which avoids dividing
        ' by zero.
        dPixelsPerPoint = If(fMaximum - fMinimum > 0, (nBottom - mnYTop) / (fMaximum - fMinimum), 1.0F)

        If bSecondAxis Then

            nStepPad = 1
        Else

            nStepPad = dPixelsPerSample / 3
        End If

        ReDim afStep(mnNumX - 1)

        For i = 1 To mnNumX

            ' Bars are centred at (i - 0.5) slot widths from the left margin, the same centres
            ' that DrawCurve and XAxisLabels use.
            afStep(i - 1).X = CInt((i - 0.5) * dPixelsPerSample + mnXLeft - nStepPad / 2)
            afStep(i - 1).Y = CInt(nBottom - (afData(i) - fMinimum) * dPixelsPerPoint)
            afStep(i - 1).Width = nStepPad
            afStep(i - 1).Height = CInt(nBottom - afStep(i - 1).Y)
        Next

        If bSecondAxis Then

            oColor = Color.Black
        Else

            oColor = CType(IIf(mbShowlong, Color.Green, Color.Red), Color)
        End If

        ' Outlines are 1 px wide when there are more than 10 bars and 2 px otherwise. mnYTop
        ' supplies the threshold of 10.
        oPen = New Pen(oColor, CType(IIf(mnNumX > mnYTop, 1, 2), Single))
        oGraphics.DrawRectangles(oPen, afStep)
        oPen.Dispose()

        'show bar filled with color in
        If Not bSecondAxis Then

            oBrush = New System.Drawing.SolidBrush(oColor)

            oGraphics.FillRectangles(oBrush, afStep)

            oBrush.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Draws the second array as a line through the bar centres. It always scales against
    ''' mfMinScale2..mfMaxScale2, because fMax and fMin are overwritten before use.
    ''' </summary>
    Private Sub DrawCurve(ByVal oGraphics As Graphics, ByVal oColor As Color, _
                            ByVal nPenWidth As Integer, ByVal afData() As Single, _
                            ByVal nNumSamples As Integer, ByVal fMax As Single, ByVal fMin As Single)

        Dim oPen As Pen
        Dim nBottom As Integer
        Dim nRight As Integer
        Dim dPixelsPerSample As Double
        Dim dPixelsPerPoint As Double
        Dim i As Integer
        Dim anPoints() As Point
        Dim fTemp As Single

        If afData Is Nothing Then
            Exit Sub
        End If

        If afData.Length <= nNumSamples Then
            nNumSamples = afData.Length - 1
        End If

        'Can't plot with only One sample
        If nNumSamples <= 1 Then
            Exit Sub
        End If

        ' The right axis limits replace the passed values, so the curve lines up with the second Y
        ' axis labels.
        fMin = mfMinScale2
        fMax = mfMaxScale2

        nBottom = Me.Height - mnYBottom
        nRight = Me.Width - mnXRight
        dPixelsPerSample = (nRight - mnXLeft) / (mnNumX - 0) 'Horizontal spacing
        dPixelsPerPoint = (nBottom - mnYTop) / (fMax - fMin)

        ReDim anPoints(nNumSamples - 1)

        For i = 1 To nNumSamples

            fTemp = afData(i)

            anPoints(i - 1).X = CInt(((i - 0.5) * dPixelsPerSample) + mnXLeft)
            anPoints(i - 1).Y = CInt(nBottom - ((fTemp - fMin) * dPixelsPerPoint))
        Next

        oPen = New Pen(oColor, nPenWidth)
        ' A tension of 0 joins the points with straight segments. At least two points are needed,
        ' which the earlier exit ensures.
        oGraphics.DrawCurve(oPen, anPoints, 0)
        oPen.Dispose()

    End Sub

    ''' <summary>
    ''' Draws each sample as a filled bar from afDataMax(i) down to afDataMin(i), against a
    ''' 0..fScale axis. The sample count is lowered to fit the shorter of the two arrays.
    ''' </summary>
    Private Sub DrawRange(ByVal oGraphics As Graphics, ByVal afDataMin() As Single, ByVal afDataMax() As Single, _
                            ByVal fScale As Single)

        Dim oPen As Pen
        Dim oBrush As SolidBrush
        Dim nBottom As Integer
        Dim nRight As Integer
        Dim dPixelsPerSample As Double
        Dim dPixelsPerPoint As Double
        Dim nStepPad As Single
        Dim i As Integer
        Dim afStep() As RectangleF
        Dim oColor As Color

        If afDataMin Is Nothing Then
            Exit Sub
        End If

        If afDataMax Is Nothing Then
            Exit Sub
        End If

        If afDataMin.Length <= mnNumX Then
            mnNumX = afDataMin.Length - 1
        End If

        If afDataMax.Length <= mnNumX Then
            mnNumX = afDataMax.Length - 1
        End If

        'Can't plot with only One sample
        If mnNumX < 1 Then
            Exit Sub
        End If

        nBottom = Me.Height - mnYBottom
        nRight = Me.Width - mnXRight
        dPixelsPerSample = (nRight - mnXLeft) / (mnNumX - 0) 'Horizontal spacing
        ' Pixels per unit on a scale starting at 0. For example, a 200-pixel span with fScale 40
        ' gives 5.
        dPixelsPerPoint = (nBottom - mnYTop) / (fScale - 0)

        nStepPad = dPixelsPerSample / 3

        ReDim afStep(mnNumX - 1)

        For i = 1 To mnNumX

            afStep(i - 1).X = CInt((i - 0.5) * dPixelsPerSample + mnXLeft - nStepPad / 2)
            ' The top edge is the maximum value. The height is the max-min difference, so min 8
            ' and max 20 give y 110 and a height of 60.
            afStep(i - 1).Y = CInt(nBottom - (afDataMax(i) - 0) * dPixelsPerPoint)
            afStep(i - 1).Width = nStepPad
            afStep(i - 1).Height = CInt((afDataMax(i) - afDataMin(i)) * dPixelsPerPoint)
        Next

        oColor = CType(IIf(mbShowlong, Color.Green, Color.Red), Color)

        oPen = New Pen(oColor, CType(IIf(mnNumX > mnYTop, 1, 2), Single))
        oGraphics.DrawRectangles(oPen, afStep)
        oPen.Dispose()

        'show bar filled with color in

        oBrush = New System.Drawing.SolidBrush(oColor)

        oGraphics.FillRectangles(oBrush, afStep)

        oBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Returns a rounded axis top. For the first axis this is the largest of mfMaxScale and the
    ''' values from index 1 upward. For the second axis it is the span mfMaxScale2 - mfMinScale2,
    ''' but at least 1.
    ''' </summary>
    Private Function DetermineScale(ByVal afValues() As Single, ByVal bSecondAxis As Boolean) As Single

        Dim fMaximum As Single
        Dim i As Integer

        fMaximum = System.Single.NegativeInfinity

        If bSecondAxis Then

            fMaximum = System.Math.Max(1, mfMaxScale2 - mfMinScale2)
        Else

            fMaximum = mfMaxScale

            If Not afValues Is Nothing Then

                ' Index 0 is skipped, matching the bar loops. An empty array leaves mfMaxScale as
                ' the result.
                For i = 1 To UBound(afValues)

                    If afValues(i) > fMaximum Then

                        fMaximum = afValues(i)
                    End If
                Next i
            End If
        End If

        ' Values below 1 round up in hundredths, so 0.37 becomes 0.4. Larger values round up to
        ' multiples of 4, so 13 becomes 16. A maximum of exactly 0 stays 0, which stops CurvePlot
        ' from plotting.
        If fMaximum < 1 Then

            DetermineScale = System.Math.Ceiling(fMaximum * 100 / mnStep) * mnStep / 100
        Else

            DetermineScale = System.Math.Ceiling(fMaximum / mnStep) * mnStep
        End If

    End Function

    ''' <summary>
    ''' Writes the value labels for one Y axis, from fValue0 at oP1 downward, evenly spaced. With
    ''' nLabels 5, the loop writes only the first four, so the label for fValue1 at oP2 is not
    ''' drawn. For example, 40 to 0 over 200 px gives 40, 30, 20 and 10 at y 4, 54, 104 and 154.
    ''' </summary>
    Private Sub YAxisLabels(ByVal oGraphics As Graphics, ByVal oP1 As Point, ByVal oP2 As Point, ByVal fValue0 As _
                                Single, ByVal fValue1 As Single, ByVal nLabels As Integer, ByVal bSecondAxis As Boolean)

        Dim oBrush As New SolidBrush(Color.Black)
        Dim oFont As New Font("Arial", 8)
        Dim i As Integer
        Dim nRelY As Integer = 0
        Dim fValue As Single = 0
        Dim oP As Point = oP1
        Dim fDeltaValue As Single = fValue1 - fValue0
        Dim nDeltaPixels As Integer = oP2.Y - oP1.Y
        Dim sPercent As String = ""
        Dim nPrecision As Integer = 0
        Dim nRes As Integer

        'Find the right precision for the scale values
        Do
            ' Finds the smallest power of ten that lifts the value span above 1, up to a limit of
            ' 5 decimals. A span of 40 needs 0 decimals, and a span of 0.4 needs 1, because 0.4 ×
            ' 10 = 4.
            nRes = System.Math.Abs(fDeltaValue) * 10 ^ nPrecision

            If nRes > 1 Then
                Exit Do
            End If

            nPrecision += 1

            If nPrecision > 4 Then
                Exit Do
            End If
        Loop

        ' Spans under 100 get one more decimal. So 40 is shown to 1 decimal place, and 0.4 to 2
        ' decimal places.
        If nRes < 100 Then
            nPrecision += 1
        End If

        If IIf(bSecondAxis, mbPercent2, mbPerCent) Then

            sPercent = " %"
        End If

        'X, Y coordinates of first label
        oGraphics.DrawString(CSng(System.Math.Round(CDbl(fValue0), nPrecision)).ToString & sPercent, oFont, oBrush, oP1.X, oP1.Y)

        ' Integer rounding of the spacing can shift labels by a pixel when the span does not
        ' divide evenly by nLabels - 1.
        For i = 1 To nLabels - 2

            'calculate relative Y corrdinate of label
            nRelY = i * nDeltaPixels / (nLabels - 1)

            'convert to absolute oP
            oP.Y = oP1.Y + nRelY

            'calculate value at this position
            fValue = System.Math.Round(CDbl(fValue0 + fDeltaValue * i / (nLabels - 1)), nPrecision)

            oGraphics.DrawString(fValue.ToString & sPercent, oFont, oBrush, oP.X, oP.Y)
        Next i

        oBrush.Dispose()
        oFont.Dispose()
    End Sub

    ''' <summary>
    ''' Writes one label per bar. CurvePlot passes 0..mnNumX with mnNumX + 1 labels, so label i has
    ''' the value i. Each label is placed half a slot left of the slot's right edge, which puts its
    ''' left edge near the bar centre.
    ''' </summary>
    Private Sub XAxisLabels(ByVal oGraphics As Graphics, ByVal oP1 As Point, ByVal oP2 As Point, ByVal fValue0 As _
                                Single, ByVal fValue1 As Single, ByVal nLabels As Integer)

        Dim oBrush As New SolidBrush(Color.Black)
        Dim oFont As New Font("Arial", 8)
        Dim i As Integer
        Dim nRelX As Integer = 0
        Dim fValue As Single = 0
        Dim oP As Point = oP1
        Dim fDeltaValue As Single = fValue1 - fValue0
        Dim nDeltaPixels As Integer = oP2.X - oP1.X
        ' nOffset is half the slot width. It moves each label from the slot boundary back towards
        ' the slot centre.
        Dim nOffset As Integer = nDeltaPixels / (nLabels - 1) / 2 'calculate the offset to logical Point
        Dim sText As String

        For i = 1 To nLabels - 1

            'calculate relative X corrdinate of label
            nRelX = i * nDeltaPixels / (nLabels - 1) - nOffset

            'convert to absolute oP
            oP.X = oP1.X + nRelX

            'calculate value at this position
            fValue = fValue0 + fDeltaValue * i / (nLabels - 1)

            ' In bin mode the values become -1, 0, 1 and so on. The value -1 is shown as "DC".
            If mbBin Then

                'extra old data
                fValue = fValue - 2
            End If

            sText = CStr(IIf(fValue = -1, "DC", fValue.ToString))

            If mnType = 1 Then

                ' With mnType 1, bin mode maps the text "0" and "1" to False and True. Otherwise
                ' the first and second positions are renamed. mnType 2 does the same with three
                ' state names.
                If IIf(mbBin, sText = "0", i = 1) Then

                    sText = "False"
                End If

                If IIf(mbBin, sText = "1", i = 2) Then

                    sText = "True"
                End If

                oGraphics.DrawString(sText, oFont, oBrush, _
                        CInt(oP.X - nOffset / 10), oP.Y)

            ElseIf mnType = 2 Then

                If IIf(mbBin, sText = "0", i = 1) Then

                    sText = "No Signal"
                End If

                If IIf(mbBin, sText = "1", i = 2) Then

                    sText = "Long"
                End If

                If IIf(mbBin, sText = "2", i = 3) Then

                    sText = "Short"
                End If

                oGraphics.DrawString(sText, oFont, oBrush, _
                        CInt(oP.X - nOffset / 5), oP.Y)

            Else

                'don't show all of them
                If nLabels < mnYBottom OrElse CInt(System.Math.IEEERemainder(i, mnGridY)) = 0 Then

                    ' Only non-special types are thinned. With 30 or more labels, only every 5th
                    ' position is drawn, so i = 5, 10 and so on.
                    oGraphics.DrawString(sText, oFont, oBrush, oP.X, oP.Y)

                End If
            End If

        Next i

        oBrush.Dispose()
        oFont.Dispose()

    End Sub

    ''' <summary>
    ''' Draws mnGridY horizontal lines from oP1..oP2 down to the bottom edge, plus the left and
    ''' right borders. With a top of 10 and a bottom of 210, the horizontal lines fall at 10, 60,
    ''' 110, 160 and 210. oP3 has the same X as oP1, so nX stays 0 in the loop and the horizontal
    ''' lines do not shift sideways.
    ''' </summary>
    Private Sub DrawGrid(ByVal oGraphics As Graphics, ByVal oPen As Pen, ByVal oP1 As Point, ByVal oP2 As Point, ByVal oP3 As Point)
        Dim nY As Integer = 0
        Dim nX As Integer = 0
        Dim i As Integer
        Dim oP1Temp As Point = oP1
        Dim oP2Temp As Point = oP2
        Dim nRight As Integer = oP3.X - oP1.X
        Dim nBottom As Integer = oP3.Y - oP1.Y

        'plot horizontal gridlines
        oGraphics.DrawLine(oPen, oP1Temp, oP2Temp)
        For i = 1 To mnGridY - 1
            nX = i * nRight / (mnGridY - 1)
            nY = i * nBottom / (mnGridY - 1)
            oP1Temp.X = oP1.X + nX
            oP1Temp.Y = oP1.Y + nY
            oP2Temp.X = oP2.X + nX
            oP2Temp.Y = oP2.Y + nY

            oGraphics.DrawLine(oPen, oP1Temp, oP2Temp)
        Next i

        'plot vertical gridlines
        oP1Temp = oP1
        oP2Temp = oP3
        ' The plot width is reused here to move the left border onto the right edge.
        nRight = oP2.X - oP1.X
        oGraphics.DrawLine(oPen, oP1Temp, oP2Temp)

        oP1Temp.X = oP1Temp.X + nRight
        oP2Temp.X = oP2Temp.X + nRight

        oGraphics.DrawLine(oPen, oP1Temp, oP2Temp)

    End Sub

#End Region

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' When True, CurvePlot paints only the white background. Setting it does not trigger a
    ''' repaint, so the caller must invalidate the control.
    ''' </summary>
    Public Property Clear() As Boolean
        Get
            Dim sError As String = String.Empty

            Try

                'use as a temporary flag to force a clear
                Return mbClear
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbClear = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this does not repaint either. The change shows on the next Paint.
    ''' </summary>
    Public Property CenterLabel() As Boolean
        Get
            Dim sError As String = String.Empty

            Try
                Return mbCenterLabel
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbCenterLabel = value
        End Set
    End Property

    Public Property LabelMessage() As String
        Get
            Dim sError As String = String.Empty

            Try
                Return msLabelMessage
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
        Set(ByVal value As String)
            msLabelMessage = value
        End Set
    End Property

#End Region

End Class
