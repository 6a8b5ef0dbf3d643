' Stands in for the ComponentOne 2D Chart for WinForms: the chart members the suite calls, a WinForms
' control that draws the series of its two chart groups (group 0 on AxisY, group 1 on AxisY2) with GDI+.

Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace C1.Win.C1Chart

    Public Enum FormatEnum
        NumericGeneral
        NumericPercent
        DateShort
    End Enum

    Public Enum LinePatternEnum
        Solid
        Dot
        None
    End Enum

    Public Enum SymbolShapeEnum
        None
        Box
    End Enum

    Public Class C1Chart
        Inherits Control
        Implements ISupportInitialize

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)
            ChartGroups = New ChartGroupsCollection(Me)
        End Sub

        Public ReadOnly Property Interaction As New Interaction
        Public ReadOnly Property Header As New Title(Me)
        Public ReadOnly Property Footer As New Title(Me)
        Public ReadOnly Property ChartArea As New Area
        Public ReadOnly Property ChartGroups As ChartGroupsCollection
        ''' <summary>Layout saved by the designer; kept as given, the stand-in draws from the members set in code.</summary>
        Public Property PropBag As String

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim oArea As Rectangle = ClientRectangle
            Dim nFont As Integer = Font.Height
            If Header.Visible AndAlso Header.Text <> "" Then
                TextRenderer.DrawText(g, Header.Text, Font, New Rectangle(0, 2, oArea.Width, nFont), ForeColor, TextFormatFlags.HorizontalCenter)
                oArea.Y += nFont + 4 : oArea.Height -= nFont + 4
            End If
            If Footer.Visible AndAlso Footer.Text <> "" Then
                TextRenderer.DrawText(g, Footer.Text, Font, New Rectangle(0, oArea.Bottom - nFont - 2, oArea.Width, nFont), ForeColor, TextFormatFlags.HorizontalCenter)
                oArea.Height -= nFont + 4
            End If
            Dim bY2 As Boolean = ChartGroups(1).ChartData.SeriesList.Count > 0
            Dim oPlot As Rectangle = Rectangle.FromLTRB(oArea.Left + 4 * nFont, oArea.Top + nFont, oArea.Right - If(bY2, 4 * nFont, nFont), oArea.Bottom - 3 * nFont)
            If oPlot.Width < 10 OrElse oPlot.Height < 10 Then Exit Sub

            Dim oAllSeries = ChartGroups(0).ChartData.SeriesList.Items.Concat(ChartGroups(1).ChartData.SeriesList.Items)
            Dim oX As Axis = ChartArea.AxisX
            Dim oXRange As Double() = oX.Range(oAllSeries.SelectMany(Function(s) s.X.Values))
            Dim oY1Range As Double() = ChartArea.AxisY.Range(ChartGroups(0).ChartData.SeriesList.Items.SelectMany(Function(s) s.Y.Values))
            Dim oY2Range As Double() = ChartArea.AxisY2.Range(ChartGroups(1).ChartData.SeriesList.Items.SelectMany(Function(s) s.Y.Values))

            Using oPen As New Pen(oX.ForeColor, oX.Thickness)
                g.DrawRectangle(oPen, oPlot)
            End Using
            DrawScale(g, oX, oXRange, oPlot, True, False)
            DrawScale(g, ChartArea.AxisY, oY1Range, oPlot, False, False)
            If bY2 Then DrawScale(g, ChartArea.AxisY2, oY2Range, oPlot, False, True)

            For nGroup As Integer = 0 To 1
                Dim oYRange As Double() = If(nGroup = 0, oY1Range, oY2Range)
                For Each oSeries As ChartDataSeries In ChartGroups(nGroup).ChartData.SeriesList.Items
                    DrawSeries(g, oSeries, oPlot, oXRange, oYRange)
                Next
            Next
        End Sub

        Private Shared Function ToPixel(nValue As Double, oRange As Double(), nFrom As Integer, nTo As Integer) As Single
            Return CSng(nFrom + (nValue - oRange(0)) / (oRange(1) - oRange(0)) * (nTo - nFrom))
        End Function

        Private Sub DrawScale(g As Graphics, oAxis As Axis, oRange As Double(), oPlot As Rectangle, bHorizontal As Boolean, bRight As Boolean)
            Dim nStep As Double = oAxis.UnitMajor
            If nStep <= 0 Then nStep = NiceStep((oRange(1) - oRange(0)) / 5)
            Dim nFont As Integer = Font.Height
            Dim nFirst As Double = Math.Ceiling(oRange(0) / nStep) * nStep
            Using oPen As New Pen(oAxis.ForeColor, oAxis.Thickness)
                Dim nTick As Integer = 0
                Dim nValue As Double = nFirst
                While nValue <= oRange(1) + nStep * 0.000001 AndAlso nTick < 200
                    Dim sText As String = oAxis.Format(nValue)
                    If bHorizontal Then
                        Dim nX As Single = ToPixel(nValue, oRange, oPlot.Left, oPlot.Right)
                        g.DrawLine(oPen, nX, oPlot.Bottom, nX, oPlot.Bottom + 4)
                        TextRenderer.DrawText(g, sText, Font, New Rectangle(CInt(nX) - 40, oPlot.Bottom + 5, 80, nFont), oAxis.ForeColor, TextFormatFlags.HorizontalCenter)
                    Else
                        Dim nY As Single = ToPixel(nValue, oRange, oPlot.Bottom, oPlot.Top)
                        Dim nEdge As Integer = If(bRight, oPlot.Right, oPlot.Left)
                        g.DrawLine(oPen, nEdge, nY, nEdge + If(bRight, 4, -4), nY)
                        Dim oText As New Rectangle(If(bRight, nEdge + 5, nEdge - 3 * nFont - 5), CInt(nY) - nFont \ 2, 3 * nFont, nFont)
                        TextRenderer.DrawText(g, sText, Font, oText, oAxis.ForeColor, If(bRight, TextFormatFlags.Left, TextFormatFlags.Right))
                    End If
                    nTick += 1
                    nValue = nFirst + nTick * nStep
                End While
            End Using
            If String.IsNullOrEmpty(oAxis.Text) Then Exit Sub
            Using oBrush As New SolidBrush(oAxis.ForeColor), oFormat As New StringFormat With {.Alignment = StringAlignment.Center}
                If bHorizontal Then
                    g.DrawString(oAxis.Text, Font, oBrush, New RectangleF(oPlot.Left, oPlot.Bottom + nFont + 8, oPlot.Width, 2 * nFont), oFormat)
                Else
                    Dim oState As GraphicsState = g.Save()
                    g.TranslateTransform(If(bRight, ClientSize.Width - nFont, 0), oPlot.Top + oPlot.Height / 2.0F)
                    g.RotateTransform(If(bRight, 90, -90))
                    g.DrawString(oAxis.Text, Font, oBrush, New RectangleF(-oPlot.Height / 2.0F, 0, oPlot.Height, 2 * nFont), oFormat)
                    g.Restore(oState)
                End If
            End Using
        End Sub

        Private Shared Function NiceStep(nRaw As Double) As Double
            If nRaw <= 0 OrElse Double.IsNaN(nRaw) OrElse Double.IsInfinity(nRaw) Then Return 1
            Dim nPower As Double = Math.Pow(10, Math.Floor(Math.Log10(nRaw)))
            For Each nMult As Double In {1, 2, 5, 10}
                If nMult * nPower >= nRaw Then Return nMult * nPower
            Next
            Return 10 * nPower
        End Function

        Private Shared Sub DrawSeries(g As Graphics, oSeries As ChartDataSeries, oPlot As Rectangle, oXRange As Double(), oYRange As Double())
            Dim aX As Double() = oSeries.X.Values.ToArray(), aY As Double() = oSeries.Y.Values.ToArray()
            Dim oLine As New List(Of PointF)
            Dim oState As GraphicsState = g.Save()
            g.SetClip(oPlot)
            Using oPen As New Pen(oSeries.LineStyle.Color, oSeries.LineStyle.Thickness), oBrush As New SolidBrush(oSeries.SymbolStyle.Color)
                If oSeries.LineStyle.Pattern = LinePatternEnum.Dot Then oPen.DashStyle = DashStyle.Dot
                For i As Integer = 0 To Math.Min(aX.Length, aY.Length)
                    Dim bPoint As Boolean = i < Math.Min(aX.Length, aY.Length) AndAlso Not Double.IsNaN(aX(i)) AndAlso Not Double.IsNaN(aY(i))
                    If bPoint Then
                        Dim oPoint As New PointF(ToPixel(aX(i), oXRange, oPlot.Left, oPlot.Right), ToPixel(aY(i), oYRange, oPlot.Bottom, oPlot.Top))
                        oLine.Add(oPoint)
                        If oSeries.SymbolStyle.Shape = SymbolShapeEnum.Box Then
                            Dim nSize As Single = oSeries.SymbolStyle.Size
                            g.FillRectangle(oBrush, oPoint.X - nSize / 2, oPoint.Y - nSize / 2, nSize, nSize)
                        End If
                    Else
                        ' A missing value ends the line; it goes on from the next point.
                        If oLine.Count > 1 AndAlso oSeries.LineStyle.Pattern <> LinePatternEnum.None Then g.DrawLines(oPen, oLine.ToArray())
                        oLine.Clear()
                    End If
                Next
            End Using
            g.Restore(oState)
        End Sub
    End Class

    Public Class Interaction
        ''' <summary>
        ''' Kept but never read, so the chart answers no mouse input. The real chart, with Enabled
        ''' set, lets the user zoom and scroll it with the mouse.
        ''' </summary>
        Public Property Enabled As Boolean
    End Class

    Public Class Title
        Private ReadOnly moChart As C1Chart
        Private mbVisible As Boolean = True
        Private msText As String = String.Empty

        Friend Sub New(oChart As C1Chart)
            moChart = oChart
        End Sub

        Public Property Visible As Boolean
            Get
                Return mbVisible
            End Get
            Set(value As Boolean)
                mbVisible = value
                moChart.Invalidate()
            End Set
        End Property

        Public Property Text As String
            Get
                Return msText
            End Get
            Set(value As String)
                msText = If(value, String.Empty)
                moChart.Invalidate()
            End Set
        End Property
    End Class

    Public Class Area
        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
        Public ReadOnly Property AxisY2 As New Axis
    End Class

    Public Class Axis
        Public Property Text As String = String.Empty
        ''' <summary>Distance between labelled ticks; 0 picks one from the range.</summary>
        Public Property UnitMajor As Double
        ''' <summary>
        ''' Kept but never read, so DrawScale marks only the major steps. The real chart also draws
        ''' minor tick marks at this spacing.
        ''' </summary>
        Public Property UnitMinor As Double
        Public Property Thickness As Integer = 1
        Public Property ForeColor As Color = Color.Black
        Public Property Min As Double
        Public Property Max As Double
        Public Property AutoMin As Boolean = True
        Public Property AutoMax As Boolean = True
        Public Property AnnoFormat As FormatEnum

        ''' <summary>Low and high ends of the axis for these values.</summary>
        Friend Function Range(oValues As IEnumerable(Of Double)) As Double()
            Dim oKnown As Double() = oValues.Where(Function(v) Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v)).ToArray()
            Dim nLow As Double = If(AutoMin, If(oKnown.Length > 0, oKnown.Min(), 0), Min)
            Dim nHigh As Double = If(AutoMax, If(oKnown.Length > 0, oKnown.Max(), 1), Max)
            If nHigh <= nLow Then nHigh = nLow + 1
            Return {nLow, nHigh}
        End Function

        Friend Function Format(nValue As Double) As String
            Select Case AnnoFormat
                Case FormatEnum.NumericPercent
                    Return nValue.ToString("0%")
                Case FormatEnum.DateShort
                    Return DateTime.FromOADate(nValue).ToShortDateString()
            End Select
            Return nValue.ToString("G5")
        End Function
    End Class

    Public Class ChartGroupsCollection
        Private ReadOnly moGroups As ChartGroup()

        Friend Sub New(oChart As C1Chart)
            moGroups = {New ChartGroup(oChart), New ChartGroup(oChart)}
        End Sub

        Default Public ReadOnly Property Item(nIndex As Integer) As ChartGroup
            Get
                Return moGroups(nIndex)
            End Get
        End Property
    End Class

    Public Class ChartGroup
        Friend Sub New(oChart As C1Chart)
            ChartData = New ChartData(oChart)
        End Sub

        Public ReadOnly Property ChartData As ChartData
    End Class

    Public Class ChartData
        Friend Sub New(oChart As C1Chart)
            SeriesList = New ChartDataSeriesCollection(oChart)
        End Sub

        Public ReadOnly Property SeriesList As ChartDataSeriesCollection
    End Class

    Public Class ChartDataSeriesCollection
        Private ReadOnly moChart As C1Chart
        Friend ReadOnly Items As New List(Of ChartDataSeries)
        Private Shared ReadOnly maoPalette As Color() = {Color.Blue, Color.Red, Color.Green, Color.Orange, Color.Purple}

        Friend Sub New(oChart As C1Chart)
            moChart = oChart
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function AddNewSeries() As ChartDataSeries
            Dim oSeries As New ChartDataSeries(moChart, maoPalette(Items.Count Mod maoPalette.Length))
            Items.Add(oSeries)
            moChart.Invalidate()
            Return oSeries
        End Function

        Public Sub Clear()
            Items.Clear()
            moChart.Invalidate()
        End Sub
    End Class

    Public Class ChartDataSeries
        Friend Sub New(oChart As C1Chart, oColor As Color)
            X = New ChartDataArray(oChart)
            Y = New ChartDataArray(oChart)
            PointData = New PointData(Me)
            LineStyle.Color = oColor
            SymbolStyle.Color = oColor
        End Sub

        Public ReadOnly Property X As ChartDataArray
        Public ReadOnly Property Y As ChartDataArray
        Public ReadOnly Property PointData As PointData
        Public ReadOnly Property LineStyle As New LineStyle
        Public ReadOnly Property SymbolStyle As New SymbolStyle
    End Class

    ''' <summary>The number of points of a series: sets the length of its X and Y values.</summary>
    Public Class PointData
        Private ReadOnly moSeries As ChartDataSeries

        Friend Sub New(oSeries As ChartDataSeries)
            moSeries = oSeries
        End Sub

        Public Property Length As Integer
            Get
                Return Math.Min(moSeries.X.Length, moSeries.Y.Length)
            End Get
            Set(value As Integer)
                moSeries.X.Length = value
                moSeries.Y.Length = value
            End Set
        End Property
    End Class

    ''' <summary>X or Y values of a series; dates are kept as OLE automation dates, missing values as NaN.</summary>
    Public Class ChartDataArray
        Private ReadOnly moChart As C1Chart
        Private manValues As Double() = {}

        Friend Sub New(oChart As C1Chart)
            moChart = oChart
        End Sub

        Friend ReadOnly Property Values As IEnumerable(Of Double)
            Get
                Return manValues
            End Get
        End Property

        Friend Property Length As Integer
            Get
                Return manValues.Length
            End Get
            Set(value As Integer)
                Dim nOld As Integer = manValues.Length
                Array.Resize(manValues, Math.Max(value, 0))
                For i As Integer = nOld To manValues.Length - 1
                    manValues(i) = Double.NaN
                Next
                moChart.Invalidate()
            End Set
        End Property

        Default Public Property Item(nIndex As Integer) As Object
            Get
                Return manValues(nIndex)
            End Get
            Set(value As Object)
                manValues(nIndex) = ToDouble(value)
                moChart.Invalidate()
            End Set
        End Property

        Public Sub CopyDataIn(oValues As Array)
            manValues = oValues.Cast(Of Object).Select(AddressOf ToDouble).ToArray()
            moChart.Invalidate()
        End Sub

        Private Shared Function ToDouble(oValue As Object) As Double
            If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then Return Double.NaN
            If TypeOf oValue Is Date Then Return DirectCast(oValue, Date).ToOADate()
            Return Convert.ToDouble(oValue)
        End Function
    End Class

    Public Class LineStyle
        Public Property Color As Color
        Public Property Pattern As LinePatternEnum
        Public Property Thickness As Integer = 1
    End Class

    Public Class SymbolStyle
        Public Property Color As Color
        Public Property Shape As SymbolShapeEnum
        Public Property Size As Integer = 5
    End Class

End Namespace
