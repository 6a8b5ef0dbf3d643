' Draws strategy-finder performance curves on a chart picture and lets the user pick one with the
' mouse. Each plotted strategy becomes a polyline. Its points sit at the x midpoint of every bin's
' date range, with that bin's statistic as y, followed by one trailing point at zero. The same
' point list from GetPolyValues feeds both drawing and hit testing. Draw puts the curves and their
' captions down first, then bin borders and 1-based bin numbers on top. MouseDown stores the hit
' strategy in mnSelectedStrategy; DrawCurve boxes that curve's points, and property ids 100 to 102
' read or write that strategy's line settings. Initialize must supply a picture and data provider,
' and run results must be present, before Draw or MouseDown do anything.
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility

''' <summary>
''' COM-visible graph; the two GUIDs are the class and interface identifiers the ComClass attribute
''' takes, in that order.
''' </summary>
<ComClass("94D52D39-45E2-4D00-BB78-030C49B2E192", "3E42D901-FE05-4A37-84C1-EC463E35C185")> _
Public Class CDrawStrategyFinderCurve
    Inherits CGraphBase

#Region "Member Variables"
    ''' <summary>
    ''' Chart surface that all drawing, coordinate conversion and scale lookups go through; set by
    ''' Initialize and checked for Nothing before Draw and MouseDown do any work.
    ''' </summary>
    Private moPicture As IOTPicture
    ''' <summary>
    ''' Integer handed back by GetTag; SetTag converts whatever it receives to Integer before
    ''' storing it here.
    ''' </summary>
    Private mlTag As Integer

    'cache needed
    Private mnNumStrategies As Integer
    ''' <summary>
    ''' Whether the curve set is selected; DrawCurve boxes the points of mnSelectedStrategy only
    ''' while this is True.
    ''' </summary>
    Private mbSelected As Boolean
    ''' <summary>
    ''' Zero-based index of the clicked strategy, or -1 after a non-left click or a miss; also the
    ''' index that property ids 100 to 102 read and write.
    ''' </summary>
    Private mnSelectedStrategy As Integer
    ''' <summary>
    ''' Run results holding the bins with their begin and end dates, each strategy's caption and
    ''' per-bin statistics, and the abPlot flags that decide which strategies are drawn and can be
    ''' hit.
    ''' </summary>
    Private mtRunResults As TypeHotStrategyFinderRunResults
    ''' <summary>
    ''' Per-strategy line color, style and width, plus chart zone, periodicity, compression and
    ''' exchange; its default indexer yields a strategy's color. Created in New so that Initialize
    ''' can write into it.
    ''' </summary>
    Private moSettings As CDrawSettingsStrategyFinderCurve
#End Region

#Region "Initialization, Termination"
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
        Dim strNativeErrInfo As String = String.Empty
#If CATCHEXCEPTIONS Then
        ' With CATCHEXCEPTIONS defined, an exception accepted by the filter is logged and
        ' swallowed, and the member returns its default value; without it, exceptions reach the
        ' caller. The same pattern recurs in most members below.
        Try
#End If

        moDP = oDP
        moPicture = oPicture
        ' Reads through moDP, so it must come after the assignment above.
        moSettings.sTPExchange = moDP.TradePeriodPC.Exchange

#If CATCHEXCEPTIONS Then
        Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
            Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
        End Try
#End If
    End Sub

#End Region

#Region "COTGraphBase Implementation"
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim strNativeErrInfo As String = String.Empty
            ' Unlike most members here, this Try is not behind CATCHEXCEPTIONS, so the property
            ' always has the logging handler.
            Try
                ' Reports the strategy count and adds the symbol once a data provider is set; with
                ' 3 strategies and no provider the result is "CDrawStrategyFinderCurve: 3".
                If moDP Is Nothing Then
                    Name = "CDrawStrategyFinderCurve: " & mnNumStrategies
                Else
                    Name = "CDrawStrategyFinderCurve: " & mnNumStrategies & ": " & moDP.Symbol
                End If
            Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
                Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            Dim strNativeErrInfo As String = String.Empty
            Try
                ' Constant, independent of any state.
                [Type] = enuGraphType.enuGraphTypeStrategyFinderCurve
            Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
                Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function GetTag() As Object
        Dim strNativeErrInfo As String = String.Empty
