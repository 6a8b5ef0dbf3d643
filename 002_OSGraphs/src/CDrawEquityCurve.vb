' Draws the equity curves that the data provider's equity-curve calculation produces onto a chart
' picture, labels each with a caption, and lets a left click select a curve. Initialize must run
' first: it stores the picture and data provider that Draw, MouseDown and DoSettings rely on, and
' it copies the trade-period exchange into the settings. When mnMethod equals mnNumMethods, every
' method is drawn and the captions are laid out left to right; otherwise only method mnMethod is
' drawn. MouseDown records the clicked method in mnSelectedMethod. DrawCurve reads that value to
' add selection boxes, and GetProperties reads it to report that method's line style. The settings
' object carries the colours and styles for each method and is saved and restored as a byte array.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility

''' <summary>
''' Exposed to COM with fixed class and interface identifiers, so COM clients find it through these
''' two GUIDs.
''' </summary>
<ComClass("74DA4619-01C9-4C15-8958-BF220BAC9D5F", "35FC39FF-0EB8-4A44-8303-90CA0D7CD9C3")> _
Public Class CDrawEquityCurve
    Inherits CGraphBase

#Region "Class Variables"
    ''' <summary>
    ''' Surface used for every coordinate conversion and drawing call; it stays Nothing until
    ''' Initialize, and while it is Nothing, Draw and MouseDown return without doing anything.
    ''' </summary>
    Private moPicture As IOTPicture
    ''' <summary>
    ''' Opaque value that SetTag stores and GetTag hands back; it is held as an Integer.
    ''' </summary>
    Private mlTag    As Integer
    ''' <summary>
    ''' Index of the equity-curve method to draw; a value equal to mnNumMethods means all methods at
    ''' once.
    ''' </summary>
    Private mnMethod    As Integer
    ''' <summary>
    ''' Number of methods; the drawing and hit-test loops run from 0 to this count minus one.
    ''' </summary>
    Private mnNumMethods   As Integer
    Private mbSelected   As Boolean
    ''' <summary>
    ''' Method index found by the last left click, or -1 when no curve is selected.
    ''' </summary>
    Private mnSelectedMethod  As Integer
    ''' <summary>
    ''' Created in New, so it exists before Initialize writes the exchange into it.
    ''' </summary>
    Private moSettings   As CDrawSettingsEquityCurve
#End Region

