' Runs self-tests of the pipeline that turns user formula snippets into Visual Basic code,
' compiles that code and runs it against price data, adding to two ByRef counters for tests run
' and tests failed. TestVBA is the entry point: it picks one test family by enum value, or every
' family in enum order. The parsing families send each snippet through TestVBAParsingCodeSnippet,
' which rewrites it four ways and hands each form to TestVBAParsingCodeSnippetEx to parse, check
' the line map, and optionally compile and run. The bar-by-bar family fills a small synthetic data
' set through InitTestData, compiles each snippet into a delegate and compares its output, bar by
' bar, with arrays computed directly by the indicator library. The remaining families check that
' building-block text compiles inside the IDE and that every plottable wrapper listed by the
' editor can be created. In every family, bErrorOnFailure decides whether a failed check raises an
' error at once or is only counted.
Option Explicit On
Imports EldeLin
Imports EldeLin.modOTError
Imports OSUtility
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Editor
Imports Editor.TextEditorControl
Imports AlbeRo
Imports AlbeRo.CParser

''' <summary>
''' Exposes the class to COM under a fixed class ID and a fixed interface ID, so TestVBA and the
''' other Public members can be called by COM clients; changing either GUID changes the identity
''' that registered clients bind to.
''' </summary>
<ComClass("817834BB-5168-4D8F-8571-639769D70952", "0AF7B36A-5AB5-4311-801E-627AE5E4F1D9")>
Public Class CTesting

    ''' <summary>
    ''' Name given to the single compiler that TestVBABarByBarCalculations creates once and then
    ''' reuses for every snippet it checks.
    ''' </summary>
    Private Const msNAMESPACE As String = "TestVBABarByBarCalculations"
    Private Const msPROCTEST As String = "Public  Function _TestFunction(ByVal oDP As CNSDPBase) As Single()"

    ''' <summary>
    ''' Selects the test family that TestVBA runs. The values are consecutive from zero:
    ''' ParsingValid 0, ParsingValidLoops 1, ParsingInvalid 2, LineNumber 3, Wrappers 4,
    ''' Intellisense 5, End 6 and All 7. Start is an alias of the first value and BarByBar an alias
    ''' of End, so the range Start To End covers every single family, including the bar-by-bar one,
    ''' while All lies one past that range.
    ''' </summary>
    Public Enum enumTestVBATypes
        EnumTestVBAStart
        EnumTestVBAParsingValid = EnumTestVBAStart
        EnumTestVBAParsingValidLoops
        EnumTestVBAParsingInvalid
        EnumTestVBALineNumber
        EnumTestVBAWrappers
        enumTestVBAIntellisense
        enumTestVBAEnd
        ''' <summary>
        ''' Shares the value 6 with enumTestVBAEnd, which is why the Select Case in TestVBA reaches
        ''' the bar-by-bar test through the enumTestVBAEnd label. A family added after this one has
        ''' to move both aliases, or the All loop will not include it.
        ''' </summary>
        EnumTestVBABarByBar = enumTestVBAEnd
        ''' <summary>
        ''' Must stay outside the Start To End range. If it fell inside, the All loop would call
        ''' TestVBA with All again, and that call would start the same loop again without end.
        ''' </summary>
        EnumTestVBAAll
    End Enum

    ''' <summary>
    ''' Runs one family, or every family for EnumTestVBAAll. The counters are only ever increased,
    ''' never reset, so a caller can total several runs by passing the same variables each time. The
    ''' Try block catches only what FilterNativeException accepts, so other exceptions propagate to
    ''' the caller.
    ''' </summary>
    Public Sub TestVBA(bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer, ByVal nType As enumTestVBATypes)

        ' Filled by FilterNativeException while the exception filter runs, and appended to the
        ' logged stack trace under the native-exception heading.
        Dim sError As String = String.Empty

        Try
            ' Both objects are created by ProgID through COM, so this method needs those
            ' components to be registered. A creation failure throws before any test has run.
            Dim oTesting As IOTTesting = CreateObject("OS.CTesting")
            Dim oDP As COTDPBase = CreateObject("OTVotingEngine.CDP")

            ' Fills oDP with a generated daily data set. Only the three parsing families use it;
            ' TestVBALineNumber and the bar-by-bar test build their own data, and the wrapper and
            ' building-block tests need none.
            oTesting.CreateDataSet(0, oDP, 500, enuPeriodicity.enuPeriodDaily, 1, True)

            ' Every family receives the same counters ByRef, so the counts accumulate across
            ' families and across the recursive calls made for All.
            Select Case nType
                Case enumTestVBATypes.EnumTestVBAParsingValid
                    TestVBAParsingValidCode(oDP, bErrorOnFailure, lNumTests, lNumFailed)
                Case enumTestVBATypes.EnumTestVBAParsingValidLoops
                    TestVBAParsingValidCodeInfiniteLoops(oDP, bErrorOnFailure, lNumTests, lNumFailed)
                Case enumTestVBATypes.EnumTestVBAParsingInvalid
                    TestVBAParsingInvalidCode(oDP, bErrorOnFailure, lNumTests, lNumFailed)
                ' enumTestVBAEnd and EnumTestVBABarByBar hold the same value, so this label is the
                ' one that selects the bar-by-bar calculation test.
                Case enumTestVBATypes.enumTestVBAEnd
                    TestVBABarByBarCalculations(bErrorOnFailure, lNumTests, lNumFailed)
                Case enumTestVBATypes.EnumTestVBALineNumber
                    TestVBALineNumber(bErrorOnFailure, lNumTests, lNumFailed)
                Case enumTestVBATypes.EnumTestVBAWrappers
                    TestVBAWrappers(bErrorOnFailure, lNumTests, lNumFailed)
                Case enumTestVBATypes.enumTestVBAIntellisense
                    TestVBAIntellisense(bErrorOnFailure, lNumTests, lNumFailed)
                ' nType is reused as the loop variable; because it is passed ByVal, the caller's
                ' value is not changed. Each pass re-enters TestVBA, so every family gets a
                ' freshly created COM data set. Values 0 through 6 run in enum order, so the
                ' bar-by-bar test comes last.
                Case enumTestVBATypes.EnumTestVBAAll
                    For nType = enumTestVBATypes.EnumTestVBAStart To enumTestVBATypes.enumTestVBAEnd
                        TestVBA(bErrorOnFailure, lNumTests, lNumFailed, nType)
                    Next
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            ' The When filter is evaluated before the stack unwinds, which is when
            ' Marshal.GetExceptionPointers still describes the faulting context. If
            ' FilterNativeException returns False, this handler does not catch the exception and
            ' it propagates unchanged. Err.Number and Err.Description are passed along with the
            ' managed stack trace and the native details gathered in sError.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

#Region "TestVBAParsing"
    ''' <summary>
    ''' Feeds a long list of snippets that the parser must accept, compile and run on oDP. The list
    ''' covers hex and octal literals; bracketed bar offsets on prices, variables and function
    ''' results; nested IIF and indicator calls; every For, While, Do and Select Case form;
    ''' single-line and block If with ElseIf and Else; colon-separated statements; line
    ''' continuations followed by spaces or tabs; comments; the #Param, #Indicator, #System, #Stop,
    ''' #Description and #ShortName directives; Signal assignments; and plot and debug calls. A
    ''' snippet added here must also survive the three rewrites that TestVBAParsingCodeSnippet
    ''' applies.
    ''' </summary>
    Private Shared Sub TestVBAParsingValidCode(ByVal oDP As COTDPBase, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
        'Test a number of vba snippets that should be valid and parsable
        Dim saCodeSnippet() As String = {"dim f as single" & vbCrLf _
                                          & "DEBUGMSG(""TEST"" & H)" & vbCrLf _
                                          & "f = &H30" & vbCrLf _
                                          & "f = &HC" & vbCrLf _
                                          & "f = &HFFFFFF" & vbCrLf _
                                          & "f = &O30", "Dim fSum As Single" & vbCrLf _
                                          & "fSum = fSum[1] + C + IIF(Bar>5, -C[5], 0)", _
                                          "Dim f, g, As Single" & vbCrLf _
                                          & "f = sma(12)" & vbCrLf _
                                          & "g=SMA(12)" & vbCrLf _
                                          & " Return f-g", "Dim f As Single" & vbCrLf & _
                                          "   f = f[1]", _
                                          "Dim f As Single" & vbCrLf _
                                          & "   f = SMA(C, 12)", _
                                          "Dim n As integer" & vbCrLf _
                                          & "For n = 0 To 3" & vbCrLf _
                                          & "   Exit For" & vbCrLf _
                                          & "Next n", "Dim n As integer" & vbCrLf _
                                          & "For n = 0 To 3" & vbCrLf _
                                          & "Next n", "Dim n As integer" & vbCrLf _
                                          & "For n = 0 To 3 Step 2" & vbCrLf _
                                          & "Next n", "Dim n, m As integer" & vbCrLf _
                                          & "For n = 0 To 3 Step 2" & vbCrLf _
                                          & "   m = m + 1" & vbCrLf _
                                          & "Next n", _
                                          "Select Case True" & vbCrLf _
                                          & "End Select", _
                                          "If C>O then Return C", _
                                          "If C>O then Return C Else Return O", _
                                          "If C>O then " & vbCrLf _
                                          & "End If", _
                                          "If C>O then " & vbCrLf _
                                          & "Else" & vbCrLf _
                                          & "End If", _
                                          "If C>O then " & vbCrLf _
                                          & "ElseIf C<O Then" & vbCrLf _
                                          & "Else" & vbCrLf _
                                          & "End If", _
                                          "Dim f As Single" & vbCrLf _
                                          & "   If C>O then " & vbCrLf _
                                          & "   f = C" & vbCrLf _
                                          & "ElseIf C<O Then" & vbCrLf _
                                          & "   f = C" & vbCrLf _
                                          & "Else" & vbCrLf _
                                          & "   f = O" & vbCrLf _
                                          & "End If", "dim f as single" & vbCrLf _
                                          & "if c>o then" & vbCrLf _
                                          & "else:f=0" & vbCrLf _
                                          & "end if", _
                                          "dim f as single" & vbCrLf _
                                          & "if c>o then" & vbCrLf _
                                          & "else f=0" & vbCrLf _
                                          & "end if", _
                                          "'test", _
                                          "Return 1", "#Param ""fTest"", 5", _
                                          "Dim n As Integer = 2" & vbCrLf _
                                          & "Select Case n" & vbCrLf _
                                          & "   Case 0:" & vbCrLf _
                                          & "   Case 1" & vbCrLf _
                                          & "   Case Else" & vbCrLf _
                                          & "End Select", _
                                          "dim n as integer" & vbCrLf _
                                          & "Dim f As Single" & vbCrLf _
                                          & vbCrLf _
                                          & "if false then f = SMA(C)" & vbCrLf _
                                          & "If true " & vbCrLf _
                                          & "ENd If" & vbCrLf _
                                          & vbCrLf _
                                          & "If true" & vbCrLf _
                                          & "else" & vbCrLf _
                                          & "end if" & vbCrLf _
                                          & " " & vbCrLf _
                                          & "Do" & vbCrLf _
                                          & "Loop UNTIL True" & vbCrLf _
                                          & vbCrLf _
                                          & "Do" & vbCrLf _
                                          & "    Exit Do" & vbCrLf _
                                          & "Loop" & vbCrLf _
                                          & vbCrLf _
                                          & "While false" & vbCrLf _
                                          & "end While" & vbCrLf _
                                          & vbCrLf _
                                          & "for n = 0 to 3" & vbCrLf _
                                          & "next n" & vbCrLf _
                                          & vbCrLf _
                                          & "Select Case True" & vbCrLf _
                                          & "Case True:" & vbCrLf _
                                          & "End Select" & vbCrLf, ":::", _
                                          ":: _" & vbCrLf, _
                                          "dim n as integer" & vbCrLf _
                                          & "select case n" & vbCrLf _
                                          & "case 0:" & vbCrLf _
                                          & "case 1" & vbCrLf _
                                          & "case Else" & vbCrLf _
                                          & "end select" & vbCrLf _
                                          & "n = 5", _
                                          "dim f As Single" & vbCrLf _
                                          & "f = C _" & vbCrLf _
                                          & " + _" & vbCrLf _
                                          & "5" & vbCrLf, _
                                          "#Indicator" & vbCrLf _
                                          & "Dim nCount      As Single" & vbCrLf _
                                          & "Dim b As Boolean" & vbCrLf _
                                          & vbCrLf _
                                          & "If (c[1] > o[1])or (b[1] = c[1] > o[1]) Then" & vbCrLf _
                                          & vbCrLf _
                                          & "nCount = nCount[1] + 1" & vbCrLf _
                                          & "Else nCount = 0" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & vbCrLf _
                                          & "Plot(""Count"", nCount)" & vbCrLf _
                                          & "        ' Create a full plot" & vbCrLf _
                                          & "Return nCount" & vbCrLf, _
                                          "Dim haOpen" & vbTab & vbTab & "As Single" & vbCrLf _
                                          & "Dim haHigh" & vbTab & vbTab & "As Single" & vbCrLf _
                                          & "haOpen = (O[1] + H[1] + L[1] + C[1])*.25" & vbCrLf _
                                          & "haHigh = IIF( haOpen > H ,haOpen, H)", _
                                          "Dim fSum As Single" & vbCrLf _
                                          & "fSum = fSum[1] + C" & vbCrLf _
                                          & "If Bar > 5 Then" & vbCrLf _
                                          & "    fSum = fSum - C[5]" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return C+H " & vbCrLf, "Return EMA((H+L)/2-1,12)", _
                                          "Return C", "Return Close", "Dim n As Integer" & vbCrLf _
                                          & "Return 0", "Dim n,i As Integer" & vbCrLf _
                                          & "Return 0", "Dim n As Integer, f As Single" & vbCrLf _
                                          & "Return 0", "Dim n As Integer, l1 As Long, b As Byte, s As String, f As Single, d As Double, dt as Date, ob As Object" & vbCrLf _
                                          & "Return 0", "Dim n,i As Integer, f, m As Single" & vbCrLf _
                                          & "Return 0", "Dim n As Integer" & vbCrLf _
                                          & "n = 5" & vbCrLf _
                                          & "Return 0", "Dim n As Integer" & vbCrLf _
                                          & "Dim fSum As Single" & vbCrLf _
                                          & "For n = 0 To 5" & vbCrLf _
                                          & "    fSum = fSum + C - C[5]" & vbCrLf _
                                          & "Next n" & vbCrLf _
                                          & "Return 0", "Dim fSum As Single" & vbCrLf _
                                          & "fSum = fSum[1] + C" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", "Dim fSum As Single" & vbCrLf _
                                          & "fSum = fSum[1] + C[1]" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", "Dim fSum As Single" & vbCrLf _
                                          & "fSum = fSum[1] + C[1]*2" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", "Dim fSum As Single" & vbCrLf _
                                          & "fSum = fSum[1] + C[1]/2" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", "Dim fSum As Single" & vbCrLf _
                                          & "fSum = fSUM[1] + o + h + l + c + v - o[1]/1 - h[1]/2 - l[1]/3 - c[1]*2 - 3*v[1] + O + H + L + C + V + O[2] + H[2] + L[2] + C[2] + V[2]" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", _
                                          "#Stop" & vbCrLf _
                                          & "dim f as single" & vbCrLf _
                                          & "Signal.ProfitLevel(Bar) = C+0.1", _
                                          "#Param ""Period"", 5" & vbCrLf _
                                          & "If Period < 1 then return 0" & vbCrLf _
                                          & "If C>SMA(C, Period) AndAlso C[1]<SMA(C, Period)[1] then" & vbCrLf _
                                          & vbTab & "Signal = LongSignal" & vbCrLf _
                                          & "End If", _
                                          "#Description ""my Indi"" " & vbCrLf _
                                          & "#Description ""My Indi2""  " & vbCrLf _
                                          & "Return 0", "#ShortName ""myname"" " & vbCrLf _
                                          & "#Param ""Period"", 12" & vbCrLf _
                                          & "#Param ""Offset"", -1" & vbCrLf _
                                          & "Return 0", "dim f As Single" & vbCrLf _
                                          & "f = SMA(1, 1)" & vbCrLf _
                                          & "f = SMA(1, C)" & vbCrLf _
                                          & "f = SMA(C, 1)" & vbCrLf _
                                          & "f = SMA(C, C)", "dim f As Single" & vbCrLf _
                                          & "If C>O Then f = SMA(1, 1)", "dim f As Single" & vbCrLf _
                                          & "If C>O Then f = SMA(1, C)", "dim f As Single" & vbCrLf _
                                          & "If C>O Then f = SMA(C, 1)", "dim f As Single" & vbCrLf _
                                          & "If C>O Then f = SMA(C, C)", "Return SMA(1, 1)" & vbCrLf _
                                          & "Return SMA(1, C)" & vbCrLf _
                                          & "Return SMA(C, 1)" & vbCrLf _
                                          & "Return SMA(C, C)", _
                                          "Return SMA(1, 1)", _
                                          "Return SMA(1, C)", _
                                          "Return SMA(1, C[2])", _
                                          "Return SMA(C, 5)", _
                                          "dim mybar1 as integer" & vbCrLf _
                                          & "mybar1=bar-1", _
                                          "Dim MyEMA as Single" & vbCrLf _
                                          & "MyEMA = EMA(NumBarsSinceOpen())" & vbCrLf _
                                          & "PlotPrice(""EMA"", MyEMA)" & vbCrLf _
                                          & "Return MyEMA", _
                                          "Dim MyEMA as Single" & vbCrLf _
                                          & "If Periodicity = 1 then" & vbCrLf _
                                          & "   MyEMA = EMA(NumBarsSinceOpen())" & vbCrLf _
                                          & "   PlotPrice(""EMA"", MyEMA)" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return MyEMA", _
                                          "Dim MyEMA as Single" & vbCrLf _
                                          & "MyEMA = EMA(NumBarsSinceOpen() + 1)" & vbCrLf _
                                          & "PlotPrice(""EMA"", MyEMA)" & vbCrLf _
                                          & "Return MyEMA", _
                                          "#PARAM Cushion, 5" & vbCrLf _
                                          & "Cushion = Cushion * ATR(14)", _
                                          "dim f As Single" & vbCrLf _
                                          & "If f>C Then" & vbCrLf _
                                          & "f = SMA(1, 1)" & vbCrLf _
                                          & "f = SMA(1, C)" & vbCrLf _
                                          & "f = SMA(C, 1)" & vbCrLf _
                                          & "f = SMA(C, C)" & vbCrLf _
                                          & "End If", _
                                          "dim f As Single" & vbCrLf _
                                          & "f = C" & vbCrLf _
                                          & "f = SMA(1, 1)" & vbCrLf _
                                          & "f = SMA(1, f)" & vbCrLf _
                                          & "f = SMA(f, 1)" & vbCrLf _
                                          & "f = SMA(f, f)" & vbCrLf _
                                          & "f = SMA(1, f[1])" & vbCrLf _
                                          & "f = SMA(f[1], 1)" & vbCrLf _
                                          & "f = SMA(f[1], f[1])" & vbCrLf _
                                          & "f = SMA(1, f[f])" & vbCrLf _
                                          & "f = SMA(f[f], 1)" & vbCrLf _
                                          & "f = SMA(f[f], f[f])", _
                                          "Dim fSum as single" & vbCrLf _
                                          & "fSum = SMA(H[2]+C, 2)" & vbCrLf _
                                          & "Dim b As boolean" & vbCrLf _
                                          & "b = fSum[1] < SMA(H, 2)[1]" & vbCrLf _
                                          & " If b " & vbCrLf _
                                          & " ENd If" & vbCrLf _
                                          & "if (b= ( _ " & vbCrLf _
                                          & "IIF(RSI(6)[5] < H[4] + H + RSI(6), H[8] + rsi(6), C) _" & vbCrLf _
                                          & " ) + Rsi(6) < H + SMA(RSI(6), 5) _ " & vbCrLf _
                                          & "AndAlso Not (b) andALso _" & vbCrLf _
                                          & "( ( _ " & vbCrLf _
                                          & "IIF(RSI(6) >H, IIF(RSI(6) > C, RSI(6) + H, C), IIF(RSI(6) > C, RSI(6) + H, C) )  _ " & vbCrLf _
                                          & " + rsi(6)  _  " & vbCrLf _
                                          & "     ) > h [3])  )" & vbCrLf _
                                          & " ENd If" & vbCrLf _
                                          & "If fSum[1] < SMA(H, 2)[1] " & vbCrLf _
                                          & "    fSum= SMA(H, Bar)" & vbCrLf _
                                          & "Else if fSum[1] < (H + C)/2" & vbCrLf _
                                          & "    fSum = H - C/2" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", _
                                          "Dim n, m As Integer" & vbCrLf _
                                          & "Dim fSum as single " & vbCrLf _
                                          & vbCrLf _
                                          & "Dim b As Boolean" & vbCrLf _
                                          & " b = fSum < MACD(C,3,4) and MACD(C,3,3) > C[1]" & vbCrLf _
                                          & "If fSum < MACD(C,3,4) and MACD(C,3,3) > C[1] Then " & vbCrLf _
                                          & "  fSum = fSum + 4 " & vbCrLf _
                                          & "ElseIf fSum < 4 Then" & vbCrLf _
                                          & "  fSum = fSum + MACD(C, 3,3)" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "If fSum <MACD(C,3,4) And MACD(C,3,3)>C[1] Then " & vbCrLf _
                                          & "  fSum = fSum + 4 " & vbCrLf _
                                          & "  fSum = fSum + MACD(C, 3,3)" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", _
                                          "Dim fSum as single" & vbCrLf _
                                          & "Dim i as integer" & vbCrLf _
                                          & "IIF(True, 1, SMA(C,2))" & vbCrLf _
                                          & "Return IIF(True, SMA(c,2), fSum)" & vbCrLf _
                                          & "Return fSum + 4" & vbCrLf _
                                          & "", "Dim fSum as single" & vbCrLf _
                                          & "Dim i as integer" & vbCrLf _
                                          & "IIF(True, IIF(Close[1] < 2, fsum = SMA(EMa(C, 2),2), fSum = 2), IIF(fSum < SMA(Close + H, 2), fSum = fSum + H, fSUm = SMA(C,2) + H[1]))" & vbCrLf _
                                          & "fSum = SMA(High[2]+C, 2)" & vbCrLf _
                                          & "If fSum[1] < SMA(H, 2)[1] " & vbCrLf _
                                          & "    fSum= SMA(H, Bar)" & vbCrLf _
                                          & "Else if fSum[1] < (H + C)/2" & vbCrLf _
                                          & "    fSum = H - C/2" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", _
                                          "Dim n, m As Integer" & vbCrLf _
                                          & "Dim fSum as single " & vbCrLf _
                                          & vbCrLf _
                                          & " While fSum < n" & vbCrLf _
                                          & " End While" & vbCrLf _
                                          & " If fsum < m " & vbCrLf _
                                          & " End If" & vbCrLf _
                                          & "Return 0", _
                                          "If RSI(C, 12) > RSI(C, 12) [1] And SMA(RSI(C, 12), 5) > SMA(SMA(RSI(C, 12), 2), 4)" & vbCrLf _
                                          & " End If" & vbCrLf _
                                          & "Return 0", _
                                          "Dim n, m As Integer" & vbCrLf _
                                          & "Dim fSum as single " & vbCrLf _
                                          & vbCrLf _
                                          & "fSum = H[3]" & vbCrLf _
                                          & "fSum = MACD(C,3,3)" & vbCrLf _
                                          & "fsum = fsum[ 1] + C + fSum" & vbCrLf _
                                          & "fSum = fsum + macd(c,3,bar)[1]" & vbCrLf _
                                          & "fsum = fsum + MACD(C,3,3)" & vbCrLf _
                                          & "If fSum < MACD(C,3,4) And MACD(C,3,Bar) > C[1] Then " & vbCrLf _
                                          & "  fSum = fSum + 4 " & vbCrLf _
                                          & "ElseIf fSum < 4 Then" & vbCrLf _
                                          & "  fSum = fSum + MACD(C, 3,3)" & vbCrLf _
                                          & "  fSum = fSum + MACD(C, 3,3)[Bar + 1]" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", "Dim f As Single = 1 " & vbCrLf _
                                          & "If C > C[1] And C[1]>C[2] Then" & vbCrLf _
                                          & "Return f" & vbCrLf _
                                          & "ElseIf C < C[1] And C[1]<C[2] Then" & vbCrLf _
                                          & "Return -1*f" & vbCrLf _
                                          & "Else " & vbCrLf _
                                          & "Return 0*f" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", _
                                          "If C > C[1] And C[1]>C[2] Then" & vbCrLf _
                                          & "Return 1" & vbCrLf _
                                          & "ElseIf C < C[1] And C[1]<C[2] Then" & vbCrLf _
                                          & "Return -1" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", "Dim b As boolean = true" & vbCrLf _
                                          & " b = (IIF(RSI(6)[5] < H[4], H[8], C)) < H AndAlso _" & vbCrLf _
                                          & "   IIF(RSI(6) < sMA(RSI(6),5), H, c[6]) + sma(rsi(6), 5) > h [3] " & vbCrLf _
                                          & " If B and (IIF(RSI(6)[5] < H[4], H[8], C)) < H AndAlso _" & vbCrLf _
                                          & "   IIF(RSI(6) < sMA(RSI(6),5), H, c[6]) + sma(rsi(6), 5) > h [3] " & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", _
                                          "DIm b As Boolean" & vbCrLf _
                                          & "b = Not SMA(5) + 6 < H[2] _" & vbCrLf _
                                          & "      And H > 8 " & vbCrLf _
                                          & " If Not SMA(5) + 6 < H[2] _" & vbCrLf _
                                          & "      And H > 8 " & vbCrLf _
                                          & " End If" & vbCrLf _
                                          & "Return 0", _
                                          "Dim b as boolean = true " & vbCrLf _
                                          & "b = (IIF(RSI(6)[5] < H[4] + H + RSI(6), H[8] + rsi(6), C)) + Rsi(6) < H + SMA(RSI(6), 5) _" & vbCrLf _
                                          & " AndAlso Not (b) andALso ((IIF(RSI(6) >H, IIF(RSI(6) > C, RSI(6) + H, C), IIF(RSI(6) > C, RSI(6) + H, C) _" & vbCrLf _
                                          & ")) > h [3])" & vbCrLf _
                                          & "If (IIF(RSI(6)[5] < H[4] + H + RSI(6), H[8] + rsi(6), C)) + Rsi(6) < H + SMA(RSI(6), 5) _" & vbCrLf _
                                          & " AndAlso Not (b) andALso ((IIF(RSI(6) >H, IIF(RSI(6) > C, RSI(6) + H, C), IIF(RSI(6) > C, RSI(6) + H, C) _" & vbCrLf _
                                          & ")) > h [3])" & vbCrLf _
                                          & " End If" & vbCrLf _
                                          & "Return 0", "Dim b as boolean = true " & vbCrLf _
                                          & "b = (IIF(RSI(6)[5] < H[4] + H + RSI(6), H[8] + rsi(6), C)) + Rsi(6) < H + SMA(RSI(6), 5) _" & vbCrLf _
                                          & " AndAlso Not (b) andALso ((IIF(RSI(6) >H, IIF(RSI(6) > C+L, RSI(6) + H, C+H), IIF(RSI(6) > C, RSI(6) + H, C) _" & vbCrLf _
                                          & ")) > h [3])" & vbCrLf _
                                          & "If (IIF(RSI(6)[5] < H[4] + H + RSI(6), H[8] + rsi(6), C)) + Rsi(6) < H + SMA(RSI(6), 5) _" & vbCrLf _
                                          & " AndAlso Not (b) andALso ((IIF(RSI(6) >H, IIF(RSI(6) > C, RSI(6) + H, C), IIF(RSI(6) > C, RSI(6) + H, C) _" & vbCrLf _
                                          & ")) > h [3])" & vbCrLf _
                                          & " End If" & vbCrLf _
                                          & "Return 0", "Dim nPeriod    As Integer" & vbCrLf _
                                          & " Dim b as boolean " & vbCrLf _
                                          & " b = IIF( C > C[1*nPeriod] And C[1*nPeriod]>C[2*nPeriod] And _" & vbCrLf _
                                          & "LowestLow(L, nPeriod)>=LowestLow(L, nPeriod)[1] AND LowestLow(L, nPeriod)[1]>=LowestLow(L, nPeriod)[2], _" & vbCrLf _
                                          & "1, _" & vbCrLf _
                                          & " IIF(C < C[1*nPeriod] And C[1*nPeriod]<C[2*nPeriod] And _" & vbCrLf _
                                          & "HighestHigh(H, nPeriod)<=HighestHigh(H, nPeriod)[1] And HighestHigh(H, nPeriod)[1]<=HighestHigh(H, nPeriod)[2], _" & vbCrLf _
                                          & "-1, 0))" & vbCrLf _
                                          & "If IIF( C > C[1*nPeriod] And C[1*nPeriod]>C[2*nPeriod] And _" & vbCrLf _
                                          & "LowestLow(L, nPeriod)>=LowestLow(L, nPeriod)[1] AND LowestLow(L, nPeriod)[1]>=LowestLow(L, nPeriod)[2], _" & vbCrLf _
                                          & "1, _" & vbCrLf _
                                          & " IIF(C < C[1*nPeriod] And C[1*nPeriod]<C[2*nPeriod] And _" & vbCrLf _
                                          & "HighestHigh(H, nPeriod)<=HighestHigh(H, nPeriod)[1] And HighestHigh(H, nPeriod)[1]<=HighestHigh(H, nPeriod)[2], _" & vbCrLf _
                                          & "-1, 0)) THen" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", _
                                          "Return (Sma(10) - RSI(6))/C + -1 * H + sma(rsi(6), 7)", "Return (((C-C[20])/C) - 0.8)", "Return sma(4) - sma(4)[3]", "Dim fSMADPO" & vbTab & "As Single" & vbCrLf _
                                          & "fSMADPO = SMA(DPO(C, 20), 5)" & vbCrLf _
                                          & "' This causes wrong results (elseif is not processed)" & vbCrLf _
                                          & "If DPO(C, 20) > HighestHigh(DPO(C, 20), 200)/10 Then" & vbCrLf _
                                          & "    Signal = LongSignal" & vbCrLf _
                                          & "ElseIf DPO(C, 20) < LowestLow(DPO(C, 20), 200)/10 Then" & vbCrLf _
                                          & "    Signal=ShortSignal" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", "Dim Offset As Single = 1" & vbCrLf _
                                          & "If Signal=LongSignal and C<SMA(O+Offset, 5) Then" & vbCrLf _
                                          & "    Signal=ExitSignal" & vbCrLf _
                                          & "ElseIf Signal=ShortSignal and C>SMA(O-Offset, 5) Then" & vbCrLf _
                                          & "   Signal=ExitSignal" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", _
                                          "Dim bSameDirection" & vbTab & "As Boolean" & vbCrLf _
                                          & "Dim fSMA" & vbTab & vbTab & vbTab & "As Single" & vbCrLf _
                                          & "Dim nCount" & vbTab & vbTab & vbTab & "As Integer" & vbCrLf _
                                          & "fSMA = SMA(C, 4)" & vbCrLf _
                                          & "bSameDirection = (fSMA>fSMA[1] AndAlso fSMA[1]>fSMA[2]) OrElse _" & vbCrLf _
                                          & "                (fSMA<fSMA[1] AndAlso fSMA[1]<fSMA[2])" & vbCrLf _
                                          & "If bSameDirection[1] Then  nCount = nCount - 1" & vbCrLf _
                                          & "If bSameDirection Then  nCount += 1" & vbCrLf _
                                          & "If bSameDirection And bSameDirection[1] Then" & vbCrLf _
                                          & "    nCount = nCount[1] -1 +1" & vbCrLf _
                                          & "ElseIf bSameDirection And Not bSameDirection[1] Then" & vbCrLf _
                                          & "    nCount = nCount[1] +1" & vbCrLf _
                                          & "ElseIf Not bSameDirection And bSameDirection[1] Then" & vbCrLf _
                                          & "    nCount = nCount[1] -1" & vbCrLf _
                                          & "Else 'If Not bSameDirection And Not bSameDirection[1] Then" & vbCrLf _
                                          & "    nCount = nCount[1]" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return nCount / 2", _
                                          "Dim n " & vbTab & vbTab & "As Integer" & vbCrLf _
                                          & "Dim fSMA" & vbTab & "As Single" & vbCrLf _
                                          & "Dim fROC" & vbTab & "As Single" & vbCrLf _
                                          & "Dim fROCH" & vbTab & "As Single" & vbCrLf _
                                          & "fSMA = SMA(C, 14)" & vbCrLf _
                                          & "fROC = ROC(fSMA, 1)" & vbCrLf _
                                          & "fROC = IIF(fROC > 0, fROC, -1 * fROC)" & vbTab & vbTab & "' Absolute value" & vbCrLf _
                                          & "fROCH = HIghestHigh(fROC, 20)         " & vbCrLf _
                                          & "If fROC    < 0.015 And fROC[1] < 0.015 And fROC[2] < 0.015 And fROC[3] < 0.015 And _" & vbCrLf _
                                          & "fROC[4] < 0.015 And fROC[5] < 0.015 And fROC[6] < 0.015 And fROC[7] < 0.015 And _" & vbCrLf _
                                          & "fROC[20] > fROC*4 Then " & vbCrLf _
                                          & "    If C>fSMA And O>fSMA And fSMA[40] < fSMA * (1-0.5/100) And _" & vbCrLf _
                                          & "        (C[2]<fSMA[2] OR C[3]<fSMA[3] OR C[4]<fSMA[4]) Then " & vbCrLf _
                                          & "        Signal=LongSignal" & vbCrLf _
                                          & "    ElseIf C<fSMA And O<fSMA And fSMA[40] > fSMA * (1+0.5/100) And _" & vbCrLf _
                                          & "        (C[2]>fSMA[2] OR C[3]>fSMA[3] OR C[4]>fSMA[4]) Then" & vbCrLf _
                                          & "        Signal=ShortSignal" & vbCrLf _
                                          & "    End If" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "PlotPrice(""1"", fSMA)" & vbCrLf _
                                          & "Plot(""2"", fROC, red, 4)" & vbCrLf _
                                          & "Return 0", _
                                          "Dim fDeltaL" & vbTab & vbTab & "As Single" & vbCrLf _
                                          & "Dim fDeltaH" & vbTab & vbTab & "As Single" & vbCrLf _
                                          & "Dim fDelta2" & vbTab & vbTab & "As Single" & vbCrLf _
                                          & "Dim fDelta3" & vbTab & vbTab & "As Single" & vbCrLf _
                                          & "fDeltaL = (LowestLow(L, 2) - LowestLow(L, 3))/L[2]" & vbCrLf _
                                          & "fDeltaL = IIF(fDeltaL > 0, fDeltaL, -1 * fDeltaL)" & vbCrLf _
                                          & "fDeltaH = (HighestHigh(L, 2) - HighestHigh(L, 3))/H[2]" & vbCrLf _
                                          & "fDeltaH = IIF(fDeltaH > 0, fDeltaH, -1 * fDeltaH)" & vbCrLf _
                                          & "fDelta2 = ((C-O)/C)" & vbCrLf _
                                          & "fDelta3 = (HighestHigh(H, 1) - LowestLow(L, 1)) / L[2] " & vbCrLf _
                                          & "If fDelta2[2] > 0.2/100 And fDelta3 < fDelta2[2]/2 And _" & vbCrLf _
                                          & "    fDeltaH < 0.2/10/100 Then" & vbCrLf _
                                          & "    Signal=LongSignal " & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "If fDelta2[2] < -1*0.2/100 And fDelta3 < -fDelta2[2]/2 And _" & vbCrLf _
                                          & "    fDeltaL < 0.2/10/100 Then" & vbCrLf _
                                          & "    Signal=ShortSignal" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", _
                                          "Return SMA(GetClose(""$INDU""), 1)", _
                                          "If true and not (not true)" & vbCrLf _
                                          & " while not (not true) = false" & vbCrLf _
                                          & " end while" & vbCrLf _
                                          & " if not not true = true" & vbCrLf _
                                          & " end if" & vbCrLf _
                                          & " if true and not (false) and true and (not (false)) and (true and (not (false)))" & vbCrLf _
                                          & "end if" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", _
                                          "If VTY_PRICE(H,L,C,14,5) < LLV(VTY_PRICE(H,L,C,14,5)[1],60) " & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", _
                                          "Dim bSameDirection" & vbTab & "As Boolean " & vbCrLf _
                                          & "Dim fSMA" & vbTab & vbTab & vbTab & "As Single " & vbCrLf _
                                          & "Dim nCount" & vbTab & vbTab & vbTab & "As Integer " & vbCrLf _
                                          & "fSMA = SMA(C, 4) " & vbCrLf _
                                          & "bSameDirection = (fSMA>fSMA[1] AndAlso fSMA[1]>fSMA[2]) OrElse _ " & vbCrLf _
                                          & "               (fSMA<fSMA[1] AndAlso fSMA[1]<fSMA[2])  " & vbCrLf _
                                          & "If bSameDirection[1] Then nCount = nCount - 1 " & vbCrLf _
                                          & "If bSameDirection Then nCount += 1 " & vbCrLf _
                                          & "If bSameDirection Then " & vbCrLf _
                                          & " nCount += 1 ': fsma = C" & vbCrLf _
                                          & "End If " & vbCrLf _
                                          & "If bSameDirection Then " & vbCrLf _
                                          & " fsma = C ': nCount += 1 ' get " & vbCrLf _
                                          & "nCount -= 1" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0" _
                                          , " Dim f as single " & vbCrLf _
                                          & "If sma(5) > rsi(6) + h[6] Then f = SMA(rsi(7), 9) + h[4] /3" & vbCrLf _
                                          & "Return 0", _
                                          " Dim ff as single" & vbCrLf _
                                          & " ff = c" & vbCrLf _
                                          & " If true Then PlotHist(""1"", C, sma(C, ff))" & vbCrLf _
                                          & " Return 0", _
                                          "Dim f As Single" & vbCrLf _
                                          & "If InList(""Standard and Poors 100 stocks"", Symbol)" & vbCrLf _
                                          & " f = H" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return 0", _
                                          "Dim fHigh         As Single" & vbCrLf _
                                          & "dim fUpper" & vbTab & vbTab & "  As single" & vbCrLf _
                                          & "Dim fRec" & vbTab & vbTab & "As Single" & vbCrLf _
                                          & "fUpper = Sma(3)" & vbCrLf _
                                          & "fRec = RSI(4)" & vbCrLf _
                                          & "fHigh = HighestHigh(fRec)[1]" & vbCrLf _
                                          & "If fHigh > fUpper Then" & vbCrLf _
                                          & "   fUpper = fHigh" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return fUpper", _
                                          "dim n as integer" & vbCrLf _
                                          & "dim fsma as single" & vbCrLf _
                                          & "n = 1" & vbCrLf _
                                          & "fsma = sma(n, 15)", _
                                          "dim redLine,blueLine as single" & vbCrLf _
                                          & "dim redBarsAboveblue as integer" & vbCrLf _
                                          & "if ROC(10)>C then" & vbCrLf _
                                          & "redLine = SMA(6)" & vbCrLf _
                                          & "blueLine = SMA(redLine,3)" & vbCrLf _
                                          & "if (Signal = LongSignal and redLine < blueLine) then" & vbCrLf _
                                          & vbTab & "Signal = ExitSignal" & vbCrLf _
                                          & "end if" & vbCrLf _
                                          & "if (Signal = ShortSignal and redLine > blueLine) then" & vbCrLf _
                                          & vbTab & "Signal = ExitSignal" & vbCrLf _
                                          & "end if" & vbCrLf _
                                          & "end if", _
                                          "#param ""q1"", 4" & vbCrLf _
                                          & "dim a, b, s as single, d as single" & vbCrLf _
                                          & "dim ss as string" & vbCrLf _
                                          & "dim i as integer" & vbCrLf _
                                          & "dim f as single" & vbCrLf _
                                          & "dim q as boolean" & vbCrLf _
                                          & "a = c[4]" & vbCrLf _
                                          & "for i = 0 to a[1] step (1+C[4]/10)" & vbCrLf _
                                          & vbTab & "s = sma(c,i)" & vbCrLf _
                                          & "next" & vbCrLf _
                                          & "f = f[1] + c" & vbCrLf _
                                          & "if f < rsi(c,f)" & vbCrLf _
                                          & vbTab & "f = H - sma(5)[f+1]" & vbCrLf _
                                          & vbTab & "f =  sma(sma(h,q1)[1], q1 - 3)" & vbCrLf _
                                          & "end if" & vbCrLf _
                                          & "debugmsg(""test"" & h-h[1])" & vbCrLf _
                                          & "Return 0     ' Return the value calculated by the indicator", _
                                          "Dim f As Single" & vbCrLf _
                                          & "if f < rsi(c,f)" & vbCrLf _
                                          & vbTab & " f = H - sma(5)[f+1]" & vbCrLf _
                                          & "    f = sma(1, 1)" & vbCrLf _
                                          & "    f = sma(1, f)" & vbCrLf _
                                          & "    f = sma(f, 1)" & vbCrLf _
                                          & "    f = sma(f, f)" & vbCrLf _
                                          & "end if", _
                                          "#Stop" & vbCrLf _
                                          & "# param ""levelHIGH"", 6" & vbCrLf _
                                          & "# param ""levelLOW"", -6" & vbCrLf _
                                          & "dim x as single" & vbCrLf _
                                          & "dim y as single" & vbCrLf _
                                          & "dim z as single" & vbCrLf _
                                          & "dim xALL25 as single" & vbCrLf _
                                          & "dim yALL25 as single" & vbCrLf _
                                          & "dim xALL50 as single" & vbCrLf _
                                          & "dim yALL50 as single" & vbCrLf _
                                          & "if c>o then" & vbCrLf _
                                          & "x=1" & vbCrLf _
                                          & "else if c<o then" & vbCrLf _
                                          & "y=-1" & vbCrLf _
                                          & "end if" & vbCrLf _
                                          & "xall25=(x+x[1]+x[2]+x[3]+x[4]+x[5]+x[6]+x[7]+x[8]+x[9]+x[10]+x[11]+x[12]+x[13]+x[14]+x[15]+x[16]+x[17]+x[18]+x[19]+x[20]+x[21]+x[22]+x[23]+x[24]+x[25])" & vbCrLf _
                                          & "xall50=(x[26]+x[27]+x[28]+x[29]+x[30]+x[31]+x[32]+x[33]+x[34]+x[35]+x[36]+x[37]+x[38]+x[39]+x[40]+x[41]+x[42]+x[43]+x[44]+x[45]+x[46]+x[47]+x[48]+x[49]+x[50])" & vbCrLf _
                                          & "Yall25=(y+y[1]+y[2]+y[3]+y[4]+y[5]+y[6]+y[7]+y[8]+y[9]+y[10]+y[11]+y[12]+y[13]+y[14]+y[15]+y[16]+y[17]+y[18]+y[19]+y[20]+y[21]+y[22]+y[23]+y[24]+y[25])" & vbCrLf _
                                          & "Yall50=(y[26]+y[27]+y[28]+y[29]+y[30]+y[31]+y[32]+y[33]+y[34]+y[35]+y[36]+y[37]+y[38]+y[39]+y[40]+y[41]+y[42]+y[43]+y[44]+y[45]+y[46]+y[47]+y[48]+y[49]+y[50])" & vbCrLf _
                                          & "z=(xALL25+yALL25+xALL50+yALL50)" & vbCrLf _
                                          & "if z>levelHIGH and signal=longsignal then" & vbCrLf _
                                          & "signal=exitsignal" & vbCrLf _
                                          & "else if z<levelLOW and signal=shortsignal then " & vbCrLf _
                                          & "signal=exitsignal" & vbCrLf _
                                          & "end if", _
                                          "#Stop" & vbCrLf _
                                          & "# param ""level"", .6" & vbCrLf _
                                          & "# param ""levelminus"", -.6" & vbCrLf _
                                          & "dim x as single" & vbCrLf _
                                          & "dim y as single" & vbCrLf _
                                          & "dim z as single" & vbCrLf _
                                          & "dim xALL25 as single" & vbCrLf _
                                          & "dim yALL25 as single" & vbCrLf _
                                          & "dim xALL50 as single" & vbCrLf _
                                          & "dim yALL50 as single" & vbCrLf _
                                          & "dim x1 as single" & vbCrLf _
                                          & "dim y1 as single" & vbCrLf _
                                          & "if c>o then" & vbCrLf _
                                          & "x=1" & vbCrLf _
                                          & "else if c<o then" & vbCrLf _
                                          & "y=-1" & vbCrLf _
                                          & "end if" & vbCrLf _
                                          & "xall25=(x+x[1]+x[2]+x[3]+x[4]+x[5]+x[6]+x[7]+x[8]+x[9]+x[10]+x[11]+x[12]+x[13]+x[14]+x[15]+x[16]+x[17]+x[18]+x[19]+x[20]+x[21]+x[22]+x[23]+x[24]+x[25])" & vbCrLf _
                                          & "Yall25=(y+y[1]+y[2]+y[3]+y[4]+y[5]+y[6]+y[7]+y[8]+y[9]+y[10]+y[11]+y[12]+y[13]+y[14]+y[15]+y[16]+y[17]+y[18]+y[19]+y[20]+y[21]+y[22]+y[23]+y[24]+y[25])" & vbCrLf _
                                          & "x1=((xall25)/26)" & vbCrLf _
                                          & "y1=((yall25)/26)" & vbCrLf _
                                          & "if x1>level and signal=longsignal then" & vbCrLf _
                                          & "signal=exitsignal" & vbCrLf _
                                          & "else if y1<levelminus and signal=shortsignal then" & vbCrLf _
                                          & "signal=exitsignal" & vbCrLf _
                                          & "end if", _
                                          "#System" & vbCrLf _
                                          & "# param ""level"", .6" & vbCrLf _
                                          & "# param ""levelminus"", -.6" & vbCrLf _
                                          & "# param ""level2"", .5" & vbCrLf _
                                          & "# param ""levelminus2"", -.5" & vbCrLf _
                                          & "dim x as single" & vbCrLf _
                                          & "dim y as single" & vbCrLf _
                                          & "dim z as single" & vbCrLf _
                                          & "dim xALL25 as single" & vbCrLf _
                                          & "dim yALL25 as single" & vbCrLf _
                                          & "dim xALL50 as single" & vbCrLf _
                                          & "dim yALL50 as single" & vbCrLf _
                                          & "dim x1 as single" & vbCrLf _
                                          & "dim y1 as single" & vbCrLf _
                                          & "if c>o then" & vbCrLf _
                                          & "x=1" & vbCrLf _
                                          & "else if c<o then" & vbCrLf _
                                          & "y=-1" & vbCrLf _
                                          & "end if" & vbCrLf _
                                          & "xall25=(x+x[1]+x[2]+x[3]+x[4]+x[5]+x[6]+x[7]+x[8]+x[9]+x[10]+x[11]+x[12]+x[13]+x[14]+x[15]+x[16]+x[17]+x[18]+x[19]+x[20]+x[21]+x[22]+x[23]+x[24]+x[25])" & vbCrLf _
                                          & "Yall25=(y+y[1]+y[2]+y[3]+y[4]+y[5]+y[6]+y[7]+y[8]+y[9]+y[10]+y[11]+y[12]+y[13]+y[14]+y[15]+y[16]+y[17]+y[18]+y[19]+y[20]+y[21]+y[22]+y[23]+y[24]+y[25])" & vbCrLf _
                                          & "x1=((xall25)/26)" & vbCrLf _
                                          & "y1=((yall25)/26)" & vbCrLf _
                                          & "Plot( ""(x1)"", (x1) )" & vbCrLf _
                                          & "Plot( ""(y1)"", (y1) )" & vbCrLf _
                                          & "if x1[1]>level and x1<level2 then" & vbCrLf _
                                          & "   signal=shortsignal" & vbCrLf _
                                          & "else if y1[1]<levelminus and y1>levelminus2 then" & vbCrLf _
                                          & "   signal=longsignal" & vbCrLf _
                                          & "end if", _
                                          "#System" & vbCrLf _
                                          & "# param ""level"", 1" & vbCrLf _
                                          & "# param ""levelminus"", -1" & vbCrLf _
                                          & "dim x as single" & vbCrLf _
                                          & "dim y as single" & vbCrLf _
                                          & "dim z as single" & vbCrLf _
                                          & "dim xALL25 as single" & vbCrLf _
                                          & "dim yALL25 as single" & vbCrLf _
                                          & "dim xALL50 as single" & vbCrLf _
                                          & "dim yALL50 as single" & vbCrLf _
                                          & "if c>o then" & vbCrLf _
                                          & "x=1" & vbCrLf _
                                          & "else if c<o then" & vbCrLf _
                                          & "y=-1" & vbCrLf _
                                          & "end if" & vbCrLf _
                                          & "xall25=(x+x[1]+x[2]+x[3]+x[4]+x[5]+x[6]+x[7]+x[8]+x[9]+x[10]+x[11]+x[12]+x[13]+x[14]+x[15]+x[16]+x[17]+x[18]+x[19]+x[20]+x[21]+x[22]+x[23]+x[24]+x[25])" & vbCrLf _
                                          & "xall50=(x[26]+x[27]+x[28]+x[29]+x[30]+x[31]+x[32]+x[33]+x[34]+x[35]+x[36]+x[37]+x[38]+x[39]+x[40]+x[41]+x[42]+x[43]+x[44]+x[45]+x[46]+x[47]+x[48]+x[49]+x[50])" & vbCrLf _
                                          & "Yall25=(y+y[1]+y[2]+y[3]+y[4]+y[5]+y[6]+y[7]+y[8]+y[9]+y[10]+y[11]+y[12]+y[13]+y[14]+y[15]+y[16]+y[17]+y[18]+y[19]+y[20]+y[21]+y[22]+y[23]+y[24]+y[25])" & vbCrLf _
                                          & "Yall50=(y[26]+y[27]+y[28]+y[29]+y[30]+y[31]+y[32]+y[33]+y[34]+y[35]+y[36]+y[37]+y[38]+y[39]+y[40]+y[41]+y[42]+y[43]+y[44]+y[45]+y[46]+y[47]+y[48]+y[49]+y[50])" & vbCrLf _
                                          & "z=(xALL25+yALL25+xALL50+yALL50)" & vbCrLf _
                                          & "Plot( ""(z)"", (z) )" & vbCrLf _
                                          & "if z>level and z[1]<=level and l>c() then" & vbCrLf _
                                          & "signal=shortsignal" & vbCrLf _
                                          & "else if z<levelminus and z[1]>=levelminus and h<h() then" & vbCrLf _
                                          & "signal=longsignal" & vbCrLf _
                                          & "end if", _
                                          "#System" & vbCrLf _
                                          & "# param ""level"", .6" & vbCrLf _
                                          & "# param ""levelminus"", -.6" & vbCrLf _
                                          & "dim x as single" & vbCrLf _
                                          & "dim y as single" & vbCrLf _
                                          & "dim z as single" & vbCrLf _
                                          & "dim xALL25 as single" & vbCrLf _
                                          & "dim yALL25 as single" & vbCrLf _
                                          & "dim xALL50 as single" & vbCrLf _
                                          & "dim yALL50 as single" & vbCrLf _
                                          & "dim x1 as single" & vbCrLf _
                                          & "dim y1 as single" & vbCrLf _
                                          & "if c>o then" & vbCrLf _
                                          & "x=1" & vbCrLf _
                                          & "else if c<o then" & vbCrLf _
                                          & "y=-1" & vbCrLf _
                                          & "end if" & vbCrLf _
                                          & "xall25=(x+x[1]+x[2]+x[3]+x[4]+x[5]+x[6]+x[7]+x[8]+x[9]+x[10]+x[11]+x[12]+x[13]+x[14]+x[15]+x[16]+x[17]+x[18]+x[19]+x[20]+x[21]+x[22]+x[23]+x[24]+x[25])" & vbCrLf _
                                          & "Yall25=(y+y[1]+y[2]+y[3]+y[4]+y[5]+y[6]+y[7]+y[8]+y[9]+y[10]+y[11]+y[12]+y[13]+y[14]+y[15]+y[16]+y[17]+y[18]+y[19]+y[20]+y[21]+y[22]+y[23]+y[24]+y[25])" & vbCrLf _
                                          & "x1=((xall25)/26)" & vbCrLf _
                                          & "y1=((yall25)/26)" & vbCrLf _
                                          & "Plot( ""(x1)"", (x1) )" & vbCrLf _
                                          & "Plot( ""(y1)"", (y1) )" & vbCrLf _
                                          & "if x1>level and z[1]<=level then" & vbCrLf _
                                          & "signal=shortsignal" & vbCrLf _
                                          & "else if y1<levelminus and z[1]>=levelminus then" & vbCrLf _
                                          & " signal=longsignal" & vbCrLf _
                                          & "end if", _
                                          "dim a, d as single" & vbCrLf _
                                          & "d = rsi(sma(c,a[1]),a)[1]", _
                                          "Select Case 1" & vbCrLf _
                                          & "Case 0  :       Return C" & vbCrLf _
                                          & "End Select", _
                                          "Dim fSum as single" & vbCrLf _
                                          & "Dim i as integer" & vbCrLf _
                                          & "For i = 0 to 3" & vbCrLf _
                                          & "    fSum = SMA(C,3)" & vbCrLf _
                                          & "Next" & vbCrLf _
                                          & "Return 0", _
                                          "Dim fSum as single" & vbCrLf _
                                          & "Dim i as integer" & vbCrLf _
                                          & "For i = 0 to 3" & vbCrLf _
                                          & "    fSum = SMA(C,i)" & vbCrLf _
                                          & "Next" & vbCrLf _
                                          & "Return 0", _
                                          "Dim fSum as single" & vbCrLf _
                                          & "Dim i as integer" & vbCrLf _
                                          & "While fsum < fsum[1]" & vbCrLf _
                                          & "    fSum = SMA(C,fsum[i])" & vbCrLf _
                                          & "    fSum = SMA(C[i],fsum[i])" & vbCrLf _
                                          & "    fSum = SMA(C,fsum[1])" & vbCrLf _
                                          & "    fSum = SMA(C[i],fsum[1])" & vbCrLf _
                                          & "    fSum = RSI(SMA(C[i],fsum[1]), i)" & vbCrLf _
                                          & "    fSum = RSI(SMA(C[i],i), fSum[i])" & vbCrLf _
                                          & "end while" & vbCrLf _
                                          & "Return 0", _
                                          "Dim f As Single" & vbCrLf _
                                          & "Dim n As integer" & vbCrLf _
                                          & "f = RSI(SMA(C[n], L[n]),n)" & vbCrLf _
                                          & "Return f", _
                                          "Dim fsma as single" & vbCrLf _
                                          & "Dim nCount as integer " & vbCrLf _
                                          & "fSMA = SMA(C, 3)" & vbCrLf _
                                          & "Dim n" & vbTab & "As Integer" & vbCrLf _
                                          & "nCount = 0" & vbCrLf _
                                          & "For n = 0 To 4" & vbCrLf _
                                          & "    If (fSMA[n]>fSMA[n+1] AndAlso fSMA[n+1]>fSMA[n+2]) OrElse _" & vbCrLf _
                                          & "    (fSMA[n]<fSMA[n+1] AndAlso fSMA[n+1]<fSMA[n+2]) Then" & vbCrLf _
                                          & "        nCount += 1" & vbCrLf _
                                          & "    End If" & vbCrLf _
                                          & "Next n  " & vbCrLf _
                                          & "Return 0", _
                                          "Dim fSum as single" & vbCrLf _
                                          & "Dim i as integer" & vbCrLf _
                                          & "fSum = SMA(C,2)" & vbCrLf _
                                          & "fSum = SMA(C,2 * fSum[i])" & vbCrLf _
                                          & "While fsum < fsum[i]" & vbCrLf _
                                          & "    fSum = SMA(C,fsum[i])" & vbCrLf _
                                          & "    i = i+1" & vbCrLf _
                                          & "end while" & vbCrLf _
                                          & "Return 0", _
                                          "Dim n As integer" & vbCrLf _
                                          & "n = C+H" & vbCrLf _
                                          & "For n = 0 to 3" & vbCrLf _
                                          & "   Return n" & vbCrLf _
                                          & "Next n", _
                                          "Dim n As integer" & vbCrLf _
                                          & "n = Bar" & vbCrLf _
                                          & "For n = 0 to 3" & vbCrLf _
                                          & "   Return n" & vbCrLf _
                                          & "Next n", _
                                          "return SMA(L+C,3)", _
                                          "Dim f,f2 as single " & vbCrLf _
                                          & "Dim  sSmg  as String " & vbCrLf _
                                          & " f = H " & vbCrLf _
                                          & " sSmg = "" f = "" & f " & vbCrLf _
                                          & " sSmg = sSmg & "" f[1] "" & f[1]" & vbCrLf _
                                          & " f2 = C " & vbCrLf _
                                          & " sSmg = sSmg & "" f2 = "" & f2" & vbCrLf _
                                          & " DebugMsg(sSmg) " & vbCrLf _
                                          & "DebugMsg(f & "" = f "") " & vbCrLf _
                                          & "DebugMsg(f2 & f & "" f"")" & vbCrLf _
                                          & "DebugMsg(""f= "" & f & "" f[1] = "" & f[1])" & vbCrLf _
                                          & " Return 0", _
                                          "Dim f As Single" & vbCrLf _
                                          & " f = H + L" & vbCrLf _
                                          & "f = f + O - C" & vbCrLf _
                                          & "Return 0", _
                                          "Dim fSum As Single, aa as single, i as integer" & vbCrLf _
                                          & "fSum = macd(close,2,2)" & vbCrLf _
                                          & "For i = 0 to 1 " & vbCrLf _
                                          & "    fsum = fsum + SMA(c,2)[bar] " & vbCrLf _
                                          & "    fsum = fsum[2] + SMA(c,2)[i] " & vbCrLf _
                                          & "Next" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", _
                                          "Dim fSum As Single" & vbCrLf _
                                          & "fSum = fSum[1] + C" & vbCrLf _
                                          & "If Bar > 5 Then" & vbCrLf _
                                          & "    fSum = fSum - C[5]" & vbCrLf _
                                          & "End If" & vbCrLf _
                                          & "Return C+H " & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", _
                                          "Return SMA(h,5) " & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", _
                                          "Dim n,i As Integer" & vbCrLf _
                                          & "Return 0", _
                                          "Dim n As Integer, f As Single" & vbCrLf _
                                          & "Return 0", _
                                          "Dim n As Integer, ll As Long, b As Byte, s As String, f As Single, d As Double, dt as Date, obj As Object" & vbCrLf _
                                          & "Return 0", _
                                          "Dim n,i As Integer, f, m As Single" & vbCrLf _
                                          & "Return 0", _
                                          "Dim n As Integer" & vbCrLf _
                                          & "n = 5" & vbCrLf _
                                          & "Return 0", _
                                          "Dim fSum As SIngle" & vbCrLf _
                                          & "fSum = H[3]" & vbCrLf _
                                          & "fSum = H[3] + -4 * -3" & vbCrLf _
                                          & "fSum = (H[3] + -4 )* -3" & vbCrLf _
                                          & "fSum = MACD(C,3,3)" & vbCrLf _
                                          & "fsum = fsum[ 1] + C + fSum" & vbCrLf _
                                          & "fsum = fsum + MACD(C,3,3)" & vbCrLf _
                                          & "Return 0", _
                                          "Dim fSum As Single" & vbCrLf _
                                          & "fSum = fSum[1] + C" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", _
                                          "Dim fSum As Single" & vbCrLf _
                                          & "Return 0", _
                                          " Dim fSum as single,  x, m, n  as integer" & vbCrLf _
                                          & " fsum = SMA(c,2) + 10" & vbTab & vbCrLf _
                                          & "fSum = fSum [2] + SMA(C,2)[n] + H[4] - C[x] + H[m] -c[n]" & vbCrLf _
                                          & "fSum = fSum [2] + 1" & vbCrLf _
                                          & "fsum = fsum[1] + 1" & vbCrLf _
                                          & "fsum = fsum + C[2]" & vbCrLf _
                                          & "fSum = SMA(H[2]+C, 2)" & vbCrLf _
                                          & "fsum = fsum[2] + SMA(c, bar)[m]" & vbCrLf _
                                          & "fSum = fSum[1] + C[1]*2" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", _
                                          "PlotPrice(""1"",Sma(C, 12))" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", _
                                          "PlotPrice(""2"", RSI(Sma(C, 12), 12))" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", _
                                          "Dim fSum As Single" & vbCrLf _
                                          & "Dim i      As Integer" & vbCrLf _
                                          & "fSum = fSum + C[1]/2" & vbCrLf _
                                          & "fSum = (sma(6) - sma(4) + sma(rsi(5), 3) + H)[2]/(sma(1) - sma(c, 6))[4] * -3" & vbCrLf _
                                          & "fSum = (sma(6) - sma(4) + sma(rsi(5), 3) + H)[i]/(sma(1) - sma(c, i))[4] * -3" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", _
                                          "Dim fSum As Single" & vbCrLf _
                                          & "fSum = fSUM[1] + o + h + l + c + v - o[1]/1 - h[1]/2 - l[1]/3 - c[1]*2 - 3*v[1] + O + H + L + C + V + O[2] + H[2] + L[2] + C[2] + V[2]" & vbCrLf _
                                          & vbCrLf _
                                          & "Return 0", _
                                          " Return SMA(C, 3) -1", _
                                          " Return ((-1 + SMA(C, 3)) * -4) + -6", _
                                          " Return (SMA(C, 3) +  -1) * -4", _
                                          "Dim f As Single " & vbCrLf _
                                          & "f=IIF(C > C[1], 1, 0)" & vbCrLf _
                                          & "f = (SMA(C, 5) + H ) * _" & vbCrLf _
                                          & "   (H[2] + C -6)" & vbCrLf _
                                          & " f = Trii(60, 30) - trii(60, 30)[1]" & vbCrLf _
                                          & " return f", "DIm f as single" & vbCrLf _
                                          & "f = RSI(C, 12) + RSI(C, 12) [1] + SMA(RSI(C, 12), 5) + SMA(SMA(RSI(C, 12), 2), 4)" & vbCrLf _
                                          & "Return 0", _
                                          "Return RSI(C, 12) + IIF(RSI(C, 12) [1] < H, h[6], C) + SMA(RSI(C, 12), 5) + SMA(SMA(RSI(C, 12), 2), 4)", _
                                          "Dim f As Single " & vbCrLf _
                                          & "return IIF( C > C[1], f, 0*f)", _
                                          "return IIF( C > C[1] And C[1]>C[2], 1, IIF(C < C[1] And C[1]<C[2], -1, 0))", _
                                          "return Close() + EMA(55) 'GalnoFen uses this Close()", _
                                          "Plot(""1"", C[1] + 4)" & vbCrLf _
                                          & "Return 0", _
                                          "Dim f as single" & vbCrLf _
                                          & " f = STD((C - c[1])/c[1], 25)" & vbCrLf _
                                          & " Return 0", _
                                          "Dim f, f1 , f2, n, i As Single " & vbCrLf _
                                          & " f = ema(4)[n] + c[4] - h[i]" & vbCrLf _
                                          & " i = C -3" & vbCrLf _
                                          & " f2 = ATR(4) - sma(3)[i-1] + Sma(4)[n]" & vbCrLf _
                                          & " If f2[n] < C[i] " & vbCrLf _
                                          & "   f = 6" & vbCrLf _
                                          & "End If " & vbCrLf _
                                          & "Return f", "Dim f As Single" & vbCrLf _
                                          & " f = (C -C[1])/C[1]" & vbCrLf _
                                          & " Return f", " Return (C - C[1])/C[1]", _
                                          " dim f as single " & vbCrLf _
                                          & " f = 0.33 * 2 * ( ( O - L ) / (H - L) - 0.5 ) + 0.67 * O" & vbCrLf _
                                          & "return f ", _
                                          "If Bar[5]>10 Then" & vbCrLf & vbCrLf & "End If", "Dim f As Single" & vbCrLf & "f = f", "Dim f As Single" & vbCrLf & "f = f + 1", "Dim f As Single" & vbCrLf & "f = H + f - L", "Dim f As Single" & vbCrLf & "f = f[0]", "Dim f As Single" & vbCrLf & "f = C + sma(f)", "Dim f As Single" & vbCrLf & "f = C + sma(C, f)", "Dim f As Single" & vbCrLf & "f = sma(f)", "Dim f As Single" & vbCrLf & "f = sma(C, f)", "Dim f, g, i As Single" & vbCrLf & "f=C: g = i: i = c", "#param f, 4" & vbCrLf & "f = f * c" & vbCrLf & "f = f * 2", "#PARAM Cushion, 5" & vbCrLf & "Cushion = Cushion * ATR(14)", "#PARAM Periods, 21, 1, 100", "#PARAM Periods, 21, 1, 100, True, 10, 100, 10", "#Indicator" & vbCrLf & "", "Return C", "#System" & vbCrLf & "Signal = LongSignal", "#Stop" & vbCrLf & "if Signal = LongSignal" & vbCrLf & "   Signal = ExitSignal" & vbCrLf & "End If"}
        ' Snippets are tested in list order. When bErrorOnFailure is True, the first raised
        ' failure ends the loop and leaves the remaining snippets untested.
        For lLoop As Integer = 0 To saCodeSnippet.Length - 1
            ' Progress text shown while the list runs. Subtraction binds more tightly than &, so
            ' for a list of 200 snippets the text runs from "TestVBAParsing: 0 / 199" to
            ' "TestVBAParsing: 199 / 199".
            goProcess.ProcessMajor = "TestVBAParsing: " & lLoop & " / " & saCodeSnippet.Length - 1
            ' bValidCode True and bValidToRun True: each snippet must parse, produce a line map of
            ' the right size, compile, and return one value per bar of oDP in both output arrays
            ' when it runs.
            TestVBAParsingCodeSnippet(oDP, saCodeSnippet(lLoop), True, True, bErrorOnFailure, lNumTests, lNumFailed)
        Next

    End Sub

    ''' <summary>
    ''' Works like TestVBAParsingValidCode, but these snippets contain While, Do While, Do Until,
    ''' Loop While, Loop Until and bare Do loops. Some of their conditions never change inside the
    ''' loop, such as an empty Do followed directly by Loop, so executing them could hang. They are
    ''' therefore parsed and compiled but never run.
    ''' </summary>
    Private Shared Sub TestVBAParsingValidCodeInfiniteLoops(ByVal oDP As COTDPBase, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
        'Test a number of vba snippets that should be valid and parsable
        Dim saCodeSnippet() As String = {"Dim fSum as single, i as integer" & vbCrLf _
                                         & "fSum = fSum + 2 " & vbCrLf _
                                         & "fsum = IIF(SMA(C, 2)[1] < fSum[1], SMA(C, 2) + fSum, SMA(C,3) - Ema(C, 5))" & vbCrLf _
                                         & "fSum += SMA(c,2)" & vbCrLf _
                                         & "Do While i < fSum[1] " & vbCrLf _
                                         & "    fSum += SMA(C, i)[1] + 4 * Math.Abs(fSum[1]) " & vbCrLf _
                                         & "Loop" & vbCrLf _
                                         & "Return 0", _
                                         "Dim fSum as Single " & vbCrLf _
                                         & "If fSum[1] < SMA(H, 2)[1] " & vbCrLf _
                                         & "    fSum = SMA(H, Bar)" & vbCrLf _
                                         & "Else if fSum[1] < (H + C)/2" & vbCrLf _
                                         & "    fSum = H - C/2" & vbCrLf _
                                         & "End If" & vbCrLf _
                                         & " Do " & vbCrLf _
                                         & "Loop" & vbCrLf _
                                         & "DO While Bar < 3 " & vbCrLf _
                                         & "Loop" & vbCrLf _
                                         & " Do " & vbCrLf _
                                         & " Loop while SMA(C, 2)[1] < BAr" & vbCrLf _
                                         & vbCrLf _
                                         & "Return 0", _
                                         "DO Until SMA(5) < 3 " & vbCrLf _
                                         & "Loop" & vbCrLf _
                                         & " Do " & vbCrLf _
                                         & " Loop Until SMA(C, 2)[1] < BAr" & vbCrLf _
                                         & "Return 0", _
                                         "Dim n As Integer = 6" & vbCrLf _
                                         & "While n < 10 " & vbCrLf _
                                         & "  n = n+ 1" & vbCrLf _
                                         & "End While" & vbCrLf _
                                         & vbCrLf _
                                         & "Return 0", _
                                         "Dim b as boolean = true" & vbCrLf _
                                         & "Do Until (IIF(RSI(6)[5] < H[4], H[8], C)) < H + SMA(RSI(6), 5) AndAlso Not (b) andALso _" & vbCrLf _
                                         & " ((IIF(RSI(6) < sMA(RSI(6),5), H, c[6]) + rsi(6) ) > h [3])" & vbCrLf _
                                         & "loop" & vbCrLf _
                                         & "Return 0", "Dim b as boolean = true" & vbCrLf _
                                         & "Do " & vbCrLf _
                                         & "loop Until (IIF(RSI(6)[5] < H[4], H[8], C)) < H + SMA(RSI(6), 5) AndAlso Not (b) andALso _" & vbCrLf _
                                         & " ((IIF(RSI(6) < sMA(RSI(6),5), H, c[6]) + rsi(6) ) > h [3])" & vbCrLf _
                                         & "Return 0", _
                                         "Dim b as boolean = true" & vbCrLf _
                                         & "Do While (IIF(RSI(6)[5] < H[4], H[8], C)) < H + SMA(RSI(6), 5) AndAlso Not (b) andALso _" & vbCrLf _
                                         & " ((IIF(RSI(6) < sMA(RSI(6),5), H, c[6]) + rsi(6) ) > h [3])" & vbCrLf _
                                         & "loop" & vbCrLf _
                                         & "Return 0", _
                                         "Dim b as boolean = true" & vbCrLf _
                                         & "Do " & vbCrLf _
                                         & "loop While (IIF(RSI(6)[5] < H[4], H[8], C)) < H + SMA(RSI(6), 5) AndAlso Not (b) andALso _" & vbCrLf _
                                         & " ((IIF(RSI(6) < sMA(RSI(6),5), H, c[6]) + rsi(6) ) > h [3])" & vbCrLf _
                                         & "Return 0", _
                                         "Dim b as boolean = true" & vbCrLf _
                                         & "While (IIF(RSI(6)[5] < H[4], H[8], C)) < H + SMA(RSI(6), 5) AndAlso Not (b) andALso _" & vbCrLf _
                                         & " ((IIF(RSI(6) < sMA(RSI(6),5), H, c[6]) + rsi(6) ) > h [3])" & vbCrLf _
                                         & "End While" & vbCrLf _
                                         & "Return 0", _
                                         "Dim fSMA" & vbTab & "As Single" & vbCrLf _
                                         & "Dim n" & vbTab & vbTab & "As Integer" & vbCrLf _
                                         & "Dim nTop" & vbTab & "As Integer" & vbCrLf _
                                         & "Dim nBottom" & vbTab & "As Integer" & vbCrLf _
                                         & "DIm bUP" & vbTab & vbTab & "As Boolean" & vbCrLf _
                                         & "Dim bDown" & vbTab & "As Boolean" & vbTab & vbCrLf _
                                         & "fSMA = SMA(C, 3)" & vbCrLf _
                                         & "bUp = (C<C[1])" & vbCrLf _
                                         & "bDown = C>C[1] " & vbCrLf _
                                         & "n = 2" & vbCrLf _
                                         & "While C[n] < C[n-1]" & vbCrLf _
                                         & "While bDown[2]" & vbCrLf _
                                         & "    n = n +1" & vbCrLf _
                                         & "end while" & vbCrLf _
                                         & "End While" & vbCrLf _
                                         & "Return 0", _
                                         "Dim f As Single" & vbCrLf _
                                         & "Dim n As integer" & vbCrLf _
                                         & "While f[n] < 4" & vbCrLf _
                                         & " n = n + 1" & vbCrLf _
                                         & "End While" & vbCrLf _
                                         & "Return f", _
                                         "Dim f As Single" & vbCrLf _
                                         & "Dim n As integer" & vbCrLf _
                                         & "While f[n] < sma(C, n)" & vbCrLf _
                                         & " n = n + 1" & vbCrLf _
                                         & "End While" & vbCrLf _
                                         & "Return f", _
                                         "Dim f As Single" & vbCrLf _
                                         & "Dim n As integer" & vbCrLf _
                                         & "Do While f[n] < sma(C, n)" & vbCrLf _
                                         & " n = n + 1" & vbCrLf _
                                         & "Loop" & vbCrLf _
                                         & "Return f", _
                                         "Dim f As Single" & vbCrLf _
                                         & "Dim n As integer" & vbCrLf _
                                         & "Do Until f[n] < 4" & vbCrLf _
                                         & " n = n + 1" & vbCrLf _
                                         & "Loop" & vbCrLf _
                                         & "Return f", _
                                         "Dim f As Single" & vbCrLf _
                                         & "Dim n As integer" & vbCrLf _
                                         & "DO " & vbCrLf _
                                         & " n = n + 1" & vbCrLf _
                                         & "Loop While f[n] < 4" & vbCrLf _
                                         & "Return f", _
                                         "Dim f As Single" & vbCrLf _
                                         & "Dim n As integer" & vbCrLf _
                                         & "DO " & vbCrLf _
                                         & " n = n + 1" & vbCrLf _
                                         & "Loop Until f[n] < 4" & vbCrLf _
                                         & "Return f"}
        For lLoop As Integer = 0 To saCodeSnippet.Length - 1
            ' Uses the same progress label as the main valid list, so the counter shown restarts
            ' at 0 for this shorter list.
            goProcess.ProcessMajor = "TestVBAParsing: " & lLoop & " / " & saCodeSnippet.Length - 1
            ' bValidToRun False stops TestVBAParsingCodeSnippetEx from creating and calling the
            ' indicator. That is what keeps loops that never end from stalling the test run.
            TestVBAParsingCodeSnippet(oDP, saCodeSnippet(lLoop), True, False, bErrorOnFailure, lNumTests, lNumFailed)
        Next

    End Sub

    ''' <summary>
    ''' Feeds snippets that the parser is meant to reject: misspelled type names, keywords run
    ''' together, negative bar offsets, undeclared names, unbalanced parentheses and brackets,
    ''' malformed #Param lines, assignments to parameters or to offset expressions, array
    ''' declarations, multi-dimension indexing and Select Case forms with offset or comparison
    ''' expressions.
    ''' </summary>
    Private Shared Sub TestVBAParsingInvalidCode(ByVal oDP As COTDPBase, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
        'Test a number of vba snippets that should be invalid and parsing should FAIL
        Dim saCodeSnippet() As String = {"Dim n As Intger", _
                                        "Dimn As Integer", _
                                        "fSum = SMA(C[-2], 3)+ C[1]", _
                                        "fSum = fSuma[1] + C[1]", _
                                        "blah", _
                                        "Dim fSum As Single" & vbCrLf _
                                        & "fSum = C[-5]", _
                                        "Dim fSum As Single" & vbCrLf _
                                        & "fSum = fSuma[1] + C[-5]", _
                                        "#Indicator" & vbCrLf _
                                        & "Dim nCount      As Single" & vbCrLf _
                                        & vbCrLf _
                                        & "If (c[1] > o[1])or (b[1] = c[1] > o[1]) Then" & vbCrLf _
                                        & vbCrLf _
                                        & "nCount = nCount[1] + 1" & vbCrLf _
                                        & "Else nCount = 0" & vbCrLf _
                                        & "End If" & vbCrLf _
                                        & vbCrLf _
                                        & "Plot(""Count"", nCount)" & vbCrLf _
                                        & "        ' Create a full plot" & vbCrLf _
                                        & "Return nCount", _
                                        "Dim fsum as single" & vbCrLf _
                                        & "fSum = 4" & vbCrLf _
                                        & "iffsum = 4 then" & vbCrLf _
                                        & "   fsum = 10" & vbCrLf _
                                        & "elseif fsum < fSum[1]" & vbCrLf _
                                        & "   fsum = 20" & vbCrLf _
                                        & "elseif true" & vbCrLf _
                                        & "end if" & vbCrLf _
                                        & "Return 0", _
                                        "If C > ()" & vbCrLf _
                                        & " End If" & vbCrLf _
                                        & "Return 0", _
                                        "#param ""p1"",3" & vbCrLf _
                                        & "P1 = 4", _
                                        "If (c > o) [1] or (b = c > o)[1] Then" & vbCrLf _
                                        & "End If", _
                                        "Dim fSum as single" & vbCrLf _
                                        & "Dim i as integer" & vbCrLf _
                                        & "For i = 0to 3" & vbCrLf _
                                        & "    fSum = SMA(C,3)" & vbCrLf _
                                        & "Next" & vbCrLf _
                                        & "Return 0", _
                                        "Dim fSum as single" & vbCrLf _
                                        & "Dim i as integer" & vbCrLf _
                                        & "For i=0 to3" & vbCrLf _
                                        & "    fSum = SMA(C,i)" & vbCrLf _
                                        & "Next" & vbCrLf _
                                        & "Return 0", _
                                        "Dim fSum as single" & vbCrLf _
                                        & "Dim i as integer" & vbCrLf _
                                        & "Dim fSum = SMA(C,2)" & vbCrLf _
                                        & "Whilefsum<fsum[1]" & vbCrLf _
                                        & "    fSum = SMA(C,fsum[1])" & vbCrLf _
                                        & "end while" & vbCrLf _
                                        & "Return 0", _
                                        "Dim fSum as single" & vbCrLf _
                                        & "Dim i as integer" & vbCrLf _
                                        & "Dim fSum = SMA(C,2)" & vbCrLf _
                                        & "      While fsum < fsum[i]" & vbCrLf _
                                        & "    fSum = SMA(C,fsum[i])" & vbCrLf _
                                        & "    i = i+1" & vbCrLf _
                                        & "", _
                                        "#Param""offset""12" & vbCrLf _
                                        & "Return 0", _
                                        "#Param offset"", 12" & vbCrLf _
                                        & "Return 0", _
                                        "#param ""period 12" & vbCrLf _
                                        & "Return 0", _
                                        "#param ""period"" 12" & vbCrLf _
                                        & "Return 0", _
                                        "#Param NoQuotes, 12" & vbCrLf _
                                        & "Return 0", _
                                        "dim s( 3 ) ( 4) AS integer" & vbCrLf _
                                        & "Return 0", _
                                        "Dim n As Intger" & vbCrLf _
                                        & "Return 0", _
                                        "Dimn As Integer" & vbCrLf _
                                        & "Return 0", _
                                        "fSum = fSum + C[1]" & vbCrLf _
                                        & "Return 0", _
                                        "fSum = fSuma[1] + C[1]" & vbCrLf _
                                        & "Return 0", _
                                        "blah" & vbCrLf _
                                        & "Return 0", _
                                        "Dim fSum As Single" & vbCrLf _
                                        & "fSum = C[-5]" & vbCrLf _
                                        & "Return 0", _
                                        "Dim fSum As Single" & vbCrLf _
                                        & "fSum = fSuma[1] + C[-5]" & vbCrLf _
                                        & "Return 0" _
                                        , "Dim fSum as Single" & vbCrLf _
                                        & "fSum = SMA(C[-2], 5-C[-5]" & vbCrLf _
                                        & "fSUm = SMA(C[2],5-C[-5]" & vbCrLf _
                                        & "fSum = SMA(C[-2], 5-C[5]" & vbCrLf _
                                        & "fsum = SMA(C[-2], 5), C[4)" & vbCrLf _
                                        & "fSum[1] = fSum[1] + C[1]" & vbCrLf _
                                        & "Return 0", _
                                        "Return C + IIF(C < 9, 8, 9) - V > Ema(V, 50) * 1.1", _
                                        "Dim l, high as single" & vbCrLf _
                                        & "Return 0", _
                                        "Dim f, g, i As Single" & vbCrLf _
                                        & "f=C: g = i: i = c: plot.test = plot.test", _
                                        "Dim f, g, i As Single" & vbCrLf _
                                        & "f=C: g = i: i = c: plot.test(bar) = i", _
                                        "Dim f As Single" & vbCrLf _
                                        & "#param f, 4" & vbCrLf _
                                        & "f = f * c" & vbCrLf _
                                        & "f = f * 2", _
                                        "Select case fSum[1] = fSum[3] +c[2] " & vbCrLf _
                                        & "    case 1,2 ,3,4: if Bar < SMA(C, 2) Then fsum = SMA(C, 2) + 3" & vbCrLf _
                                        & "    case 5: fSum = fSum[1] + 4" & vbCrLf _
                                        & "    Case C[1] " & vbCrLf _
                                        & "        fSum = fsum + 3" & vbCrLf _
                                        & "    Case SMA(C,3) + 4, 5, C[1], H + C, SMA(C,2), SMA(c,5)[1]" & vbCrLf _
                                        & "        fSum = fsum + 3" & vbCrLf _
                                        & "    case else " & vbCrLf _
                                        & " End Select" & vbCrLf _
                                        & "", _
                                        "dim fsum as single" & vbCrLf _
                                        & "Select case IIF(True, SMA(c,2),3)" & vbCrLf _
                                        & " case fSum = SMA(C, 1)[1] " & vbCrLf _
                                        & " ENd Select" & vbCrLf _
                                        & "Select case 1 + fSum[1]" & vbCrLf _
                                        & " ENd Select" & vbCrLf _
                                        & "Dim fSum As Single" & vbCrLf _
                                        & "fSum = fSum[1] + C + IIF(Bar>5, -C[5], 0)", _
                                        "DIm a(), b() as single" & vbCrLf _
                                        & " redim a(2), b(1)" & vbCrLf _
                                        & "", _
                                        " Dim fSum as single,  x, m, n  as integer" & vbCrLf _
                                        & " dim a as Single()()" & vbCrLf _
                                        & " dim b() as integer" & vbCrLf _
                                        & "fsum = SMA(H, 2) + (C + a(0)(0)[1]) [1]/ H[1]" & vbCrLf _
                                        & "fsum = (SMA(H, bar) + a(0)(0))/H + a(0)(0)" & vbCrLf _
                                        & "fsum = fsum[1] + (c-o[1])/c[1] + ((c-o)/c[1])[1]" & vbCrLf _
                                        & "fsum = a(0)(0)[1] + 3 + SMA(fsum, x[1])[2]" & vbCrLf _
                                        & "fsum = a(0)(0)[1] + 3 + SMA(fsum, x[1])" & vbCrLf _
                                        & "fsum = a(0)(0)[1] * ( 3 + SMA(fsum, x[1]))", _
                                        " Dim fSum as single,  x, m, n  as integer" & vbCrLf _
                                        & " dim a as Single()()" & vbCrLf _
                                        & " dim b() as integer" & vbCrLf _
                                        & " fsum = SMA(c,2) + 10" & vbTab & vbCrLf _
                                        & " b(0) = b(0) + 1" & vbCrLf _
                                        & "fSum = fSum [2] + SMA(C,2)[in] + H[4] - C[x] + H[m] -c[n]" & vbCrLf _
                                        & "fSum = fSum [2] + 1" & vbCrLf _
                                        & "fSum = fSum[C[2]] + H[a(1)(1)]" & vbCrLf _
                                        & "fsum = fsum[1] + 1" & vbCrLf _
                                        & "fsum = fsum + a(0)(0)[n]" & vbCrLf _
                                        & "fsum = fsum + C[2]" & vbCrLf _
                                        & "fSum = SMA(H[2]+C, 2)" & vbCrLf _
                                        & "fSum = a(1)(1)[1]" & vbCrLf _
                                        & "fsum = fsum[2] + SMA(c, bar)[m]" & vbCrLf _
                                        & "fsum = fsum[2] + a(0)(0)[i] + a(0)(0)[2]", _
                                        "Dim fSum As Single, aa(2) as single, i as integer" & vbCrLf _
                                        & "fSum = macd(c,2,2)" & vbCrLf _
                                        & "For i = 0 to 1 " & vbCrLf _
                                        & "    fSum = SMA(aa,aa(0))" & vbCrLf _
                                        & "    fsum = SMA(aa, bar)[bar]" & vbCrLf _
                                        & "    fsum = fsum + SMA(c,2)[bar] " & vbCrLf _
                                        & "    fsum = fsum[2] + SMA(c,2)[i] " & vbCrLf _
                                        & "    fsum = fsum + aa(0)[bar] " & vbCrLf _
                                        & "   fsum = fsum[2] + aa(0)[i] + aa(0)[2] + SMA(c,bar)[bar]" & vbCrLf _
                                        & "Next" & vbCrLf & _
                                        "", "Dim fSum , f1(  ), f2(3), f3(3, 4), h As single, a,b AS string, ll AS boolean = true,  bb AS integer () = {1,2} 'gg" & vbCrLf _
                                        & "dim x as integer(,), x1 As integer (), x2(  ,  ) AS integer, x4()() As integer, x5( 4 ) () AS integer" & vbCrLf _
                                        & "macd(c,2,2)" & vbCrLf _
                                        & "dim s( 3 ) ( ) AS integer, a1, b1 as integer " & vbCrLf _
                                        & "f2(0) = 5" & vbCrLf _
                                        & "f2(0) = f2(0) + 1" & vbCrLf _
                                        & "fSum = IIF(True, fSum + 1, fSum -1)" & vbCrLf _
                                        & "SMA(f2, f2(3))"}
        For lLoop As Integer = 0 To saCodeSnippet.Length - 1
            ' The label differs from the valid lists so that progress through the invalid snippets
            ' can be told apart on screen.
            goProcess.ProcessMajor = "TestVBAParsing (invalid code): " & lLoop & " / " & saCodeSnippet.Length - 1
            ' With bValidCode False, TestVBAParsingCodeSnippetEx makes no pass or fail check of
            ' its own. For these snippets, the only check that can add a failure is the
            ' case-variant comparison in TestVBAParsingCodeSnippet, which requires the generated
            ' text to match, apart from letter case, whatever the casing of the input.
            TestVBAParsingCodeSnippet(oDP, saCodeSnippet(lLoop), False, False, bErrorOnFailure, lNumTests, lNumFailed)
        Next

    End Sub

    ''' <summary>
    ''' Counts one test per snippet, then parses the snippet in four forms and returns the code
    ''' generated from the unchanged form. Pass 0 parses the text as written and keeps its output as
    ''' the reference. Pass 1 parses every split of the text into an upper-case head and a
    ''' lower-case tail, and counts a failure for each output that differs from the reference other
    ''' than in letter case. Pass 2 collapses the snippet into one colon-separated line, and pass 3
    ''' breaks it at every space with a line continuation. Both must pass the same checks as the
    ''' original form.
    ''' </summary>
    Private Shared Function TestVBAParsingCodeSnippet(ByVal oDP As COTDPBase, ByVal sCodeSnippet As String, ByVal bValidCode As Boolean, ByVal bValidToRun As Boolean, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer) As String
        ' Lets the message loop run before each snippet, so the progress text set by the callers
        ' is painted and the window keeps responding during long runs.
        Application.DoEvents()

        'sometimes the code is expected to be valid but require an indicator to run
        'in that case, return correct code, but don't run it
        lNumTests += 1
        ' sCompareTest starts as Nothing and is assigned only at the end of pass 0, so every
        ' comparison made in pass 1 is against the output for the unchanged snippet.
        Dim sTest As String = Nothing, sCompareTest As String = Nothing, sTestResult As String
        ' The pass order matters: pass 1 reads sCompareTest, which exists only after pass 0 has
        ' run. Reordering the cases would compare the case variants against Nothing.
        For lTest = 0 To 3
            Select Case lTest
                Case 0
                    sTest = sCodeSnippet
                Case 1
                    'test mixed case, need to compare result again...
                    For lCharPos As Integer = 0 To sCodeSnippet.Length
                        ' Upper-cases the first lCharPos characters and lower-cases the rest.
                        ' Substring(Length) returns an empty string, so the final position is
                        ' valid. For "Return C", which has 8 characters, positions 0 to 8 give 9
                        ' variants: "return c", "Return c", "REturn c", and so on up to "RETURN
                        ' C".
                        sTest = sCodeSnippet.Substring(0, lCharPos).ToUpper & sCodeSnippet.Substring(lCharPos).ToLower
                        ' Case variants are only parsed, because bCompile and bValidToRun are
                        ' passed as False; compiling and running happen once per pass, not once
                        ' per character. Each variant still counts its own failure, so one snippet
                        ' can add many failures while lNumTests rose by only one.
                        sTestResult = TestVBAParsingCodeSnippetEx(oDP, sTest, bValidCode, False, False, bErrorOnFailure, lNumTests, lNumFailed)
                        ' CompareMethod.Text ignores letter case, so the generated code may echo
                        ' identifiers in the casing of the input but must otherwise be identical
                        ' to the reference.
                        If StrComp(sCompareTest, sTestResult, CompareMethod.Text) <> 0 Then
                            lNumFailed += 1
                            If bErrorOnFailure Then
                                ' Raised from inside the character loop with error number -1, so
                                ' the remaining case variants and passes 2 and 3 for this snippet
                                ' never run.
                                Err.Raise(-1, "TestVBAParsingCodeSnippet", "Modifying case, changes code generated: " & sTest)
                            End If
                        End If
                    Next
                Case 2
                    ' Comments are removed first. A comment runs to the end of its line, so once
                    ' the lines are joined with colons it would swallow every statement that
                    ' followed it.
                    sTest = StripComments(sCodeSnippet)
                    Dim sTmp As String
                    ' Repeats until a pass changes nothing. Each Replace removes only one
                    ' character after an underscore, so a run of blanks needs several rounds: "_ "
                    ' & vbTab & " " becomes "_" & vbTab & " ", then "_ ", then "_", and a third
                    ' round finds nothing left to change.
                    Do
                        sTmp = sTest
                        'remove whitespace after line continuation
                        sTest = sTest.Replace("_ ", "_")
                        sTest = sTest.Replace("_" & vbTab, "_")
                    Loop While sTest <> sTmp
                    ' After the cleanup, every continuation is exactly "_" followed by vbCrLf, so
                    ' it becomes one space and the continued line joins the line before it. This
                    ' must come before the next Replace, or the continuation's line break would
                    ' become a colon and split the statement in two.
                    sTest = sTest.Replace("_" & vbCrLf, " ")
                    ' Every remaining line break becomes a statement separator. For example, "Dim
                    ' f As Single" & vbCrLf & "f = C _" & vbCrLf & "+ 5" ends as "Dim f As
                    ' Single:f = C  + 5", one line in which the continuation has turned into
                    ' spaces.
                    sTest = sTest.Replace(vbCrLf, ":")
                ' Every space becomes " _" plus a line break, so "Return C" becomes "Return _" &
                ' vbCrLf & "C". Where the snippet already had " _" before a break, the result
                ' holds a line that is just "_"; the second Replace puts a space before such
                ' underscores. So "C _" & vbCrLf & "+" ends as the three lines "C _", " _" and
                ' "+".
                Case 3
                    ' Comments are removed first, because a " _" inserted inside a comment would
                    ' be part of the comment text and would not continue the line, leaving the
                    ' split pieces as separate and broken statements.
                    sTest = StripComments(sCodeSnippet)
                    'test a version of the code in which all spaces are after line continuation
                    sTest = sTest.Replace(" ", " _" & vbCrLf)
                    'make sure that line starting with line continuation is OK
                    sTest = sTest.Replace(vbCrLf & "_", vbCrLf & " _")
            End Select

            ' Runs the full check for passes 0, 2 and 3, and for the last case variant, the
            ' all-upper-case text, which is still held in sTest after pass 1. Compiling is
            ' requested only when the snippet is expected to be valid, and running also needs
            ' bValidToRun.
            sTestResult = TestVBAParsingCodeSnippetEx(oDP, sTest, bValidCode, bValidCode, bValidToRun, bErrorOnFailure, lNumTests, lNumFailed)

            ' Only the output of pass 0 is kept, as the reference for pass 1 and as the return
            ' value. The outputs of the later passes are checked, then discarded.
            If lTest = 0 Then
                sCompareTest = sTestResult
            End If

        Next
        Return sCompareTest
    End Function

    ''' <summary>
    ''' Parses one snippet into a complete module. For code expected to be valid, it then checks
    ''' that code was produced with an OK parse status, that the number of generated lines matches
    ''' the line map, and, if bCompile is set, that the code compiles and, if bValidToRun is set,
    ''' that it runs. A parse or line-map failure skips the later checks. Each failed check counts
    ''' one failure, logs the snippet and, with bErrorOnFailure, raises error -1. The generated text
    ''' is returned in every case that does not raise, and lNumTests is never changed here.
    ''' </summary>
    Private Shared Function TestVBAParsingCodeSnippetEx(ByVal oDP As COTDPBase, ByVal sCodeSnippet As String, ByVal bValidCode As Boolean, ByVal bCompile As Boolean, ByVal bValidToRun As Boolean, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer) As String

        ' Expected to hold one entry per generated line once Parse returns; its Count is compared
        ' with the generated line count below.
        Dim oErrors As SortedList(Of Integer, Integer) = Nothing
        ' Creates a new compiler on every call and registers it with the IDE under the name
        ' TestCodeSnippet, the same name passed to GetProcInfo and to the CVBAIndicator created
        ' further down.
        Dim oCompiler As New CVBCompiler("TestCodeSnippet", enuVBACompileProject.enuCompileGlobal)
        goIDE.AddVBCompiler(oCompiler)
        Dim sCode As String, sNameSpace As String = Nothing, sReturnType As String = Nothing, sFunction As String = Nothing, oReturnType As Type = Nothing
        Dim sOutput As String = Nothing, sErrorList As String = Nothing
        ' Fetches the namespace, the return type as text, the return Type and the function text
        ' for the TestCodeSnippet procedure. All four are passed on to Parse, so the generated
        ' module has the shape that the indicator runner below calls into.
        CVBAIndicator.GetProcInfo("TestCodeSnippet", sNameSpace, sReturnType, oReturnType, sFunction)
        ' Parse records success in bOK, which is checked together with the returned text.
        Dim oParseStatus As New CParseStatus
        ' Parses over the bar range "0" to "NumRec-1" and appends an extra ByVal _bPlotFlag
        ' parameter to the generated procedure. The delegates give the parser name lookup,
        ' argument types, and the constant and keyword checks held by goIDE, so the result depends
        ' on what the IDE currently knows.
        sCode = Parse("_ModTestCodeSnippet", Nothing, sCodeSnippet, "0", "NumRec-1", False, sNameSpace, "TestCodeSnippet", sReturnType, ", ByVal _bPlotFlag As Boolean", True, oReturnType, True, oParseStatus, oErrors, AddressOf GetOtherName, AddressOf goIDE.GetArgType, Nothing, AddressOf goIDE.IsNETConstant, AddressOf IsValidDotNetKeyWord, AddressOf goIDE.IsOmniLanguageKeyword)
        ' Set before any check, so the generated text is returned even when a later check counts a
        ' failure.
        TestVBAParsingCodeSnippetEx = sCode

        ' Snippets expected to be invalid skip every check below, so nothing in this method counts
        ' them as failures.
        If bValidCode Then
            ' An empty result counts as a failure even if bOK is True, and a failed status counts
            ' even if some text came back.
            If sCode Is Nothing OrElse sCode.Length = 0 OrElse oParseStatus.bOK = False Then
                lNumFailed += 1
                Log("Failed to parse: " & sCodeSnippet)
                If bErrorOnFailure Then
                    Err.Raise(-1, "TestParseCode", "Failed to parse: " & sCodeSnippet)
                End If
            ElseIf NumLines(sCode, True) <> oErrors.Count Then
                lNumFailed += 1
                Log("TestVBAParsingCodeSnippet: Linenumber array has wrong size!: " & sCodeSnippet)
                If bErrorOnFailure Then
                    Err.Raise(-1, "TestVBAParsingCodeSnippet", "Linenumber array has wrong size!: " & sCodeSnippet)
                End If
            ElseIf bCompile Then
                ' Compiles the generated module against the framework and application assemblies
                ' listed, with the listed namespaces imported and AppPath\Dlls as the search
                ' folder. The outcome is read afterwards from oCompiler.Compiled, not from the
                ' call's return value.
                oCompiler.Compile(False, {sCode}, True, False, "Microsoft.VisualBasic.dll,System.dll,System.Data.dll,System.Drawing.dll,System.Windows.Forms.dll,System.Xml.dll,EldeLin.dll,OSLanguage.dll", "Microsoft.VisualBasic,System,System.Collections,System.Data,System.Diagnostics,System.Drawing,System.Windows.Forms,System.Drawing.Color,EldeLin,OSLanguage,OSLanguage.Signal", New String() {AppPath & "\Dlls"}, "", sOutput, sErrorList, Nothing)
                If oCompiler.Compiled = False Then
                    lNumFailed += 1
                    Log("Failed to compile: " & sCodeSnippet)
                    If bErrorOnFailure Then
                        Err.Raise(-1, "TestParseCode", "Failed to compile: " & sCodeSnippet)
                    End If
                End If

                ' Runs the compiled snippet as an indicator on oDP. Callers pass False for
                ' snippets that could loop without end or that are meant to be parsed and compiled
                ' only.
                If bValidToRun Then
                    Dim oIndi As New CVBAIndicator("TestCodeSnippet", False, False)

                    Dim afIndicatorData() As Single, afData2() As Single, bFullAtStart As Boolean
                    ' A False return is treated as a failed call into the generated code. A True
                    ' return still requires both output arrays to hold exactly one value per bar.
                    If oIndi.GetEntryFilterData(oDP, New OSIndi.CIndicatorLib, afIndicatorData, afData2, bFullAtStart) Then
                        ' Disposed on both branches before any Err.Raise, so a raised failure does
                        ' not leave the indicator alive.
                        oIndi.Dispose()
                        ' With oDP holding N bars, both arrays must have exactly N elements; a
                        ' mismatch in either one counts as a single failure.
                        If afIndicatorData.Length <> oDP.NumRec OrElse afData2.Length <> oDP.NumRec Then
                            lNumFailed += 1
                            Log("Invalid indicator length: " & sCodeSnippet)
                            If bErrorOnFailure Then
                                Err.Raise(-1, "TestParseCode", "Invalid indicator length: " & sCodeSnippet)
                            End If
                        End If
                    Else
                        oIndi.Dispose()
                        lNumFailed += 1
                        Log("TestParseCode: Call into VBA code failed: " & sCodeSnippet)
                        If bErrorOnFailure Then
                            Err.Raise(-1, "TestParseCode", "TestParseCode: Call into VBA code failed: " & sCodeSnippet)
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Removes the comment from each line and rejoins the lines with vbCrLf. That is the line break
    ''' the Replace calls in passes 2 and 3 search for, so those rewrites see CRLF breaks whatever
    ''' the input used.
    ''' </summary>
    Private Shared Function StripComments(ByVal sCode As String) As String
        Dim sLines() As String = SplitIntoLines(sCode, True)
        For lLoop As Integer = 0 To sLines.Length - 1
            ' The value GetComment returns is discarded. The array element itself is passed, so
            ' any change GetComment makes to its argument stays in sLines and is carried into the
            ' joined text.
            CTokenize.GetComment(sLines(lLoop))
        Next
        sCode = String.Join(vbCrLf, sLines)
        Return sCode
    End Function
#End Region

#Region "TestVBALineNumbers"
    ''' <summary>
    ''' Builds its own COM data set the same way TestVBA does, then would pass each listed snippet
    ''' to the parsing checks with bValidToRun False. The snippet list here is empty, so only the
    ''' data set is created and neither counter changes.
    ''' </summary>
    Private Sub TestVBALineNumber(ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
        Dim oTesting As IOTTesting = CreateObject("OS.CTesting")
        Dim oDP As COTDPBase = CreateObject("OTVotingEngine.CDP")

        oTesting.CreateDataSet(0, oDP, 500, enuPeriodicity.enuPeriodDaily, 1, True)

        'Test a number of vba snippets that should be valid and parsable
        Dim saCodeSnippet() As String = {}
        Dim sCodeSnippet As String = Nothing
        ' With an empty array the upper bound is -1, so the loop body runs zero times.
        For lLoop As Integer = 0 To saCodeSnippet.Length - 1
            goProcess.ProcessMajor = "TestVBALineNumber: " & lLoop & " / " & saCodeSnippet.Length - 1
            TestVBAParsingCodeSnippet(oDP, sCodeSnippet, True, False, bErrorOnFailure, lNumTests, lNumFailed)
        Next

    End Sub
#End Region

#Region "TestVBAIntellisense"
    ''' <summary>
    ''' Checks that the text produced by the formula building blocks compiles. It writes a test
    ''' indicator into the IDE that assigns four renderings of every Indicators and Plugins block to
    ''' f, followed by a series of plot calls, then saves it and compiles the global project. It
    ''' then deletes the file and compiles again, so the project is checked without the test file as
    ''' well. One test is counted; a missing block collection or a failed compile each add a
    ''' failure.
    ''' </summary>
    Public Sub TestVBAIntellisense(ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
        Dim sError As String = String.Empty
        Try
            ' Counted once for the whole building-block check, however many blocks are rendered.
            lNumTests += 1
            ' Indicator script folder, relative to UserAppPath\VBA; the folder is created on disk
            ' before the file is added to the tree.
            Dim sScriptDir As String = CIDE.GetScriptDirectory(enumVBAScriptType.enuIndicator, "")
            System.IO.Directory.CreateDirectory(UserAppPath & "\VBA" & sScriptDir)
            ' From here on, sScriptDir holds the relative file path. UserAppPath & "\VBA" &
            ' sScriptDir is the full path used when the file is deleted.
            sScriptDir &= "\TestVBAIntellisense.txt"
            ' The IDE window is shown first because the file tree, the building-block manager and
            ' the editor control used below all belong to it.
            goIDE.ShowIDE(True)
            goIDE.mfrmIDE.AddFileToTree(sScriptDir, True, True)

            ' Starts the text with the #Indicator directive and declares f, so that every
            ' generated assignment below has a declared target.
            Dim sIndicator As String = "#Indicator" & vbCrLf & vbCrLf & "'Test code generated to make sure that building blocks generate code which compiles" & vbCrLf & "Dim f  As Single" & vbCrLf & vbCrLf

            With goIDE.mfrmIDE.ctlFormulaBuildingBlocks1.BuildingBlocksMgr.Categories
                Dim oBlocks As SortedList

                ' A collection that cannot be found adds a failure, but the rest of the indicator
                ' is still built and compiled, so one run can report both a missing collection and
                ' a compile result.
                oBlocks = goIDE.mfrmIDE.ctlFormulaBuildingBlocks1.BuildingBlocksMgr.GetBlockCollection("Indicators")
                If oBlocks Is Nothing Then
                    lNumFailed += 1

                Else
                    For Each oBuildingBlock As CFormulaBuildingBlock In oBlocks.Values
                        ' Each block is rendered four times, and only the first and last
                        ' GetBlockText flags change: (False, True, True, True), (True, True, True,
                        ' True), (False, True, True, False) and (True, True, True, False). Every
                        ' rendering is assigned to f on a line of its own, so an error in any one
                        ' of them makes the whole compile fail.
                        sIndicator &= "f=" & oBuildingBlock.GetBlockText(False, True, True, True) & vbCrLf
                        sIndicator &= "f=" & oBuildingBlock.GetBlockText(True, True, True, True) & vbCrLf

                        sIndicator &= "f=" & oBuildingBlock.GetBlockText(False, True, True, False) & vbCrLf
                        sIndicator &= "f=" & oBuildingBlock.GetBlockText(True, True, True, False) & vbCrLf

                    Next
                End If

                ' Plugin blocks get the same four renderings as indicator blocks, under the same
                ' rule that a missing collection adds a failure.
                oBlocks = goIDE.mfrmIDE.ctlFormulaBuildingBlocks1.BuildingBlocksMgr.GetBlockCollection("Plugins")
                If oBlocks Is Nothing Then
                    lNumFailed += 1
                Else
                    For Each oBuildingBlock As CFormulaBuildingBlock In oBlocks.Values
                        sIndicator &= "f=" & oBuildingBlock.GetBlockText(False, True, True, True) & vbCrLf
                        sIndicator &= "f=" & oBuildingBlock.GetBlockText(True, True, True, True) & vbCrLf

                        sIndicator &= "f=" & oBuildingBlock.GetBlockText(False, True, True, False) & vbCrLf
                        sIndicator &= "f=" & oBuildingBlock.GetBlockText(True, True, True, False) & vbCrLf
                    Next
                End If

                ' Each plot function is written three times with a growing argument list: the bare
                ' series, then a colour, then a colour and one more number. All of them are
                ' compiled in the same indicator as the blocks.
                sIndicator &= "Plot(""LinePlot1"", C)" & vbCrLf
                sIndicator &= "Plot(""LinePlot2"", C+1, red)" & vbCrLf
                sIndicator &= "Plot(""LinePlot3"", 3, red, 2)" & vbCrLf

                sIndicator &= "PlotHist(""PlotHist1"", C, C+2)" & vbCrLf
                sIndicator &= "PlotHist(""PlotHist2"", C, SMA(C, 15), green)" & vbCrLf
                sIndicator &= "PlotHist(""PlotHist3"", C, IIF(C>O, C, O), blue, 1)" & vbCrLf

                sIndicator &= "PlotPrice(""PlotPrice1"", C)" & vbCrLf
                sIndicator &= "PlotPrice(""PlotPrice2"", C+1, blue)" & vbCrLf
                sIndicator &= "PlotPrice(""PlotPrice3"", SMA(C, 15), blue, 1)" & vbCrLf

                ' Trend-line calls take two bar and value pairs. Here one point is the current bar
                ' with its close and the other is five bars back, using Bar-5 and H[5].
                sIndicator &= "PlotPriceTrendLine(""PlotPriceTrendLine1"", Bar, C, Bar-5, H[5])" & vbCrLf
                sIndicator &= "PlotPriceTrendLine(""PlotPriceTrendLine2"", Bar, C, Bar-5, H[5], blue)" & vbCrLf
                sIndicator &= "PlotPriceTrendLine(""PlotPriceTrendLine3"", Bar, C, Bar-5, H[5], Blue, 1)" & vbCrLf

                sIndicator &= "PlotTrendLine(""PlotTrendLine1"", Bar, C, Bar-5, H)" & vbCrLf
                sIndicator &= "PlotTrendLine(""PlotTrendLine2"", Bar, C, Bar-5, H, blue)" & vbCrLf
                sIndicator &= "PlotTrendLine(""PlotTrendLine3"", Bar, C, Bar-5, H, Blue, 1)" & vbCrLf

                sIndicator &= "PlotVolume(""PlotVolume1"", V)" & vbCrLf
                sIndicator &= "PlotVolume(""PlotVolume2"", SMA(V, 15)*3, black)" & vbCrLf
                sIndicator &= "PlotVolume(""PlotVolume3"", SMA(V, 15), black, 1)" & vbCrLf

                sIndicator &= "PlotVolumeTrendLine(""PlotVolumeTrendLine1"", Bar, V, Bar-5, V[5]/2)" & vbCrLf
                sIndicator &= "PlotVolumeTrendLine(""PlotVolumeTrendLine2"", Bar, V, Bar-5, V[5], blue)" & vbCrLf
                sIndicator &= "PlotVolumeTrendLine(""PlotVolumeTrendLine3"", Bar, V, Bar-5, V[5], Blue, 1)" & vbCrLf

                ' The indicator returns f, so its value is whatever the last assignment above left
                ' in it.
                sIndicator &= vbCrLf & "Return f"

            End With

            ' Replaces the editor's text with the generated indicator and saves it before the
            ' global compile runs.
            goIDE.mfrmIDE.moTextEditorControl.Text = sIndicator
            goIDE.mfrmIDE.SaveCode(False)

            Dim sCompileErrors As String = Nothing
            ' A failed compile deletes the file and ends the test here, before the second
            ' compile.
            If goIDE.Compile(enuVBACompileProject.enuCompileGlobal, "", False, False, False, False, Nothing, sCompileErrors) = False Then
                lNumFailed += 1
                goIDE.mfrmIDE.DeleteVBAFile(UserAppPath & "\VBA" & sScriptDir)
                Exit Sub
            End If

            ' Removing the test file and compiling again checks that the global project still
            ' compiles without it. A failure at this point is counted separately from the first
            ' compile.
            goIDE.mfrmIDE.DeleteVBAFile(UserAppPath & "\VBA" & sScriptDir)
            If goIDE.Compile(enuVBACompileProject.enuCompileGlobal, "", False, False, False, False, Nothing, sCompileErrors) = False Then
                lNumFailed += 1
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub
#End Region

#Region "TestVBAWrappers"
    ''' <summary>
    ''' Checks that every editor keyword entry in the Indicator or Plugins category that names a
    ''' class can be created through gdelCreatePlottable. One test is counted for the whole list,
    ''' plus one failure for each class that cannot be created, except those the existing comment
    ''' exempts. The temporary editor host is disposed in Finally whether or not an exception is
    ''' caught.
    ''' </summary>
    Public Sub TestVBAWrappers(ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
        Dim sError As String = String.Empty
        Dim oTextEditorHost As TextEditorControl = Nothing
        Try
            Dim lLoop As Integer
            Dim oData As KeywordProperty
            ' The host is built from AppPath and msLanguageDll before the shared attribute list is
            ' read, and it is kept until Finally disposes it.
            oTextEditorHost = New TextEditorControl(False, AppPath, msLanguageDll)
            Dim slAttributes As SortedList
            'when the assembly is reloaded, new wrappers are created
            'we must make sure that all wrappers are correctly registered
            lNumTests += 1

            ' A SortedList of KeywordProperty entries, read by index below.
            slAttributes = TextEditorControl.GetAttributeList
            For lLoop = 0 To slAttributes.Count - 1
                oData = slAttributes.GetByIndex(lLoop)

                ' Only the two categories checked here lead to gdelCreatePlottable; entries in
                ' every other category are passed over.
                Select Case oData.sCategory
                    Case "Indicator", "Plugins"
                        ' Entries with an empty class name are skipped and are never counted as
                        ' failures.
                        If oData.sClassName.Length > 0 Then
                            If gdelCreatePlottable(oData.sClassName) Is Nothing Then
                                ' Class names containing "BrisaNex" are not counted as
                                ' failures when creation returns Nothing.
                                If oData.sClassName.IndexOf("BrisaNex") < 0 Then
                                    lNumFailed += 1
                                    Log("Error:Can not create object! Check the VBA wrapper for:" & oData.sClassName)
                                    If bErrorOnFailure Then
                                        Err.Raise(-1, "CTesting.TestVBAWrappers", "Can not create object! Check the VBA wrapper for:" & oData.sClassName)
                                    End If
                                End If
                            End If
                        End If
                End Select

            Next

            oData = Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        Finally
            ' Guarded because the constructor may throw before oTextEditorHost is assigned, which
            ' would leave it Nothing.
            If oTextEditorHost IsNot Nothing Then oTextEditorHost.Dispose()
        End Try
    End Sub
#End Region

#Region "TestVBABarByBarCalculations"
    ''' <summary>
    ''' Compares compiled snippet output with values computed directly by the indicator library, on
    ''' an eight-bar data set whose open, high, low and close are all 0, 2, 4, up to 14. Each
    ''' expected array is built just before its snippet is checked. The parser and compiler are
    ''' shared across all the checks, and the compiler is reset inside TestVBABarByBarCalculation.
    ''' One test is counted per snippet.
    ''' </summary>
    Private Shared Sub TestVBABarByBarCalculations(ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
        Dim oParser As New CParser
        ' One compiler serves every snippet; TestVBABarByBarCalculation resets its assembly before
        ' each new compile, so module and function names can be reused.
        Dim oCompiler As New CVBCompiler(msNAMESPACE, enuVBACompileProject.enuCompileGlobal)
        Dim oIndiLib As New OSIndi.CIndicatorLib

        ' A fresh COM data-provider object, filled only by InitTestData, so these checks do not
        ' depend on the data set that TestVBA generates.
        Dim oDP As COTDPBase = CreateObject("OTVotingEngine.CDP")

        ' The four price arrays are identical, so every price series is the same. On bar 3, for
        ' example, O+H+L+C is 6*4 = 24, and C-O is 0 on every bar.
        InitTestData(oDP, {0, 2, 4, 6, 8, 10, 12, 14}, {0, 2, 4, 6, 8, 10, 12, 14}, {0, 2, 4, 6, 8, 10, 12, 14}, {0, 2, 4, 6, 8, 10, 12, 14})

        Dim sCodeSnippet As String, afGoldenStandard() As Single, lLoop As Integer
        sCodeSnippet = "Return MACD(L, 1, 2)"
        ' Sized to NumRec, which is 8 after InitTestData, and zero-filled, so any bar the library
        ' leaves unset stays 0.
        ReDim afGoldenStandard(oDP.NumRec - 1)
        ' afData is scratch input reused by several later expectations, so its contents at each
        ' step depend on the code that ran before it.
        Dim afData(oDP.NumRec - 1) As Single
        ' The expected output is the library's MACD of the low series with periods 1 and 2,
        ' computed over bars 0 to NumRec-1.
        oIndiLib.indMACD(0, oDP.NumRec, oDP.ArrLow, 1, 2, afGoldenStandard)
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

        sCodeSnippet = "Return SMA(L, 3)"
        ReDim afGoldenStandard(oDP.NumRec - 1)
        oIndiLib.indSimpleMovAvg(0, oDP.NumRec, oDP.ArrLow, 3, afGoldenStandard)
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

        sCodeSnippet = "Return SMA(L + C, 3)"
        ReDim afGoldenStandard(oDP.NumRec - 1)
        For lLoop = 0 To oDP.NumRec - 1
            ' The input for the expected value is the per-bar sum of close and low, for example
            ' 4+4 = 8 on bar 2 and 14+14 = 28 on bar 7.
            afData(lLoop) = oDP.ArrClose(lLoop) + oDP.ArrLow(lLoop)
        Next
        oIndiLib.indSimpleMovAvg(0, oDP.NumRec, afData, 3, afGoldenStandard)
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

        ' The lower-case name and the trailing space check that the generated code does not depend
        ' on how the call is spelled or padded.
        sCodeSnippet = "Return macd(L, 3, 6) "
        ReDim afGoldenStandard(oDP.NumRec - 1)
        oIndiLib.indMACD(0, oDP.NumRec, oDP.ArrLow, 3, 6, afGoldenStandard)
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

        sCodeSnippet = "Return macd(L + C, 3, 6)"
        ReDim afGoldenStandard(oDP.NumRec - 1)
        For lLoop = 0 To oDP.NumRec - 1
            afData(lLoop) = oDP.ArrClose(lLoop) + oDP.ArrLow(lLoop)
        Next
        oIndiLib.indMACD(0, oDP.NumRec, afData, 3, 6, afGoldenStandard)
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

        ' Close and C are both checked against oDP.Close bar by bar, so the two spellings must
        ' give the same series.
        sCodeSnippet = "Return Close"
        ReDim afGoldenStandard(oDP.NumRec - 1)
        For lLoop = 0 To oDP.NumRec - 1
            afGoldenStandard(lLoop) = oDP.Close(lLoop)
        Next
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

        sCodeSnippet = "Return C"
        ReDim afGoldenStandard(oDP.NumRec - 1)
        For lLoop = 0 To oDP.NumRec - 1
            afGoldenStandard(lLoop) = oDP.Close(lLoop)
        Next
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

        sCodeSnippet = "Return O+H+L+C"
        ReDim afGoldenStandard(oDP.NumRec - 1)
        For lLoop = 0 To oDP.NumRec - 1
            afGoldenStandard(lLoop) = oDP.Open(lLoop) + oDP.High(lLoop) + oDP.Low(lLoop) + oDP.Close(lLoop)
        Next
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

        ' The loop starts at 1 because bar 0 has no previous close, so bar 0 stays 0 in the
        ' expected array. Bar 1 is (2-2)/0 = 0/0, which is NaN; from bar 2 onward, C equals O, so
        ' every value is 0, for example (4-4)/2 = 0.
        sCodeSnippet = "Return (C-O) / C[1]"
        ReDim afGoldenStandard(oDP.NumRec - 1)
        For lLoop = 1 To oDP.NumRec - 1
            afGoldenStandard(lLoop) = (oDP.Close(lLoop) - oDP.Open(lLoop)) / oDP.Close(lLoop - 1)
        Next
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

        ' The expected values go straight into afData, which is then passed as the golden array.
        ' Bar 1 is (2-0)/2 = 1, bar 2 is (4-2)/4 = 0.5 and bar 3 is 2/6, about 0.333; bar 0 stays
        ' 0.
        sCodeSnippet = "Return (C -C[1])/C"
        ReDim afData(oDP.NumRec - 1)
        For lLoop = 1 To oDP.NumRec - 1
            afData(lLoop) = (oDP.ArrClose(lLoop) - oDP.ArrClose(lLoop - 1)) / oDP.ArrClose(lLoop)
        Next
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afData)

        ' Uses afData exactly as the previous snippet left it, so these two blocks must stay in
        ' this order.
        sCodeSnippet = "Return SMA((C -C[1])/C, 3)"
        ReDim afGoldenStandard(oDP.NumRec - 1)
        oIndiLib.indSimpleMovAvg(0, oDP.NumRec, afData, 3, afGoldenStandard)
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

        ' Dividing by the previous close makes bar 1 (2-0)/0, which is positive infinity in
        ' floating point. Bar 2 gives 2/2 = 1 and bar 3 gives 2/4 = 0.5. These values, the
        ' infinity included, are the input to the library SMA that produces the expected output.
        sCodeSnippet = "Return SMA((C -C[1])/C[1], 3)"
        ReDim afData(oDP.NumRec - 1)
        For lLoop = 1 To oDP.NumRec - 1
            afData(lLoop) = (oDP.ArrClose(lLoop) - oDP.ArrClose(lLoop - 1)) / oDP.ArrClose(lLoop - 1)
        Next
        ReDim afGoldenStandard(oDP.NumRec - 1)
        oIndiLib.indSimpleMovAvg(0, oDP.NumRec, afData, 3, afGoldenStandard)
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

        ' Checks that a period held in a variable gives the same result as the literal period 3,
        ' and that returning shortMa finds the variable declared as ShortMA.
        sCodeSnippet = "Dim myShortPeriods" & vbTab & "As Integer" & vbCrLf _
                & "Dim ShortMA" & vbTab & vbTab & vbTab & "As Single" & vbCrLf _
                & "myShortPeriods = 3" & vbCrLf _
                & "ShortMA = SMA(C, myShortPeriods)" & vbCrLf _
                & "Return shortMa"
        ReDim afGoldenStandard(oDP.NumRec - 1)
        oIndiLib.indSimpleMovAvg(0, oDP.NumRec, oDP.ArrClose, 3, afGoldenStandard)
        TestVBABarByBarCalculation(bErrorOnFailure, lNumTests, lNumFailed, oParser, oCompiler, oDP, sCodeSnippet, afGoldenStandard)

    End Sub

    ''' <summary>
    ''' Parses a snippet into module modTestParseCode with function _TestFunction1, compiles it with
    ''' the shared compiler, calls it through a delegate on oDP and compares every element with
    ''' afGoldenStandard. A compile failure, a wrong result length or the first bar that differs
    ''' each add one failure and end the check for that snippet.
    ''' </summary>
    Private Shared Sub TestVBABarByBarCalculation(ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer, ByVal oParser As CParser, ByVal oCompiler As CVBCompiler, ByVal oDP As COTDPBase, ByVal sCodeSnippet As String, ByVal afGoldenStandard() As Single)
        Dim oParseStatus As New CParseStatus

        lNumTests += 1
        ' The module and function names given here must match those passed to
        ' GetDelegateFromAssembly below. The range strings "0" and "NumRec-1" request every bar,
        ' and no line map is collected.
        Dim sCode As String = CParser.Parse("modTestParseCode", Nothing, sCodeSnippet, "0", "NumRec-1", False, "Public Function _TestFunction1(ByVal SymbolData As CNSDPBase) As Single()", "_TestFunction1", "", "", False, GetType(Single()), False, oParseStatus, Nothing, AddressOf GetOtherName, AddressOf goIDE.GetArgType, Nothing, AddressOf goIDE.IsNETConstant, AddressOf IsValidDotNetKeyWord, AddressOf goIDE.IsOmniLanguageKeyword)
        Dim sOutput As String = Nothing, sErrorList As String = Nothing

        ' A compiler that still holds the assembly from the previous snippet is reset first, so
        ' the new module can be compiled under the same names.
        If oCompiler.Compiled = True Then
            oCompiler.ResetAssembly()
        End If

        ' Uses the same reference and import lists as TestVBAParsingCodeSnippetEx, so both tests
        ' compile against the same assemblies and namespaces.
        If oCompiler.Compile(False, {sCode}, True, False, "Microsoft.VisualBasic.dll,System.dll,System.Data.dll,System.Drawing.dll,System.Windows.Forms.dll,System.Xml.dll,EldeLin.dll,OSLanguage.dll", "Microsoft.VisualBasic,System,System.Collections,System.Data,System.Diagnostics,System.Drawing,System.Windows.Forms,System.Drawing.Color,EldeLin,OSLanguage,OSLanguage.Signal", New String() {AppPath & "\Dlls"}, "", sOutput, sErrorList, Nothing) = False Then
            lNumFailed += 1
            If bErrorOnFailure Then
                Err.Raise(-1, "TestVBABarByBarCalculations", "Failed to parse/compile: " & sCodeSnippet)
            End If
            Exit Sub
        End If

        ' The delegate type matches the generated signature: one CNSDPBase argument and a Single()
        ' result.
        Dim oFunc As DelegateTestFunction = oCompiler.GetDelegateFromAssembly("modTestParseCode", "_TestFunction1", GetType(DelegateTestFunction), Nothing, GetType(Single()))
        Dim afResult() As Single
        ' oDP is passed where the delegate expects a CNSDPBase, so the object must be convertible
        ' to that type at run time.
        afResult = oFunc(oDP)
        ' The generated function must return exactly one value per bar; a length mismatch is
        ' counted once, and the element comparison is skipped.
        If afResult.Length <> oDP.NumRec Then
            lNumFailed += 1
            If bErrorOnFailure Then
                Err.Raise(-1, "TestVBABarByBarCalculations", "Result length is different from oDP.NumRec: " & sCodeSnippet)
            End If
            Exit Sub
        End If

        Dim lLoop As Integer
        For lLoop = 0 To oDP.NumRec - 1
            ' This pairing is accepted only as an exact match. Single.MinValue against a nonzero
            ' result, or 0 against any other expected value, goes on to the exact comparison and
            ' fails there.
            If afGoldenStandard(lLoop) = Single.MinValue AndAlso afResult(lLoop) = 0 Then
                'Dont test uninitialized
            ElseIf Single.IsNaN(afGoldenStandard(lLoop)) AndAlso Single.IsNaN(afResult(lLoop)) Then
                'test equal results
            ElseIf afGoldenStandard(lLoop) <> afResult(lLoop) Then
                ' Exact equality is required. NaN needs its own branch above because NaN never
                ' equals NaN, as on bar 1 of the (C-O)/C[1] check.
                lNumFailed += 1
                ' Without bErrorOnFailure, only the first mismatch is counted, so a snippet adds
                ' at most one failure however many bars differ.
                If bErrorOnFailure = False Then
                    Exit For
                Else
                    Err.Raise(-1, "TestVBABarByBarCalculations", "Result is different from GoldenStandard: " & sCodeSnippet)
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads oDP with one bar per element of afClose, as a daily stock series named TestSymbol. The
    ''' open, high and low arrays are passed as given and are expected to have the same length as
    ''' afClose.
    ''' </summary>
    Friend Shared Sub InitTestData(ByVal oDP As COTDPBase, ByVal afOpen As Single(), ByVal afHigh As Single(), ByVal afLow As Single(), ByVal afClose As Single())
        ' Initialize runs before SetPriceArr, so the prices are attached to a symbol that already
        ' carries its daily, one-unit period.
        oDP.Initialize("TestSymbol", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0, New CPeriod(enuPeriodicity.enuPeriodDaily, 1), Nothing, Nothing, Nothing, Nothing, True)
        ' The bar count comes from afClose alone and sizes the volume, date and unadjusted volume
        ' arrays.
        Dim lNumData As Integer = afClose.Length

        Dim afVolume(lNumData - 1) As Single, adtDate(lNumData - 1) As Date, afVolumeUnadjusted(lNumData - 1) As Single
        For lLoop As Integer = 0 To lNumData - 1
            ' Rnd returns at least 0 and less than 1, so each volume lies from 1,000,000 up to,
            ' but not including, 1,100,000. None of the bar-by-bar snippets read V, so this
            ' randomness does not affect their expected values.
            afVolume(lLoop) = 100000 * (10 + Rnd())
            ' Dates run on consecutive days and end today: with 8 bars, bar 0 is today minus 7
            ' days and bar 7 is today.
            adtDate(lLoop) = Now.Date.AddDays(-(afClose.Length - 1) + lLoop)
        Next

        ' afVolumeUnadjusted is passed as allocated, with every element 0.
        oDP.SetPriceArr(lNumData, afOpen, afHigh, afLow, afClose, afVolume, adtDate, afVolumeUnadjusted)
    End Sub

    'Declare a delegate
    Private Delegate Function DelegateTestFunction(ByVal oDP As CNSDPBase) As Single()

#End Region

End Class
