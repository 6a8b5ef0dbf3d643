' Helpers for an options and trading add-in: thin wrappers that pass option-symbol parsing,
' building and naming straight to modOptionsUtils, plus weekend-skipping date stepping, LIKE
' wildcard rewriting for SQL text, paired standard deviations, spread values, slicing close prices
' by date, and comparing or dumping voted signals and price records to text. Every method follows
' the same pattern: sProcName starts empty and is handed to FilterNativeException, the Catch runs
' only when that filter returns True, and LogError then records the stack text with sProcName
' appended. After such a logged exception a function returns its type's default (False, Nothing or
' an empty Date), because nothing is assigned or returned in the Catch. Option Strict Off lets the
' Object result of IIf be assigned to an Integer.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports PSGExcelAddin
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports OSDataAccess


Partial Public Class CUtility


    ''' <summary>
    ''' Steps one day at a time from dDate until it reaches a day that is neither Saturday nor
    ''' Sunday. By default it steps backwards: a Saturday gives the Friday before, and a Sunday
    ''' gives that same Friday after two steps. With bNext True it steps forwards, so a Saturday
    ''' gives the Monday after. A weekday is returned unchanged. Only weekends are skipped, so
    ''' holidays are treated as business days.
    ''' </summary>
    Public Shared Function MakeBusinessDate(dDate As Date, Optional bNext As Boolean = False) As Date
        Dim sProcName As String = String.Empty
        Try
            Dim dResult As Date = dDate
            ' The step is +1 to move forwards or -1 to move backwards, and it is added on every
            ' pass of the loop.
            Dim nStep As Integer = IIf(bNext, 1, -1)
            Do
                ' The loop runs at most three times, because no more than two weekend days can
                ' come in a row.
                If Not (dResult.DayOfWeek = DayOfWeek.Saturday) And dResult.DayOfWeek <> DayOfWeek.Sunday Then
                    Return dResult
                End If
                dResult = dResult.AddDays(nStep)
            Loop
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    ''' <summary>
    ''' Fills the four ByRef outputs through modOptionsUtils.ParseOptionSymbol and returns its
    ''' success flag. It returns False if a filtered exception is logged.
    ''' </summary>
    Public Function ParseOptionSymbol(ByVal sSymbol As String, ByRef bCall As Boolean, ByRef sUnderlyingSymbol As String, _
ByRef dExpirationDate As Date, ByRef fStrikePrice As Single) As Boolean
        Dim sProcName As String = String.Empty
        Try
            ParseOptionSymbol = modOptionsUtils.ParseOptionSymbol(sSymbol, bCall, sUnderlyingSymbol, _
                                    dExpirationDate, fStrikePrice)

            Exit Function
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the modOptionsUtils format test for sSymbol unchanged.
    ''' </summary>
    Public Function IsOptionSymbolDalrizaFormat(ByVal sSymbol As String) As Boolean
        Dim sProcName As String = String.Empty
        Try
            IsOptionSymbolDalrizaFormat = modOptionsUtils.IsOptionSymbolDalrizaFormat(sSymbol)

            Exit Function
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds a symbol in the Dalriza layout from its parts. The parts are passed through to
    ''' modOptionsUtils as given.
    ''' </summary>
    Public Function BuildOptionSymbolDalriza(ByVal bCall As Boolean, ByVal sUnderlyingSymbol As String, _
            ByVal dExpirationDate As Date, ByVal fStrikePrice As Single) As String

        Dim sProcName As String = String.Empty
        Try
            BuildOptionSymbolDalriza = modOptionsUtils.BuildOptionSymbolDalriza(bCall, sUnderlyingSymbol, _
                                        dExpirationDate, fStrikePrice)

            Exit Function
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Reformats any symbol that modOptionsUtils.ParseOptionSymbol accepts into the Dalriza layout.
    ''' If parsing fails, the input string is returned as it is, so callers get an unchanged symbol
    ''' rather than an empty one.
    ''' </summary>
    Public Function BuildOptionSymbolDalrizaFromOSI(ByVal sSymbol As String) As String

        Dim sProcName As String = String.Empty
        Try
            Dim bCall As Boolean
            Dim sUnderlyingSymbol As String
            Dim dExpirationDate As Date
            Dim fStrikePrice As Single

            If Not modOptionsUtils.ParseOptionSymbol(sSymbol, bCall, sUnderlyingSymbol, _
                dExpirationDate, fStrikePrice) Then
                Return sSymbol
            End If

            BuildOptionSymbolDalrizaFromOSI = modOptionsUtils.BuildOptionSymbolDalriza(bCall, sUnderlyingSymbol, _
                                        dExpirationDate, fStrikePrice)

            Exit Function
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds a symbol in the OSI layout from its parts through modOptionsUtils.
    ''' </summary>
    Public Function BuildOptionSymbolOSI(ByVal bCall As Boolean, ByVal sUnderlyingSymbol As String, _
            ByVal dExpirationDate As Date, ByVal fStrikePrice As Single) As String

        Dim sProcName As String = String.Empty
        Try
            BuildOptionSymbolOSI = modOptionsUtils.BuildOptionSymbolOSI(bCall, sUnderlyingSymbol, _
                                        dExpirationDate, fStrikePrice)

            Exit Function
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Produces the readable option name from its parts through modOptionsUtils.
    ''' </summary>
    Public Function BuildOptionName(ByVal bCall As Boolean, ByVal sUnderlyingSymbol As String, _
        ByVal dExpirationDate As Date, ByVal fStrikePrice As Single) As String

        Dim sProcName As String = String.Empty
        Try
            BuildOptionName = modOptionsUtils.BuildOptionName(bCall, sUnderlyingSymbol, _
                                        dExpirationDate, fStrikePrice)

            Exit Function
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Gives a short label only for symbols that ParseOptionSymbolOSI accepts, and an empty string
    ''' for any other symbol. The label is the optional underlying plus a space, then C or P, the
    ''' strike, and the month-year text of the expiry.
    ''' </summary>
    Public Function OptionContractDescriptionShort(ByVal sContractSymbol As String, ByVal bIncludeUnderlyingSymbol As Boolean) As String
        Dim sProcName As String = String.Empty
        Dim sDesc As String
        Dim sTemp As String
        Dim bCall As Boolean
        Dim sUnderlyingSymbol As String
        Dim fStrikePrice As Single
        Dim dExpirationDate As Date

        Try
            sDesc = ""
            If modOptionsUtils.ParseOptionSymbolOSI(sContractSymbol, bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice) Then
                ' The strike is printed with Single.ToString, so a strike of 50 shows as "50" and
                ' 52.5 shows as "52.5", with no fixed decimals.
                sTemp = modUtility.TIIf(bIncludeUnderlyingSymbol, sUnderlyingSymbol & " ", "") & modUtility.TIIf(bCall, "C", "P") & " " _
                & fStrikePrice.ToString & " " & modOptionsUtils.GetOptionExpDateInMonthYear(dExpirationDate)

                sDesc = sTemp
            End If
            OptionContractDescriptionShort = sDesc

            Exit Function
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    ''' <summary>
    ''' Instance entry point that changes sSQL in place through the shared version.
    ''' </summary>
    Public Sub ConvertSQLToANSI92(ByRef sSQL As String)

        'Sql Memory based DB SELECT ?InvCod, AABS((InvWt/CURS('MEMID').?LBPx[10])-[PFLB]), CURS('MEMID').?LBPx[10] 
        ' FROM TrigMon_Live_Port WHERE InvCod IN [Select InvCod ", "FROM ITrigMon WHERE PMID=1] AND AABS((InvWt/CURS('MEMID').?LBPx[10])-[PFLB])>.03 


        Dim sProcName As String = String.Empty

        Try
            ConvertSQLToANSI92Shared(sSQL)
            Exit Sub
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the '*' wildcards inside each LIKE string literal as '%' and leaves every '*'
    ''' outside those literals alone. sSQL is changed in place.
    ''' </summary>
    Public Shared Sub ConvertSQLToANSI92Shared(ByRef sSQL As String)

        'Sql Memory based DB SELECT ?InvCod, AABS((InvWt/CURS('MEMID').?LBPx[10])-[PFLB]), CURS('MEMID').?LBPx[10] 
        ' FROM TrigMon_Live_Port WHERE InvCod IN [Select InvCod ", "FROM ITrigMon WHERE PMID=1] AND AABS((InvWt/CURS('MEMID').?LBPx[10])-[PFLB])>.03 


        Dim sProcName As String = String.Empty

        Try
            Dim lPosLikeSpace, lPosLikeQuote, lPosQuoteFound As Integer
            Dim lPosStar As Integer
            lPosLikeSpace = 1
            lPosLikeQuote = 1
            lPosStar = 1

            ' Puts a single space before the opening quote of each LIKE, so the one search string
            ' " LIKE '" can find all of them. CompareMethod.Text matches case-insensitively, so "
            ' like'" also becomes the upper-case " LIKE '".
            sSQL = Replace(sSQL, " LIKE'", " LIKE '", , -1, CompareMethod.Text)
            sSQL = Replace(sSQL, "]LIKE'", "] LIKE '", , -1, CompareMethod.Text)
            sSQL = Replace(sSQL, "]LIKE '", "] LIKE '", , -1, CompareMethod.Text)

            ' InStr is 1-based and returns 0 when the text is not found, which ends the outer
            ' loop.
            lPosLikeSpace = InStr(sSQL, " LIKE '", CompareMethod.Text)

            While lPosLikeSpace > 0
                ' Moves the position to the opening quote. In "A LIKE 'ab*'" the match is at 2,
                ' and 2+6=8 is the quote. The closing quote search then starts at 9 and finds 12.
                lPosLikeSpace = lPosLikeSpace + 6

                'found like clause, and everything under is string literal
                lPosQuoteFound = InStr(lPosLikeSpace + 1, sSQL, "'", CompareMethod.Text)

                'quote not found after like clause, get out (I dont think this state can be reached but..)
                If lPosQuoteFound < 0 Then Exit Sub

                'quote found immediately after like clause. This is impossible.. get out
                If lPosQuoteFound <= lPosLikeSpace Then Exit Sub

                'loop from LIKE till next quote.. and convert every '*' to '%'
                lPosStar = InStr(lPosLikeSpace + 1, sSQL, "*", CompareMethod.Text)
                ' Only stars that come before the closing quote are replaced. In the example above
                ' the star at 11 becomes '%', giving "A LIKE 'ab%'". Remove and Insert are
                ' 0-based, hence the -1 on a 1-based InStr position.
                While lPosStar > 0 AndAlso lPosStar <= lPosQuoteFound
                    sSQL = sSQL.Remove(lPosStar - 1, 1)
                    sSQL = sSQL.Insert(lPosStar - 1, "%")
                    ' Swapping one character for one character keeps the string length, so
                    ' lPosQuoteFound stays valid. Each search can start again just after the
                    ' opening quote, because the stars already converted are gone.
                    lPosStar = InStr(lPosLikeSpace + 1, sSQL, "*", CompareMethod.Text)
                End While

                'search again beyond the string constant for LIKE
                lPosLikeSpace = InStr(lPosQuoteFound, sSQL, " LIKE '", CompareMethod.Text)
            End While

            Exit Sub
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs oIndicatorLib.indStdDev once on each of two series, each with its own start record.
    ''' Each result array has nCorrPeriods elements. It returns False as soon as either call fails.
    ''' </summary>
    Public Shared Function STDDEV(afDataX() As Single, afDataY() As Single, nCorrPeriods As Integer, _
        nStartRec1 As Integer, nStartRec2 As Integer, ByRef afStdDev1() As Single, ByRef afStdDev2() As Single, _
        oIndicatorLib As CIndicatorLibBase) As Boolean

        Dim sProcName As String = String.Empty
        Try
            Dim afStdDevX(nCorrPeriods - 1) As Single
            Dim afStdDevY(nCorrPeriods - 1) As Single
            Dim nNumRec As Integer

            ' With a positive start record only nCorrPeriods records are processed. With a start
            ' of 0 or less the whole array length is passed.
            If nStartRec1 > 0 Then nNumRec = nCorrPeriods Else nNumRec = afDataX.Length

            If (oIndicatorLib.indStdDev(nStartRec1, nNumRec, afDataX, nCorrPeriods, afStdDevX) = False) Then
                Return False
            End If

            If nStartRec2 > 0 Then nNumRec = nCorrPeriods Else nNumRec = afDataY.Length

            If (oIndicatorLib.indStdDev(nStartRec2, nNumRec, afDataY, nCorrPeriods, afStdDevY) = False) Then
                Return False
            End If

            ' The ByRef outputs are set only after both calculations succeed, so on a False result
            ' the caller's arrays are left as they were.
            afStdDev1 = afStdDevX
            afStdDev2 = afStdDevY

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    ''' <summary>
    ''' Combines two prices, each scaled by its weight, according to nOperation. The price factors
    ''' are used only in pair-trader mode.
    ''' </summary>
    Public Shared Function CalculateSpreadValue(fPrice1 As Single, fPrice2 As Single, fWt1 As Single, fWt2 As Single, _
        nOperation As enuSpreadOperation, fPriceFactor1 As Single, fPriceFactor2 As Single, bPairTrader As Boolean) As Single

        Dim sProcName As String = String.Empty
        Try
            Dim fSpreadValue As Single

            ' Pair-trader mode always sums the factored legs and ignores nOperation. For example,
            ' prices 10 and 20, weights 1 and -0.5 and factors 1 and 1 give 10 - 10 = 0.
            If bPairTrader Then
                fSpreadValue = (fPrice1 * fWt1 * fPriceFactor1) + (fPrice2 * fWt2 * fPriceFactor2)
            Else
                Select Case nOperation
                    Case enuSpreadOperation.Addition
                        fSpreadValue = ((fPrice1 * fWt1) + (fPrice2 * fWt2))
                    Case enuSpreadOperation.SubtractionAB
                        fSpreadValue = ((fPrice1 * fWt1) - (fPrice2 * fWt2))
                    Case enuSpreadOperation.SubtractionBA
                        fSpreadValue = ((fPrice2 * fWt2) - (fPrice1 * fWt1))
                    Case enuSpreadOperation.Multiplication
                        fSpreadValue = (fPrice1 * fWt1 * fPrice2 * fWt2)
                    Case enuSpreadOperation.DivisionAB
                        ' Single division by a zero leg gives Infinity or NaN instead of throwing,
                        ' so the result must be checked by the caller.
                        fSpreadValue = ((fPrice1 * fWt1) / (fPrice2 * fWt2))
                    Case enuSpreadOperation.DivisionBA
                        fSpreadValue = ((fPrice2 * fWt2) / (fPrice1 * fWt1))
                End Select
            End If

            ' An nOperation value not listed above leaves fSpreadValue at 0.
            CalculateSpreadValue = fSpreadValue

            Exit Function
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Fills afData with the close values from the record found for dStartDate through the one
    ''' found for dEndDate, both ends included.
    ''' </summary>
    Public Shared Function GetDataSetByDateRange(oDp As CNSDPBase, dStartDate As Date, dEndDate As Date, _
                                        ByRef afData As Single()) As Boolean

        Dim sProcName As String = String.Empty
        Try
            Dim nStartRec, nEndRec As Integer
            Dim bResult As Boolean = True

            nStartRec = oDp.FindRecordByDate(dStartDate)
            ' A negative start record makes the result False.
            If nStartRec < 0 Then
                bResult = False
            End If
            nEndRec = oDp.FindRecordByDate(dEndDate)

            ' When the range covers every record, afData takes what ArrClose returns, with no
            ' slicing.
            If nStartRec = 0 AndAlso nEndRec = oDp.NumRec - 1 Then
                afData = oDp.ArrClose()
            Else
                ' Otherwise afData gets end minus start plus one elements. For example, records 5
                ' to 9 give a five-element array filled from index 5.
                ReDim afData(nEndRec - nStartRec)
                Array.Copy(oDp.ArrClose(), nStartRec, afData, 0, nEndRec - nStartRec + 1)
            End If

            Return bResult
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns True if two voting-signal sources differ for the given periodicity and compression.
    ''' One line per difference is appended to sDiffs, which keeps any text the caller already put
    ''' there.
    ''' </summary>
    Public Function CompareVotedSignals(oSig1 As INSVotingSignals, oSig2 As INSVotingSignals, _
        nPeriodicity As enuPeriodicity, nCompression As Short, ByRef sDiffs As String) As Boolean

        Dim sProcName As String = String.Empty
        Try
            Dim bDifferent As Boolean = False
            Dim anSig1Dates() As Integer, anSig1Sigs() As Integer
            Dim nSig1NumSigs As Integer
            Dim anSig2Dates() As Integer, anSig2Sigs() As Integer
            Dim nSig2NumSigs As Integer

            ' The last three outputs of VotedSignals are not needed here, so Nothing is passed for
            ' each.
            nSig1NumSigs = oSig1.VotedSignals(nPeriodicity, nCompression, anSig1Sigs, anSig1Dates, Nothing, Nothing, Nothing)
            nSig2NumSigs = oSig2.VotedSignals(nPeriodicity, nCompression, anSig2Sigs, anSig2Dates, Nothing, Nothing, Nothing)
            ' A difference in count is reported, but the positions both sources share are still
            ' compared.
            If nSig1NumSigs <> nSig2NumSigs Then
                sDiffs = sDiffs & String.Format("NumSig1={0}, NumSig2={1}", nSig1NumSigs, nSig2NumSigs) & vbCrLf
                bDifferent = True
            End If
            ' Only indexes that exist in both arrays are compared, so extra signals on the longer
            ' side are reported only through the count line.
            Dim nMinSigs As Integer = Math.Min(nSig1NumSigs, nSig2NumSigs)
            For nCtr As Integer = 0 To nMinSigs - 1
                If anSig1Dates(nCtr) <> anSig2Dates(nCtr) Then
                    ' Example line: "0003: Rec1=120, Rec2=121", a four-digit index followed by the
                    ' two date values.
                    sDiffs = sDiffs & String.Format("{0:0000}: Rec1={1}, Rec2={2}", nCtr, anSig1Dates(nCtr), anSig2Dates(nCtr)) & vbCrLf
                    bDifferent = True
                End If
                If anSig1Sigs(nCtr) <> anSig2Sigs(nCtr) Then
                    ' The two signal codes are shown by name through modSignals.SigName, each
                    ' beside its own date value.
                    sDiffs = sDiffs & String.Format("{0:0000}: {1} - Sig1={2}, {3} - Sig2={4}", nCtr, _
                        anSig1Dates(nCtr), modSignals.SigName(anSig1Sigs(nCtr), False), anSig2Dates(nCtr), modSignals.SigName(anSig2Sigs(nCtr), False)) & vbCrLf
                    bDifferent = True
                End If
            Next

            Return bDifferent
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes to a text file every record of oDP whose calendar day equals dForDate. Each line is
    ''' the time of day, open, high, low, close and volume, separated by '|'.
    ''' </summary>
    Public Sub DumpDPForDate(oDP As EldeLin.CNSDPBase, dForDate As Date)
        Dim sProcName As String = String.Empty
        Dim sb As IO.StreamWriter = Nothing

        Try
            Dim dCurrentDate As Date = Nothing
            Dim dTempDate As Date
            Dim nCtr As Integer
            If Not IO.Directory.Exists(UserAppPath & "\DumpDP") Then
                IO.Directory.CreateDirectory(UserAppPath & "\DumpDP")
            End If
            For nCtr = 0 To oDP.NumRec - 1
                dTempDate = oDP.Date(nCtr)
                ' dCurrentDate starts as the default Date and is only ever set to dForDate.
                ' Records from other days fail both tests and are skipped, so the file is opened
                ' once, at the first matching record. Matching records that follow go to that same
                ' writer.
                If dTempDate.Date <> dCurrentDate Then
                    dTempDate = oDP.Date(nCtr)
                    If dTempDate.Date <> dForDate.Date Then Continue For
                    If Not sb Is Nothing Then
                        sb.Close()
                    End If
                    ' The file name is "c", the first three characters of the symbol, a dot, the
                    ' next three characters, then the date as yyyyMMdd. The symbol must have at
                    ' least six characters. Passing False overwrites any earlier dump.
                    sb = New IO.StreamWriter(UserAppPath & "\DumpDP\" & "c" & _
                        oDP.Symbol.Substring(0, 3) & "." & oDP.Symbol.Substring(3, 3) & _
                       "_" & oDP.Date(nCtr).Date.ToString("yyyyMMdd") & ".txt", False)
                    sb.WriteLine(";Time|Open|High|Low|Last|Volume")
                    dTempDate = oDP.Date(nCtr)
                    dCurrentDate = dTempDate.Date
                End If
                sb.WriteLine(String.Format("{0}|{1}|{2}|{3}|{4}|{5}", _
                    oDP.Date(nCtr).ToString("HH:mm:ss"), _
                    oDP.Open(nCtr), oDP.High(nCtr), oDP.Low(nCtr), _
                    oDP.Close(nCtr), oDP.Volume(nCtr)))
            Next
            ' If no record falls on dForDate, no file is created, although the DumpDP folder may
            ' have been.
            If Not sb Is Nothing Then
                sb.Close()
            End If
            Exit Sub
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every record of oDP as comma-separated lines under a header. Each line holds the
    ''' symbol, the full date and time, and the open, high, low, close and volume.
    ''' </summary>
    Public Sub DumpDP(oDP As CNSDPBase)
        Dim sProcName As String = String.Empty

        Try
            Dim dCurrentDate As Date = Nothing
            Dim dTempDate As Date
            Dim nCtr As Integer
            If Not IO.Directory.Exists(UserAppPath & "\DumpDP") Then
                IO.Directory.CreateDirectory(UserAppPath & "\DumpDP")
            End If
            ' The file is named from the symbol, periodicity and compression and is overwritten
            ' each time. Using closes it even if a write throws.
            Using sb As IO.StreamWriter = New IO.StreamWriter(UserAppPath & "\DumpDP\" & oDP.Symbol & "_" & _
                    oDP.Periodicity & "_" & oDP.Compression & ".txt", False)
                sb.WriteLine("Symbol,Date,Open,High,Low,Close,Volume")
                For nCtr = 0 To oDP.NumRec - 1
                    dTempDate = oDP.Date(nCtr)
                    dCurrentDate = dTempDate.Date
                    sb.WriteLine(String.Format("{0},{1},{2},{3},{4},{5},{6}", _
                        oDP.Symbol, oDP.Date(nCtr).ToString("MM/dd/yyyy HH:mm:ss"), _
                        oDP.Open(nCtr), oDP.High(nCtr), oDP.Low(nCtr), _
                        oDP.Close(nCtr), oDP.Volume(nCtr)))
                Next
            End Using
            Exit Sub

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one line per voted signal to sDump, giving its index, its record number, that
    ''' record's date from adDates, and the signal name.
    ''' </summary>
    Public Sub DumpVotedSignals(oSig As INSVotingSignals, adDates() As Date, nPeriodicity As enuPeriodicity, nCompression As Short, ByRef sDump As String)
        Dim sProcName As String = String.Empty

        Try
            Dim anSigDates() As Integer, anSigs() As Integer, nSigCtr As Integer
            nSigCtr = oSig.VotedSignals(nPeriodicity, nCompression, anSigs, anSigDates, Nothing, Nothing, Nothing)
            ' With no signals, sDump is replaced by "No Signals." rather than appended to.
            If nSigCtr = 0 Then
                sDump = "No Signals."
                Exit Sub
            End If
            For nCtr As Integer = 0 To nSigCtr - 1
                ' Each value in anSigDates is used as an index into adDates, so adDates must cover
                ' every record number that a signal refers to.
                sDump = sDump & String.Format("{0:0000}, {1}, {2}, {3}", _
                    nCtr, anSigDates(nCtr), adDates(anSigDates(nCtr)), modSignals.SigName(anSigs(nCtr), False)) & vbCrLf
            Next
            Exit Sub
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    '------------------Misc------------------------------------------------------

    Public Function GetLastModifiedTime(sFile As String) As Date
        Dim sProcName As String = String.Empty

        Try
            ' Directory.GetLastWriteTime also accepts a file path, so sFile can name either a file
            ' or a folder.
            Return System.IO.Directory.GetLastWriteTime(sFile)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Opens sURL in the named browser program when one is given. An empty or "default" browser
    ''' name (any letter case) sends the URL straight to Process.Start, which opens it the way the
    ''' system normally opens such addresses.
    ''' </summary>
    Public Shared Sub NavigateWebURL(sURL As String, sBrowser As String)
        Dim sProcName As String = String.Empty

        Try
            If sBrowser <> String.Empty AndAlso String.Compare(sBrowser, "default", True) <> 0 Then
                Try
                    ' The browser is started as a program with the URL as its argument. If that
                    ' fails for any reason, the inner Catch falls back to the default handling. An
                    ' error in that fallback goes to the outer Catch.
                    Process.Start(sBrowser, sURL)
                Catch ex As Exception
                    'Custom browser not working. Open the URL in the default browser instead
                    Process.Start(sURL)
                End Try
            Else
                Process.Start(sURL)
            End If
            Exit Sub
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

End Class
