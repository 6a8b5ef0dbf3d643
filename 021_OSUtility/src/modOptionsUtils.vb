Imports System.Threading
Imports System.Runtime.InteropServices
Imports EldeLin
Imports System.Text.RegularExpressions

Public Module modOptionsUtils
#Region "Structures"
    ''' <summary>
    ''' Holds one contract reference plus four Single arrays named for close, open, high and low;
    ''' the structure itself sets no rule tying the arrays' lengths together.
    ''' </summary>
    Public Structure tOptionData
        Public oContract As IOption
        Public Close As Single()
        Public Open As Single()
        Public High As Single()
        Public Low As Single()
    End Structure
#End Region

#Region "Constants"
    ''' <summary>
    ''' English three-letter month names, indexed by month minus one in GetOptionExpDateInMonthYear;
    ''' they do not follow the current culture, unlike the MMM format used by BuildOptionName.
    ''' </summary>
    Private masMonths() As String = New String() {"Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}

    ''' <summary>
    ''' Multiplied with Math.Exp(-0.5 * d1 * d1) in the vega and theta formulas below; its digits
    ''' match the ONEOVERROOT2PI local inside NormDist.
    ''' </summary>
    Private Const ONEOVERTWOPI As Single = 0.3989423
    ''' <summary>
    ''' Divisor in both gamma formulas, together with the stock price, the volatility and the square
    ''' root of the years to expiration.
    ''' </summary>
    Private Const SQRT2Pi As Single = 2.5066283

    ''' <summary>
    ''' Candidate strike steps in ascending order; CalculateBaseStrikeAndIncrement picks the entry
    ''' closest to 5% of the stock price, and index 0 is the only entry its small-price special case
    ''' can replace.
    ''' </summary>
    Private mafChainIncrement() As Single = New Single() {0.1, 0.25, 0.5, 1, 2.5, 5, 10}

    ''' <summary>
    ''' Computed once when the module loads and read only by SeedCall, in its Z term, its arccosine
    ''' argument and its first branch.
    ''' </summary>
    Private SQUARE_2PI As Double = Math.Sqrt(2 * Math.PI)
    Private SQUARE_32 As Double = Math.Sqrt(32)
    Private DOUBLE_SQUARE_2 As Double = 2 * Math.Sqrt(2)

#End Region

    ''' <summary>
    ''' Parse an option symbol. Will handle OSI or old Dalriza formats. This is a wrapper that calls the appropriate parse function
    ''' based on the format of the passed symbol.
    ''' </summary>
    ''' <remarks>Does not validate strike price increments.</remarks>
    Public Function ParseOptionSymbol(ByVal sSymbol As String, ByRef bCall As Boolean, ByRef sUnderlyingSymbol As String, ByRef dExpirationDate As Date, ByRef fStrikePrice As Single) As Boolean

        Dim sNativeStack As String = String.Empty

        Try

            ' Removing a leading dot first lets a 22-character dot-prefixed OSI symbol pass the
            ' 21-character test below; both parsers also strip a dot themselves when called
            ' directly.
            If sSymbol.StartsWith(".") Then
                sSymbol = sSymbol.Substring(1)
            End If

            ' OSI symbols are 21 characters long, Dalriza symbols are never that long (for equity options)
            If (sSymbol.Length = 21) AndAlso (sSymbol.IndexOf("/"c) < 0) Then
                ' A 21-character string containing a slash goes to the Dalriza parser instead.
                Return ParseOptionSymbolOSI(sSymbol, bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice)
            End If

            ' Any other input goes to the Dalriza parser, which returns False when the pattern
            ' does not match and throws when a matched number or date cannot be built.
            Return ParseOptionSymbolDalriza(sSymbol, bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' Runs only when FilterNativeException returns True for the exception; the Function
            ' then ends without a Return, so the caller sees False and the ByRef outputs keep
            ' whatever was written before the throw. Otherwise the exception continues to the
            ' caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Check whether a string is in the Dalriza option symbol format
    ''' </summary>
    Public Function IsOptionSymbolDalrizaFormat(ByVal sSymbol As String) As Boolean

        Dim sNativeStack As String = String.Empty

        Try

            ' The literal arguments fill ByRef parameters, so the parser writes into temporaries
            ' that are discarded and only the success flag is kept.
            Return ParseOptionSymbolDalriza(sSymbol, False, Nothing, Nothing, Nothing)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Determines whether a trade is considered "neutral", i.e. that the position value at a stock price well below
    ''' the lowest strike and at a stock price well above the highest strike lies on the same side of the entry value.
    ''' </summary>
    Public Function IsNeutralPosition(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal oDP As EldeLin.CNSDPBase) As Boolean

        Dim i As Integer
        Dim dExpDate As Date = #1/1/1970#
        Dim iMinStrike As Single
        Dim iMaxStrike As Single
        Dim iValueNow As Single
        Dim iValueNowHigher As Single
        Dim iValueAtEntry As Single

        Dim sNativeStack As String = String.Empty

        Try

            If colPositions Is Nothing Then Return False

            ' Only option legs set the expiration and the strike range; legs of other types are
            ' still part of colPositions when the values are computed below.
            For i = 0 To colPositions.Count - 1
                If colPositions(i).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                    ' The marker date #1/1/1970# means no expiration seen yet, so the first option
                    ' leg always sets dExpDate and later legs can only lower it.
                    If dExpDate = #1/1/1970# OrElse colPositions(i).Contract.ExpirationDate < dExpDate Then
                        dExpDate = colPositions(i).Contract.ExpirationDate
                    End If
                    ' Zero serves as the unset mark for both strike bounds, so the first option
                    ' leg seeds them and later legs widen them.
                    If iMinStrike = 0 OrElse colPositions(i).Contract.StrikePrice < iMinStrike Then
                        iMinStrike = colPositions(i).Contract.StrikePrice
                    End If
                    If iMaxStrike = 0 OrElse colPositions(i).Contract.StrikePrice > iMaxStrike Then
                        iMaxStrike = colPositions(i).Contract.StrikePrice
                    End If
                End If
            Next i

            ' With no option leg the expiration is still the marker date, and the position is not
            ' judged neutral.
            If dExpDate = #1/1/1970# Then Return False

            ' Moves the probe prices well outside the strike range: strikes 90, 100 and 110 give a
            ' low probe of 45 and a high probe of 165.
            iMinStrike *= 0.5
            iMaxStrike *= 1.5

            ' Both probes pass the earliest expiration for both date arguments and use the shifted
            ' strike as the underlying price.
            iValueNow = CTradeStats.PositionValue(colPositions, oDP, dExpDate, dExpDate, iMinStrike)
            iValueNowHigher = CTradeStats.PositionValue(colPositions, oDP, dExpDate, dExpDate, iMaxStrike)
            iValueAtEntry = CTradeStats.PositionValueAtEntry(colPositions)

            ' Neutral means both probe values are above the entry value, or both are at or below
            ' it; with 45 valued at 300, 165 at 250 and an entry of 200, both exceed the entry and
            ' the result is True.
            If (iValueNow > iValueAtEntry) <> (iValueNowHigher > iValueAtEntry) Then Return False

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' A filtered and logged error makes the function fall off its end and return False.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Convert an option symbol from the OSI format to the Dalriza format
    ''' </summary>
    ''' <remarks>
    ''' If the string is already in the Dalriza format, we just return it unchanged
    ''' </remarks>
    Public Function OptionSymbolOSIToDalriza(ByVal sOSISymbol As String) As String

        Dim bCall As Boolean
        Dim sUnderlyingSymbol As String
        Dim dExpirationDate As Date
        Dim fStrikePrice As Single

        Dim sNativeStack As String = String.Empty

        Try
            ' Any symbol either parser accepts is rebuilt in Dalriza form, so a Dalriza input
            ' comes back with an upper-case root and a six-digit expiration. A symbol neither
            ' parser accepts is returned as given.
            If Not ParseOptionSymbol(sOSISymbol, bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice) Then
                Return sOSISymbol
            End If

            ' The rebuilt symbol uses a two-digit month, a two-digit day and the year minus 2000,
            ' so a four-digit year in a Dalriza input comes back shortened to two digits.
            Return BuildOptionSymbolDalriza(bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' The month is written with two digits, so the expiration always has six digits and
    ''' ParseOptionSymbolDalriza reads it as MMDDYY. The strike uses the Single's default text, such
    ''' as 12.5 or 150.
    ''' </summary>
    Public Function BuildOptionSymbolDalriza(ByVal bCall As Boolean, _
                                           ByVal sUnderlyingSymbol As String, _
                                           ByVal dExpirationDate As Date, _
                                           ByVal fStrikePrice As Single) As String

        Dim sNativeStack As String = String.Empty

        Try
            ' A call on 'spy' expiring in month 7, day 19, year 2024 at strike 450 gives
            ' 'SPY/071924C450'; a year of 2100 or later yields three year digits, because {3:00}
            ' only sets a minimum width.
            Return String.Format("{0:S}/{1:00}{2:00}{3:00}{4}{5}", sUnderlyingSymbol.ToUpper, _
                dExpirationDate.Month, dExpirationDate.Day, dExpirationDate.Year - 2000, IIf(bCall, "C", "P"), fStrikePrice)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Builds a readable name: upper-case root, the culture's month abbreviation, then the
    ''' two-digit day for weekly expirations or the four-digit year otherwise, the strike's default
    ''' text and 'Call' or 'Put'. Weekly here means any expiration that
    ''' IsWeeklyOptionFromExpirationDate does not match to its month's third Friday at midnight.
    ''' </summary>
    Public Function BuildOptionName(ByVal bCall As Boolean, _
                                           ByVal sUnderlyingSymbol As String, _
                                           ByVal dExpirationDate As Date, _
                                           ByVal fStrikePrice As Single) As String
        Dim sNativeStack As String = String.Empty

        Try
            Dim bWeekly = IsWeeklyOptionFromExpirationDate(dExpirationDate)
            ' A put on 'spy' at 450 expiring at midnight on the third Friday of July 2024 gives
            ' 'SPY Jul 2024 450 Put' under an English culture; one expiring on July 12 gives 'SPY
            ' Jul 12 450 Put'.
            Return String.Format("{0:S} {1:MMM} {2:00} {3} {4}", sUnderlyingSymbol.ToUpper, _
                dExpirationDate, CInt(IIf(bWeekly, dExpirationDate.Day, dExpirationDate.Year)), fStrikePrice, IIf(bCall, "Call", "Put"))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Writes the 21-character form ParseOptionSymbolOSI reads: a six-character root, YYMMDD, C or
    ''' P, and the strike times 1000 in eight digits.
    ''' </summary>
    Public Function BuildOptionSymbolOSI(ByVal bCall As Boolean, _
                                           ByVal sUnderlyingSymbol As String, _
                                           ByVal dExpirationDate As Date, _
                                           ByVal fStrikePrice As Single) As String

        Dim sNativeStack As String = String.Empty

        Try
            ' Dots and dollar signs are removed before padding, and a root longer than six
            ' characters is not cut, so that symbol runs past 21 characters and
            ' ParseOptionSymbolOSI rejects it. The root is not upper-cased here. For 'SPY', a call
            ' at 12.5 with year 24, month 7 and day 19 gives 'SPY   240719C00012500'.
            Return String.Format("{0:S}{1:00}{2:00}{3:00}{4}{5:00000000}", _
                sUnderlyingSymbol.Replace(".", "").Replace("$", "").PadRight(6, " "c), dExpirationDate.Year - 2000, _
                dExpirationDate.Month, dExpirationDate.Day, IIf(bCall, "C", "P"), _
                fStrikePrice * 1000)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Splits a fixed-position OSI symbol into its parts and returns False on a wrong length or a
    ''' non-numeric date or strike field. The outputs are written as parsing proceeds, so on a False
    ''' return the caller may find the underlying, the date or the raw strike already changed.
    ''' </summary>
    Public Function ParseOptionSymbolOSI(ByVal sSymbol As String, _
                                  ByRef bCall As Boolean, _
                                  ByRef sUnderlyingSymbol As String, _
                                  ByRef dExpirationDate As Date, _
                                  ByRef fStrikePrice As Single) As Boolean

        Dim sNativeStack As String = String.Empty

        Try
            ' Accepted lengths are exactly 21, or 22 when the first character is '.' or '$', which
            ' is dropped before the second length check.
            If sSymbol.Length <> 21 Then
                If sSymbol.StartsWith(".") OrElse sSymbol.StartsWith("$") Then
                    sSymbol = sSymbol.Substring(1)

                    If sSymbol.Length <> 21 Then
                        Return False
                    End If
                Else
                    Return False
                End If
            End If

            ' Layout by position: 0-5 root with trailing spaces trimmed, 6-7 year, 8-9 month,
            ' 10-11 day, 12 call/put flag, 13-20 strike times 1000.
            sUnderlyingSymbol = sSymbol.Substring(0, 6).Trim()

            Dim nYear As Integer
            Dim nMonth As Integer
            Dim nDay As Integer

            If Not Integer.TryParse(sSymbol.Substring(6, 2), nYear) Then
                Return False
            End If
            If Not Integer.TryParse(sSymbol.Substring(8, 2), nMonth) Then
                Return False
            End If
            If Not Integer.TryParse(sSymbol.Substring(10, 2), nDay) Then
                Return False
            End If
            ' TryParse only checks that the fields are numbers; a month of 13 or a day of 32 makes
            ' the Date constructor throw, which goes to the filtered Catch.
            dExpirationDate = New Date(2000 + nYear, nMonth, nDay)

            ' Only 'C' in either case marks a call; every other character, not just 'P', is read
            ' as a put.
            bCall = (Char.ToUpper(sSymbol.Chars(12)) = "C"c)

            If Not Single.TryParse(sSymbol.Substring(13), fStrikePrice) Then
                Return False
            End If

            ' The eight strike digits carry three implied decimals: '00450000' becomes 450 and
            ' '00012500' becomes 12.5.
            fStrikePrice = fStrikePrice / 1000

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Reads a 'ROOT/EXPIRY' symbol followed by C or P and the strike. It has no Try of its own, so
    ''' a bad number or date throws straight to the caller, and the caller's filtered Catch then
    ''' decides whether it is logged.
    ''' </summary>
    Private Function ParseOptionSymbolDalriza(ByVal sSymbol As String, _
                                              ByRef bCall As Boolean, _
                                              ByRef sUnderlyingSymbol As String, _
                                              ByRef dExpirationDate As Date, _
                                              ByRef fStrikePrice As Single) As Boolean

        Dim nMonth, nYear, nDay As Integer
        Dim sExp As String

        If sSymbol.StartsWith(".") Then
            sSymbol = sSymbol.Substring(1)
        End If

        ' The pattern is not anchored, so it matches anywhere inside the string and ignores text
        ' after the strike; the expiration group takes every digit between the slash and the C or
        ' P.
        Dim RE As New Regex("(?<Underlying>(\w*[^/]){1,6})/(?<Expiration>([0-9]+){1,8})(?<CallPut>[CP])(?<Strike>[0-9]*(\.[0-9]*)?)")

        Dim m As Match = RE.Match(sSymbol)

        ' Without a match the outputs are left untouched and False is returned.
        If Not m.Success OrElse m.Groups.Count < 5 Then
            Return False
        End If

        sUnderlyingSymbol = m.Groups("Underlying").Value

        sExp = m.Groups("Expiration").Value
        ' Integer.Parse drops leading zeros, so the branch choice uses the string length while the
        ' arithmetic uses the number; ten or more digits overflow Integer and throw.
        Dim iExpDate As Integer = Integer.Parse(sExp)

        ' The digit count selects the layout: up to 2 is MM, up to 4 is MMYY, up to 6 is MMDDYY,
        ' and more is MMDDYYYY. The two shorter forms carry no day and map to the month's third
        ' Friday through MakeMonthThirdSaturday.
        If sExp.Length <= 2 Then
            nMonth = iExpDate
            ' A month earlier than the current month is taken as next year: if the clock is in
            ' May, '3' means March of next year while '5' or '11' stays in this year.
            nYear = CInt(IIf(nMonth < Now.Month, Now.Year + 1, Now.Year))

            dExpirationDate = modOptionsUtils.MakeMonthThirdSaturday(New Date(nYear, nMonth, 1))

        ElseIf sExp.Length <= 4 Then
            ' '0724' parses to 724, so month = 724 \ 100 = 7 and year = 724 - 700 = 24, read as
            ' 2024.
            nMonth = iExpDate \ 100
            nYear = iExpDate - (nMonth * 100)

            dExpirationDate = modOptionsUtils.MakeMonthThirdSaturday(New Date(nYear + 2000, nMonth, 1))

        ElseIf sExp.Length <= 6 Then
            ' '071924' parses to 71924: month = 71924 \ 10000 = 7, day = 719 - 700 = 19, year =
            ' 71924 - 71900 = 24.
            nMonth = iExpDate \ 10000
            nDay = (iExpDate \ 100) - (nMonth * 100)
            nYear = iExpDate - ((iExpDate \ 100) * 100)

            dExpirationDate = New Date(nYear + 2000, nMonth, nDay)

        Else
            ' '07192024' parses to 7192024: month = 7192024 \ 1000000 = 7, day = 719 - 700 = 19,
            ' year = 7192024 - 7190000 = 2024, used as the full year.
            nMonth = iExpDate \ 1000000
            nDay = (iExpDate \ 10000) - (nMonth * 100)
            nYear = iExpDate - ((iExpDate \ 10000) * 10000)

            dExpirationDate = New Date(nYear, nMonth, nDay)
        End If

        bCall = (Char.ToUpper(m.Groups("CallPut").Value.Chars(0)) = "C"c)

        ' The strike group may match nothing, as in 'SPY/071924C', and Single.Parse of an empty
        ' string throws; '450' or '12.5' parse normally.
        fStrikePrice = Single.Parse(m.Groups("Strike").Value)

        Return True

    End Function

    ''' <summary>
    ''' Classifies by date alone: a day equal to its month's third Friday or third Thursday is
    ''' Regular; otherwise the last weekday of its quarter is Quarterly, any other Friday or
    ''' Thursday is Weekly, and the rest are Unknown.
    ''' </summary>
    Public Function DetermineOptionType(ByVal dExpirationDate As Date) As enuOptionType

        Dim sNativeStack As String = String.Empty

        Try
            If dExpirationDate.Date <> modOptionsUtils.MakeMonthThirdSaturday(dExpirationDate).Date AndAlso _
               dExpirationDate.Date <> modOptionsUtils.MakeMonthThirdWeekday(dExpirationDate, DayOfWeek.Friday).Date AndAlso _
               dExpirationDate.Date <> modOptionsUtils.MakeMonthThirdWeekday(dExpirationDate, DayOfWeek.Thursday).Date Then
                ' Tested before the weekday rule, so a quarter-end Friday that is not a third
                ' Friday comes back Quarterly rather than Weekly.
                If dExpirationDate.Date = modOptionsUtils.MakeQuarterLastTradingDay(dExpirationDate).Date Then
                    Return enuOptionType.enuQuarterly
                End If
                ' A Thursday or Friday that is neither a third weekday nor the quarter's last
                ' weekday lands here; a Monday to Wednesday that is not the quarter's last weekday
                ' ends as Unknown.
                If dExpirationDate.DayOfWeek = DayOfWeek.Friday OrElse dExpirationDate.DayOfWeek = DayOfWeek.Thursday Then
                    Return enuOptionType.enuWeekly
                End If
                Return enuOptionType.enuUnknown
            End If
            Return enuOptionType.enuRegular

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' When the filter accepts an exception, the function returns the enum's zero value.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Returns the third Friday of dDate's month at midnight by delegating to MakeMonthThirdWeekday
    ''' with DayOfWeek.Friday; every chain, roll and short-form expiry in this module uses it as the
    ''' monthly expiration.
    ''' </summary>
    Public Function MakeMonthThirdSaturday(ByVal dDate As Date) As Date

        Dim sNativeStack As String = String.Empty

        Try
            Return MakeMonthThirdWeekday(dDate, DayOfWeek.Friday)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Counts matching weekdays forward from the first of the month, so the result always falls on
    ''' day 15 through 21 and carries no time of day from dDate.
    ''' </summary>
    Public Function MakeMonthThirdWeekday(ByVal dDate As Date, ByVal nWeekDay As DayOfWeek) As Date

        Dim sNativeStack As String = String.Empty

        Try
            Dim iCount As Integer = 0
            Dim dThirdSaturday As Date = New Date(dDate.Year, dDate.Month, 1)

            ' For a month that starts on a Wednesday and a target of Friday: days 1 and 2 step by
            ' one, day 3 is the first match, then 10 and 17, and 17 is returned.
            Do
                If dThirdSaturday.DayOfWeek = nWeekDay Then
                    iCount += 1
                    If iCount >= 3 Then
                        Exit Do
                    End If
                    dThirdSaturday = dThirdSaturday.AddDays(7)
                Else
                    dThirdSaturday = dThirdSaturday.AddDays(1)
                End If
            Loop

            Return dThirdSaturday

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Gives the last Monday-to-Friday date of dDate's calendar quarter; holidays are not
    ''' considered and dDate's time of day is kept.
    ''' </summary>
    Public Function MakeQuarterLastTradingDay(ByVal dDate As Date) As Date
        Dim sNativeStack As String = String.Empty

        Try
            Dim dQuarter = dDate
            ' '/' is floating division here, so Floor maps months 1-3 to 0, 4-6 to 1, 7-9 to 2 and
            ' 10-12 to 3; month 5 gives Floor(4 / 3) = 1.
            Dim currentQuarter As Integer = Math.Floor((dDate.Month - 1) / 3)
            ' Steps one day at a time until the quarter index changes, stopping on the first day
            ' of the next quarter; December rolls into January because index 0 differs from 3.
            While CInt(Math.Floor((dQuarter.Month - 1) / 3)) = currentQuarter
                dQuarter = dQuarter.AddDays(1)
            End While

            ' step back from the first day of the next quarter to the last weekday of this quarter
            Do
                ' If the quarter ends on Sunday the 30th, the walk moves back from the 1st to the
                ' 30th, then the 29th, a Saturday, and stops on Friday the 28th.
                dQuarter = dQuarter.AddDays(-1)
            Loop While dQuarter.DayOfWeek = DayOfWeek.Saturday OrElse dQuarter.DayOfWeek = DayOfWeek.Sunday
            Return dQuarter

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' True for A through L in either case, the letters MonthCode assigns to calls.
    ''' </summary>
    Public Function IsCallLetterCode(ByVal letter As Char) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Return "ABCDEFGHIJKL".Contains(Char.ToUpper(letter))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Months 1-12 map to A-L for calls and M-X for puts, so a March put is 'O'. A month outside
    ''' 1-12 makes Chars throw, and a filtered Catch returns the Char default.
    ''' </summary>
    Public Function MonthCode(ByVal [call] As Boolean, ByVal nCalendarMonth As Integer) As Char

        Dim sNativeStack As String = String.Empty

        Try
            If [call] Then
                Return "ABCDEFGHIJKL".Chars(nCalendarMonth - 1)
            Else
                Return "MNOPQRSTUVWX".Chars(nCalendarMonth - 1)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Inverse of MonthCode: 'c' for a call gives 3. A letter outside the side's set gives IndexOf
    ''' -1 plus 1 = 0, which callers must treat as no month.
    ''' </summary>
    Public Function ExpirationMonth(ByVal [call] As Boolean, ByVal expireCode As Char) As Integer
        Dim sNativeStack As String = String.Empty

        Try
            If [call] Then
                Return "ABCDEFGHIJKL".IndexOf(Char.ToUpper(expireCode)) + 1
            Else
                Return "MNOPQRSTUVWX".IndexOf(Char.ToUpper(expireCode)) + 1
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try

    End Function

    ''' <summary>
    ''' Third-Friday expiration for a month letter; a letter that decodes to month 0 makes the Date
    ''' constructor throw into the filtered Catch.
    ''' </summary>
    Public Function ExpirationDate(ByVal [call] As Boolean, ByVal expireCode As Char, ByVal year As Integer) As Date

        Dim sNativeStack As String = String.Empty

        Try
            Return MakeMonthThirdSaturday(New Date(year, ExpirationMonth([call], expireCode), 1))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Compares dExpDate, including any time of day, with the date 14 days after the month's first
    ''' Friday, which is the third Friday. If the first Friday is the 3rd, only
    ''' midnight on the 17th returns False.
    ''' </summary>
    Public Function IsWeeklyOptionFromExpirationDate(dExpDate As Date) As Boolean

        Dim sNativeStack As String = String.Empty
        Try
            Dim firstThirdFriday = New Date(dExpDate.Year, dExpDate.Month, 1)
            Do While (firstThirdFriday.DayOfWeek <> DayOfWeek.Friday)
                firstThirdFriday = firstThirdFriday.AddDays(1)
            Loop
            firstThirdFriday = firstThirdFriday.AddDays(14)
            Return dExpDate <> firstThirdFriday
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Fills oContract with a synthetic contract for a historical date: the first monthly expiry on
    ''' or after dDate, rolled past expiries within nOffsetToCurrentMonth days, moved
    ''' nMonthIncrement months further, at a strike nInTheMoney steps from the money. Returns False
    ''' when no positive strike results.
    ''' </summary>
    Public Function BuildHistoricalContract(ByVal bCall As Boolean, _
                                            ByVal bITM As Boolean, _
                                            ByVal nOffsetToCurrentMonth As Integer, _
                                            ByVal nInTheMoney As Integer, _
                                            ByVal nMonthIncrement As Integer, _
                                            ByVal fStockPrice As Single, _
                                            ByVal dDate As Date, _
                                            ByVal sUnderlerSymbol As String, _
                                            ByRef oContract As IOptionContract) As Boolean

        Dim dCurExpDate As Date
        Dim fStrike As Single
        Dim fIncrement As Single

        Dim sNativeStack As String = String.Empty

        Try
            ' Dropping the time keeps the day count and the comparison with the midnight expiry
            ' exact.
            dDate = dDate.Date
            ' If the month's third Friday is already behind dDate, next month's becomes the first
            ' candidate.
            dCurExpDate = modOptionsUtils.MakeMonthThirdSaturday(dDate)
            If dCurExpDate < dDate Then
                dCurExpDate = modOptionsUtils.MakeMonthThirdSaturday(dDate.AddMonths(1))
            End If
            ' With an offset of 5 and an expiry 3 days away, the expiry rolls a month; the loop
            ' repeats, so a large offset can roll several months.
            While True
                Dim tspan As TimeSpan = dCurExpDate - dDate
                If tspan.Days <= nOffsetToCurrentMonth Then
                    dCurExpDate = modOptionsUtils.MakeMonthThirdSaturday(dCurExpDate.AddMonths(1))
                Else
                    Exit While
                End If
            End While
            ' AddMonths on a third Friday can land on another weekday, so the result is recomputed
            ' as that month's third Friday; an increment of 0 leaves it unchanged.
            dCurExpDate = modOptionsUtils.MakeMonthThirdSaturday(dCurExpDate.AddMonths(nMonthIncrement))

            ' fIncrement receives the strike step CalculateStrike used; a zero or negative stock
            ' price gives a strike of 0 and the False return below.
            fStrike = CalculateStrike(bCall, bITM, fStockPrice, nInTheMoney, fIncrement)
            If fStrike <= 0 Then
                Return False
            End If

            ' oContract is ByRef and must already refer to an object; only its Contract property
            ' is set here.
            oContract.Contract = BuildHistoricalContract(bCall, fStrike, dCurExpDate, sUnderlerSymbol)
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Creates one COption with a unit of 100 and an OSI symbol built from the same fields; it has
    ''' no Try, so a failure in BuildOptionSymbolOSI or the setters reaches the caller.
    ''' </summary>
    Private Function BuildHistoricalContract(ByVal bCall As Boolean, _
                                            ByVal fStrike As Single, _
                                            ByVal dExpDate As Date, _
                                            ByVal sUnderlying As String) As IOption
        Dim oOption As IOption = New COption()
        oOption.Call = bCall
        oOption.ExpirationDate = dExpDate
        oOption.StrikePrice = fStrike
        oOption.Unit = 100
        oOption.Symbol = BuildOptionSymbolOSI(bCall, sUnderlying, dExpDate, fStrike)
        oOption.UnderlyingSymbol = sUnderlying

        Return oOption
    End Function

    ''' <summary>
    ''' Replaces oCallList and oPutList with new lists keyed by monthly expiration, each holding
    ''' synthetic contracts around fPrice or the record's close, from the first expiry on or after
    ''' the record date up to an end date set by the program mode.
    ''' </summary>
    Public Sub BuildHistoricalOptionChain(ByVal oDp As EldeLin.CNSDPBase, _
                                          ByVal nRec As Integer, _
                                          ByVal fPrice As Single, _
                                          ByVal nITM As Integer, _
                                          ByVal nOTM As Integer, _
                                          ByRef oCallList As SortedList(Of Date, IOption()), _
                                          ByRef oPutList As SortedList(Of Date, IOption()))
        Dim dExpDate As Date
        Dim dEndDate As Date
        Dim oCallContracts As IOption() = Nothing
        Dim oPutContracts As IOption() = Nothing

        Dim sNativeStack As String = String.Empty

        Try
            oCallList = New SortedList(Of Date, IOption())
            oPutList = New SortedList(Of Date, IOption())
            ' Starts from the third Friday of the record's month, moving one month on if that day
            ' is already past.
            dExpDate = modOptionsUtils.MakeMonthThirdSaturday(oDp.Date(nRec))


            If dExpDate < oDp.Date(nRec) Then
                dExpDate = MakeMonthThirdSaturday(dExpDate.AddMonths(1))
            End If
            ' In lab or simulation mode the chain reaches six months past OT_Now; otherwise it
            ' reaches six months past the first expiry when a target price is given, or the
            ' current clock time when not.
            If ((goGlobals.Mode = EldeLin.enuMode.LAB_MODE) OrElse (goGlobals.Mode = EldeLin.enuMode.SIMULATION_MODE)) Then
                Dim tdNow = goGlobals.OT_Now()
                dEndDate = MakeMonthThirdSaturday(tdNow.AddMonths(6))
            Else
                If fPrice <> 0 Then                '//if we have a target price (if building a trade plan)
                    dEndDate = MakeMonthThirdSaturday(dExpDate.AddMonths(6))
                Else
                    dEndDate = Now '//if we are not building a trade plan then just build the chain to now
                End If
            End If
            ' Compared against dEndDate.Date so that a Now end date still includes an expiry
            ' falling today.
            Do While dExpDate <= dEndDate.Date
                ' An fPrice of 0 means use the record's close; AddHistoricalContractsToChain
                ' allocates fresh arrays on each call, so arrays already stored in the lists are
                ' not overwritten.
                AddHistoricalContractsToChain(dExpDate, oDp.Symbol, nITM, nOTM, IIf(fPrice <> 0, fPrice, oDp.Close(nRec)), oCallContracts, oPutContracts)
                If (oCallContracts IsNot Nothing) AndAlso (oCallContracts.Length > 0) Then
                    oCallList.Add(dExpDate, oCallContracts)
                End If
                If (oPutContracts IsNot Nothing) AndAlso (oPutContracts.Length > 0) Then
                    oPutList.Add(dExpDate, oPutContracts)
                End If
                ' Each pass moves to the next month's third Friday, so every key is a new month
                ' and SortedList.Add never sees a duplicate.
                dExpDate = MakeMonthThirdSaturday(dExpDate.AddMonths(1))
            Loop

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Sub

    ''' <summary>
    ''' Fills one call array and one put array with nITM in-the-money and nOTM out-of-the-money
    ''' strikes around fStock, both in ascending strike order, skipping non-positive strikes.
    ''' </summary>
    Private Sub AddHistoricalContractsToChain(ByVal dExpDate As Date, _
                                                ByVal sUnderlying As String, _
                                                ByVal nITM As Integer, _
                                                ByVal nOTM As Integer, _
                                                ByVal fStock As Single, _
                                                ByRef oCallContracts As IOption(), _
                                                ByRef oPutContracts As IOption())

        ' VB array bounds are upper indexes, so each array holds nITM + nOTM + 1 slots, one per
        ' strike including the base.
        oCallContracts = New IOption(nITM + nOTM) {}
        oPutContracts = New IOption(nITM + nOTM) {}

        Dim fStrike As Single
        Dim fPutStrike As Single
        Dim nCallContracts As Integer
        Dim nPutContracts As Integer
        Dim nLoop As Integer
        Dim fIncrement As Single
        Dim fStartStrike As Single
        ' bITM True with bCall True rounds the call base strike down to the increment.
        CalculateBaseStrikeAndIncrement(fStock, True, True, fStartStrike, fIncrement)
        ' Stock 101 gives step 5 and call base 100; with nITM = 2 and nOTM = 2, nLoop runs 2, 1,
        ' 0, -1, -2 and the strikes are 90, 95, 100, 105, 110.
        For nLoop = nITM To -1 * nOTM Step -1
            fStrike = fStartStrike - (fIncrement * nLoop)
            If fStrike > 0 Then
                oCallContracts(nCallContracts) = BuildHistoricalContract(True, fStrike, dExpDate, sUnderlying)
                nCallContracts += 1
            End If
        Next
        ' For puts bITM True rounds up, so stock 101 gives base 105, and nLoop from -2 to 2 gives
        ' strikes 95, 100, 105, 110, 115.
        CalculateBaseStrikeAndIncrement(fStock, False, True, fStartStrike, fIncrement)
        For nLoop = -1 * nOTM To nITM
            fPutStrike = fStartStrike + (fIncrement * nLoop)
            If fPutStrike > 0 Then
                oPutContracts(nPutContracts) = BuildHistoricalContract(False, fPutStrike, dExpDate, sUnderlying)
                nPutContracts += 1
            End If
        Next
        ' Trims the unused tail left by skipped strikes; with no positive strike the ReDim to -1
        ' yields an empty array, which BuildHistoricalOptionChain then leaves out of its list.
        If nCallContracts < oCallContracts.Length Then
            ReDim Preserve oCallContracts(nCallContracts - 1)
        End If
        If nPutContracts < oPutContracts.Length Then
            ReDim Preserve oPutContracts(nPutContracts - 1)
        End If

    End Sub

    ''' <summary>
    ''' Calculates an option strike from a target stock price
    ''' </summary>
    ''' <param name="fStock">Price of underlier</param>
    Private Function CalculateStrike(ByVal bCall As Boolean, ByVal bITM As Boolean, ByVal fStock As Single, ByVal nInTheMoney As Integer, ByRef fIncrement As Single) As Single
        Dim fStartStrike As Single
        CalculateBaseStrikeAndIncrement(fStock, bCall, bITM, fStartStrike, fIncrement)
        ' Calls move the strike down and puts move it up by nInTheMoney steps: stock 101 with step
        ' 5 and nInTheMoney 1 gives a call strike of 95 and a put strike of 110 when bITM is True.
        If bCall Then
            Return fStartStrike - (fIncrement * nInTheMoney)
        Else
            Return fStartStrike + (fIncrement * nInTheMoney)
        End If
    End Function
    ''' <summary>
    ''' Chooses the chain's strike step and the strike nearest the stock price on the side that bITM
    ''' and bCall ask for. Both outputs are 0 for a non-positive price, which callers read as no
    ''' strike.
    ''' </summary>
    Public Sub CalculateBaseStrikeAndIncrement(fStock As Single, bCall As Boolean, bITM As Boolean, ByRef fBaseStrike As Single, ByRef fIncrement As Single)
        Dim sNativeStack As String = String.Empty
        Try
            Dim fStrikeIncrementPercent As Single
            Dim nStrikeIncrement As Integer = 0
            Dim nLoop As Integer

            Dim fPercent As Single = 99
            If (fStock <= 0) Then
                fBaseStrike = 0
                fIncrement = 0
                Return
            End If
            ' figure out which increment we are supposed to use 
            fStrikeIncrementPercent = CType((fStock * 0.05), Single)

            ' Keeps the table entry nearest 5% of the price, ties going to the smaller step
            ' because the test is strict: stock 30 gives 1.5, distances 1.4, 1.25, 1.0, 0.5, 1.0,
            ' 3.5 and 8.5, so the step is 1.
            For nLoop = 0 To mafChainIncrement.Length - 1
                If (Math.Abs(fStrikeIncrementPercent - mafChainIncrement(nLoop)) < fPercent) Then
                    fPercent = Math.Abs(fStrikeIncrementPercent - mafChainIncrement(nLoop))
                    nStrikeIncrement = nLoop
                End If
            Next

            fIncrement = mafChainIncrement(nStrikeIncrement)

            ' special case - when the stock is less than the increment, just use the percentage
            If ((nStrikeIncrement = 0) AndAlso (fStock < fIncrement)) Then
                ' Applies only when the smallest table step won and still exceeds the price: stock
                ' 0.05 gives 0.0025, which becomes the step instead of 0.1.
                fIncrement = CType(fStrikeIncrementPercent, Single)
            End If

            ' A price already on the step, such as 100 with step 5, is used as the base for every
            ' combination of side and moneyness.
            If (fStock Mod fIncrement) = 0 Then
                fBaseStrike = fStock
            Else
                ' Stock price divided by increment gives the increment "band" the stock falls into.
                ' FLOOR or ROUNDDOWN to get the lower strike of two possible; 
                ' CEIL or ROUNDUP to get the higher strike of two possible.
                If bITM Then
                    ' In-the-money calls and out-of-the-money puts round down, the other two round
                    ' up: stock 101 with step 5 gives 100 or 105.
                    If bCall Then
                        fBaseStrike = Math.Floor(fStock / fIncrement) * fIncrement
                    Else
                        fBaseStrike = Math.Ceiling(fStock / fIncrement) * fIncrement
                    End If
                Else
                    If bCall Then
                        fBaseStrike = Math.Ceiling(fStock / fIncrement) * fIncrement
                    Else
                        fBaseStrike = Math.Floor(fStock / fIncrement) * fIncrement
                    End If
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Sub
    ''' <summary>
    ''' Works out the expiry a trade plan would target from dDate, nOffsetToCurrentMonth and
    ''' nMonthIncrement and compares it with the first expiry of an existing chain. Returns True
    ''' when the target lies before the chain's start; otherwise adds to nNewMonthIncrement the
    ''' number of monthly steps from the chain's first expiry to the target.
    ''' </summary>
    Public Function NeedToBuildHistorialChain(ByVal dDate As Date, _
        ByVal nOffsetToCurrentMonth As Integer, _
        ByVal nMonthIncrement As Integer, _
        ByVal dFirstDateInChain As Date, _
        ByRef nNewMonthIncrement As Integer) As Boolean

        Dim sNativeStack As String = String.Empty

        Try
            Dim dCurExpDate As Date
            dDate = dDate.Date
            dCurExpDate = modOptionsUtils.MakeMonthThirdSaturday(dDate)
            If dCurExpDate < dDate Then
                dCurExpDate = modOptionsUtils.MakeMonthThirdSaturday(dDate.AddMonths(1))
            End If
            Dim nNewMonth As Integer
            Dim tspan As TimeSpan = dCurExpDate - dDate
            ' Unlike BuildHistoricalContract, only one extra month is added when the near expiry
            ' is within the offset; the roll is not repeated.
            If tspan.Days <= nOffsetToCurrentMonth Then
                nNewMonth = 1 + nMonthIncrement
            Else
                nNewMonth = nMonthIncrement
            End If
            dCurExpDate = modOptionsUtils.MakeMonthThirdSaturday(dCurExpDate.AddMonths(nNewMonth))
            ' A target earlier than the chain's first date cannot be served from that chain.
            If dCurExpDate < dFirstDateInChain.Date Then
                Return True
            End If
            ' The loop ends only when a stepped third Friday equals dFirstDateInChain.Date
            ' exactly, so that date must be a monthly expiry at or before the target; a target
            ' three months past the chain start adds 3.
            While dCurExpDate <> dFirstDateInChain.Date
                dCurExpDate = modOptionsUtils.MakeMonthThirdSaturday(dCurExpDate.AddMonths(-1))
                ' nNewMonthIncrement is ByRef and is added to, not reset, so the caller sets its
                ' starting value.
                nNewMonthIncrement += 1
            End While
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Overload without a direction result; the literal False fills the ByRef bDirection with a
    ''' temporary that is discarded.
    ''' </summary>
    Public Function PositionValueToPrice(ByVal fTargetPositionValue As Single, _
                                         ByVal colPositions As List(Of EldeLin.CPositionInfo), _
                                         ByVal oDailyDP As EldeLin.CNSDPBase, _
                                         ByVal nDailyRec As Integer, _
                                         ByVal fPZero As Single, _
                                         ByVal bExact As Boolean, _
                                         ByRef fPrice As Single) As Boolean

        Dim sNativeStack As String = String.Empty

        Try
            Return PositionValueToPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, fPZero, bExact, fPrice, False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Routes to PositionValueToPriceV2 in historical mode with no target date, no IV multiplier or
    ''' commissions, and the record's close as the underlying price.
    ''' </summary>
    Public Function PositionValueToPrice(ByVal fTargetPositionValue As Single, _
                                         ByVal colPositions As List(Of EldeLin.CPositionInfo), _
                                         ByVal oDP As EldeLin.CNSDPBase, _
                                         ByVal nRec As Integer, _
                                         ByVal fPZero As Single, _
                                         ByVal bExact As Boolean, _
                                         ByRef fPrice As Single, _
                                         ByRef bDirection As Boolean) As Boolean

        Dim sNativeStack As String = String.Empty
        Try
            Return PositionValueToPriceV2(fTargetPositionValue, Nothing, colPositions, oDP, nRec, fPZero, bExact, True, 0, Nothing, oDP.Close(nRec), 0, fPrice, bDirection)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Finds the underlying price at which the position's value equals fTargetPositionValue near
    ''' fPZero. It first looks for one price valued at or above the target and one at or below it,
    ''' trying a widening band, then each option strike, then steps of 10% of fPZero, and finally
    ''' bisects between the two. fPrice gets the result and bDirection tells whether value rises
    ''' with price; False means no bracketing pair was found.
    ''' </summary>
    Public Function PositionValueToPriceV2(ByVal fTargetPositionValue As Single, _
                                         ByVal dTargetDate As Date, _
                                         ByVal colPositions As List(Of EldeLin.CPositionInfo), _
                                         ByVal oDP As EldeLin.CNSDPBase, _
                                         ByVal nRec As Integer, _
                                         ByVal fPZero As Single, _
                                         ByVal bExact As Boolean, _
                                         ByVal bHistorical As Boolean, _
                                         ByVal fIVMultiplier As Single, _
                                         ByVal dMultiplierDate As Date, _
                                         ByVal fPriceUnderlier As Single, _
                                         ByVal fCommissions As Single, _
                                         ByRef fPrice As Single, _
                                         ByRef bDirection As Boolean) As Boolean

        Dim oDailyDP As CNSDPBase
        Dim dPZeroPlus As Single
        Dim dPositionValueHigh As Double
        Dim dPositionValueLow As Double
        Dim dPositionValueRangeUpper As Double
        Dim dPositionValueRangeLower As Double
        Dim dPositionValue As Double
        Dim dPriceOfHighValue As Single
        Dim fPriceOfLowValue As Single
        Dim dPriceRangeLower As Single
        Dim dPriceRangeUpper As Single
        Dim dPrice As Single
        Dim dATR As Single
        Dim dMinDelta As Single
        Dim nDailyRec As Integer
        Dim nBoundaryLoops As Integer = 0
        Dim nLoops As Integer = 0
        Dim bFoundUpper, bFoundLower As Boolean

        Dim sNativeStack As String = String.Empty

        Try
            ' Daily bars with compression 1 are used as given; any other data is mapped to the
            ' daily record with the same date, and no daily match ends the search with False.
            If oDP.Periodicity = enuPeriodicity.enuPeriodDaily AndAlso oDP.Compression = 1 Then
                oDailyDP = oDP
                nDailyRec = nRec
            Else
                oDailyDP = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
                nDailyRec = oDailyDP.FindRecordByDate(oDP.Date(nRec))
                If nDailyRec < 0 Then Return False
            End If

            dATR = oDailyDP.ATR(nDailyRec)
            dMinDelta = 0.1
            ' A Date compared with Nothing tests for the default Date value, so an omitted target
            ' date values the position as of the daily record's own date.
            If dTargetDate = Nothing Then
                dTargetDate = oDailyDP.Date(nDailyRec)
            End If

            'try to find a symmetric high/low range for the same PZ and price delta
            Do
                ' The half-width grows by ATR times 0.1, 0.2, 0.4 and so on: with an ATR of 2 the
                ' bands are fPZero plus or minus 0.2, 0.6, 1.4 and 3.0.
                dPZeroPlus += dATR * dMinDelta
                dMinDelta *= 2
                dPriceRangeUpper = fPZero + dPZeroPlus
                dPriceRangeLower = fPZero - dPZeroPlus

                ' Underlying prices cannot go below zero, so the lower edge is clamped while the
                ' upper keeps growing.
                If dPriceRangeLower < 0 Then dPriceRangeLower = 0

                nBoundaryLoops += 1

                dPositionValueRangeUpper = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier, oDailyDP.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, dPriceRangeUpper, fCommissions)
                dPositionValueRangeLower = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier, oDailyDP.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, dPriceRangeLower, fCommissions)
                ' Each candidate price is offered to SelectPrice, which keeps, for each side of
                ' the target, the qualifying price nearest fPZero.
                SelectPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, dTargetDate, fPZero, dPriceRangeUpper, bHistorical, fIVMultiplier, dMultiplierDate, fPriceUnderlier, fCommissions, bFoundUpper, dPriceOfHighValue, dPositionValueHigh, bFoundLower, fPriceOfLowValue, dPositionValueLow)
                SelectPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, dTargetDate, fPZero, dPriceRangeLower, bHistorical, fIVMultiplier, dMultiplierDate, fPriceUnderlier, fCommissions, bFoundUpper, dPriceOfHighValue, dPositionValueHigh, bFoundLower, fPriceOfLowValue, dPositionValueLow)
                ' Both sides found ends the search; otherwise the loop stops once the half-width
                ' reaches fPZero or after 10 bands.
                If bFoundUpper AndAlso bFoundLower Then Exit Do

            Loop While dPZeroPlus < fPZero AndAlso nBoundaryLoops < 10

            'if we didn't find both boundaries yet, use the strikes of the option positions as candidate boundaries
            If Not bFoundUpper OrElse Not bFoundLower Then
                ' Each option leg's strike is tried as a price; legs of other types are skipped.
                For n As Integer = 0 To colPositions.Count - 1
                    If colPositions(n).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                        dPriceRangeUpper = colPositions(n).Contract.StrikePrice
                        dPositionValueRangeUpper = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier, oDailyDP.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, dPriceRangeUpper, fCommissions)
                        SelectPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, dTargetDate, fPZero, dPriceRangeUpper, bHistorical, fIVMultiplier, dMultiplierDate, fPriceUnderlier, fCommissions, bFoundUpper, dPriceOfHighValue, dPositionValueHigh, bFoundLower, fPriceOfLowValue, dPositionValueLow)
                    End If
                Next
            End If
            'try prices from 10% up to 100% above and below the current price
            If Not bFoundUpper OrElse Not bFoundLower Then
                ' i from 1 to 10 tries fPZero times 1.1 up to 2.0 and times 0.9 down to 0.
                For i As Integer = 1 To 10
                    dPriceRangeUpper = fPZero * (1 + i / 10.0F)
                    dPositionValueRangeUpper = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier, oDailyDP.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, dPriceRangeUpper, fCommissions)
                    SelectPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, dTargetDate, fPZero, dPriceRangeUpper, bHistorical, fIVMultiplier, dMultiplierDate, fPriceUnderlier, fCommissions, bFoundUpper, dPriceOfHighValue, dPositionValueHigh, bFoundLower, fPriceOfLowValue, dPositionValueLow)
                    dPriceRangeLower = fPZero * (1 - i / 10.0F)
                    dPositionValueRangeUpper = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier, oDailyDP.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, dPriceRangeLower, fCommissions)
                    SelectPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, dTargetDate, fPZero, dPriceRangeLower, bHistorical, fIVMultiplier, dMultiplierDate, fPriceUnderlier, fCommissions, bFoundUpper, dPriceOfHighValue, dPositionValueHigh, bFoundLower, fPriceOfLowValue, dPositionValueLow)
                Next
            End If
            If Not bFoundUpper OrElse Not bFoundLower Then
                ' With bExact False, a value at twice fPZero or at zero that lies within 0.1% of
                ' the target, relative to the target, is accepted as the answer.
                If Not bExact Then
                    'one last check - in this special case, just look at doubling the underlying price or taking it to zero
                    dPositionValueRangeUpper = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier, oDailyDP.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, 2 * fPZero, fCommissions)
                    ' A target of 0 skips both end-point checks, since the relative error would
                    ' divide by zero.
                    If (fTargetPositionValue <> 0) AndAlso ((Math.Abs(dPositionValueRangeUpper - fTargetPositionValue) / fTargetPositionValue) < 0.001) Then
                        fPrice = 2 * fPZero
                        bDirection = dPositionValueRangeUpper > dPositionValueLow
                        Return True
                    End If

                    dPositionValueRangeLower = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier, oDailyDP.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, 0, fCommissions)
                    If (fTargetPositionValue <> 0) AndAlso ((Math.Abs(dPositionValueRangeLower - fTargetPositionValue) / fTargetPositionValue) < 0.001) Then
                        fPrice = 0
                        bDirection = dPositionValueRangeLower < dPositionValueHigh
                        Return True
                    End If
                End If

                ' No bracketing pair and no accepted end point: fPrice is 0 and False is returned.
                fPrice = 0
                Return False
            End If

            'boundaries found above, find finer boundaries for a more precise price
            Dim fStep As Single

            ' The search stops when the bracket is narrower than half a tick, or than one ATR when
            ' the data has no tick size.
            If oDailyDP.TickSize > 0 Then
                fStep = oDailyDP.TickSize / 2
            Else
                fStep = dATR
            End If

            'just try a limited range of iterations to avoid an infinite loop bug
            Do
                nLoops += 1
                ' Midpoint bisection: with prices 95 and 105 and a 0.005 step, ten halvings still
                ' leave about 0.0098 and the eleventh leaves about 0.0049, so the loop ends after
                ' 11 passes; the cap of 20 matters only for wider brackets or smaller steps.
                dPrice = (dPriceOfHighValue - fPriceOfLowValue) / 2 + fPriceOfLowValue
                ' calculate  a position value for this price 
                dPositionValue = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier, oDailyDP.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, dPrice, fCommissions)

                'if the calculated value is greater than the target set the new upper limit 
                'and perform the binary search again. 
                'if the calculated value is less than the target set the new lower limit 
                'and perform the binary search again.
                If fTargetPositionValue >= dPositionValue Then
                    ' The midpoint is always valued with PositionValueWithIV, whatever bHistorical
                    ' says; a value at or below the target moves the low-value end to the
                    ' midpoint, any other value moves the high-value end.
                    fPriceOfLowValue = dPrice
                Else
                    dPriceOfHighValue = dPrice
                End If
                'Loop until the difference between the lower limit and the upper limit is below the step
            Loop While (Math.Abs(dPriceOfHighValue - fPriceOfLowValue) >= fStep AndAlso nLoops < 20)

            fPrice = dPrice
            ' True when the higher-value price sits above the lower-value price, meaning the
            ' position gains as the underlying rises.
            bDirection = dPriceOfHighValue > fPriceOfLowValue

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Values the position at fPrice and updates the two bracket ends in place. A price whose value
    ''' is at or above the target becomes the high-value end if none is set or it is closer to
    ''' fPZero than the current one; the same rule with at or below sets the low-value end. A value
    ''' exactly on the target can set both.
    ''' </summary>
    Private Sub SelectPrice(fTargetPositionValue As Single, colPositions As List(Of EldeLin.CPositionInfo),
                            oDP As EldeLin.CNSDPBase, nRec As Integer, dTargetDate As Date, fPZero As Single, fPrice As Single, bHistorical As Boolean, fIVMultiplier As Single, dMultiplierDate As Date, fPriceUnderlier As Single, fCommissions As Single, ByRef bHighFound As Boolean, ByRef fPriceOfHighValue As Single, ByRef dPositionValueHigh As Double, ByRef bLowFound As Boolean, ByRef fPriceOfLowValue As Single, ByRef dPositionValueLow As Double)
        ' bHistorical picks CTradeStats.PositionValue on the record's date, otherwise
        ' PositionValueWithIV with the IV multiplier, underlier price and commissions.
        Dim fPositionValue = If(bHistorical, CTradeStats.PositionValue(colPositions, oDP, oDP.Date(nRec), dTargetDate, fPrice), CTradeStats.PositionValueWithIV(colPositions, nRec, fIVMultiplier, oDP.Date(nRec), dTargetDate, dMultiplierDate, fPriceUnderlier, fPrice, fCommissions))
        If fPositionValue >= fTargetPositionValue Then
            If Not bHighFound OrElse Math.Abs(fPrice - fPZero) < Math.Abs(fPriceOfHighValue - fPZero) Then
                fPriceOfHighValue = fPrice
                dPositionValueHigh = fPositionValue
                bHighFound = True
            End If
        End If

        If fPositionValue <= fTargetPositionValue Then
            If Not bLowFound OrElse Math.Abs(fPrice - fPZero) < Math.Abs(fPriceOfLowValue - fPZero) Then
                fPriceOfLowValue = fPrice
                dPositionValueLow = fPositionValue
                bLowFound = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Short label for an OSI symbol; any symbol ParseOptionSymbolOSI rejects yields an empty
    ''' string.
    ''' </summary>
    Public Function OptionContractDescriptionShort(sContractSymbol As String, bIncludeUnderlyingSymbol As Boolean, bDisplayYear As Boolean) As String
        Dim sNativeStack As String = String.Empty

        Try
            Dim sDesc = ""

            Dim bCall As Boolean
            Dim sUnderlying As String = ""
            Dim dExpDate As Date
            Dim fStrike As Single

            If ParseOptionSymbolOSI(sContractSymbol, bCall, sUnderlying, dExpDate, fStrike) Then
                Dim bWeekly = IsWeeklyOptionFromExpirationDate(dExpDate)
                ' Weekly expiries show 'MMM dd' such as 'Jul 12', monthly ones the month-year text
                ' such as 'Jul 24'; the strike uses its default text and the parts are chosen
                ' through TIIf.
                sDesc = TIIf(bIncludeUnderlyingSymbol, sUnderlying & " ", "") & TIIf(bCall, "C", "P") & " " & fStrike.ToString & "  " & TIIf(bWeekly, dExpDate.ToString("MMM dd"), GetOptionExpDateInMonthYear(dExpDate))
                If (bDisplayYear) Then
                    ' The year is appended only when the expiry falls in a later calendar year
                    ' than OT_Now.
                    If (dExpDate.Year > goGlobals.OT_Now.Year) Then
                        sDesc &= ", " & dExpDate.Year.ToString()
                    End If

                End If
            End If

            Return sDesc
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Whole days between the two dates, ignoring time of day, then the day-count overload.
    ''' </summary>
    Public Function OptionCalculateParameterD1(ByVal bCall As Boolean, _
                                     ByVal fStockPrice As Single, _
                                     ByVal fStrikePrice As Single, _
                                     ByVal fInterestRate As Single, _
                                     ByVal fVolatility As Double, _
                                     ByVal dExpiration As Date, _
                                     ByVal dStartDate As Date, _
                                     ByRef d1 As Double) As Boolean

        Dim sNativeStack As String = String.Empty

        Try
            Dim iNumDaysToExp As Integer

            iNumDaysToExp = (dExpiration.Date - dStartDate.Date).TotalDays

            Return OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, iNumDaysToExp, d1)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Computes d1 on a 360-day year and returns False only when the stock-to-strike ratio is zero
    ''' or negative.
    ''' </summary>
    Public Function OptionCalculateParameterD1(ByVal bCall As Boolean, _
                                     ByVal fStockPrice As Single, _
                                     ByVal fStrikePrice As Single, _
                                     ByVal fInterestRate As Single, _
                                     ByVal fVolatility As Double, _
                                     ByVal nNumDaysToExp As Integer, _
                                     ByRef d1 As Double) As Boolean

        Dim dYearToExpiration As Double        'expressed in years

        Dim sNativeStack As String = String.Empty

        Try
            ' A zero stock price or a negative ratio fails here; a zero strike with a positive
            ' stock gives an infinite ratio and passes.
            If fStockPrice / fStrikePrice <= 0 Then Return False

            dYearToExpiration = nNumDaysToExp / 360

            ' Stock and strike 100, rate 0, volatility 0.2, 90 days: t = 0.25, numerator 0.5 *
            ' 0.04 * 0.25 = 0.005, denominator 0.2 * 0.5 = 0.1, so d1 = 0.05. Zero days divides by
            ' zero and yields an infinite or NaN d1.
            d1 = (Math.Log(fStockPrice / fStrikePrice) + (fInterestRate + 0.5 * fVolatility * fVolatility) * dYearToExpiration) / (fVolatility * Math.Sqrt(dYearToExpiration))

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Converts the two dates to whole days and calls the day-count overload.
    ''' </summary>
    Public Function CalculateOptionValue(ByVal bCall As Boolean, _
                                    ByVal fStockPrice As Single, _
                                    ByVal fStrikePrice As Single, _
                                    ByVal fInterestRate As Single, _
                                    ByVal fVolatility As Double, _
                                    ByVal dStartDate As Date, _
                                    ByVal dExpirationDate As Date, _
                                    ByRef fOptionValue As Single) As Boolean

        Dim iNumDaystoExp As Integer

        Dim sNativeStack As String = String.Empty

        Try
            iNumDaystoExp = (dExpirationDate.Date - dStartDate.Date).TotalDays

            Return CalculateOptionValue(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, iNumDaystoExp, fOptionValue)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Single-precision front end: days become years on a 360-day basis and the Double result is
    ''' narrowed into fOptionValue; on failure the value is set to 0.
    ''' </summary>
    Public Function CalculateOptionValue(ByVal bCall As Boolean, _
                                    ByVal fStockPrice As Single, _
                                    ByVal fStrikePrice As Single, _
                                    ByVal fInterestRate As Single, _
                                    ByVal fVolatility As Double, _
                                    ByVal nNumDaystoExp As Integer, _
                                    ByRef fOptionValue As Single) As Boolean


        Dim sNativeStack As String = String.Empty
        Try
            Dim fOV As Double = 0

            ' Integer divided by a Single literal gives the years fraction in Single precision
            ' before it widens to Double.
            If Not CalculateOptionValueYearsToExp(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaystoExp / 360.0F, fOV) Then
                fOptionValue = 0
                Return False
            End If

            fOptionValue = fOV

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Same as the Single overload but keeps the prices and result as Double; only the years
    ''' fraction is computed in Single precision.
    ''' </summary>
    Public Function CalculateOptionValueDouble(ByVal bCall As Boolean, _
                                ByVal fStockPrice As Double, _
                                ByVal fStrikePrice As Double, _
                                ByVal fInterestRate As Double, _
                                ByVal fVolatility As Double, _
                                ByVal nNumDaystoExp As Integer, _
                                ByRef fOptionValue As Double) As Boolean

        Dim sNativeStack As String = String.Empty

        Try
            Return CalculateOptionValueYearsToExp(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaystoExp / 360.0F, fOptionValue)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Core pricing: intrinsic value at zero years, the closed-form call or put value otherwise,
    ''' and a floor of 0.0000001 on the result.
    ''' </summary>
    Public Function CalculateOptionValueYearsToExp(ByVal bCall As Boolean, _
                                   ByVal fStockPrice As Double, _
                                   ByVal fStrikePrice As Double, _
                                   ByVal fInterestRate As Double, _
                                   ByVal fVolatility As Double, _
                                   ByVal fYearsToExp As Double, _
                                   ByRef fOptionValue As Double) As Boolean

        Dim d1 As Double        'Calculation Variable used within algorithm
        Dim d2 As Double        'Calculation Variable used within algorithm

        Dim sNativeStack As String = String.Empty
        Try
            fOptionValue = 0

            ' At zero years the raw difference is used, so an out-of-the-money option gives a
            ' negative number that the floor below raises.
            If fYearsToExp = 0 Then
                fOptionValue = IIf(bCall, fStockPrice - fStrikePrice, fStrikePrice - fStockPrice)

            ElseIf fStockPrice > 0 Then
                ' Same d1 as OptionCalculateParameterD1, with the time already in years.
                d1 = (Math.Log(fStockPrice / fStrikePrice) + (fInterestRate + 0.5 * fVolatility * fVolatility) * fYearsToExp) / (fVolatility * Math.Sqrt(fYearsToExp))
                ' d2 holds only the square root of the years here; the second model parameter is
                ' fD2 below. A negative years value makes it NaN, which skips pricing.
                d2 = Math.Sqrt(fYearsToExp)

                If Not System.Double.IsNaN(d2) Then
                    Dim fD2 = d1 - fVolatility * d2
                    Try
                        If bCall Then
                            ' With d1 = 0.05 and fD2 = -0.05 for the 100/100, 0.2, 0.25-year case,
                            ' NormDist gives about 0.5199 and 0.4801, so the call is about 100 *
                            ' 0.0398 = 3.99.
                            fOptionValue = CSng(fStockPrice * NormDist(d1) - Math.Exp(-1 * fInterestRate * fYearsToExp) * fStrikePrice * NormDist(fD2))
                        Else
                            fOptionValue = CSng(Math.Exp(-1 * fInterestRate * fYearsToExp) * fStrikePrice * NormDist(-1 * fD2) - fStockPrice * NormDist(-1 * d1))
                        End If
                    Catch ex As Exception ' Out of Bounds Error Trap
                        fOptionValue = 0
                        Return False    ' Math Error
                    End Try
                Else
                    fOptionValue = 0
                End If
            End If

            ' Any result under 0.0000001, including the zero left by a non-positive stock price,
            ' becomes 0.0000001, so callers never see 0 or a negative price.
            If fOptionValue < 0.0000001 Then fOptionValue = 0.0000001   ' Values can NEVER equal 0

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Intrinsic value only: stock 105 and strike 100 give 5 for a call and 0 for a put. Returns
    ''' True unless an exception is filtered.
    ''' </summary>
    Public Function OptionValueatExpiration(ByVal bCall As Boolean, _
                                    ByVal fStockPrice As Single, _
                                    ByVal fStrikePrice As Single, _
                                    ByRef fOptionValue As Single) As Boolean


        Dim sNativeStack As String = String.Empty

        Try
            If bCall Then
                ' Max Value = Stock - Strike
                fOptionValue = Math.Max(fStockPrice - fStrikePrice, 0)

            Else
                ' Max Value = Strike - Stock
                fOptionValue = Math.Max(fStrikePrice - fStockPrice, 0)
            End If

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Date overload: whole days between the dates, then the day-count overload.
    ''' </summary>
    Public Function OptionCalculateDelta(ByVal bCall As Boolean, _
                                    ByVal fStockPrice As Single, _
                                    ByVal fStrikePrice As Single, _
                                    ByVal fInterestRate As Single, _
                                    ByVal fVolatility As Double, _
                                    ByVal dExpirationDate As Date, _
                                    ByVal dStartDate As Date, _
                                    ByRef dDelta As Double) As Boolean

        Dim iNumDaysToExp As Integer

        Dim sNativeStack As String = String.Empty

        Try
            iNumDaysToExp = (dExpirationDate.Date - dStartDate.Date).TotalDays

            Return OptionCalculateDelta(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, iNumDaysToExp, dDelta)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Call delta is NormDist(d1) and put delta is -NormDist(-d1); it returns False whenever the d1
    ''' guard fails.
    ''' </summary>
    Public Function OptionCalculateDelta(ByVal bCall As Boolean, _
                                   ByVal fStockPrice As Single, _
                                   ByVal fStrikePrice As Single, _
                                   ByVal fInterestRate As Single, _
                                   ByVal fVolatility As Double, _
                                   ByVal nNumDaysToExp As Integer, _
                                   ByRef dDelta As Double) As Boolean

        Dim d1 As Double

        Dim sNativeStack As String = String.Empty
        Try
            If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, d1) Then Return False

            If bCall Then
                ' For d1 = 0.05 the call delta is about 0.5199 and the put delta about -0.4801.
                dDelta = NormDist(d1)
            Else
                dDelta = -1 * NormDist(-1 * d1)
            End If

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Date overload: converts to whole days and calls the day-count overload.
    ''' </summary>
    Public Function OptionCalculateVega(ByVal bCall As Boolean, _
                                    ByVal fStockPrice As Single, _
                                    ByVal fStrikePrice As Single, _
                                    ByVal fInterestRate As Single, _
                                    ByVal fVolatility As Double, _
                                    ByVal dExpirationDate As Date, _
                                    ByVal dStartDate As Date, _
                                    ByRef fVega As Single) As Boolean

        Dim iNumDaysToExp As Integer

        Dim sNativeStack As String = String.Empty

        Try
            iNumDaysToExp = (dExpirationDate.Date - dStartDate.Date).TotalDays

            Return OptionCalculateVega(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, iNumDaysToExp, fVega)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Vega per 1.0 change in volatility, not per percentage point; ImpliedVolatility divides the
    ''' price error by it, so the units must stay this way.
    ''' </summary>
    Public Function OptionCalculateVega(ByVal bCall As Boolean, _
                                  ByVal fStockPrice As Single, _
                                  ByVal fStrikePrice As Single, _
                                  ByVal fInterestRate As Single, _
                                  ByVal fVolatility As Double, _
                                  ByVal nNumDaysToExp As Integer, _
                                  ByRef fVega As Single) As Boolean

        Dim d1 As Double
        Dim dYearToExpiration As Double

        Dim sNativeStack As String = String.Empty

        Try
            dYearToExpiration = nNumDaysToExp / 360

            If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, d1) Then Return False

            ' Stock 100, 0.25 years, d1 = 0.05: 100 * 0.5 * 0.99875 * 0.3989423 = about 19.92.
            fVega = fStockPrice * Math.Sqrt(dYearToExpiration) * Math.Exp(-0.5 * d1 * d1) * ONEOVERTWOPI

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Date overload: converts to whole days and calls the day-count overload.
    ''' </summary>
    Public Function OptionCalculateTheta(ByVal bCall As Boolean, _
                                    ByVal fStockPrice As Single, _
                                    ByVal fStrikePrice As Single, _
                                    ByVal fInterestRate As Single, _
                                    ByVal fVolatility As Double, _
                                    ByVal dExpirationDate As Date, _
                                    ByVal dStartDate As Date, _
                                    ByRef fTheta As Single) As Boolean

        Dim iNumDaysToExp As Integer

        Dim sNativeStack As String = String.Empty

        Try
            iNumDaysToExp = (dExpirationDate.Date - dStartDate.Date).TotalDays

            Return OptionCalculateTheta(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, iNumDaysToExp, fTheta)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Computes annual theta from d1 and d2 and returns it per day of a 360-day year.
    ''' </summary>
    Public Function OptionCalculateTheta(ByVal bCall As Boolean, _
                                   ByVal fStockPrice As Single, _
                                   ByVal fStrikePrice As Single, _
                                   ByVal fInterestRate As Single, _
                                   ByVal fVolatility As Double, _
                                   ByVal nNumDaysToExp As Integer, _
                                   ByRef fTheta As Single) As Boolean

        Dim d1 As Double
        Dim d2 As Double
        Dim dYearToExpiration As Double

        Dim sNativeStack As String = String.Empty
        Try
            dYearToExpiration = nNumDaysToExp / 360
            If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, d1) Then Return False

            d2 = d1 - fVolatility * Math.Sqrt(dYearToExpiration)

            If bCall Then
                ' Stock and strike 100, volatility 0.2, rate 0, 0.25 years, d1 = 0.05: -0.5 * 100
                ' * 0.2 * 0.99875 * 0.3989423 / 0.5 = about -7.97 per year; a nonzero rate adds
                ' the discounted strike term, subtracted for calls and added for puts.
                fTheta = -0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * d1 * d1) * ONEOVERTWOPI / Math.Sqrt(dYearToExpiration) - fInterestRate * fStrikePrice * Math.Exp(-1 * fInterestRate * dYearToExpiration) * NormDist(d2)
            Else
                fTheta = -0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * d1 * d1) * ONEOVERTWOPI / Math.Sqrt(dYearToExpiration) + fInterestRate * fStrikePrice * Math.Exp(-1 * fInterestRate * dYearToExpiration) * NormDist(-1 * d2)
            End If

            ' The example's -7.97 / 360 gives about -0.0221 per day.
            fTheta = fTheta / 360

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Uses TimeSpan.Days rather than TotalDays; for date-only differences both give the same whole
    ''' number.
    ''' </summary>
    Public Function OptionCalculateDeltaGammaTheta(ByVal bCall As Boolean, _
                                   ByVal fStockPrice As Single, _
                                   ByVal fStrikePrice As Single, _
                                   ByVal fInterestRate As Single, _
                                   ByVal fVolatility As Double, _
                                   ByVal dStartDate As Date, _
                                   ByVal dEndDate As Date, _
                                   ByRef fDelta As Single, _
                                   ByRef fGamma As Single, _
                                   ByRef fTheta As Single) As Boolean

        Dim iNumDaysToExp As Integer

        Dim sNativeStack As String = String.Empty

        Try
            iNumDaysToExp = (dEndDate.Date - dStartDate.Date).Days

            Return OptionCalculateDeltaGammaTheta(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, iNumDaysToExp, fDelta, fGamma, fTheta)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' One d1 computation serves delta, gamma and theta; the years fraction is held as a Single
    ''' here.
    ''' </summary>
    Public Function OptionCalculateDeltaGammaTheta(ByVal bCall As Boolean, _
                                    ByVal fStockPrice As Single, _
                                    ByVal fStrikePrice As Single, _
                                    ByVal fInterestRate As Single, _
                                    ByVal fVolatility As Double, _
                                    ByVal nNumDaysToExp As Integer, _
                                    ByRef fDelta As Single, _
                                    ByRef fGamma As Single, _
                                    ByRef fTheta As Single) As Boolean

        Dim d1 As Double
        Dim d2 As Double
        Dim fYearsToExp As Single

        Dim sNativeStack As String = String.Empty

        Try
            fYearsToExp = nNumDaysToExp / 360
            If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, d1) Then Return False

            d2 = d1 - fVolatility * Math.Sqrt(fYearsToExp)

            If bCall Then
                fDelta = NormDist(d1)
                fTheta = -0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * d1 * d1) * ONEOVERTWOPI / Math.Sqrt(fYearsToExp) - fInterestRate * fStrikePrice * Math.Exp(-1 * fInterestRate * fYearsToExp) * NormDist(d2)
            Else
                fDelta = -1 * NormDist(-1 * d1)
                fTheta = -0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * d1 * d1) * ONEOVERTWOPI / Math.Sqrt(fYearsToExp) + fInterestRate * fStrikePrice * Math.Exp(-1 * fInterestRate * fYearsToExp) * NormDist(-1 * d2)
            End If

            ' Gamma is the same for calls and puts: for the 100/100, 0.2, 0.25-year case, 0.99875
            ' / (100 * 0.2 * 2.5066283 * 0.5) = about 0.0398.
            fGamma = Math.Exp(-0.5 * d1 * d1) / (fStockPrice * fVolatility * SQRT2Pi * Math.Sqrt(fYearsToExp))
            fTheta = fTheta / 360

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Gamma with its own d1 and guards: a non-positive stock price or a negative time returns
    ''' False. Zero days passes the guard and divides by zero.
    ''' </summary>
    Public Function OptionCalculateGamma(ByVal bCall As Boolean, _
                               ByVal fStockPrice As Single, _
                               ByVal fStrikePrice As Single, _
                               ByVal fInterestRate As Single, _
                               ByVal fVol As Double, _
                               ByVal nNumDaysToExp As Integer, _
                               ByRef fGamma As Single) As Boolean

        Dim d1 As Double        'Calculation Variable used within algorithm
        Dim fYeartoExpiration As Single

        Dim sNativeStack As String = String.Empty

        Try
            If fStockPrice <= 0 Then Return False
            fYeartoExpiration = nNumDaysToExp / 360
            If fYeartoExpiration < 0 Then Return False
            ' Computed inline, so the stock-to-strike guard of OptionCalculateParameterD1 does not
            ' apply; only the two checks above do.
            d1 = (Math.Log(fStockPrice / fStrikePrice) + (fInterestRate + 0.5 * fVol * fVol) * fYeartoExpiration) / (fVol * Math.Sqrt(fYeartoExpiration))

            fGamma = Math.Exp(-0.5 * d1 * d1) / (fStockPrice * fVol * SQRT2Pi * Math.Sqrt(fYeartoExpiration))

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Date overload: whole days between the dates, then the day-count overload.
    ''' </summary>
    Public Function OptionCalculateGamma(ByVal bCall As Boolean, _
                               ByVal fStockPrice As Single, _
                               ByVal fStrikePrice As Single, _
                               ByVal fInterestRate As Single, _
                               ByVal fVol As Double, _
                               ByVal dExpDate As Date, _
                               ByVal dStartDate As Date, _
                               ByRef fGamma As Single) As Boolean

        Dim iNumDaysToExp As Integer

        Dim sNativeStack As String = String.Empty

        Try
            iNumDaysToExp = (dExpDate.Date - dStartDate.Date).TotalDays

            Return OptionCalculateGamma(bCall, fStockPrice, fStrikePrice, fInterestRate, fVol, iNumDaysToExp, fGamma)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Fixed English month abbreviation followed by the last two digits of the four-digit year.
    ''' </summary>
    Public Function GetOptionExpDateInMonthYear(ByVal dExpDate As Date) As String

        Dim sNativeStack As String = String.Empty
        Try
            ' An expiry in July of 2024 gives 'Jul 24'.
            Return masMonths(dExpDate.Month - 1) & " " & dExpDate.Year.ToString.Substring(2)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Estimates volatility for one strike and expiry from a fitted surface: a quadratic in a
    ''' moneyness term and time with coefficients fIVA to fIVE, capped and floored, then blended
    ''' with fIVAvg by time to expiry. Beyond 360 days fIVAvg is returned as is.
    ''' </summary>
    Public Function ImpliedVolatility(ByVal bCall As Boolean, _
                                    ByVal fStrikePrice As Single, _
                                    ByVal nNumDaysToExp As Integer, _
                                    ByVal fStockPrice As Single, _
                                    ByVal fIVA As Single, _
                                    ByVal fIVB As Single, _
                                    ByVal fIVC As Single, _
                                    ByVal fIVD As Single, _
                                    ByVal fIVE As Single, _
                                    ByVal fIVAvg As Single) As Single


        Dim d1 As Double
        Dim dRM As Double
        Dim fYearToExpiration As Single

        Dim sNativeStack As String = String.Empty

        Try
            'if days to expiration is > 360 then we ALWAYS use the average implied volatility
            If nNumDaysToExp > 360 Then Return fIVAvg

            ' At exactly 360 days the year fraction is 1, so the blend below returns fIVAvg
            ' entirely.
            fYearToExpiration = nNumDaysToExp / 360

            'first, lets calculate the quadratic forecast for this option
            d1 = Math.Log(fStockPrice / fStrikePrice)
            ' This moneyness term is ln(stock / strike) / sqrt(t), without the rate and volatility
            ' terms of the pricing d1; zero days divides by zero.
            d1 /= Math.Sqrt(fYearToExpiration)
            ' Puts flip the sign so the same coefficients read moneyness from the put's side: a
            ' put with the stock above the strike gets a negative term.
            If Not bCall Then
                d1 = -1 * d1
            End If

            'this is the quadratic equation
            dRM = fIVA * d1 * d1
            ' With fIVA = 0.1, fIVB = -0.05, fIVC = 0.25, fIVD = 0.02, fIVE = 0, d1 = 0.2 and t =
            ' 0.25: 0.004 - 0.01 + 0.25 + 0.005 = 0.249.
            dRM += fIVB * d1
            dRM += fIVC
            dRM += fIVD * fYearToExpiration
            ' The cap at 1.5 * fIVC runs before the 0.01 floor, so after both steps dRM is at
            ' least 0.01 even when fIVC is negative. The blend then gives t * fIVAvg + (1 - t) *
            ' dRM: with t = 0.25, fIVAvg = 0.2 and dRM = 0.249 the result is 0.05 + 0.18675 =
            ' 0.23675.
            dRM += fIVE * d1 * fYearToExpiration

            'put a ceiling on the value so that our curve fitting does not blow up; we would 
            'never want an IV number greater than 1.5 times the center strike
            If dRM > 1.5 * fIVC Then dRM = 1.5 * fIVC

            'lets put a floor on this as well.  In some cases, the equation above collapsed and returned a negative number for the 
            'volatility we are forecasting.  If this occurs, set it to a standard volatility of .01 
            If dRM <= 0 Then dRM = 0.01

            ' blend the projected volatility with the average implied volatility; the implied part is weighted
            ' by the fraction of a year to expiration, the projected part by the rest

            ImpliedVolatility = fYearToExpiration * fIVAvg + ((1 - fYearToExpiration) * dRM)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Double-precision copy of ImpliedVolatility with the same steps, cap, floor and blend.
    ''' </summary>
    Public Function ImpliedVolatilityDouble(ByVal bCall As Boolean, _
                                ByVal fStrikePrice As Double, _
                                ByVal nNumDaysToExp As Integer, _
                                ByVal fStockPrice As Double, _
                                ByVal fIVA As Double, _
                                ByVal fIVB As Double, _
                                ByVal fIVC As Double, _
                                ByVal fIVD As Double, _
                                ByVal fIVE As Double, _
                                ByVal fIVAvg As Double) As Double


        Dim d1 As Double
        Dim dRM As Double
        Dim dYearToExpiration As Double

        Dim sNativeStack As String = String.Empty

        Try
            'if days to expiration is > 360 then we ALWAYS use the average implied volatility
            If nNumDaysToExp > 360 Then Return fIVAvg

            ' The year fraction passes through CSng, so it carries Single precision even though it
            ' is stored as Double.
            dYearToExpiration = CSng(nNumDaysToExp / 360)

            'first, lets calculate the quadratic forecast for this option
            d1 = Math.Log(fStockPrice / fStrikePrice)
            d1 /= Math.Sqrt(dYearToExpiration)
            If Not bCall Then
                d1 = -1 * d1
            End If

            'this is the quadratic equation
            dRM = fIVA * d1 * d1
            dRM += fIVB * d1
            dRM += fIVC
            dRM += fIVD * dYearToExpiration
            dRM += fIVE * d1 * dYearToExpiration

            'put a ceiling on the value so that our curve fitting does not blow up; we would 
            'never want an IV number greater than 1.5 times the center price
            If dRM > 1.5 * fIVC Then dRM = 1.5 * fIVC

            'lets put a floor on this as well.  In some cases, the equation above collapsed and returned a negative number for the 
            'volatility we are forecasting.  If this occurs, set it to a standard volatility of .01 
            If dRM <= 0 Then dRM = 0.01

            ' blend the projected volatility with the average implied volatility; the implied part is weighted
            ' by the fraction of a year to expiration, the projected part by the rest

            ImpliedVolatilityDouble = dYearToExpiration * fIVAvg + ((1 - dYearToExpiration) * dRM)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Polynomial approximation of the standard normal cumulative distribution, with its constants
    ''' held as locals.
    ''' </summary>
    Private Function NormDist(ByVal dValue As Double) As Double
        ' Cumulative normal distribution function (polynomial approximation)

        Dim dDOUT As Double  ' returning answer
        Dim xk As Double  'calculation Variable
        Dim t As Double  'calculation Variable
        Dim A1, A2, A3, A4, A5, GAMMA, ONEOVERROOT2PI As Double  '    Constants

        A1 = 0.31938153
        A2 = -0.356563782
        A3 = 1.781477937
        A4 = -1.821255978
        A5 = 1.330274429
        GAMMA = 0.2316419
        ONEOVERROOT2PI = 0.39894228

        ' Both branches use the absolute value inside t, and the negative branch returns the tail
        ' that the positive branch subtracts from 1, so NormDist(-x) = 1 - NormDist(x) holds for
        ' the approximation.
        If dValue >= 0 Then
            t = 1 / (1 + GAMMA * dValue)
            ' At 0, t = 1 and the bracket sums A1 to A5 to 1.253314136; times 0.39894228 that is
            ' about 0.5, so NormDist(0) is about 0.5.
            dDOUT = 1 - ONEOVERROOT2PI * Math.Exp(-1 * dValue * dValue / 2) * t * _
                ( _
                t * (t * (t * (t * A5 + A4) + A3) + A2) + A1 _
                )
        Else
            t = 1 / (1 - GAMMA * dValue)
            dDOUT = ONEOVERROOT2PI * Math.Exp(-1 * dValue * dValue / 2) * t * _
                ( _
                t * (t * (t * (t * A5 + A4) + A3) + A2) + A1 _
                )
        End If

        NormDist = dDOUT

    End Function


    ''' <summary>
    ''' Recovers trade-plan settings from an existing option: how many months out its expiry is,
    ''' whether it is in the money, how many strikes it sits from the money, and whether its
    ''' contract is weekly. It searches the real chain first, then the historical chain, building
    ''' and loading a synthetic historical chain when none exists.
    ''' </summary>
    Public Function GetGenericTradePlanSettings(ByVal oOption As EldeLin.IOption, _
                                                ByVal oDP As EldeLin.CNSDPBase, _
                                                ByVal nRec As Integer, _
                                                ByRef bITM As Boolean, _
                                                ByRef nNumMonthOut As Integer, _
                                                ByRef nITM As Integer, _
                                                ByRef bUseWeeklyOptions As Boolean) As Boolean


        Dim options As SortedList(Of Date, IOptionContract())
        Dim oCallList As SortedList(Of Date, IOption())
        Dim oPutList As SortedList(Of Date, IOption())

        Dim dDate As Date
        Dim bRealData As Boolean
        Dim bHistData As Boolean
        Dim nMonthIndex As Integer

        Dim sNativeStack As String = String.Empty

        Try
            ' No data, no records or no option gives False without touching the outputs.
            If oDP Is Nothing OrElse oDP.NumRec = 0 OrElse oOption Is Nothing Then Return False
            With oOption
                If .IsFromRealChain Then
                    ' A real-chain option looks up the chain of its own side as of the record's
                    ' date.
                    options = oDP.OptionData.GetSortedChainGroupedByDate(.Call, oDP.Date(nRec))
                    ' bRealData becomes True when the real chain is missing or lacks this expiry,
                    ' which sends the lookup to the historical chain below.
                    bRealData = (options Is Nothing OrElse Not options.ContainsKey(.ExpirationDate))
                End If

                If (Not .IsFromRealChain OrElse bRealData) Then
                    ' Historical chain as of OT_Now; Nothing means none has been loaded yet.
                    options = oDP.OptionData.GetSortedHistChainGroupedByDate(.Call, goGlobals.OT_Now)
                    bHistData = options Is Nothing
                    If bHistData Then
                        oCallList = New SortedList(Of Date, IOption())
                        oPutList = New SortedList(Of Date, IOption())
                        ' Builds 10 in-the-money and 10 out-of-the-money strikes per month around
                        ' the record's close; an fPrice of 0 makes the chain end at the current
                        ' time outside lab and simulation modes. The lists are loaded and sorted
                        ' before the lookup is repeated.
                        BuildHistoricalOptionChain(oDP, nRec, 0, 10, 10, oCallList, oPutList)
                        oDP.OptionData.LoadHistChain(oCallList, oPutList)
                        oDP.OptionData.SortHistorical()
                        options = oDP.OptionData.GetSortedHistChainGroupedByDate(oOption.Call, goGlobals.OT_Now)
                    End If
                End If

                ' The option's expiry must be a key in whichever chain was chosen.
                If options Is Nothing Then Return False
                If Not options.ContainsKey(.ExpirationDate) Then Return False

                Dim options2 As IOptionContract() = options(.ExpirationDate)
                If options2 Is Nothing Then Return False
                For nLoop As Integer = 0 To options2.Length - 1
                    ' Strikes match within 0.001 to absorb Single rounding.
                    If Math.Abs(options2(nLoop).Contract.StrikePrice - oOption.StrikePrice) < 0.001 Then
                        If (oOption.IsFromRealChain) AndAlso (oDP.OptionData IsNot Nothing) AndAlso (oDP.OptionData.GetSortedChainGroupedByDate(oOption.Call, oDP.Date(nRec)) IsNot Nothing) Then
                            ' For a real-chain option with a real chain present, months out is the
                            ' expiry's position among the chain's sorted dates, 0 for the first.
                            nNumMonthOut = oDP.OptionData.GetSortedChainGroupedByDate(oOption.Call, oDP.Date(nRec)).IndexOfKey(oOption.ExpirationDate)
                        Else
                            dDate = modOptionsUtils.MakeMonthThirdSaturday(oDP.Date(nRec))
                            ' For the historical chain, months out is the expiry's index minus the
                            ' index of the record month's third Friday; IndexOfKey gives -1 for a
                            ' missing key, which shifts the result by one.
                            nMonthIndex = oDP.OptionData.GetSortedHistChainGroupedByDate(oOption.Call, goGlobals.OT_Now).IndexOfKey(dDate)
                            nNumMonthOut = oDP.OptionData.GetSortedHistChainGroupedByDate(oOption.Call, goGlobals.OT_Now).IndexOfKey(oOption.ExpirationDate) - nMonthIndex
                        End If
                        If oOption.Call Then
                            ' Calls are in the money at or below the close and puts at or above
                            ' it; a strike equal to the close counts as in the money for both.
                            bITM = (.StrikePrice <= oDP.Close(nRec))
                        Else
                            bITM = (.StrikePrice >= oDP.Close(nRec))
                        End If

                        ' Counts the strikes between this contract and the money in the matched
                        ' expiry's array.
                        nITM = GetITMOffset(bITM, options2, nLoop, options2(nLoop).Contract, oDP, nRec)
                        bUseWeeklyOptions = options2(nLoop).Contract.IsWeekly

                        Return True
                    End If
                Next
            End With

            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                  Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Reads the record's close and passes it as the price to the price overload.
    ''' </summary>
    Public Function GetITMOffset(ByVal bITM As Boolean, _
                                ByVal oContracts As EldeLin.IOptionContract(), _
                                ByVal nCurContract As Integer, _
                                ByVal oOption As EldeLin.IOption, _
                                ByVal oDp As EldeLin.CNSDPBase, ByVal nRec As Integer) As Integer

        Dim sNativeStack As String = String.Empty

        Try
            Return GetITMOffset(bITM, oContracts, nCurContract, oOption, oDp.Close(nRec))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Counts how many neighbouring contracts, starting next to nCurContract, lie on the
    ''' in-the-money side of fLastPrie, stopping at the first that does not; the scan directions
    ''' assume oContracts is in ascending strike order.
    ''' </summary>
    Public Function GetITMOffset(ByVal bITM As Boolean, _
                               ByVal oContracts As EldeLin.IOptionContract(), _
                               ByVal nCurContract As Integer, _
                               ByVal oOption As EldeLin.IOption, _
                               ByVal fLastPrie As Single) As Integer

        Dim I As Integer
        Dim nITM As Integer

        Dim sNativeStack As String = String.Empty

        Try
            ' An in-the-money call at strike 90 in [90, 95, 100, 105, 110] with price 102: 95 and
            ' 100 are at or below 102 and 105 is not, so the result is 2, matching
            ' CalculateStrike's base of 100 minus two steps of 5.
            If bITM Then
                If oOption.Call Then
                    For I = nCurContract + 1 To oContracts.Length - 1      'try to find in the money contract (calls)
                        If oContracts(I).Contract.StrikePrice <= fLastPrie Then
                            nITM += 1
                        Else
                            Exit For
                        End If
                    Next
                Else
                    ' In-the-money puts scan down through lower strikes while they stay at or
                    ' above the price.
                    For I = nCurContract - 1 To 0 Step -1       'try to find in the money contract
                        If oContracts(I).Contract.StrikePrice >= fLastPrie Then
                            nITM += 1
                        Else
                            Exit For
                        End If
                    Next
                End If
            Else
                ' Out-of-the-money options scan toward the money from the other side: a put at 90
                ' with price 102 counts 95 and 100, giving 2, and a call at 110 counts 105 and
                ' stops at 100, giving 1.
                If Not oOption.Call Then
                    For I = nCurContract + 1 To oContracts.Length - 1      'try to find in the money contract (puts)
                        If oContracts(I).Contract.StrikePrice <= fLastPrie Then
                            nITM += 1
                        Else
                            Exit For
                        End If
                    Next
                Else
                    For I = nCurContract - 1 To 0 Step -1       'try to find in the money contract
                        If oContracts(I).Contract.StrikePrice >= fLastPrie Then
                            nITM += 1
                        Else
                            Exit For
                        End If
                    Next
                End If

            End If
            Return nITM
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' Newton iteration for implied volatility from a seed: each pass prices the option, takes vega
    ''' and moves volatility by the price error divided by vega, until the price is within 0.01 of
    ''' optionValue. Returns 0 when pricing or vega fails, when volatility leaves plus or minus 100,
    ''' or after 50 passes; theoValue and vega hold the last pass's values.
    ''' </summary>
    Public Function ImpliedVolatility(ByVal seed As Double, _
                                  ByVal [call] As Boolean, _
                                  ByVal optionValue As Double, _
                                  ByVal stockPrice As Double, _
                                  ByVal strikePrice As Double, _
                                  ByVal interestRate As Double, _
                                  ByVal startDate As Date, _
                                  ByVal expirationDate As Date, _
                                  ByVal yearsToExpiration As Double, _
                                  ByRef theoValue As Single, _
                                  ByRef vega As Single, _
                                  ByRef iterations As Integer) As Single

        Dim theoreticalValue As Double
        Dim volatility As Double

        Dim sNativeStack As String = String.Empty

        Try
            theoreticalValue = 0
            theoValue = 0
            vega = 0

            volatility = seed
            iterations = 0

            Do
                ' Pricing uses yearsToExpiration while vega derives its own years from the two
                ' dates on a 360-day basis, so callers must keep both consistent; all inputs are
                ' narrowed to Single first.
                If Not CalculateOptionValueYearsToExp([call], CSng(stockPrice), CSng(strikePrice), CSng(interestRate), CSng(volatility), CSng(yearsToExpiration), theoreticalValue) Then
                    Return 0
                End If
                theoValue = theoreticalValue
                'Newton-Raphson step: adjust the volatility by the price error divided by vega
                If Not OptionCalculateVega([call], CSng(stockPrice), CSng(strikePrice), CSng(interestRate), CSng(volatility), expirationDate, startDate, vega) Then
                    Return 0
                End If
                ' For stock and strike 100, rate 0, 0.25 years, a target of 3.99 and a seed of
                ' 0.25: the price is about 4.98 and vega about 19.9, so volatility drops by about
                ' 0.050 to about 0.200, and the next price is within 0.01.
                volatility += (optionValue - theoValue) / vega
                ' A zero vega gives an infinite step and ends here with 0.
                If Math.Abs(volatility) > 100 Then
                    Return 0
                End If
                ' Interlocked.Increment bumps the ByRef counter and returns the new value;
                ' reaching 50 returns 0 even if the price was already close.
                If Interlocked.Increment(iterations) >= 50 Then Return 0
            Loop While Math.Abs(optionValue - theoValue) > 0.01

            ' succeeded, set return value
            Return volatility

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Starting volatility for ImpliedVolatility from a call price, using the discounted strike and
    ''' a closed-form branch chosen by a moneyness measure. Returns 0 when the call is worth less
    ''' than stock minus discounted strike, where no volatility fits.
    ''' </summary>
    Public Function SeedCall(ByVal callValue As Double, _
                            ByVal stockPrice As Double, _
                            ByVal strikePrice As Double, _
                            ByVal interestRate As Double, _
                            ByVal timeToExpiration As Double) As Double

        Dim xt As Double
        Dim PVx As Double
        Dim moneyness As Double
        Dim y As Double
        Dim Z As Double
        Dim b As Double

        Dim sNativeStack As String = String.Empty

        Try
            xt = Math.Sqrt(timeToExpiration)
            ' Math.Pow(Math.E, x) is the exponential that discounts the strike at the given rate
            ' and time.
            PVx = strikePrice * Math.Pow(Math.E, -interestRate * timeToExpiration)
            ' Stock 110, a discounted strike of 100 and a call price of 8 fail this test, since 10
            ' is greater than 8.
            If ((stockPrice - PVx) > callValue) Then
                Return 0                '// bounds error; no solution
            End If
            ' The distance from the money scaled by stock over the squared call price; an
            ' at-the-money call gives 0 and takes the first branch.
            moneyness = Math.Abs(PVx - stockPrice) * stockPrice / Math.Pow(callValue, 2)
            y = PVx / stockPrice
            Z = SQUARE_2PI / (1 + y) * (2 * callValue / stockPrice + y - 1)
            ' Math.Min caps the arccosine argument at 1 from above; 1 / 3 is floating division
            ' here.
            b = Math.Cos(1 / 3 * Math.Acos(Math.Min(1, 3 * Z / SQUARE_32)))

            ' Values up to 1.4 use the cosine term b; larger values use the square-root form
            ' below.
            If (moneyness <= 1.4) Then
                Return DOUBLE_SQUARE_2 / xt * b - 1 / xt * Math.Sqrt(8 * b * b - 6 * Z / DOUBLE_SQUARE_2)
            Else
                Dim insideSqrt As Double = Z * Z - 4 * (y - 1) * (y - 1) / (1 + y)
                ' A negative discriminant is clamped to 0 so Math.Sqrt does not return NaN.
                If (insideSqrt < 0) Then insideSqrt = 0
                Return (Z + Math.Sqrt(insideSqrt)) / (2 * xt)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' Starting volatility from a put price: sqrt(2 / t) times the absolute log distance from the
    ''' discounted strike plus rate times time. Returns 0 when the put is worth less than discounted
    ''' strike minus stock.
    ''' </summary>
    Public Function SeedPut(ByVal putValue As Double, _
                            ByVal stockPrice As Double, _
                            ByVal strikePrice As Double, _
                            ByVal interestRate As Double, _
                            ByVal timeToExpiration As Double) As Double

        Dim PVx As Double


        Dim sNativeStack As String = String.Empty

        Try
            PVx = strikePrice * Math.Pow(Math.E, -interestRate * timeToExpiration)
            ' A discounted strike of 100, stock 90 and a put price of 8 fail, since 10 is greater
            ' than 8.
            If (PVx - stockPrice > putValue) Then
                Return 0                            '// bounds error; no solution

            End If
            ' Stock 110, strike 100, rate 0 and 0.25 years give sqrt(8) * ln(1.1) = 2.828 *
            ' 0.0953, about 0.270; an at-the-money put with a zero rate gives 0.
            Return Math.Sqrt(2 / timeToExpiration) * Math.Abs(Math.Log(stockPrice / PVx) + interestRate * timeToExpiration)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sNativeStack)
        End Try
    End Function

End Module