#If CATCHEXCEPTIONS Then
        Try
#End If

        ' Returned boxed as Object: the value stored by SetTag, or 0 if SetTag was never called.
        GetTag = mlTag

#If CATCHEXCEPTIONS Then
        Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
            Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
        End Try
#End If
    End Function

    Public Overloads Overrides Sub SetTag(ByVal nValue As Object)
        Dim strNativeErrInfo As String = String.Empty
#If CATCHEXCEPTIONS Then
        Try
#End If

        ' CType throws for values that cannot convert to Integer, such as a non-numeric string; a
        ' fractional Double is rounded.
        mlTag = CType(nValue, Integer)

#If CATCHEXCEPTIONS Then
        Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
            Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
        End Try
#End If
    End Sub

    Public Overrides Property Selected() As Boolean
        Get
            Dim strNativeErrInfo As String = String.Empty

#If CATCHEXCEPTIONS Then
            Try
#End If

            Selected = mbSelected

#If CATCHEXCEPTIONS Then
            Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
                Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
            End Try
#End If
        End Get

        Set(ByVal bSelected As Boolean)
            ' Only the flag changes here; the selection boxes appear or vanish on the next Draw.
            mbSelected = bSelected
        End Set
    End Property

    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim strNativeErrInfo As String = String.Empty

#If CATCHEXCEPTIONS Then
            Try
#End If

            ' Always False, whether or not run results exist.
            IsEmpty = False

#If CATCHEXCEPTIONS Then
            Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
                Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
            End Try
#End If
        End Get
    End Property

    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, _
      ByVal fX As Single, ByVal fY As Single, _
      ByVal fOri_X As Single, ByVal fOri_Y As Single, _
      ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim strNativeErrInfo As String = String.Empty

#If CATCHEXCEPTIONS Then
        Try
#End If

        ' Or evaluates both sides, which is harmless for two Nothing checks; with either object
        ' missing, the click is ignored and False is returned.
        If moPicture Is Nothing Or moDP Is Nothing Then Exit Function
        ' No run results means there is nothing to hit.
        If mtRunResults.atResults Is Nothing Then Exit Function

        ' Any button other than left clears both the selection flag and the index and returns
        ' False.
        If nButton <> enuMouseButtons.enuLeftButton Then
            Selected = False
            mnSelectedStrategy = -1
            Exit Function
        Else
            'if left mb is down, then check if clicked near
            'a polyline
            mnSelectedStrategy = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
            ' True tells the caller this graph took the click; when curves overlap, the
            ' lowest-index strategy wins.
            MouseDown = mnSelectedStrategy >= 0
            Selected = mnSelectedStrategy >= 0
        End If

#If CATCHEXCEPTIONS Then
        Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
            Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
        End Try
#End If

    End Function

    ''' <summary>
    ''' Nothing runs between the directives, so this always returns False and changes no state.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, _
      ByVal fX As Single, ByVal fY As Single, _
      ByVal fOri_X As Single, ByVal fOri_Y As Single, _
      ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim strNativeErrInfo As String = String.Empty

#If CATCHEXCEPTIONS Then
        Try
#End If

#If CATCHEXCEPTIONS Then
        Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
            Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
        End Try
#End If
    End Function
#End Region

