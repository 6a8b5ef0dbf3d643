#Region "Imports"
Imports System
Imports System.Math
Imports EldeLin
#End Region
Module modGeneral
#Region "Property definitions"
    ''' <summary>
    ''' Matches the default and minimum of the Top Based Box Confirms parameter.
    ''' </summary>
    Public Const CONFIRM_DEFAULT As Short = 3

#End Region
#Region "Constants"
    Public Const DARKGREY As Integer = &H808080, DARKRED As Integer = &HFF&, BRIGHTRED As Integer = &H80FF&, BRIGHTPURPLE As Integer = &HFF60E0
    Public Const GREEN As Integer = &HC000&

    ' Constants for finding the Recent Lowest Low, and Highest High
    Public Const WHITE As Integer = &HFFFFFF
    Public Const BLACK As Integer = &H0&
    ''' <summary>
    ''' The most negative finite Single, equal to Single.MinValue.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -3.4028235E+38
#End Region
#Region "Classic Darvas function"
    ''' <summary>
    ''' Classic box. It returns True and fills the arrays, indexed by absolute record, only when
    ''' lStartRec &gt;= 0 and lNumRec &gt; 0. Otherwise it returns False and leaves the arrays
    ''' untouched.
    ''' </summary>
    Public Function indDarvas(ByVal oDP As INSDP, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bUseCloseTops As Boolean, _
                              ByVal bUseCloseBottoms As Boolean, ByVal nNeededConfirms As Short, _
                              ByRef afTop() As Single, ByRef afBottom() As Single, ByRef anTopIndexes() As Integer, _
                              ByRef abCompleteBox() As Boolean) As Boolean
        Dim bBreakOutTop As Boolean, bFoundTop As Boolean, lLastTopIndex As Integer
        Dim fLTop As Single, fLBottom As Single

        If lStartRec < 0 Then
        ElseIf lNumRec > 0 Then
            Dim lIndex As Integer, lEndRec As Integer

            lEndRec = lStartRec + lNumRec - 1
            ' Sized from 0 to lEndRec, so entries before lStartRec stay 0 or False, and box edges
            ' read 0 until the first box confirms.
            ReDim afTop(lEndRec), afBottom(lEndRec), anTopIndexes(lEndRec), abCompleteBox(lEndRec)

            fLTop = 0
            fLBottom = 0
            For lIndex = lStartRec To lEndRec
                anTopIndexes(lIndex) = lLastTopIndex

                ' Breakout tests run only while a confirmed box is active, with bBreakOutTop
                ' False. Equal prices never break out. The first bar always enters here to start a
                ' search.
                If (Not bBreakOutTop AndAlso _
                    ((bUseCloseTops AndAlso (oDP.Close(lIndex) > fLTop)) OrElse _
                     (Not bUseCloseTops AndAlso (oDP.High(lIndex) > fLTop)) OrElse _
                     (bUseCloseBottoms AndAlso (oDP.Close(lIndex) < fLBottom)) OrElse _
                     (Not bUseCloseBottoms AndAlso (oDP.Low(lIndex) < fLBottom)))) OrElse _
                   (lIndex = lStartRec) Then

                    ' Breakout of box
                    If lIndex <> lStartRec Then abCompleteBox(lIndex) = True

                    ' Adding a new box here.
                    If lIndex <> lEndRec Then
                        ' Restarts the search with this bar's high as the candidate top. On the
                        ' last bar no search is started.
                        Call BullBoxOffTops(oDP, True, lIndex, nNeededConfirms, fLTop, fLBottom, lLastTopIndex)
                    End If
                    ' While this is True, the previous box values are kept and reported until a
                    ' new box confirms.
                    bBreakOutTop = True
                Else
                    ' After confirmation BullBoxOffTops returns True on every bar, which keeps the
                    ' box active until a breakout.
                    bFoundTop = BullBoxOffTops(oDP, False, lIndex, nNeededConfirms, fLTop, fLBottom, lLastTopIndex)
                    If bFoundTop Then
                        If lIndex = lEndRec Then abCompleteBox(lIndex) = True
                        bBreakOutTop = False
                    Else
                        If lIndex = lEndRec Then
                            anTopIndexes(lIndex) = lLastTopIndex
                        End If
                    End If ' a new box is starting here
                End If ' breakout or first bar

                ' The breakout bar still carries the box it broke. A new box shows from the bar it
                ' confirms on.
                afTop(lIndex) = fLTop
                afBottom(lIndex) = fLBottom
            Next ' Cycle through data
            indDarvas = True
        End If
    End Function
    ''' <summary>
    ''' Alternates top-based and bottom-based searches, starting with tops. A breakout up runs a top
    ''' search next, and a breakout down runs a bottom search.
    ''' </summary>
    Public Function indDarvasDalriza(ByVal oDP As INSDP, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bUseCloseTop As Boolean, _
                                     ByVal bUseCloseBottom As Boolean, ByVal nConfirmsTop As Short, ByVal nConfirmsBottom As Short, _
                                     ByRef afTop() As Single, ByRef afBottom() As Single, ByRef anTopIndexes() As Integer, _
                                     ByRef anBottomIndexes() As Integer, ByRef abCompleteTopBox() As Boolean, _
                                     ByRef abCompleteBottomBox() As Boolean) As Boolean
        Dim bBreakOutTop As Boolean, lEndRec As Integer

        If lStartRec < 0 Then
        ElseIf lNumRec > 0 Then
            lEndRec = lStartRec + lNumRec - 1
            ReDim afTop(lEndRec), afBottom(lEndRec), anTopIndexes(lEndRec), anBottomIndexes(lEndRec), abCompleteTopBox(lEndRec), abCompleteBottomBox(lEndRec)

            Dim lIndex As Integer
            lIndex = lStartRec
            bBreakOutTop = True
            ' Each search begins with a reset call that returns False, so the returned index is
            ' always past lIndex and the loop advances.
            While lIndex < lEndRec
                If bBreakOutTop Then
                    lIndex = GetBoxOffTops(oDP, lIndex, lEndRec, bUseCloseTop, nConfirmsTop, afTop, afBottom, anTopIndexes, abCompleteTopBox, bBreakOutTop)
                Else
                    lIndex = GetBoxOffBottoms(oDP, lIndex, lEndRec, bUseCloseBottom, nConfirmsBottom, afTop, afBottom, anBottomIndexes, abCompleteBottomBox, bBreakOutTop)
                End If
            End While

            indDarvasDalriza = True
        End If
    End Function
    ''' <summary>
    ''' lRecsToProcess is the inclusive last index. Returns the breakout bar, where the next search
    ''' restarts, or lRecsToProcess + 1 after a pass with no breakout.
    ''' </summary>
    Private Function GetBoxOffTops(ByVal oDP As INSDP, ByVal lStartRec As Integer, ByVal lRecsToProcess As Integer, ByVal bUseClose As Boolean, _
                                   ByVal nNeededConfirms As Short, ByRef afTop() As Single, ByRef afBottom() As Single, _
                                   ByRef anTopIndexes() As Integer, ByRef abCompleteTopBox() As Boolean, ByRef bBreakOutTop As Boolean) As Integer
        ' Initialize output parameters
        Dim fLTop As Single, fLBottom As Single, lLastTopIndex As Integer
        fLTop = 0
        fLBottom = 0

        ' Process the boxes off of the tops
        Dim lIndex As Integer
        For lIndex = lStartRec To lRecsToProcess
            If BullBoxOffTops(oDP, (lIndex = lStartRec), lIndex, nNeededConfirms, fLTop, fLBottom, lLastTopIndex) Then
                ' If we found a new box, store the values in the arrays
                anTopIndexes(lIndex) = lLastTopIndex
                afTop(lIndex) = fLTop
                afBottom(lIndex) = fLBottom

                ' Check for a break out of the box anywhere but the first bar.
                If (bUseClose AndAlso ((oDP.Close(lIndex) > fLTop) OrElse (oDP.Close(lIndex) < fLBottom))) OrElse _
                    (Not bUseClose AndAlso ((oDP.High(lIndex) > fLTop) OrElse (oDP.Low(lIndex) < fLBottom))) Then
                    abCompleteTopBox(lIndex) = True

                    ' Check for a break out to the top.
                    If ((oDP.Close(lIndex) > fLTop) And bUseClose) Or ((oDP.High(lIndex) > fLTop) And Not bUseClose) Then
                        bBreakOutTop = True
                    End If
                    ' When a bar breaks both sides, this test runs last, so the downward break
                    ' wins.
                    If ((oDP.Close(lIndex) < fLBottom) And bUseClose) Or ((oDP.Low(lIndex) < fLBottom) And Not bUseClose) Then
                        bBreakOutTop = False
                    End If

                    Exit For
                ElseIf lIndex = lRecsToProcess Then
                    ' Mark last bar in a box as cmplete if we are at the end of the data set.
                    abCompleteTopBox(lIndex) = True
                End If
            ElseIf lIndex = lRecsToProcess Then
                ' No new box was created here, but we are at the last bar.
                anTopIndexes(lIndex) = lLastTopIndex
                ' A confirmed box returns True on every later bar, so reaching here means none was
                ' confirmed in this pass and fLTop is still 0.
                afTop(lIndex) = fLTop
            End If
        Next
        GetBoxOffTops = lIndex
    End Function
    Private Function GetBoxOffBottoms(ByVal oDP As INSDP, ByVal lStartRec As Integer, ByVal lRecsToProcess As Integer, ByVal bUseClose As Boolean, _
                                      ByVal nNeededConfirms As Short, ByRef afTop() As Single, ByRef afBottom() As Single, _
                                      ByRef anBottomIndexes() As Integer, ByRef abCompleteBottomBox() As Boolean, ByRef bBreakOutTop As Boolean) As Integer
        ' Initialize output parameters
        Dim fLTop As Single, fLBottom As Single, lLastBottomIndex As Integer

        fLTop = 0
        fLBottom = 0

        ' Process the boxes off of the bottoms
        Dim lIndex As Integer
        For lIndex = lStartRec To lRecsToProcess
            If BullBoxOffBottoms(oDP, (lIndex = lStartRec), lIndex, lRecsToProcess, nNeededConfirms, fLTop, fLBottom, lLastBottomIndex) Then

                ' If we found a new box, store the values in the arrays
                anBottomIndexes(lIndex) = lLastBottomIndex
                afTop(lIndex) = fLTop
                afBottom(lIndex) = fLBottom

                ' Check for a break out of the box anywhere but the first bar.
                If (bUseClose AndAlso ((oDP.Close(lIndex) > fLTop) OrElse (oDP.Close(lIndex) < fLBottom))) OrElse _
                    (Not bUseClose AndAlso ((oDP.High(lIndex) > fLTop) OrElse (oDP.Low(lIndex) < fLBottom))) Then
                    abCompleteBottomBox(lIndex) = True

                    ' Check for a break out to the top.
                    If ((oDP.Close(lIndex) > fLTop) And bUseClose) Or ((oDP.High(lIndex) > fLTop) And Not bUseClose) Then
                        bBreakOutTop = True
                    End If
                    If ((oDP.Close(lIndex) < fLBottom) And bUseClose) Or ((oDP.Low(lIndex) < fLBottom) And Not bUseClose) Then
                        bBreakOutTop = False
                    End If

                    Exit For
                ElseIf lIndex = lRecsToProcess Then
                    ' Mark last bar in a box as cmplete if we are at the end of the data set.
                    abCompleteBottomBox(lIndex) = True
                End If
            ElseIf lIndex = lRecsToProcess Then
                ' No new box was created here, but we are at the last bar.
                anBottomIndexes(lIndex) = lLastBottomIndex
                ' fLBottom here is the candidate bottom that BullBoxOffBottoms sets on the last
                ' bar.
                afBottom(lIndex) = fLBottom
            End If
        Next
        GetBoxOffBottoms = lIndex
    End Function