#Region "Properties"
    ''' <summary>
    ''' Builds a label from the method index, adding the data provider's symbol once one is set; for
    ''' example, method 2 with no provider gives "CDrawEquityCurve, Method: 2".
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String   'IOTGraph
        Get
            ' The exception filter fills NativeExceptionInfo, which is appended to the logged
            ' stack; only exceptions the filter accepts are caught, and the rest pass to the
            ' caller.
            Dim NativeExceptionInfo As String = String.Empty
            Try

                If moDP Is Nothing Then
                    Name = "CDrawEquityCurve, Method: " & mnMethod
                    Exit Property
                Else
                    Name = "CDrawEquityCurve, Method: " & mnMethod & ": " & moDP.Symbol
                End If

            Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
            End Try
        End Get
    End Property
    Public Overrides ReadOnly Property Type() As enuGraphType   'IOTGraph
        Get
            Dim NativeExceptionInfo As String = String.Empty
            Try

                ' Constant graph type, independent of any state.
                Type = enuGraphType.enuGraphTypeEquityCurve

            Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
            End Try
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Stores the picture and data provider used by all the later drawing and hit testing; this
    ''' must run before Draw or MouseDown can do anything.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As EldeLin.IOTPicture, ByVal oGraphManager As EldeLin.IOTGraphManager, ByVal oDP As EldeLin.COTDPBase)   'IOTGraph)
        Dim NativeExceptionInfo As String = String.Empty
        Try

            moDP = oDP
            moPicture = oPicture

            ' moDP is assigned first because this line reads its trade period, so oDP must not be
            ' Nothing.
            moSettings.sTPExchange = moDP.TradePeriodPC.Exchange

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
        End Try
    End Sub
    Public Overrides Function GetTag() As Object  'IOTGraph
        Dim NativeExceptionInfo As String = String.Empty
        Try

            ' The Integer tag is boxed into the Object result.
            GetTag = mlTag

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
        End Try
    End Function
    Public Overrides Sub SetTag(ByVal nValue As Object)   'IOTGraph
        Dim NativeExceptionInfo As String = String.Empty
        Try

            ' Option Strict Off lets the Object convert implicitly to Integer; a value that cannot
            ' convert raises an error that goes to the handler.
            mlTag = nValue

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Read by DrawCurve, together with mnSelectedMethod, to decide whether to draw selection
    ''' boxes.
    ''' </summary>
    Public Overrides Property Selected() As Boolean   'IOTGraph
        Get
            Dim NativeExceptionInfo As String = String.Empty
            Try

                Selected = mbSelected

            Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal bSelected As Boolean)
            mbSelected = bSelected
        End Set
    End Property
    Public Overrides ReadOnly Property IsEmpty() As Boolean   'IOTGraph
        Get
            Dim NativeExceptionInfo As String = String.Empty
            Try

                ' The graph always reports that it has content.
                IsEmpty = False


            Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Returns True only when a left click lands on a curve. Any other button clears the selection
    ''' and returns False. Without a picture or data provider it returns False and leaves the
    ''' selection unchanged.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean  'IOTGraph
        Dim NativeExceptionInfo As String = String.Empty
        Try
            If (moPicture Is Nothing) Or (moDP Is Nothing) Then
                Exit Function

            ElseIf (nButton <> enuMouseButtons.enuLeftButton) Then
                Selected = False
                mnSelectedMethod = -1

            Else
                mnSelectedMethod = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                ' A method index of 0 or above means a hit, and the same test drives both the
                ' return value and the selection flag.
                MouseDown = (mnSelectedMethod >= 0)
                Selected = (mnSelectedMethod >= 0)

            End If

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' The body is empty, so the function always returns False.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean   'IOTGraph
        Dim NativeExceptionInfo As String = String.Empty
        Try
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
        End Try
    End Function


    ''' <summary>
    ''' Hit-tests a click. It converts the device point to price-zone user coordinates, brackets its
    ''' X between two whole bar offsets, maps them to records, and checks each candidate curve's
    ''' vertical span there. It returns the first matching method index, or -1.
    ''' </summary>
    Private Function DoSelection(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Integer
        DoSelection = -1

        Dim nScale As Integer
        Dim afX As Single
        Dim afY As Single

        nScale = moPicture.GetScale(enuPCDChartZone.enuChartZonePricePlot)

        afX = moPicture.XDevToUser(fX, nScale)
        afY = moPicture.YDevToUser(fY, nScale)

        ' Clicks outside the visible price plot never select anything.
        If Not moPicture.PointVisible(afX, afY, nScale) Then
            Exit Function
        Else

            Dim nLeftIndex As Integer
            Dim nRightIndex As Integer

            ' CInt rounds to the nearest whole number, so this branch always yields the two whole
            ' offsets around afX. For example, 10.3 rounds to 10 and gives 10 and 11; 10.7 rounds
            ' to 11, is below it, and also gives 10 and 11.
            If (afX < CInt(afX)) Then
                nLeftIndex = CInt(afX) - 1
                nRightIndex = CInt(afX)

            Else
                nLeftIndex = CInt(afX)
                nRightIndex = CInt(afX) + 1

            End If

            Dim nLeftRec As Integer
            Dim nRightRec As Integer
            Dim oEquityBal As CCalculationsBase
            Dim afEquityData() As Single
            Dim i As Integer
            Dim fLeft_Y As Single
            Dim fRight_Y As Single

            ' Bar offsets are mapped to record indices. An index out of range falls back to the
            ' other side, so a click at the edge of the data is tested against a single point.
            nLeftRec = moDP.FindRecordByTBO(nLeftIndex)
            nRightRec = moDP.FindRecordByTBO(nRightIndex)

            If (nLeftRec < 0) Or (nLeftRec >= moDP.NumRec) Then
                nLeftRec = nRightRec
            End If

            If (nRightRec < 0) Or (nRightRec >= moDP.NumRec) Then
                nRightRec = nLeftRec
            End If

            ' If neither side maps to a valid record, no curve can be hit.
            If (nLeftRec < 0) Or (nLeftRec >= moDP.NumRec) Or (nRightRec < 0) Or (nRightRec >= moDP.NumRec) Then
                Exit Function
            Else

                For i = 0 To mnNumMethods - 1

                    ' In all-methods mode every method is tested in order; otherwise only mnMethod
                    ' is tested.
                    If (i = mnMethod) Or (mnMethod = mnNumMethods) Then
                        ' The method index is passed as the single calculation parameter,
                        ' selecting that method's equity series.
                        oEquityBal = moDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationEquityCurve, enuTerm.enuTermNone, New Single() {i})

                        afEquityData = oEquityBal.ArraySingleData(1)
                        ' A method whose series is too short for either record is skipped rather
                        ' than indexed past its end.
                        If (nLeftRec >= afEquityData.Length) Or (nRightRec >= afEquityData.Length) Then
                            Continue For

                        Else

                            fLeft_Y = moPicture.YUserToDev(afEquityData(nLeftRec), nScale)
                            fRight_Y = moPicture.YUserToDev(afEquityData(nRightRec), nScale)

                            ' The click must fall within 5 device units of the span between the
                            ' two points. For example, with points at device Y 100 and 120, any fY
                            ' strictly between 95 and 125 hits.
                            If fY < (Math.Max(fLeft_Y, fRight_Y) + 5) AndAlso fY > (Math.Min(fLeft_Y, fRight_Y) - 5) Then
                                DoSelection = i
                                Exit For

                            End If

                        End If

                    End If

                Next i
            End If
        End If
    End Function
    ''' <summary>
    ''' Shows the settings form modally and returns whether the user changed anything; the result is
    ''' read before the form is disposed.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean  'IOTGraph
        Dim NativeExceptionInfo As String = String.Empty
        Try

            Dim oForm As frmTrendLineSet
            Dim bReturn As Boolean

            oForm = New frmTrendLineSet
            oForm.Initialize(Me, moPicture)

            oForm.Text = TL("Equity Curve Settings")
            oForm.ShowDialog()
            bReturn = oForm.SettingsChanged

            oForm.Dispose()
            DoSettings = bReturn


        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Reports a property by numeric id. In all-methods mode with a curve selected, the style ids
    ''' describe the selected method; otherwise they describe mnMethod. For example, with 3 methods,
    ''' mnMethod 3 and method 1 selected, id 102 returns Color(1).
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object     'IOTGraph
        Dim NativeExceptionInfo As String = String.Empty
        Try

            Dim nMethodID As Integer

            If (mnMethod = mnNumMethods) And (mnSelectedMethod >= 0) Then
                nMethodID = mnSelectedMethod
            Else
                nMethodID = mnMethod
            End If

            ' Id 0 is the method index, ids 100 to 102 are line style, width and colour, the
            ' negative ids report chart-zone, periodicity, compression and exchange settings, and
            ' any other id returns 0.
            Select Case nPropId
                Case 0 : GetProperties = mnMethod
                Case 100 : GetProperties = moSettings.LineStyle(nMethodID)
                Case 101 : GetProperties = moSettings.LineWidth(nMethodID)
                Case 102 : GetProperties = moSettings.Color(nMethodID)
                Case -9999 : GetProperties = moSettings.nChartZone
                Case -9998 : GetProperties = moSettings.nPeriodicity
                Case -9997 : GetProperties = moSettings.nCompression
                Case -9993 : GetProperties = moSettings.sTPExchange
                Case -9992 : GetProperties = False
                Case Else : GetProperties = 0

            End Select

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
        End Try
    End Function
    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object)    'IOTGraph
        ' Properties are read-only here, so any attempt to set one is trapped.
        Call Trap("Overrides Sub SetProperties method not allowed.")
        Exit Sub
    End Sub
    Public Overrides Function GetSettings() As Byte()    'IOTGraph
        Dim NativeExceptionInfo As String = String.Empty
        Try

            ' Pairs with SetSettings; the bytes produced here restore the same settings through
            ' LoadFromBinary.
            GetSettings = moSettings.WriteToBinary()

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
        End Try
    End Function
    Public Overrides Sub SetSettings(ByVal anValue() As Byte)   'IOTGraph
        Dim NativeExceptionInfo As String = String.Empty
        Try

            ' Replaces the stored colours and styles, which the next Draw picks up.
            moSettings.LoadFromBinary(anValue)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Draws in copy-pen mode. In all-methods mode each curve and its caption are drawn, and fOri_X
    ''' is advanced by the returned caption width so the captions sit in a row. For example, widths
    ''' of 80 and 95 put the third caption at the original X plus 175.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)   'IOTGraph
        Dim NativeExceptionInfo As String = String.Empty
        Try
            If (moPicture Is Nothing) Or (moDP Is Nothing) Then
                Exit Sub
            Else
                moPicture.DrawMode = enuPCDDrawMode.enuDrawCopyPen

                If (mnMethod = mnNumMethods) Then
                    Dim i As Integer
                    Dim fEquityCurveWidth As Single

                    'Draw all curves...
                    For i = 0 To mnNumMethods - 1
                        Call DrawCurve(i, True, nStartRec, nEndRec)
                        ' A skipped caption returns the Single default of 0, so it takes up no
                        ' room in the row.
                        fEquityCurveWidth = DrawSingleCaption(i, True, fOri_X, fOri_Y, fWidth, fHeight)
                        fOri_X = fOri_X + fEquityCurveWidth
                    Next i

                Else
                    Call DrawCurve(mnMethod, False, nStartRec, nEndRec)    'If we have only one method selected, then the bSummary parameter is False...
                    Call DrawSingleCaption(mnMethod, False, fOri_X, fOri_Y, fWidth, fHeight)
                End If

            End If
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), NativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NativeExceptionInfo, False)
        End Try
    End Sub
