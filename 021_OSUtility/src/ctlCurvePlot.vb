' Draws two pairs of curves on a C1Chart hosted in a base user control: a long set in green and a
' short set in red, with Y1 as solid lines and Y2 as dotted lines. It can instead show a text
' message when CenterLabel is set. Initialize takes captions, flags and raw arrays, copies and
' rescales the Y values into fields, then empties the first chart group and hides the chart. The
' paint handler later reads that state and either draws the message or calls CurvePlot, which
' configures the axes and fills the series from the fields. CurvePlot returns early while the
' first group already holds series, so the chart is rebuilt only after a fresh Initialize call.
Imports C1.Win.C1Chart
Imports EldeLin.modOTError
<System.Runtime.InteropServices.Guid("39F241F8-0013-48C2-8095-18D43B3627A0")> _
Public Class ctlCurvePlot
    Inherits EldeLin.ctlBase

    ''' <summary>
    ''' Captions for the left Y axis, the X axis and the right Y axis; an empty Y2 caption
    ''' suppresses the Y2 legend text in CurvePlot.
    ''' </summary>
    Dim msY1Caption As String
    Dim msXCaption As String
    Dim msY2Caption As String
    Dim mnMaxX As Integer
    Dim mfMaxY2 As Single
    Dim mfMaxY1 As Single
    Dim mfXMax As Single
    Dim mfXMin As Single
    Dim mnNumXLong As Integer
    ''' <summary>
    ''' Long-set arrays hold the X positions and the Y1 and Y2 values as rescaled by Initialize;
    ''' CurvePlot sizes each long series to mnNumXLong + 1 points.
    ''' </summary>
    Dim mafXLong() As Single
    Dim mafY2Long() As Single
    Dim mafY1Long() As Single
    Dim mnNumXShort As Integer
    ''' <summary>
    ''' Short-set arrays mirror the long set and are drawn in red, sized to mnNumXShort + 1 points.
    ''' </summary>
    Dim mafXShort() As Single
    Dim mafY2Short() As Single
    Dim mafY1Short() As Single
    Dim mfForceMaxScaleY As Single
    Dim mbScatter As Boolean
    ''' <summary>
    ''' True for the span of Initialize, so a paint that arrives mid-update returns without drawing
    ''' half-built data.
    ''' </summary>
    Dim mbInitializing As Boolean
    Dim mbCenterLabel As Boolean
    Dim msLabelMessage As String
    ''' <summary>
    ''' When True, both Y axes share one fixed scale and the Y2 curves go into the first chart
    ''' group; when False, they go into the second group and get their own AxisY2 caption.
    ''' </summary>
    Dim mbMatchYAxes As Boolean

    ''' <summary>
    ''' Must run before the control can plot. It stores captions and flags, builds or adopts the X
    ''' arrays, copies and rescales the Y arrays, and empties the first chart group so the next
    ''' CurvePlot rebuilds everything. A Nothing Y array becomes an empty array rather than staying
    ''' Nothing.
    ''' </summary>
    Sub Initialize(ByVal sY1Caption As String, ByVal sY2Caption As String, ByVal sXCaption As String, ByVal fForceMaxScaleY As Single, ByVal bMatchYAxes As Boolean, ByVal nNumXLong As Integer, ByVal afX() As Single, ByVal afY2Long() As Single, ByVal afY1Long() As Single, ByVal nNumXShort As Integer, ByVal afY2Short() As Single, ByVal afY1Short() As Single, ByVal bScatter As Boolean)


        Dim sBugText As String = String.Empty


        ' Only exceptions for which FilterNativeException returns True are caught and logged, and
        ' others propagate. mbInitializing is reset only at the end of the Try, so a failure
        ' part-way leaves Paint skipping all drawing.
        Try

            Dim nCount As Integer


            mbInitializing = True

            msY1Caption = sY1Caption
            msY2Caption = sY2Caption
            msXCaption = sXCaption
            mfForceMaxScaleY = fForceMaxScaleY
            mbScatter = bScatter
            mbMatchYAxes = bMatchYAxes

            'long time units (Generally the low time scale)
            mnNumXLong = nNumXLong
            ' With no X array, the positions are the indices 0..nNumXLong, giving nNumXLong + 1
            ' points; for nNumXLong = 3 that is 0, 1, 2, 3.
            If afX Is Nothing Then
                ReDim mafXLong(mnNumXLong)
                For nCount = 0 To mnNumXLong
                    mafXLong(nCount) = nCount
                Next
            Else
                ' A supplied X array is assigned by reference, not copied, and the same array
                ' serves both the long and the short set, so later changes the caller makes to it
                ' show up in the plot.
                mafXLong = afX
            End If

            If afY1Long Is Nothing Then
                ReDim mafY1Long(-1)
            Else
                ReDim mafY1Long(afY1Long.Length - 1)
                ' Y values are copied so the scaling below never alters the caller's array.
                Array.Copy(afY1Long, mafY1Long, afY1Long.Length)

                ' Scatter values are only clamped at zero. Otherwise they are treated as
                ' percentages and turned into fractions, e.g. 45 becomes 0.45 and -3 becomes 0, to
                ' suit the 0 to 1.02 axis and the percent annotation.
                If mbScatter Then
                    For nCount = 0 To mafY1Long.Length - 1
                        mafY1Long(nCount) = Math.Max(0, mafY1Long(nCount))
                    Next
                Else
                    For nCount = 0 To mafY1Long.Length - 1
                        mafY1Long(nCount) = Math.Max(0, mafY1Long(nCount) / 100.0!)
                    Next
                End If

            End If

            If afY2Long Is Nothing Then
                ReDim mafY2Long(-1)
            Else
                ReDim mafY2Long(afY2Long.Length - 1)
                Array.Copy(afY2Long, mafY2Long, afY2Long.Length)

                ' Y2 is divided by 100 only when it shares the Y1 axis in line mode; on its own
                ' axis, or in scatter mode, it keeps its units and is only clamped at zero.
                If Not mbScatter AndAlso mbMatchYAxes AndAlso mafY2Long IsNot Nothing Then
                    For nCount = 0 To mafY2Long.Length - 1
                        mafY2Long(nCount) = Math.Max(0, mafY2Long(nCount) / 100.0!)
                    Next
                Else
                    For nCount = 0 To mafY2Long.Length - 1
                        mafY2Long(nCount) = Math.Max(0, mafY2Long(nCount))
                    Next
                End If
            End If

            'short time units
            mnNumXShort = nNumXShort
            If afX Is Nothing Then
                ReDim mafXShort(mnNumXShort)
                For nCount = 0 To mnNumXShort
                    mafXShort(nCount) = nCount
                Next
            Else
                mafXShort = afX
            End If

            If afY1Short Is Nothing Then
                ReDim mafY1Short(-1)
            Else
                ReDim mafY1Short(afY1Short.Length - 1)
                Array.Copy(afY1Short, mafY1Short, afY1Short.Length)

                If mbScatter Then
                    For nCount = 0 To mafY1Short.Length - 1
                        mafY1Short(nCount) = Math.Max(0, mafY1Short(nCount))
                    Next
                Else
                    For nCount = 0 To mafY1Short.Length - 1
                        mafY1Short(nCount) = Math.Max(0, mafY1Short(nCount) / 100.0!)
                    Next
                End If
            End If

            If afY2Short Is Nothing Then
                ReDim mafY2Short(-1)
            Else
                ReDim mafY2Short(afY2Short.Length - 1)
                Array.Copy(afY2Short, mafY2Short, afY2Short.Length)

                ' Same rule as for the long Y2 array, written in negated form.
                If mbScatter OrElse Not mbMatchYAxes Then
                    For nCount = 0 To mafY2Short.Length - 1
                        mafY2Short(nCount) = Math.Max(0, mafY2Short(nCount))
                    Next
                Else
                    For nCount = 0 To mafY2Short.Length - 1
                        mafY2Short(nCount) = Math.Max(0, mafY2Short(nCount) / 100.0!)
                    Next
                End If
            End If

            ' Emptying the first group re-arms CurvePlot, which returns at once while that group
            ' has series; the chart stays hidden until CurvePlot shows it again.
            c1cOutput2D.ChartGroups(0).ChartData.SeriesList.Clear()
            c1cOutput2D.Visible = False
            mbInitializing = False


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sBugText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBugText, False)
        End Try

    End Sub


    ''' <summary>
    ''' Draws either the text message or the chart, and draws nothing while Initialize is running.
    ''' </summary>
    Private Sub ctlCurvePlot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim sBugText As String = String.Empty

        Try
            If mbInitializing Then
                Exit Sub
            End If

            If mbCenterLabel Then

                Dim oBrush As New SolidBrush(Color.Black)
                Dim oFont As New Font("Arial", 16)
                ' The message starts a quarter of the width in and two fifths of the way down,
                ' e.g. at (100, 120) on a 400 by 300 control, so it is only roughly centred.
                e.Graphics.DrawString(msLabelMessage, oFont, oBrush, Me.Width / 4, Me.Height * 2 / 5)
                oBrush.Dispose()
                oFont.Dispose()

                ' The chart is hidden so it does not cover the message drawn on the control
                ' surface.
                c1cOutput2D.Visible = False

            Else

                CurvePlot(e.Graphics)

            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sBugText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBugText, True)
        End Try

    End Sub


    ''' <summary>
    ''' Builds the chart from the fields set by Initialize. It sets up the axes first, then adds the
    ''' long and then the short series to the first chart group, and puts the Y2 curves in the
    ''' second group when the axes are not matched.
    ''' </summary>
    Private Sub CurvePlot(ByVal oGraphics As System.Drawing.Graphics)

        ' plot 2 curves
        Dim nCount As Integer

        ' Series already present means the chart was built since the last Initialize, so repeat
        ' paints do not rebuild it.
        If c1cOutput2D.ChartGroups(0).ChartData.SeriesList.Count > 0 Then Exit Sub

        ' With at most one interval in both sets there is nothing worth drawing, so the chart
        ' stays hidden.
        If mnNumXLong <= 1 AndAlso mnNumXShort <= 1 Then
            c1cOutput2D.Visible = False
            Exit Sub
            'Generally, we exit here with no graph
            'If you want to allow plotting of badly scaled graphs, then
            '    comment out above blocking
        End If
        ' Otherwise, continue as usual here

        c1cOutput2D.Visible = True

        c1cOutput2D.Footer.Visible = False

        c1cOutput2D.ChartArea.AxisX.Text = msXCaption

        If Not mbScatter Then
            Dim nMaxX As Integer
            Dim nMajorX As Integer

            nMaxX = Math.Max(mnNumXLong, mnNumXShort)
            ' The major X tick is 2, 5 or 10 times a tenth of the largest power of ten not above
            ' nMaxX, taking the first that gives fewer than 10 ticks. For nMaxX = 250 the base is
            ' 10; 250/20 = 12.5 fails and 250/50 = 5 passes, so UnitMajor is 50 and UnitMinor is
            ' 10.
            nMajorX = CInt(Math.Pow(10.0!, Math.Floor(Math.Log10(nMaxX))) / 10.0!)
            ' For nMaxX below 10 the base rounds to 0 and is raised to 1, so nMaxX = 8 gives
            ' UnitMajor 2.
            If nMajorX < 1 Then
                nMajorX = 1
            End If

            If nMaxX / (nMajorX * 2) < 10.0! Then
                c1cOutput2D.ChartArea.AxisX.UnitMajor = nMajorX * 2
            ElseIf nMaxX / (nMajorX * 5) < 10.0! Then
                c1cOutput2D.ChartArea.AxisX.UnitMajor = nMajorX * 5
            Else
                c1cOutput2D.ChartArea.AxisX.UnitMajor = nMajorX * 10
            End If

            ' Gives five minor ticks per major tick, but never a minor unit below 1, so UnitMajor
            ' 2 gives a minor unit of 1.
            c1cOutput2D.ChartArea.AxisX.UnitMinor = If(c1cOutput2D.ChartArea.AxisX.UnitMajor / 5.0 > 1.0, CInt(c1cOutput2D.ChartArea.AxisX.UnitMajor / 5.0), 1)

        End If

        c1cOutput2D.ChartArea.AxisY.Text = msY1Caption
        ' The ___ and ..... suffixes act as a legend, matching the solid Y1 and dotted Y2 line
        ' patterns.
        If msY2Caption.Length > 0 Then
            c1cOutput2D.ChartArea.AxisY.Text &= " ___"
        End If
        If msY2Caption.Length > 0 Then
            If Not mbMatchYAxes Then
                c1cOutput2D.ChartArea.AxisY2.Text = msY2Caption & " ....."
            End If
        End If

        c1cOutput2D.ChartArea.AxisX.Thickness = 1
        c1cOutput2D.ChartArea.AxisY.Thickness = 1
        c1cOutput2D.ChartArea.AxisY2.Thickness = 1
        c1cOutput2D.ChartArea.AxisY2.ForeColor = c1cOutput2D.ChartArea.AxisY.ForeColor

        If mbMatchYAxes Then
            If msY2Caption.Length > 0 Then
                c1cOutput2D.ChartArea.AxisY.Text &= vbCrLf & msY2Caption & " ....."
            End If
            ' 1.02 leaves a little room above 100% for the fractions Initialize produced in line
            ' mode; scatter values are unscaled, hence a maximum of 100.
            c1cOutput2D.ChartArea.AxisY.Min = 0.0
            c1cOutput2D.ChartArea.AxisY2.Min = 0.0
            If mbScatter Then
                c1cOutput2D.ChartArea.AxisY.Max = 100.0
                c1cOutput2D.ChartArea.AxisY2.Max = 100.0
            Else
                c1cOutput2D.ChartArea.AxisY.Max = 1.02
                c1cOutput2D.ChartArea.AxisY2.Max = 1.02
            End If

            'these keep resets from setting a maximum of 1
            c1cOutput2D.ChartArea.AxisY.AutoMin = False
            c1cOutput2D.ChartArea.AxisY.AutoMax = False
            c1cOutput2D.ChartArea.AxisY2.AutoMin = False
            c1cOutput2D.ChartArea.AxisY2.AutoMax = False

        End If

        ' Line-mode values are fractions, so the left axis is annotated in percent.
        If Not mbScatter Then
            c1cOutput2D.ChartArea.AxisY.AnnoFormat = FormatEnum.NumericPercent
        End If

        Dim oSS1Y1Long As ChartDataSeries
        Dim oSS1Y2Long As ChartDataSeries
        Dim oSS1Y1Short As ChartDataSeries
        Dim oSS1Y2Short As ChartDataSeries

        With c1cOutput2D.ChartGroups(0).ChartData.SeriesList
            .Clear()
            oSS1Y1Long = .AddNewSeries()
            oSS1Y1Long.SymbolStyle.Color = Color.Green
            oSS1Y1Long.LineStyle.Color = Color.Green
            oSS1Y1Long.LineStyle.Pattern = LinePatternEnum.Solid
            oSS1Y1Long.SymbolStyle.Shape = SymbolShapeEnum.None
            ' The point count is mnNumXLong + 1, matching the generated X array of indices
            ' 0..mnNumXLong.
            oSS1Y1Long.PointData.Length = mnNumXLong + 1
            If mbMatchYAxes Then
                oSS1Y2Long = .AddNewSeries()
                oSS1Y2Long.SymbolStyle.Color = Color.Green
                oSS1Y2Long.LineStyle.Color = Color.Green
                oSS1Y2Long.LineStyle.Pattern = LinePatternEnum.Dot
                oSS1Y2Long.SymbolStyle.Shape = SymbolShapeEnum.None
                oSS1Y2Long.PointData.Length = mnNumXLong + 1
            End If
        End With

        oSS1Y1Long.X.CopyDataIn(mafXLong)
        oSS1Y1Long.Y.CopyDataIn(mafY1Long)
        ' nCount is never assigned in this method, so it is 0 and the test only requires a
        ' non-empty array. mbMatchYAxes is in the test because oSS1Y2Long exists only when that
        ' flag is set.
        If Not mbScatter AndAlso mbMatchYAxes AndAlso mafY2Long IsNot Nothing AndAlso mafY2Long.Count > nCount Then
            oSS1Y2Long.X.CopyDataIn(mafXLong)
            oSS1Y2Long.Y.CopyDataIn(mafY2Long)
        End If

        ' When the axes are not matched, the second chart group receives the dotted Y2 curves,
        ' paired with the separately captioned AxisY2.
        With c1cOutput2D.ChartGroups(1).ChartData.SeriesList
            .Clear()
            If Not mbMatchYAxes Then
                Dim oSS As ChartDataSeries
                oSS = .AddNewSeries()
                oSS.SymbolStyle.Color = Color.Green
                oSS.LineStyle.Color = Color.Green
                oSS.LineStyle.Pattern = LinePatternEnum.Dot
                oSS.SymbolStyle.Shape = SymbolShapeEnum.None
                oSS.PointData.Length = mnNumXLong + 1
                oSS.X.CopyDataIn(mafXLong)
                oSS.Y.CopyDataIn(mafY2Long)
            End If
        End With

        ' The short set repeats the long-set steps in red and is added after the long series, so
        ' both share the first group.
        With c1cOutput2D.ChartGroups(0).ChartData.SeriesList
            oSS1Y1Short = .AddNewSeries()
            oSS1Y1Short.SymbolStyle.Color = Color.Red
            oSS1Y1Short.LineStyle.Color = Color.Red
            oSS1Y1Short.LineStyle.Pattern = LinePatternEnum.Solid
            oSS1Y1Short.SymbolStyle.Shape = SymbolShapeEnum.None
            oSS1Y1Short.PointData.Length = mnNumXShort + 1
            If mbMatchYAxes Then
                oSS1Y2Short = .AddNewSeries()
                oSS1Y2Short.SymbolStyle.Color = Color.Red
                oSS1Y2Short.LineStyle.Color = Color.Red
                oSS1Y2Short.LineStyle.Pattern = LinePatternEnum.Dot
                oSS1Y2Short.SymbolStyle.Shape = SymbolShapeEnum.None
                oSS1Y2Short.PointData.Length = mnNumXShort + 1
            End If
        End With
        oSS1Y1Short.X.CopyDataIn(mafXShort)
        oSS1Y1Short.Y.CopyDataIn(mafY1Short)
        If Not mbScatter AndAlso mbMatchYAxes AndAlso mafY2Short IsNot Nothing AndAlso mafY2Short.Count > nCount Then
            oSS1Y2Short.X.CopyDataIn(mafXShort)
            oSS1Y2Short.Y.CopyDataIn(mafY2Short)
        End If

        With c1cOutput2D.ChartGroups(1).ChartData.SeriesList
            If Not mbMatchYAxes Then
                Dim oSS As ChartDataSeries
                oSS = .AddNewSeries()
                oSS.SymbolStyle.Color = Color.Red
                oSS.LineStyle.Color = Color.Red
                oSS.LineStyle.Pattern = LinePatternEnum.Dot
                oSS.SymbolStyle.Shape = SymbolShapeEnum.None
                oSS.PointData.Length = mnNumXShort + 1
                oSS.X.CopyDataIn(mafXShort)
                oSS.Y.CopyDataIn(mafY2Short)
            End If

        End With


    End Sub

    ''' <summary>
    ''' When True, Paint draws LabelMessage and hides the chart instead of plotting. The setter does
    ''' not repaint, so a change shows on the next paint.
    ''' </summary>
    Public Property CenterLabel() As Boolean
        Get
            Dim sBugText As String = String.Empty

            Try

                CenterLabel = mbCenterLabel

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sBugText)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBugText, False)
            End Try
        End Get

        Set(ByVal bNewValue As Boolean)
            mbCenterLabel = bNewValue
        End Set
    End Property

    ''' <summary>
    ''' Text that Paint draws when CenterLabel is True.
    ''' </summary>
    Public Property LabelMessage() As String
        Get
            Dim sBugText As String = String.Empty

            Try

                LabelMessage = msLabelMessage

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sBugText)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBugText, False)
            End Try
        End Get

        Set(ByVal sNewValue As String)
            msLabelMessage = sNewValue
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base hook with no action.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

    End Sub

    ''' <summary>
    ''' Takes the place of oControl, the hidden label the host form lays out for it, as
    ''' ctlCmbPC.SetControlSize does.
    ''' </summary>
    Public Sub SetControlSize(ByVal oControl As System.Windows.Forms.Control)
        ' Parent is set first so that Location, Anchor and Dock apply within the placeholder's
        ' container. Dock goes last and, if it is not None, overrides the copied size and
        ' location.
        Parent = oControl.Parent
        Anchor = oControl.Anchor
        Size = oControl.Size
        Location = oControl.Location
        Dock = oControl.Dock
    End Sub
End Class