#Region "Selection/Mouse Handlers"
    ''' <summary>
    ''' The visibility check converts the click to price-plot user units, but the proximity test
    ''' works in device units, so fX and fY reach CloseToPolyline unconverted.
    ''' </summary>
    Private Function DoSelection(ByVal fX As Single, ByVal fY As Single, _
      ByVal fOri_X As Single, ByVal fOri_Y As Single, _
      ByVal fWidth As Single, ByVal fHeight As Single) As Integer
        'returns the index of the strategy that was
        'clicked, 0 based -- returns -1 if no
        'strategy was clicked

        Dim nIdx As Integer
        Dim lPriceScale As Integer
        Dim fLocalUserX As Single
        Dim fLocalUserY As Single
        Dim afTBO() As Single
        Dim afBinValues() As Single

        'first, if the user clicked outside of this Graph's window, then do nothing
        lPriceScale = moPicture.GetScale(enuPCDChartZone.enuChartZonePricePlot)
        fLocalUserX = moPicture.XDevToUser(fX, lPriceScale)
        fLocalUserY = moPicture.YDevToUser(fY, lPriceScale)
        ' A click outside the visible price area returns -1 before any curve is examined.
        If Not moPicture.PointVisible(fLocalUserX, fLocalUserY, lPriceScale) Then Return -1

        'now check each polyline
        Dim nNumPoints As Integer
        ' mnNumStrategies bounds the loop and must not exceed the lengths of abPlot and atResults.
        For nIdx = 0 To mnNumStrategies - 1
            ' Strategies that Draw skips are skipped here too, so a hidden curve cannot be
            ' selected.
            If Not mtRunResults.abPlot(nIdx) Then Continue For
            ' Rebuilds the same points Draw used, passing the last record; GetPolyValues
            ' reallocates both arrays on every pass.
            nNumPoints = GetPolyValues(nIdx, moDP.NumRec - 1, afTBO, afBinValues)
            'check the x,y to see if it's near the polyline
            If CloseToPolyline(fX, fY, afTBO, afBinValues, nNumPoints) Then
                DoSelection = nIdx
                Exit Function
            End If
        Next nIdx

        'if none of the polylines was clicked, then nothing was clicked
        DoSelection = -1
    End Function
#End Region

#Region "Dialogs"
    ''' <summary>
    ''' Shows the settings form modally, handing it this graph and the picture; returns whether the
    ''' user changed anything, or False if the form fails and CATCHEXCEPTIONS is defined.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
        Dim strNativeErrInfo As String = String.Empty
#If CATCHEXCEPTIONS Then
        Try
#End If

        Dim bSettingsChanged As Boolean

        'show the form in code
        Dim frmTrendLineSettings As New frmTrendLineSet

        With frmTrendLineSettings
            Call .Initialize(Me, moPicture)
            .Text = TL("Strategy Finder Performance Curve Settings")
            Call .ShowDialog()
            bSettingsChanged = .SettingsChanged
        End With

        ' Disposed explicitly, because a form shown with ShowDialog is not disposed when it
        ' closes.
        Call frmTrendLineSettings.Dispose()

        DoSettings = bSettingsChanged

#If CATCHEXCEPTIONS Then
        Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
            Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
        End Try
#End If
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Negative ids are chart-level values, id 0 is the selected strategy, and ids 100 to 102 are
    ''' that strategy's line style, width and color; any other id gives 0.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
        Dim strNativeErrInfo As String = String.Empty
#If CATCHEXCEPTIONS Then
        Try
#End If

        Select Case nPropId
            Case -9999
                GetProperties = moSettings.nChartZone
            Case -9998
                GetProperties = moSettings.nPeriodicity
            Case -9997
                GetProperties = moSettings.nCompression
            Case -9993
                GetProperties = moSettings.sTPExchange
            ' Always False, and SetProperties has no matching case for this id.
            Case -9992 'shadow parent
                GetProperties = False
            Case 0 'current polyline selected
                GetProperties = mnSelectedStrategy
            ' Ids 100 to 102 index by mnSelectedStrategy as it currently stands, so id 0 or a
            ' click must set it first.
            Case 100 'eLineStyle
                GetProperties = moSettings.LineStyle(mnSelectedStrategy)
            Case 101 'lLineWidth
                GetProperties = moSettings.LineWidth(mnSelectedStrategy)
            Case 102 'lPolyColor
                GetProperties = moSettings(mnSelectedStrategy)
            Case Else
                GetProperties = 0
        End Select
#If CATCHEXCEPTIONS Then
        Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
            Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
        End Try