#End Region

#Region "Helper Functions"
    ''' <summary>
    ''' Draws one method's curves. BooleanValue(0) gates all drawing, and BooleanValue(1) picks the
    ''' method's colour or gray. In summary mode, gray curves are left out. The leveraged and
    ''' unleveraged series are drawn against different zone scales, and BooleanValue(2) adds a
    ''' dotted hedge line.
    ''' </summary>
    Private Sub DrawCurve(ByVal nMethod As Integer, ByVal bSummary As Boolean, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim oEquityBal As CCalculationsBase
        oEquityBal = moDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationEquityCurve, enuTerm.enuTermNone, New Single() {nMethod})

        If Not oEquityBal.BooleanValue(0) Then Exit Sub

        Dim nColor As Integer

        If (oEquityBal.BooleanValue(1)) Then
            nColor = moSettings.Color(nMethod)
        Else
            If bSummary Then Exit Sub
            nColor = Color.Gray.ToArgb  'If the equity curve does not depend on parameters, let's draw the unparameterized curves in gray...
        End If
        ' Colour, style and width are set on the picture before the length checks, so an early
        ' exit still leaves them changed.
        moPicture.ForeColor = nColor

        moPicture.LineStyle = moSettings.LineStyle(nMethod)
        moPicture.LineWidth = moSettings.LineWidth(nMethod)

        Dim afEquityData() As Single
        Dim afLeveragedEquityData() As Single
        Dim afLongEquityHedge() As Single
        Dim afTBO() As Single

        afEquityData = oEquityBal.ArraySingleData(1)
        afLeveragedEquityData = oEquityBal.ArraySingleData(2)
        afLongEquityHedge = oEquityBal.ArraySingleData(3)

        ' All three series must hold exactly one value per record; otherwise nothing is drawn for
        ' this method.
        If (afEquityData Is Nothing) OrElse (afEquityData.Length <> moDP.NumRec) OrElse (afLeveragedEquityData.Length <> moDP.NumRec) Then
            Exit Sub

        ElseIf (afLongEquityHedge.Length <> moDP.NumRec) Then
            Exit Sub

        End If

        ' Copies the first NumRec bar offsets so the X array has the same length as each Y series
        ' passed to PolyLine.
        ReDim afTBO(moDP.NumRec - 1)
        Array.Copy(moDP.ArrTBO, afTBO, moDP.NumRec)

        'Draw the main series...
        moPicture.DrawScale = moPicture.GetScale(enuPCDChartZone.enuChartZoneVolumePlot) 'First, we draw the leveraged equity curve...
        ' The same X array serves both curves, but the leveraged one is scaled by the volume zone,
        ' so its vertical range is independent of the unleveraged curve's.
        moPicture.PolyLine(afTBO, afLeveragedEquityData, afLeveragedEquityData.Length, nColor)
        moPicture.DrawScale = moPicture.GetScale(enuPCDChartZone.enuChartZonePricePlot) 'Then, we draw the unleveraged equity curve...
        moPicture.PolyLine(afTBO, afEquityData, afEquityData.Length, nColor)

        'Draw the hedge...
        If (oEquityBal.BooleanValue(2)) Then
            moPicture.LineStyle = enuLineStyle.enuLineStyleDot
            moPicture.PolyLine(afTBO, afLongEquityHedge, afLongEquityHedge.Length, nColor)
            ' Restores the method's configured style after the dotted hedge, so later drawing is
            ' not left dotted.
            moPicture.LineStyle = moSettings.LineStyle(nMethod)
        End If

        ' Selection boxes are placed only on the unleveraged series, and only for the selected
        ' method.
        If mbSelected And (nMethod = mnSelectedMethod) Then Call DrawSelection(nStartRec, nEndRec, afEquityData, afTBO)
    End Sub
    ''' <summary>
    ''' Writes one method's caption in the price zone and returns its text width plus 15, which Draw
    ''' uses to place the next caption. It returns 0 when the calculation is off, or in summary mode
    ''' for gray curves, matching what DrawCurve skips.
    ''' </summary>
    Private Function DrawSingleCaption(ByVal nMethod As Integer, ByVal bSummary As Boolean, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Single
        Dim oEquityBal As CCalculationsBase
        oEquityBal = moDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationEquityCurve, enuTerm.enuTermNone, New Single() {nMethod})

        If Not oEquityBal.BooleanValue(0) Then
            Exit Function

        ElseIf bSummary And Not oEquityBal.BooleanValue(1) Then
            Exit Function

        End If

        Dim sTitle As String
        Dim oFont As stdole.IFontDisp
        Dim fPenY As Single
        Dim fPenX As Single
        Dim fWidth_U As Single

        moPicture.DrawScale = moPicture.GetScale(enuPCDChartZone.enuChartZonePricePlot) 'Draw in the top chart zone...

        sTitle = oEquityBal.StringValue(0)
        ' The caption notes the hedge whenever DrawCurve would draw the dotted hedge line.
        If oEquityBal.BooleanValue(2) Then sTitle = sTitle & " w/ Hedge Level"

        oFont = moPicture.GetGraphFont

        ' The text starts 5 device units below the origin, converted to user units for the Text
        ' call.
        fPenY = moPicture.YDevToUser(fOri_Y + 5, moPicture.DrawScale)
        fPenX = moPicture.XDevToUser(fOri_X, moPicture.DrawScale)
        fWidth_U = moPicture.TextWidthEx(sTitle, oFont) + 15

        moPicture.Text(sTitle, fPenX, fPenY, fWidth_U, 0, moSettings.Color(nMethod), oFont, enuTextFormat.enuTextFormatLeft)

        ' The font taken from the picture is handed back after use.
        Call moPicture.ResetGraphFont(oFont)
        DrawSingleCaption = fWidth_U
    End Function
    ''' <summary>
    ''' Marks the selected curve with about five evenly spaced boxes. For example, records 0 to 100
    ''' give a step of 20 and boxes at 0, 20, 40, 60, 80 and 100.
    ''' </summary>
    Private Sub DrawSelection(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afEquity() As Single, ByVal afTBO() As Single)
        ' A negative start is clamped to 0 so the loop begins on a real record.
        If (nStartRec < 0) Then nStartRec = 0

        Dim nRecInc As Integer
        Dim i As Integer

        nRecInc = (nEndRec - nStartRec) / 5
        ' A narrow range such as 0 to 2 gives 0.4, which rounds to 0, so the step is forced to 1
        ' to keep the loop moving.
        nRecInc = IIf(nRecInc <= 0, 1, nRecInc)

        For i = nStartRec To nEndRec Step nRecInc
            ' Records past the bar-offset array are skipped; DrawCurve has already made afEquity
            ' the same length as afTBO.
            If (i >= 0) AndAlso (i < afTBO.Length) Then Call DrawSelectionBox(afTBO(i), afEquity(i))
        Next i
    End Sub
    ''' <summary>
    ''' Values beyond plus or minus 1e20 are not boxed. The line style, width and draw mode are
    ''' saved first and restored afterwards, so the caller's curve drawing is unaffected.
    ''' </summary>
    Private Sub DrawSelectionBox(ByVal fUserX As Single, ByVal fUserY As Single)
        If (fUserY < -1.0E+20) Or (fUserY > 1.0E+20) Then Exit Sub

        Dim nPrevMode As enuPCDDrawMode
        Dim nPrevStyle As Short
        Dim nPrevWidth As Short

        Dim nScale As Integer
        Dim fX As Single
        Dim fY As Single

        'Save current settings...
        nPrevMode = moPicture.DrawMode
        nPrevStyle = moPicture.LineStyle
        nPrevWidth = moPicture.LineWidth

        'Set new settings...
        moPicture.LineStyle = enuLineStyle.enuLineStyleSolid
        moPicture.LineWidth = 1
        ' Switches to screen scale because the box corners below are computed in device units.
        moPicture.DrawScale = enuScales.enuScaleScreen

        ' The point is converted with the price-zone scale, the same scale the unleveraged curve
        ' was drawn with.
        nScale = moPicture.GetScale(enuPCDChartZone.enuChartZonePricePlot)
        fX = moPicture.XUserToDev(fUserX, nScale)
        fY = moPicture.YUserToDev(fUserY, nScale)
        ' A box spanning 3 pixels on each side of the point (enuLineFlags.B), coloured from the background
        ' colour.
        moPicture.Line(enuLineFlags.B, fX - 3, fY - 3, fX + 3, fY + 3, 0, HighLightColor(moPicture.BackColor))

        'Reset old settings...
        moPicture.LineStyle = nPrevStyle
        moPicture.LineWidth = nPrevWidth
        moPicture.DrawMode = nPrevMode
    End Sub
#End Region

    ''' <summary>
    ''' Creates the settings object up front so Initialize and the property getters never find it
    ''' missing.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsEquityCurve
    End Sub

End Class
