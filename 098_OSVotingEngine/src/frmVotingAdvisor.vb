' Shows one advisor's text, a long or short rating, a table of trade-plan steps and a table of
' active stops in a dialog that sizes itself to its contents. The constructor fills and wraps the
' advisor labels and sizes the rating panel from the advisor type. It then passes a running
' vertical position into SetTradePlanInfo and on into SetStopInfo, and each returns the y
' coordinate just below what it placed. Both table builders add new Label controls at runtime,
' copying font from lblAdvisor and left edge and size from the designer's column header labels.
' The form height comes from the lower of the stop table and the rating panel.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports MiviVio
Friend Class frmVotingAdvisor
    Inherits EldeLin.frmBase

    Public Sub New(ByVal sCaption As String, ByVal sAdvisor As String, ByVal sAdvisorValues As String, ByVal enuType As Int16, ByVal nRating As Int16, ByVal oEntryOrder As EldeLin.COrderStrategy, ByVal oExitOrder As EldeLin.COrderStrategy, ByVal oDP As EldeLin.CNSDPBase, ByVal sCurrency As String)
		MyBase.New
		'This call is required by the Windows Form Designer.
		InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Text = sCaption

        Me.lblAdvisor.Text = sAdvisor
        Me.lblAdvisorValues.Text = sAdvisorValues

        ' The same rating goes into both labels; the advisor type below decides which one, if any,
        ' stays visible. The Int16 is converted to text implicitly.
        Me.lblLong.Text = nRating
        Me.lblShort.Text = nRating

        ' AdjustLabelHeight keeps the given width and sets only the height, so Top + Height is the
        ' label's bottom edge from here on.
        Call AdjustLabelHeight(Me.lblAdvisor.Width, Me.lblAdvisor)
        Call AdjustLabelHeight(Me.lblAdvisorValues.Width, Me.lblAdvisorValues)

        ' When the wrapped values text is shorter than the picture plus 30 pixels, the label is
        ' narrowed by the picture's width and re-wrapped, which can add lines and make it taller.
        If Me.lblAdvisorValues.Height < (Me.picAdvisor.Height + 30) Then
            Me.lblAdvisorValues.Width = Me.lblAdvisorValues.Width - Me.picAdvisor.Width
            Call AdjustLabelHeight(Me.lblAdvisorValues.Width, Me.lblAdvisorValues)
        End If

        ' The panel is as tall as the picture plus the one visible rating label; any type other
        ' than bullish or bearish gets just the picture's height.
        If enuType = EldeLin.enuAdvisorTypes.ADVISOR_TYPE_BULLISH Then
            Me.lblLong.Visible = True
            Me.lblShort.Visible = False
            Me.pnlAdvisor.Height = Me.picAdvisor.Height + Me.lblLong.Height
        ElseIf enuType = EldeLin.enuAdvisorTypes.ADVISOR_TYPE_BEARISH Then
            Me.lblLong.Visible = False
            Me.lblShort.Visible = True

            Me.pnlAdvisor.Height = Me.picAdvisor.Height + Me.lblShort.Height
        Else
            Me.lblLong.Visible = False
            Me.lblShort.Visible = False

            Me.pnlAdvisor.Height = Me.picAdvisor.Height
        End If

        Dim nNextHeight As Integer
        ' Without an exit order the trade-plan title and column headers are hidden and the stop
        ' section starts directly under the values label.
        If oExitOrder IsNot Nothing Then
            nNextHeight = SetTradePlanInfo(oExitOrder.aoOrderTradePlan, oDP, sCurrency, Me.lblAdvisorValues.Top + Me.lblAdvisorValues.Height)
        Else
            nNextHeight = Me.lblAdvisorValues.Top + Me.lblAdvisorValues.Height
            lblTradePlanInfo.Visible = False
            lblStep.Visible = False
            lblCondition.Visible = False
            lblSecurity.Visible = False
            lblDate.Visible = False
            lblTradeSize.Visible = False
            lblPrice.Visible = False
            lblNet.Visible = False
        End If

        ' The stop table is laid out below wherever the trade plan ended, so this call must come
        ' after the trade-plan layout.
        Dim nStopNextHeight As Integer = SetStopInfo(oEntryOrder, oExitOrder, sCurrency, nNextHeight)

        ' Height is the lower bottom edge plus the OK button, a FixedDialog caption and a 10 pixel
        ' margin. Example: stop bottom 420, panel bottom 300, button 25, caption 30 gives 420 + 25
        ' + 30 + 10 = 485.
        If nStopNextHeight > (Me.pnlAdvisor.Top + Me.pnlAdvisor.Height) Then
            Me.Height = nStopNextHeight + Me.cmdOK.Height + GetCaptionHeight(System.Windows.Forms.FormBorderStyle.FixedDialog) + 10
        Else
            Me.Height = Me.pnlAdvisor.Top + Me.pnlAdvisor.Height + Me.cmdOK.Height + GetCaptionHeight(System.Windows.Forms.FormBorderStyle.FixedDialog) + 10
        End If
	End Sub
    Protected Overloads Overrides Sub TranslateForm()
        cmdOK.Text = TL("&OK")
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim sStackTrace As String = String.Empty
        ' The When filter runs before the stack unwinds, receiving the native exception pointers
        ' and filling sStackTrace, which LogError then appends; if the filter returns False the
        ' Catch is skipped and the exception propagates.
        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try

    End Sub


    ''' <summary>
    ''' Adds one row of labels per plan entry whose condition is not "Next Pivot Point", starting
    ''' below nHeight. Returns the bottom of the net label of the last row added, or 100 when no row
    ''' was added.
    ''' </summary>
    Private Function SetTradePlanInfo(ByVal aoOrderTradePlan() As EldeLin.COrderTradePlan, ByVal oDP As EldeLin.COTDPBase, ByVal sCurrency As String, ByVal nHeight As Integer) As Integer

        Dim nNextHeight As Integer
        Dim oControl As System.Windows.Forms.Label = Nothing
        Dim nStep As Integer
        Dim nTBO As Integer
        Dim sDate As String
        Dim sTradeSize As String

        Dim nPrevControlHeight As Integer
        Dim fNet As Single
        Dim i As Integer
        Dim nRecord As Integer
        Dim nLegId As Integer
        Dim fTradeQuantity()() As Single
        Dim fTemp() As Single

        If aoOrderTradePlan Is Nothing Then
            Me.lblTradePlanInfo.Visible = False
            Me.lblStep.Visible = False
            Me.lblSecurity.Visible = False
            Me.lblCondition.Visible = False
            Me.lblDate.Visible = False
            Me.lblTradeSize.Visible = False
            Me.lblPrice.Visible = False
            Me.lblNet.Visible = False
            Return nHeight
        Else
            ' One header-row-high gap is left above the title; the title goes next and all column
            ' headers share the following Top.
            nPrevControlHeight = Me.lblStep.Height
            nHeight = nHeight + nPrevControlHeight

            Me.lblTradePlanInfo.Top = nHeight
            nHeight = nHeight + Me.lblTradePlanInfo.Height
            Me.lblStep.Top = nHeight
            Me.lblCondition.Top = nHeight
            Me.lblSecurity.Top = nHeight
            Me.lblDate.Top = nHeight
            Me.lblTradeSize.Top = nHeight
            Me.lblPrice.Top = nHeight
            Me.lblNet.Top = nHeight

            ' fTradeQuantity is indexed (step)(leg) below, and only its sign is used to choose
            ' between opening and closing wording.
            Call COrders.GetClosableQuantityForEachLegPerStep(aoOrderTradePlan, fTradeQuantity)

            For i = 0 To aoOrderTradePlan.Length - 1
                nLegId = aoOrderTradePlan(i).nLegId
                nStep = aoOrderTradePlan(i).nStep

                ' fTemp grows to cover nLegId while keeping earlier sums; it holds the running
                ' quantity of each leg across entries in array order.
                If fTemp Is Nothing OrElse fTemp.Length <= nLegId Then ReDim Preserve fTemp(nLegId)

                ' Each row moves down by the tallest wrapped label of the previous row (the header
                ' height for the first row), so rows never overlap.
                nHeight = nHeight + nPrevControlHeight

                nRecord = oDP.FindRecordByTBO(aoOrderTradePlan(i).nTBO)
                ' The bar is found by the entry's TBO; intraday periodicities show the short time
                ' after the short date.
                If CPeriod.IsIntradayPeriodicity(oDP.Period.BasePeriodicity) = True Then
                    sDate = Format(oDP.Date(nRecord), "Short Date") & " " & Format(oDP.Date(nRecord), "Short Time")
                Else
                    sDate = Format(oDP.Date(nRecord), "Short Date")
                End If

                ' fNet is a running total of -quantity × price (pair traders also multiply by the
                ' price factor). Example: a buy of 0.5 at 100 gives -50, then a sell of -0.5 at
                ' 110 gives -50 + 55 = 5. It and fTemp accumulate before the pivot-point check, so
                ' skipped entries still count.
                If oDP.IsPairTrader Then
                    fNet = fNet + (-1 * aoOrderTradePlan(i).fQuantity * aoOrderTradePlan(i).fPrice * CSng(aoOrderTradePlan(i).dPriceFactor))
                Else
                    fNet = fNet + (-1 * aoOrderTradePlan(i).fQuantity * aoOrderTradePlan(i).fPrice)
                End If

                fTemp(nLegId) += aoOrderTradePlan(i).fQuantity

                ' The condition compare ignores case. Positive quantities read Buy only when both
                ' the closable quantity for this step and leg and the running leg total are
                ' positive, otherwise Cover; negative quantities read Short only when both are
                ' negative, otherwise Sell. Example: a leg at -0.5 receiving +0.5 totals 0, so it
                ' reads Cover 50.
                If String.Compare(aoOrderTradePlan(i).sCondition, "Next Pivot Point", True) <> 0 Then
                    If aoOrderTradePlan(i).fQuantity > 0 Then
                        If fTradeQuantity(nStep)(nLegId) > 0 AndAlso fTemp(nLegId) > 0 Then
                            ' The quantity is shown as a percentage of its absolute value, rounded
                            ' to 2 decimals: -0.125 becomes 12.5.
                            sTradeSize = TL("Buy %1%", Math.Round(System.Math.Abs(aoOrderTradePlan(i).fQuantity) * 100, 2))
                        Else
                            sTradeSize = TL("Cover %1%", Math.Round(System.Math.Abs(aoOrderTradePlan(i).fQuantity) * 100, 2))
                        End If
                    Else
                        If fTradeQuantity(nStep)(nLegId) < 0 AndAlso fTemp(nLegId) < 0 Then
                            sTradeSize = TL("Short %1%", Math.Round(System.Math.Abs(aoOrderTradePlan(i).fQuantity) * 100, 2))
                        Else
                            sTradeSize = TL("Sell %1%", Math.Round(System.Math.Abs(aoOrderTradePlan(i).fQuantity) * 100, 2))
                        End If
                    End If

                    ' Set step for output
                    oControl = New System.Windows.Forms.Label
                    oControl.Font = Me.lblAdvisor.Font
                    oControl.Left = Me.lblStep.Left
                    oControl.Top = nHeight
                    oControl.Size = Me.lblStep.Size
                    ' Steps are zero-based in the plan and shown starting at 1.
                    oControl.Text = (nStep + 1).ToString
                    Me.Controls.Add(oControl)

                    ' Set condition/modifiers for output
                    oControl = New System.Windows.Forms.Label
                    oControl.Font = Me.lblAdvisor.Font
                    oControl.Left = Me.lblCondition.Left
                    oControl.Top = nHeight
                    oControl.Size = Me.lblCondition.Size
                    oControl.Text = aoOrderTradePlan(i).sCondition
                    ' Height grows by one line for each whole label width the text overflows.
                    ' Example: width 80 and preferred width 170 give 170 \ 80 = 2, so the height
                    ' is tripled.
                    oControl.Height = oControl.Height * (1 + oControl.PreferredWidth \ oControl.Width)
                    Me.Controls.Add(oControl)
                    ' The condition label resets the row height; the security and date labels can
                    ' only raise it, so the next row starts below the tallest of the three.
                    nPrevControlHeight = oControl.Height

                    ' Set security for output
                    oControl = New System.Windows.Forms.Label
                    oControl.Font = Me.lblAdvisor.Font
                    oControl.Left = Me.lblSecurity.Left
                    oControl.Top = nHeight
                    oControl.Size = Me.lblSecurity.Size
                    If aoOrderTradePlan(i).bMainSymbol Then
                        oControl.Text = aoOrderTradePlan(i).sSymbol
                    Else
                        ' Entries not on the main symbol show the short option description of the
                        ' traded symbol instead.
                        oControl.Text = OptionContractDescriptionShort(aoOrderTradePlan(i).oTradeOnSymbolX.sSymbol, False, False)
                    End If
                    oControl.Height = oControl.Height * (1 + oControl.PreferredWidth \ oControl.Width)
                    Me.Controls.Add(oControl)
                    If oControl.Height > nPrevControlHeight Then nPrevControlHeight = oControl.Height


                    ' Set Date for output
                    oControl = New System.Windows.Forms.Label
                    oControl.Font = Me.lblAdvisor.Font
                    oControl.Left = Me.lblDate.Left
                    oControl.Top = nHeight
                    oControl.Size = Me.lblDate.Size
                    oControl.Text = sDate
                    oControl.Height = oControl.Height * (1 + oControl.PreferredWidth \ oControl.Width)
                    Me.Controls.Add(oControl)
                    If oControl.Height > nPrevControlHeight Then nPrevControlHeight = oControl.Height

                    ' Set TradeSize for output
                    oControl = New System.Windows.Forms.Label
                    oControl.Font = Me.lblAdvisor.Font
                    oControl.Left = Me.lblTradeSize.Left
                    oControl.Top = nHeight
                    oControl.Size = Me.lblTradeSize.Size
                    oControl.Text = sTradeSize
                    Me.Controls.Add(oControl)

                    ' Set price for output
                    oControl = New System.Windows.Forms.Label
                    oControl.Font = Me.lblAdvisor.Font
                    oControl.Left = Me.lblPrice.Left
                    oControl.Top = nHeight
                    oControl.Size = Me.lblPrice.Size
                    ' Ticket (forex) symbols show 5 decimals and all others show 2. The net column below
                    ' follows the same rule.
                    If aoOrderTradePlan(i).nSymbolType = enuSymbolType.enuSymbolTypeForex Then
                        oControl.Text = sCurrency & Math.Round(aoOrderTradePlan(i).fPrice, 5).ToString
                    Else
                        oControl.Text = sCurrency & Math.Round(aoOrderTradePlan(i).fPrice, 2).ToString
                    End If
                    Me.Controls.Add(oControl)

                    ' Set net for output
                    oControl = New System.Windows.Forms.Label
                    oControl.Font = Me.lblAdvisor.Font
                    oControl.Left = Me.lblNet.Left
                    oControl.Top = nHeight
                    oControl.Size = Me.lblNet.Size
                    If aoOrderTradePlan(i).nSymbolType = enuSymbolType.enuSymbolTypeForex Then
                        ' The net shown is cumulative up to and including this entry.
                        oControl.Text = sCurrency & Math.Round(fNet, 5).ToString
                    Else
                        oControl.Text = sCurrency & Math.Round(fNet, 2).ToString
                    End If
                    Me.Controls.Add(oControl)
                End If
            Next i

            ' oControl is still Nothing when the plan is empty or every entry was a pivot-point
            ' condition, and then the fixed value 100 is returned instead of nHeight.
            If oControl Is Nothing Then
                nNextHeight = 100
            Else
                nNextHeight = oControl.Top + oControl.Height
            End If

            Return nNextHeight
        End If

    End Function

    ''' <summary>
    ''' Lists the active stops of one order and returns the y coordinate below the last row, or
    ''' nHeight unchanged when nothing is shown. The entry order is used when both exist and its
    ''' signal entry and exit records are each at least the exit order's; otherwise the exit order.
    ''' Example: entry (10, 15) against exit (8, 15) picks entry; entry (10, 12) against exit (8,
    ''' 15) picks exit.
    ''' </summary>
    Private Function SetStopInfo(ByVal oEntryOrder As COrderStrategy, ByVal oExitOrder As COrderStrategy, ByVal sCurrency As String, ByVal nHeight As Integer) As Integer

        Dim oStopOrder As EldeLin.COrderStrategy
        If oEntryOrder IsNot Nothing Then
            If oExitOrder IsNot Nothing Then
                If (oEntryOrder.nSigEntryRec >= oExitOrder.nSigEntryRec And oEntryOrder.nSigExitRec >= oExitOrder.nSigExitRec) Then
                    oStopOrder = oEntryOrder
                Else
                    oStopOrder = oExitOrder
                End If
            Else
                oStopOrder = oEntryOrder
            End If
        Else
            oStopOrder = oExitOrder
        End If

        ' Make sure there are active stops, otherwise do not list them
        Dim i As Integer
        Dim oControl As System.Windows.Forms.Label
        Dim bStopActive As Boolean

        If oStopOrder.asStops Is Nothing OrElse oStopOrder.asStops.Length <= 0 Then
            Me.lblStopInfo.Visible = False
            Me.lblStop.Visible = False
            Me.lblStopLevel.Visible = False
            Return nHeight
        Else
            ' Check whether any stop is active
            For i = 0 To oStopOrder.abStopActive.Length - 1
                bStopActive = bStopActive Or oStopOrder.abStopActive(i)
            Next i

            If bStopActive = False Then
                Me.lblStopInfo.Visible = False
                Me.lblStop.Visible = False
                Me.lblStopLevel.Visible = False
                Return nHeight
            Else
                Dim nPrevControlHeight As Integer

                ' Every step down uses lblStop's height: the gap, the title, the headers and each
                ' stop row.
                nPrevControlHeight = Me.lblStop.Height
                nHeight = nHeight + nPrevControlHeight

                Me.lblStopInfo.Top = nHeight

                nHeight = nHeight + nPrevControlHeight
                Me.lblStop.Top = nHeight
                Me.lblStopLevel.Top = nHeight
                For i = 0 To oStopOrder.asStops.Length - 1
                    If oStopOrder.abStopActive(i) = True Then
                        nHeight = nHeight + nPrevControlHeight

                        ' Set stop title for output
                        oControl = New System.Windows.Forms.Label
                        oControl.Font = Me.lblAdvisor.Font
                        oControl.Left = Me.lblStop.Left
                        oControl.Top = nHeight
                        oControl.Size = Me.lblStop.Size
                        oControl.Text = oStopOrder.asStops(i)
                        Me.Controls.Add(oControl)

                        ' Set stop price for output
                        oControl = New System.Windows.Forms.Label
                        oControl.Font = Me.lblAdvisor.Font
                        oControl.Left = Me.lblStopLevel.Left
                        oControl.Top = nHeight
                        oControl.Size = Me.lblStopLevel.Size
                        ' A level of 0 is shown as N/A; other levels get the currency prefix and
                        ' are printed without rounding.
                        If oStopOrder.afStopLevels(i) <> 0 Then
                            oControl.Text = sCurrency & oStopOrder.afStopLevels(i).ToString
                        Else
                            oControl.Text = TL("N/A")
                        End If
                        Me.Controls.Add(oControl)
                    End If
                Next i

                ' The last row's top plus one row height gives the bottom edge that the form
                ' height is computed from.
                Return nHeight + nPrevControlHeight
            End If
        End If

    End Function


    ''' <summary>
    ''' Simulates word wrap to set a label's height. It splits the text at spaces and CRLFs,
    ''' measures the pending line with the form's Graphics against fAreaWidth and counts lines; the
    ''' height is the line count times the height of a sample string. newLines collects line texts,
    ''' but only lineNumber affects the result.
    ''' </summary>
    Private Sub AdjustLabelHeight(ByVal fAreaWidth As Single, ByVal oLabel As Label)

        Dim graphicsSurface As Graphics = CreateGraphics()
        Dim realWidth As SizeF
        Dim fullString As String = oLabel.Text
        Dim tempString As String = ""
        Dim nextWord As String = ""
        Dim newWord As String = ""
        Dim lineNumber As Integer = 1
        Dim numberOfSpaces As Integer = 0
        Dim numberOfNewlineChars As Integer = 0
        Dim newLines(0) As String

        ' Empty text gives a zero-height label, and the graphics surface is disposed before the
        ' early exit.
        If Len(oLabel.Text) = 0 Then
            oLabel.Height = 0
            graphicsSurface.Dispose()
            Exit Sub
        End If

        ' Only the Height of this sample measurement is used, as the height of one line.
        realWidth = graphicsSurface.MeasureString("TEST STRING", oLabel.Font)

        While fullString <> ""
            nextWord = ""
            numberOfSpaces = InStr(fullString, " ")
            numberOfNewlineChars = InStr(fullString, vbCrLf)

            ' InStr is 1-based and returns 0 when absent, so this takes whichever separator comes
            ' first; a word carries its trailing space.
            If numberOfSpaces <> 0 And (numberOfSpaces < numberOfNewlineChars Or numberOfNewlineChars = 0) Then
                nextWord = Mid(fullString, 1, numberOfSpaces)
                fullString = Mid(fullString, numberOfSpaces + 1)
            ElseIf numberOfNewlineChars <> 0 And (numberOfNewlineChars < numberOfSpaces Or numberOfSpaces = 0) Then
                lineNumber += 1
                ReDim Preserve newLines(newLines.GetLength(0))
                newLines(newLines.GetLength(0) - 1) = tempString
                If graphicsSurface.MeasureString(tempString & Mid(fullString, 1, numberOfNewlineChars - 1), oLabel.Font).Width > fAreaWidth Then
                    lineNumber += 1
                End If
                tempString = ""
                nextWord = ""
                fullString = Mid(fullString, numberOfNewlineChars + 2)
            Else
                nextWord = fullString
                fullString = ""
            End If

            If graphicsSurface.MeasureString(RTrim(tempString & nextWord), oLabel.Font).Width <= fAreaWidth Then
                tempString = tempString & nextWord
            Else
                ' A word too wide on its own is broken character by character: each time the piece
                ' overflows, all but its last character forms a line and a new piece starts from
                ' that character. The final piece becomes the pending line.
                If graphicsSurface.MeasureString(RTrim(nextWord), oLabel.Font).Width > fAreaWidth Then
                    newWord = ""
                    For i As Integer = 0 To nextWord.Length - 1
                        newWord = newWord & nextWord(i)
                        If graphicsSurface.MeasureString(RTrim(newWord), oLabel.Font).Width > fAreaWidth Then
                            ReDim Preserve newLines(newLines.GetLength(0))
                            newLines(newLines.GetLength(0) - 1) = Mid(newWord, 1, Len(newWord) - 1)

                            lineNumber += 1

                            newWord = nextWord(i)
                        End If
                    Next
                    tempString = newWord
                Else
                    ReDim Preserve newLines(newLines.GetLength(0))
                    newLines(newLines.GetLength(0) - 1) = tempString
                    lineNumber += 1
                    tempString = nextWord
                End If
            End If
        End While
        ' The Single product is converted to the integer Height on assignment, with rounding.
        oLabel.Height = lineNumber * realWidth.Height
        graphicsSurface.Dispose()


    End Sub
End Class