#End Region

#Region "Dalriza Boxes: Functions for processing bull boxes off the bottom and tops of the store"
    ''' <summary>
    ''' State machine fed one bar per call. Example with 3 confirms: after the top bar come two
    ''' lower highs, and the second one's low becomes the candidate bottom. Then a higher low
    ''' follows, and one more inside bar confirms the box on the fifth bar.
    ''' </summary>
    Private Function BullBoxOffTops(ByVal oDP As INSDP, ByVal bReset As Boolean, ByVal lIndex As Integer, ByVal nNeededConfirms As Short,
                                    ByRef fLTop As Single, ByRef fLBottom As Single, ByRef nLastTopIndex As Integer) As Boolean
        ' Static state persists between calls and is shared by every caller, indDarvas and
        ' GetBoxOffTops alike. Each run must begin with bReset True, and runs must not interleave.
        Static sStatus As Short, sConfirmation As Short
        Static fTop As Single, fBottom As Single

        If bReset Then sStatus = 0

        Select Case sStatus
            Case 0 ' Get top for comparison
                fTop = oDP.High(lIndex)
                sStatus = 1
            Case 1 ' Check for higher confirming high
                ' Strict comparison: an equal high replaces the candidate top and keeps the search
                ' in state 1.
                If fTop > oDP.High(lIndex) Then
                    ' We did not confirm the top, it was possibly a temporary high on a previous uptrend.
                    sStatus = 2
                Else
                    ' Continueing to look for a higher top
                    fTop = oDP.High(lIndex)
                End If
            Case 2 ' Found a top, waiting for the price to start moving up again
                If fTop > oDP.High(lIndex) Then
                    ' Found our confirming low, lets look for confirm highs now
                    sStatus = 3
                    sConfirmation = 1
                    fBottom = oDP.Low(lIndex)
                Else
                    ' Continue to wait for the rise in price to start up a new uptrend
                    fTop = oDP.High(lIndex)
                    sStatus = 1
                End If
            Case 3 ' Prices off the low. We found a confirming low
                If fTop > oDP.High(lIndex) Then
                    ' Check for a new confirm low to occur
                    If fBottom < oDP.Low(lIndex) Then
                        ' We found a new confirm low, begin to check for a new confirm high now.
                        sConfirmation = 2
                        sStatus = 4
                    Else
                        ' The new low was not higher than our confirming low, search for a higher one.
                        fBottom = oDP.Low(lIndex)
                    End If
                Else
                    ' We did not confirm the low, it was possibly a temporary low on a previous downtrend.
                    fTop = oDP.High(lIndex)
                    sStatus = 1
                End If
            Case 4
                ' Check for a new confirm high. Waiting for the second confirmation of a new top
                If fTop > oDP.High(lIndex) Then
                    If fBottom < oDP.Low(lIndex) Then
                        sConfirmation += 1
                        ' The count is 3 after the first increment, so any nNeededConfirms of 3 or
                        ' less confirms on the first such bar.
                        If sConfirmation >= nNeededConfirms Then
                            ' Check for a new confirm low to occur, We found our number of confirmations.
                            sStatus = 5
                            fLTop = fTop
                            fLBottom = fBottom
                            Return True
                        Else
                            ' Not enough confirmations to start a breakout.
                        End If
                    Else
                        ' We did not confirm the low, revert to the status for confirming a new low.
                        sStatus = 3
                        fBottom = oDP.Low(lIndex)
                    End If
                Else
                    ' We did not confirm the low, revert to status of looking for a new top (maybe from a previous downtrend) to restart.
                    fTop = oDP.High(lIndex)
                    sStatus = 1
                End If
            Case 5 ' We hit our number of confirmations already.
                ' Keeps returning True without reading bars until the next reset. fLTop and
                ' fLBottom change only on confirmation.
                Return True
            Case Else
                Debug.Assert(False, "")
        End Select

        ' nLastTopIndex follows the bar whose high set the candidate top. Equal highs move it to
        ' the later bar.
        If sStatus = 1 Then
            nLastTopIndex = lIndex
        End If
    End Function
    ''' <summary>
    ''' Mirror of BullBoxOffTops: a low sets the candidate bottom and two higher lows confirm it.
    ''' The second one's high becomes the candidate top, and then bars with lower highs and higher
    ''' lows are counted. The same Static-state rules apply.
    ''' </summary>
    Private Function BullBoxOffBottoms(ByVal oDP As INSDP, ByVal bReset As Boolean, ByVal lIndex As Integer, ByVal lRecsToProcess As Integer,
                                       ByVal nNeededConfirms As Short, ByRef fLTop As Single, ByRef fLBottom As Single, ByRef nLastBottomIndex As Integer) As Boolean
        Static sStatus As Short, sConfirmation As Short
        Static fTop As Single, fBottom As Single

        If bReset Then sStatus = 0

        Select Case sStatus
            Case 0 ' Get bottom for comparison
                fBottom = oDP.Low(lIndex)
                sStatus = 1
            Case 1 ' Check for lower confirming low
                If fBottom < oDP.Low(lIndex) Then
                    ' We did not confirm the low, it was possibly a temporary low on a previous downtrend.
                    sStatus = 2
                Else
                    ' Continueing to look for a higher low
                    fBottom = oDP.Low(lIndex)
                End If
            Case 2 ' Found a bottom, waiting for the price to start moving down again
                If fBottom < oDP.Low(lIndex) Then
                    ' Found our confirming high, lets look for confirm lows now
                    sStatus = 3
                    sConfirmation = 1
                    fTop = oDP.High(lIndex)
                Else
                    ' Continue to wait for the rise in price to start up a new uptrend
                    fBottom = oDP.Low(lIndex)
                    sStatus = 1
                End If
            Case 3 ' Prices off the high. We found a confirming high
                If fBottom < oDP.Low(lIndex) Then
                    ' Check for a new confirm high to occur
                    If fTop > oDP.High(lIndex) Then
                        ' We found a new confirm high, begin to check for a new confirm low now.
                        sStatus = 4
                        sConfirmation = 2
                    Else
                        ' The new high has not gone lower than our confirming high, search for a lower one.
                        fTop = oDP.High(lIndex)
                    End If
                Else
                    ' We did not confirm the high, it was possibly a temporary high on a previous uptrend.
                    fBottom = oDP.Low(lIndex)
                    sStatus = 1
                End If
            Case 4
                ' Check for a new confirm low. Waiting for the second confirmation of a new bottom
                If fBottom < oDP.Low(lIndex) Then
                    If fTop > oDP.High(lIndex) Then
                        sConfirmation += 1
                        If sConfirmation >= nNeededConfirms Then
                            ' We found our number of confirmations.
                            sStatus = 5
                            fLTop = fTop
                            fLBottom = fBottom
                            BullBoxOffBottoms = True
                            Exit Function
                        Else
                            ' Not enough confirmations to start a breakout.
                        End If
                    Else
                        ' We did not confirm the low, revert to the status for confirming a new low.
                        sStatus = 3
                        fTop = oDP.High(lIndex)
                    End If
                Else
                    ' We did not confirm the high, revert to status of looking for a new bottom (maybe from a previous downtrend) to restart.
                    fBottom = oDP.Low(lIndex)
                    sStatus = 1
                End If
            Case 5 ' We hit our number of confirmations already.
                BullBoxOffBottoms = True
                Exit Function
            Case Else
                Debug.Assert(False, "")
        End Select

        If sStatus = 1 Then
            nLastBottomIndex = lIndex
        End If

        ' Reached on the last bar only when no box is returned, so the caller still gets the
        ' candidate bottom.
        If lIndex = lRecsToProcess Then fLBottom = fBottom
    End Function
#End Region
End Module