#End If
    End Function

    ''' <summary>
    ''' Sets what GetProperties returns; the line ids (frmTrendLineSet's) apply to the selected
    ''' strategy.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object)
        ' No exception handler here: a value that CType, CShort or CInt cannot convert throws to
        ' the caller, while unlisted ids, -9992 included, are ignored.
        Select Case nPropId
            Case -9999
                moSettings.nChartZone = CType(oValue, enuPCDChartZone)
            Case -9998
                moSettings.nPeriodicity = CType(oValue, enuPeriodicity)
            Case -9997
                moSettings.nCompression = CShort(oValue)
            Case -9993
                moSettings.sTPExchange = CStr(oValue)
            ' Setting id 0 redirects later 100 to 102 writes; for example, 0 with 2 and then 102
            ' with a color changes strategy 2's color.
            Case 0
                mnSelectedStrategy = CInt(oValue)
            Case 100
                moSettings.LineStyle(mnSelectedStrategy) = CType(oValue, enuLineStyle)
            Case 101
                moSettings.LineWidth(mnSelectedStrategy) = CShort(oValue)
            Case 102
                moSettings(mnSelectedStrategy) = CInt(oValue)
        End Select
    End Sub

    Public Overrides Function GetSettings() As Byte()
        Dim strNativeErrInfo As String = String.Empty
#If CATCHEXCEPTIONS Then
        Try
#End If

        ' The whole settings object as bytes; SetSettings accepts the same form back.
        GetSettings = moSettings.WriteToBinary()

#If CATCHEXCEPTIONS Then
        Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
            Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
        End Try
#End If
    End Function

    Public Overrides Sub SetSettings(ByVal anValue() As Byte)
        Dim strNativeErrInfo As String = String.Empty
#If CATCHEXCEPTIONS Then
        Try
#End If

        ' Loads into the existing settings instance, so the reference created in New is kept.
        Call moSettings.LoadFromBinary(anValue)

#If CATCHEXCEPTIONS Then
        Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
            Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
        End Try
#End If
    End Sub

#End Region

#Region "Graph Drawing"
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, _
       ByVal fWidth As Single, ByVal fHeight As Single, _
       ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim strNativeErrInfo As String = String.Empty
#If CATCHEXCEPTIONS Then
        Try
#End If

        If moPicture Is Nothing Or moDP Is Nothing Then Exit Sub
        If mtRunResults.atResults Is Nothing Then Exit Sub

        ' Copy pen makes the lines overwrite the background rather than combine with it.
        moPicture.DrawMode = enuPCDDrawMode.enuDrawCopyPen

        'draw curves first
        Dim nStrategy As Integer
        Dim fCurrCaptionWidth As Single
        ' Curves and captions come first, so the bin borders and numbers drawn afterwards land on
        ' top of them.
        For nStrategy = 0 To mnNumStrategies - 1
            If mtRunResults.abPlot(nStrategy) Then
                DrawCurve(nStrategy, nStartRec, nEndRec)
                fCurrCaptionWidth = DrawSingleCaption(nStrategy, True, fOri_X, fOri_Y, fWidth, fHeight)
                ' fOri_X is a by-value copy, so advancing it only moves later captions: widths 80
                ' and 95 put the second caption 80 to the right of the origin and the third 175.
                fOri_X = fOri_X + fCurrCaptionWidth
            End If
        Next nStrategy

        Dim nBin As Integer
        ' Bin borders and numbers are drawn once, however many strategies are plotted.
        For nBin = 0 To mtRunResults.atBins.Length - 1
            Call DrawBinArea(nBin, nStartRec, nEndRec)
        Next nBin

#If CATCHEXCEPTIONS Then
        Catch excExc As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeErrInfo)
            Call modOTError.LogError(excExc, Err.Number, Err.Description, excExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrInfo, False)
        End Try
#End If
    End Sub

    Private Sub DrawCurve(ByVal nStrategy As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        If mtRunResults.atResults Is Nothing Then Exit Sub

        Dim afTBO() As Single
        Dim afBinValues() As Single
        Dim nPrice As Integer
        Dim nNumPoints As Integer
        Dim fYOri As Single 'dummy vars for GetScaleInfo()
        Dim fYVis As Single
        Dim fYVisLower As Single

        ' The settings' default indexer yields the strategy's color, used both as the pen color
        ' and as the polyline color.
        nPrice = moSettings(nStrategy)
        moPicture.ForeColor = nPrice
        moPicture.LineStyle = moSettings.LineStyle(nStrategy)
        moPicture.LineWidth = moSettings.LineWidth(nStrategy)

        Call moPicture.GetScaleInfo(enuPCDChartZone.enuChartZonePricePlot, False, fYOri, fYVis, fYOri, fYVisLower)

        ' Points cover every bin, not only the records between nStartRec and nEndRec.
        nNumPoints = GetPolyValues(nStrategy, nEndRec, afTBO, afBinValues)
        moPicture.DrawScale = moPicture.GetScale(enuPCDChartZone.enuChartZonePricePlot)
        Call moPicture.PolyLine(afTBO, afBinValues, nNumPoints, nPrice)
        ' And evaluates both operands; boxes are drawn only while the selection is on and this
        ' strategy is the chosen one.
        If mbSelected And nStrategy = mnSelectedStrategy Then Call DrawSelection(nStartRec, nEndRec, afTBO, afBinValues)
    End Sub

    Private Sub DrawBinArea(ByVal nBin As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        If mtRunResults.atResults Is Nothing Then Exit Sub

        'draw vertical border line
        Dim nRecE As Integer
        Dim nRecB As Integer
        Dim fTBOE As Single
        Dim fTBOB As Single
        Dim fYOri As Single
        Dim fYVis As Single
        Dim fYVisLower As Single
        Dim nColor As Integer
        ' Any positive back color, such as white &HFFFFFF, gets black markings; 0 (black) or a
        ' negative value gets white.
        If (moPicture.BackColor Or 0) > 0 Then
            nColor = 0 'black
        Else
            nColor = &HFFFFFF 'white
        End If

        'initialize picture settings
        moPicture.ForeColor = nColor
        moPicture.LineStyle = enuLineStyle.enuLineStyleSolid
        moPicture.LineWidth = 1

        Call moPicture.GetScaleInfo(enuPCDChartZone.enuChartZonePricePlot, False, fYOri, fYVis, fYOri, fYVisLower)
        ' Bin dates become record numbers, then x positions, so a bin's span follows the data
        ' provider's records.
        nRecE = moDP.FindRecordByDate(mtRunResults.atBins(nBin).dDateEnd)
        nRecB = moDP.FindRecordByDate(mtRunResults.atBins(nBin).dDateBegin)
        fTBOE = moDP.TBO(nRecE)
        fTBOB = moDP.TBO(nRecB)

        'draw the vertical border line
        If nBin > 0 Then
            ' The first bin gets no border; each later bin gets a line at its end date's x,
            ' running from fYVis plus fYVisLower to fYVis.
            moPicture.DrawScale = moPicture.GetScale(enuPCDChartZone.enuChartZonePricePlot)
            Call moPicture.VerticalMarker(0, fTBOE, fYVis + fYVisLower, fTBOE, fYVis, nColor)
        End If

        'draw the bin number
        Dim fInitLeft As Single
        Dim foFont As stdole.IFontDisp
        Dim fTextWidth As Single
        ' Bin numbers use the volume plot scale and sit at y 0.75 on that scale.
        moPicture.DrawScale = moPicture.GetScale(enuPCDChartZone.enuChartZoneVolumePlot)
        foFont = moPicture.GetGraphFont
        ' Midpoint of the bin: begin 100 and end 140 give 140 - 20 = 120, where the number's left
        ' edge is placed.
        fInitLeft = fTBOE - (fTBOE - fTBOB) / 2
        ' Labels are 1-based, so bin 0 reads "1"; 15 is added to the measured width as padding.
        fTextWidth = moPicture.TextWidthEx((nBin + 1).ToString, foFont) + 15
        Call moPicture.Text((nBin + 1).ToString, fInitLeft, 0.75!, fTextWidth, 0, nColor, foFont, enuTextFormat.enuTextFormatLeft Or enuTextFormat.enuTextFormatTop)
    End Sub

    Private Function DrawSingleCaption(ByVal nStrategy As Integer, _
     ByVal bSummary As Boolean, _
     ByVal fOri_X As Single, ByVal fOri_Y As Single, _
     ByVal fWidth As Single, ByVal fHeight As Single) As Single

        'DrawSingleCaption draws a single strategy caption
        'on the graph window in the strategy's color.
        'This function will also return the width of the
        'caption so that the caller may position
        'other captions automatically.
        Dim sCaption As String
        Dim lPriceScale As Integer
        Dim foFont As stdole.IFontDisp
        Dim fCaptionLeft As Single 'scaled caption left coord
        Dim fCaptionTop As Single 'scaled caption top coords
        Dim fCaptionWidth As Single 'caption width

        moPicture.DrawScale = moPicture.GetScale(enuPCDChartZone.enuChartZonePricePlot)

        'draw the strategy caption
        sCaption = mtRunResults.atResults(nStrategy).sStrategy
        foFont = moPicture.GetGraphFont
        fCaptionLeft = moPicture.XDevToUser(fOri_X, moPicture.DrawScale)
        ' The caption sits 5 device units below the drawing origin's top, converted to price-plot
        ' user units.
        fCaptionTop = moPicture.YDevToUser(fOri_Y + 5, moPicture.DrawScale)
        ' The 15 of padding is part of the returned width, so it also becomes the gap Draw leaves
        ' before the next caption.
        fCaptionWidth = moPicture.TextWidthEx(sCaption, foFont) + 15
        Call moPicture.Text(sCaption, fCaptionLeft, fCaptionTop, fCaptionWidth, 0, moSettings(nStrategy), foFont, enuTextFormat.enuTextFormatLeft Or enuTextFormat.enuTextFormatTop)

        'return the caption width
        DrawSingleCaption = fCaptionWidth
    End Function

    Private Sub DrawSelection(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
      ByVal afTBO() As Single, ByVal afBinValues() As Single)


        ' A negative start record is clamped to 0 before indexing TBO; nEndRec is used as given.
        If nStartRec < 0 Then nStartRec = 0
        Dim nIdx As Integer

        For nIdx = 0 To afTBO.Length - 1
            ' Only points whose x lies between the start and end records get a box, and that
            ' includes the trailing zero point when it falls in range.
            If afTBO(nIdx) >= moDP.TBO(nStartRec) AndAlso afTBO(nIdx) <= moDP.TBO(nEndRec) Then
                Call DrawSelectionBox(afTBO(nIdx), afBinValues(nIdx))
            End If
        Next nIdx

    End Sub

    ''' <summary>
    ''' Draws a box reaching 3 device units on each side of one curve point, saving the picture's
    ''' line style, width and draw mode and restoring them afterwards.
    ''' </summary>
    Private Sub DrawSelectionBox(ByVal fUserX As Single, ByVal fUserY As Single)
        'doing the calc locally, so need to check
        'bounds here
        If fUserY < -10 ^ 20 Or fUserY > 10 ^ 20 Then Exit Sub

        Dim fDevX As Single
        Dim fDevY As Single
        Dim nOrigDrawMode As enuPCDDrawMode
        Dim nOrigLineStyle As Integer
        Dim nOrigLineWidth As Short
        Dim nPriceScale As Integer

        'save the draw mode and other necessary values
        nOrigDrawMode = moPicture.DrawMode
        ' LineStyle passes through CShort into an Integer and is assigned back unchanged below.
        nOrigLineStyle = CShort(moPicture.LineStyle)
        nOrigLineWidth = moPicture.LineWidth

        'set the line style, line width and draw scale
        moPicture.LineStyle = enuLineStyle.enuLineStyleSolid
        moPicture.LineWidth = 1
        ' The box itself is drawn on the screen scale, while the point is converted with the
        ' price-plot scale below.
        moPicture.DrawScale = enuScales.enuScaleScreen

        'convert coords of x/y from user to device
        nPriceScale = moPicture.GetScale(enuPCDChartZone.enuChartZonePricePlot)
        ' X is truncated with Fix when the box is drawn but Y is not, so the vertical edges sit at
        ' x-3 and x+3 rounded toward zero.
        fDevX = moPicture.XUserToDev(fUserX, nPriceScale)
        fDevY = moPicture.YUserToDev(fUserY, nPriceScale)

        'draw a small rectangle around x/y using the highlight color
        Call moPicture.Line(enuLineFlags.B, _
          Fix(fDevX - 3), fDevY - 3, Fix(fDevX + 3), fDevY + 3, _
          0, HighLightColor(moPicture.BackColor))

        'return the picture object's drawing values to their original state
        moPicture.LineStyle = nOrigLineStyle
        moPicture.LineWidth = nOrigLineWidth
        moPicture.DrawMode = nOrigDrawMode

    End Sub

    Private Function GetPolyValues(ByVal nStrategy As Integer, ByVal nEndRec As Integer, _
     ByRef afTBO() As Single, ByRef afBinValues As Single()) As Integer
        'returns the number of points that are in the polyline
        'for the specified strategy.  afTBO is the x axis and
        'afBinValues is the y axis.

        Dim nBin As Integer
        Dim nRecE As Integer
        Dim nRecB As Integer
        Dim fTBOE As Single
        Dim fTBOB As Single

        fTBOE = moDP.TBO(nEndRec)
        ' ReDim with the bin count as upper bound gives one more slot than there are bins, which
        ' holds the trailing point.
        ReDim afTBO(mtRunResults.atBins.Length)
        ReDim afBinValues(mtRunResults.atBins.Length)

        Dim fTBO As Single
        For nBin = 0 To mtRunResults.atBins.Length - 1
            nRecE = moDP.FindRecordByDate(mtRunResults.atBins(nBin).dDateEnd)
            nRecB = moDP.FindRecordByDate(mtRunResults.atBins(nBin).dDateBegin)
            fTBOB = moDP.TBO(nRecB)
            fTBOE = moDP.TBO(nRecE)
            ' Halfway between begin and end x: begin 0 and end 10 give 10 - 5 = 5.
            fTBO = fTBOE - (fTBOE - fTBOB) / 2
            afTBO(nBin) = fTBO
            ' afBinStatValues must have at least as many entries as there are bins.
            afBinValues(nBin) = mtRunResults.atResults(nStrategy).afBinStatValues(nBin)
            ' After the last bin, one extra point goes at that bin's begin x with value 0; bins
            ' (0,10), (10,20), (20,30) give x 5, 15 and 25, then 20 at 0.
            If nBin = mtRunResults.atBins.Length - 1 Then
                afTBO(nBin + 1) = fTBOB
                afBinValues(nBin + 1) = 0
            End If
        Next nBin

        ' The count is bins plus one; with no bins it is 1, and that single point stays at 0, 0.
        GetPolyValues = mtRunResults.atBins.Length + 1
    End Function

    Private Function CloseToPolyline(ByVal fX As Single, ByVal fY As Single, _
      ByRef afX() As Single, ByRef afY() As Single, ByVal nNumPoints As Integer) As Boolean
        'determines if x, y is within 3 pixels of any of the lines
        'in the polyline.  afX() contains the list of x coords,
        'afY() contains the list of y coords.
        Dim nIdx As Integer
        ' Segments join consecutive points; with fewer than two points the loop does not run and
        ' the default False is returned.
        For nIdx = 0 To nNumPoints - 2
            ' Each segment is passed later point first; the distance test gives the same result in
            ' either direction.
            If CloseToTrendline(fX, fY, afX(nIdx + 1), afY(nIdx + 1), afX(nIdx), afY(nIdx)) Then
                CloseToPolyline = True
                Exit Function
            End If
        Next nIdx
    End Function

    Private Function CloseToTrendline(ByVal fX As Single, ByVal fY As Single, _
      ByVal fX1 As Single, ByVal fY1 As Single, _
      ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
        'returns true if fX,fY is within 3 pixels of the
        'line defined by x1,y1 - x2,y2  Otherwise false.
        '
        Dim fX1D As Single
        Dim fX2D As Single
        Dim fY1D As Single
        Dim fY2D As Single
        Dim fDistPixBet As Single
        Dim u As Single
        Dim fDistCurVal As Single
        Dim fDist1 As Single
        Dim fDist2 As Single

        ' Y values beyond ±1e20 can never count as close, so such points cannot be selected.
        If (fY1 < -1 * 10 ^ 20 Or fY1 > 10 ^ 20) Or _
          (fY2 < -1 * 10 ^ 20 Or fY2 > 10 ^ 20) Then
            CloseToTrendline = False
        Else
            'convert all the trendline's values to device coords
            fX1D = moPicture.XUserToDev(fX1, mlScale)
            ' Endpoints are converted with mlScale, while DoSelection's visibility check uses the
            ' price-plot scale.
            fX2D = moPicture.XUserToDev(fX2, mlScale)
            fY1D = moPicture.YUserToDev(fY1, mlScale)
            fY2D = moPicture.YUserToDev(fY2, mlScale)

            fDistPixBet = GetDistBetweenPoints(fX1D, fY1D, fX2D, fY2D)

            ' u projects the click onto the segment, with 0 at the first endpoint and 1 at the
            ' second; for (0,0) to (10,0) and a click at (5,3), u = 50 / 100 = 0.5.
            u = (((fX - fX1D) * (fX2D - fX1D)) + ((fY - fY1D) * (fY2D - fY1D))) / fDistPixBet ^ 2
            ' Beyond either end the nearer endpoint counts, so a click at (14,0) gives u = 1.4 and
            ' distance 4. A zero-length segment gives 0 / 0, a NaN that fails both tests, so
            ' DistPointToLine's dot case handles it.
            If u < 0 Or u > 1 Then
                'u1 = fDist between fX,fY and x1,y1
                fDist1 = GetDistBetweenPoints(fX, fY, fX1D, fY1D)

                'u2 = fDist between fX,fY and x2,y2
                fDist2 = GetDistBetweenPoints(fX, fY, fX2D, fY2D)

                'set fDistCurrVal to smallest of u1/u2
                fDistCurVal = Math.Min(fDist1, fDist2)
            Else
                fDistCurVal = DistPointToLine(fX, fY, fX1D, fY1D, fX2D, fY2D)
            End If
            ' Strictly under 4 device units counts as close: the (5,3) click at distance 3 hits,
            ' while (14,0) at exactly 4 misses.
            CloseToTrendline = (fDistCurVal < 4)
        End If
    End Function

    Private Function GetDistBetweenPoints(ByVal fX1 As Single, ByVal fY1 As Single, _
      ByVal fX2 As Single, ByVal fY2 As Single) As Single

        ' Straight-line distance in whatever units the points are given in; callers pass device
        ' coordinates.
        GetDistBetweenPoints = System.Math.Abs(Math.Sqrt(((fX2 - fX1) ^ 2) + ((fY2 - fY1) ^ 2)))
    End Function

    Private Function DistPointToLine(ByVal x As Single, ByVal y As Single, _
      ByVal x0 As Single, ByVal y0 As Single, _
      ByVal x1 As Single, ByVal y1 As Single) As Single
        ' When both ends are equal, the result is the distance to that single point.
        If x1 = x0 And y1 = y0 Then 'point and segment is just dot
            DistPointToLine = System.Math.Abs(Math.Sqrt((x1 - x) * (x1 - x) + (y1 - y) * (y1 - y)))
        Else 'perpendicular from point
            ' Distance to the infinite line through both points, |a·x + b·y + c| / sqrt(a² + b²);
            ' for (0,0) to (10,0) and the point (5,3), that is 30 / 10 = 3. CloseToTrendline calls
            ' this only when the projection falls within the segment.
            DistPointToLine = Math.Abs(((y0 - y1) * x + (x1 - x0) * y + (x0 * y1 - x1 * y0)) / _
              Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0)))
        End If
    End Function

#End Region

    ''' <summary>
    ''' A COM-creatable class needs this public parameterless constructor, and the settings object
    ''' must exist before Initialize writes the exchange into it.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsStrategyFinderCurve
    End Sub

End Class
