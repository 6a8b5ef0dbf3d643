Imports System.Runtime.InteropServices
Imports EldeLin


Public Module modFuturesUtils

    ''' <summary>
    ''' Futures month codes, one per calendar month from January (F) to December (Z). The index is
    ''' the month minus one.
    ''' </summary>
    Private Const ALL_MONTHS As String = "FGHJKMNQUVXZ"

    ''' <summary>
    ''' enuInvalid marks a rule whose day symbol is a weekday name rather than a calendar, weekday
    ''' or business-day type.
    ''' </summary>
    Private Enum enuDayType
        enuInvalid = -1
        enuCalendar = 1
        enuWeekday = 2
        enuBussiness = 3
    End Enum


    '  FUNCTION: CurrentFutureContract
    '
    '   PURPOSE: determine what the front future contract should be
    '            Currency futures expire 15 days before their contract month.  So we use
    '            this function to determine the current contract in this instance.
    '      NOTE: Currency future is dThruDate not CLOSE_PRICE
    '
    '    RETURN: string           - future contract
    '            dExpirationDate  - expiration date for front contract
    '
    ' PARAMETERS: sCommodity      - commodity string E.G. "USD"
    '             sTradingMonths  - trading months E.G. HMUZ
    '             sExpirationRule - expiration rule
    '             dNowDate        - date to start calculating with
    '             oTP             - trading period class
    '             dExpirationDate - expiration date returned

    Public Function CurrentFutureContract(ByVal sCommodity As String, _
                                          ByVal sTradingMonths As String, _
                                          ByVal sExpirationRule As String, _
                                          ByVal dNowDate As Date, _
                                          ByVal oTP As INSTradePeriodPC, _
                                          ByRef dExpirationDate As Date) As String

        Const sPROC_NAME  As String = "modTechTrade.CurrentFutureContract"
        
        Dim sNativeErrorStack As String = String.Empty

        Try

            Dim i     As Integer
            Dim sTest As String
            Dim dDate As Date

            
            dDate = dNowDate
        
            ' Steps 28 days at a time. No month is shorter than 28 days, so a step can land on the
            ' same contract again but never skips a month. FutureSymbol moves dDate onto the
            ' contract month it finds, so each step starts from the last contract tried.
            For i = 1 To 12

                sTest = FutureSymbol(sCommodity, sTradingMonths, dDate)
    
                ' The rule is applied to the contract-month date that FutureSymbol just set, not
                ' to dNowDate.
                dExpirationDate = CalcDateByRule(sExpirationRule, dDate, oTP)

                ' A contract expiring on dNowDate itself still counts as current. Only an
                ' expiration strictly before dNowDate rolls on to the next contract.
                If dExpirationDate < dNowDate Then

                    dDate = dDate.AddDays(28)
                
                Else
                                
                    Return sTest
                    
                End If
            
            Next i

            ' Reached only when all twelve steps produce an expiration before dNowDate.
            Throw New ApplicationException("Next future contract should never fail.")
        
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrorStack)

            ' When the filter accepts the exception, it is logged here and the function returns
            ' Nothing, leaving dExpirationDate at the last value computed.
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorStack, False)

        End Try
    
    End Function

    '  FUNCTION: NextFutureContract
    '
    '   PURPOSE: determine what either the follow on or front future contract should be
    '          : Currency futures expire 15 days before their contract month.  So we use
    '            this function to determine the next contract or front if dThruDate (CLOSE_PRICE) falls before
    '          : the expiration date.
    '      NOTE: Currency future is dThruDate not CLOSE_PRICE
    '

    '    RETURN: string           - future contract
    '            dExpirationDate  - expiration date for next contract
    '
    ' PARAMETERS: sCommodity      - commodity string E.G. "USD"
    '             sTradingMonths  - trading months E.G. HMUZ
    '             sExpirationRule - expiration rule
    '             dNowDate        - date to start calculating with
    '             oTP             - trading period class
    '             dExpirationDate - expiration date returned

    Public Function NextFutureContract(ByVal sCommodity As String, _
                                       ByVal sTradingMonths As String, _
                                       ByVal sExpirationRule As String, _
                                       ByVal dNowDate As Date, _
                                       ByVal oTP As INSTradePeriodPC, _
                                       ByRef dExpirationDate As Date) As String

        Const sPROC_NAME  As String = "modTechTrade.NextFutureContract"
        
        Dim sNativeErrorStack As String = String.Empty

        Try

            Dim i     As Integer
            Dim sTest As String
            Dim dDate As Date

            
            dDate = dNowDate
        
            For i = 1 To 12

                sTest = FutureSymbol(sCommodity, sTradingMonths, dDate)
    
                dExpirationDate = CalcDateByRule(sExpirationRule, dDate, oTP)

                ' Unlike CurrentFutureContract, a contract expiring within the next seven days is
                ' also skipped, while an expiration exactly seven days out is kept. With dNowDate
                ' on the 10th, an expiration on the 16th rolls over and one on the 17th is
                ' returned.
                If dExpirationDate < dNowDate.AddDays(7) Then

                    dDate = dDate.AddDays(28)
                
                Else
                                
                    Return sTest
                    
                End If
            
            Next i

            Throw New ApplicationException("Next future contract should never fail.")
        
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrorStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorStack, False)

        End Try
    
    End Function

    '  FUNCTION: FutureSymbol
    '
    '   PURPOSE: builds a futures symbol
    '
    '    INPUT: sCommodity  - future commodity
    '           sMonths     - trading months for the future e.g. HMUZ
    '           dConstract  - the future contract month to use
    '
    '   OUTPUT: dContract   - next contract date returned
    '
    '   RETURN: string - the symbol for the future passed
    '
    '    NOTES:
    '
    '     DATE: June, 2010

    Public Function FutureSymbol(ByVal sCommodity As String, ByVal sMonths As String, ByRef dContract As Date) As String

        Const sPROC_NAME As String = "modTechTrade.FutureSymbol"
        
        Dim iMonth   As Integer
        Dim iYear    As Integer
        Dim iDay     As Integer
        Dim cLetter  As Char
        Dim I        As Integer
        Dim bFound   As Boolean
        Dim dCont    As Date

        Dim sNativeErrorStack As String = String.Empty


        Try

            bFound = False

            dCont   = dContract
            iMonth  = dCont.Month
            iYear   = dCont.Year
            iDay    = dCont.Day

            cLetter = ALL_MONTHS.Chars(iMonth - 1) 'letters array is base 0

            ' With an empty sMonths, the month of dContract is used as it is.
            If sMonths <> "" Then

                ' Searches at most twelve months from dContract's month forward, rolling into the
                ' next year after December, for the first month whose letter appears in sMonths.
                ' Contains is case-sensitive, so sMonths must hold upper-case letters.
                For I = 0 To 11

                    If iMonth > 12 Then

                        iMonth = 1
                        iYear  = iYear + 1

                    End If

                    cLetter = ALL_MONTHS.Chars(iMonth - 1) 'letters array is base 0

                    If sMonths.Contains(cLetter.ToString) Then

                        bFound = True
                        Exit For

                    End If

                    iMonth = iMonth + 1

                Next I

            End If

            If Not (bFound) Then

                iMonth  = dCont.Month
                iYear   = dCont.Year
                cLetter = ALL_MONTHS.Chars(iMonth - 1) ' letters array is base 0

            End If

            ' Keeps the day of dContract but clamps it to the length of the chosen month, so New
            ' Date cannot throw. For example, the 31st moved into a 30-day month becomes the 30th.
            If iDay > System.DateTime.DaysInMonth(iYear, iMonth) Then
                iDay = System.DateTime.DaysInMonth(iYear, iMonth)
            End If

            ' dContract is ByRef, so callers get back the contract-month date.
            ' CurrentFutureContract and NextFutureContract pass that date on to CalcDateByRule.
            dContract = New Date(iYear, iMonth, iDay)

            ' Only the last digit of the four-digit year is used. For example, commodity "USD",
            ' month letter H and a year ending in 5 give "USDH5".
            Return (sCommodity & CStr(cLetter) & iYear.ToString.Substring(3))

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrorStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorStack, False)

        End Try

    End Function

    '  FUNCTION: IsContinuousContract
    '
    '   PURPOSE: determine if a given contract is a continuous contract
    '
    '    INPUT: sContract  - future contract
    '
    '   RETURN: boolean - True if continuous
    '
    '     DATE: June, 2010

    Public Function IsContinuousContract(ByVal sContract As String) As Boolean

        Const sPROC_NAME  As String = "modFutureUtils.IsContinuousContract"
        Dim sNativeErrorStack As String = String.Empty

        Try

            ' A continuous contract is marked by a trailing "..".
            Return sContract.EndsWith("..")

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrorStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorStack, False)

        End Try

    End Function

    '  FUNCTION: GetContinuousContractBase
    '
    '   PURPOSE: strip off the continuous contract identifiers from a continuous contract
    '
    '    INPUT: sContract  - future contract
    '
    '   RETURN: string - contract base
    '
    '     DATE: June, 2010

    Public Function GetContinuousContractBase(ByVal sContract As String) As String

        Const sPROC_NAME  As String = "modFutureUtils.GetContinuousContractBase"
        Dim sNativeErrorStack As String = String.Empty

        Try

            ' Drops the last two characters without checking them, so call this only for a value
            ' IsContinuousContract accepted. For example, "USD.." gives "USD".
            Return sContract.Substring(0, sContract.Length - 2)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrorStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorStack, False)

        End Try

    End Function

    '  FUNCTION: CalcDateByRule
    '
    '   PURPOSE: calculate the expiration date for a given contract based on a rule
    '
    '    INPUT: sRule      - future expiration rule (generic)
    '           dTrade     - date to use in the calcs
    '           oTP        - a trade period object that can be configured for the exchange
    '
    '   RETURN: date the contract expires
    '
    '     DATE: June, 2010

    Public Function CalcDateByRule(ByVal sRule As String, _
                                   ByVal dTrade As Date, _
                                   ByVal oTP As INSTradePeriodPC) As Date

        Const sPROC_NAME  As String = "modFutureUtils.CalcDateByRule"

        Dim sNativeErrorStack As String = String.Empty

        Try

            Dim asToken()   As String

            ' Rules are upper-cased here, so the FIRST, LAST, PRIOR and AFTER tests in the helpers
            ' match any case. Splitting on single spaces turns a double space into an empty token,
            ' which changes the token count or hits the empty-token checks.
            sRule = sRule.Trim

            asToken = sRule.ToUpper.Split(" "c)

            ' Any rule that is not three or six tokens yields the first day of dTrade's month
            ' instead of an error.
            If asToken.Length < 3 Then
            
                Return New Date(dTrade.Year, dTrade.Month, 1)
            
            End If

            ' Three tokens select Format 1 and six tokens select Format 3.
            Select Case asToken.Length
            
                Case 3

                    Return CalcDateByRule3(asToken, sRule, dTrade, oTP)

                Case 6

                    Return CalcDateByRule6(asToken, sRule, dTrade, oTP)

                Case Else

                    Return New Date(dTrade.Year, dTrade.Month, 1)
                
            End Select
        
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrorStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorStack, False)

        End Try

    End Function

    ' Format 1:
    '   <dde> <weekday or business day  symbol> <contract | trade>
    '   1st Wed - CDmonthContract
    '   1st BDtradeBusiness day prior
    '   3rd BDcontract
    '
    '   dde is always going to be 3 chars. It will either be
    '       - ordinal (1st, 2nd, 3rd, 4th) for the weekday or business day
    '       - "last" for the weekday or business day



    Private Function CalcDateByRule3(ByVal asToken()   As String, _
                                     ByVal sRule       As String, _
                                     ByVal dTrade      As Date, _
                                     ByVal oTP         As INSTradePeriodPC) As Date

        Const sPROC_NAME  As String = "modFutureUtils.CalcDateByRule3"

        Dim iCount      As Integer
        Dim iIndex      As Integer
        Dim dContract   As Date = Date.MinValue
        Dim dDay        As Date = Date.MinValue
        Dim iMonth      As Integer
        Dim iYear       As Integer
        Dim iCtMonth    As Integer
        Dim iCtYear     As Integer
        Dim eDay        As DayOfWeek
        Dim eType       As enuDayType

        iIndex          = 0
        eDay            = DayOfWeek.Sunday
        eType           = enuDayType.enuInvalid

        'GOOD FORMAT
        If asToken.Length < 3 Then
        
            Return New Date(dTrade.Year, dTrade.Month, 1)
        
        End If

        iMonth      = dTrade.Month
        iYear       = dTrade.Year

        ' The trade anchor is the month before dTrade, and January rolls back to December of the
        ' previous year.
        If iMonth = 1 Then

            iCtMonth = 12
            iCtYear = iYear - 1
        
        Else

            iCtMonth = iMonth - 1
            iCtYear  = iYear
        
        End If

        For iIndex = 0 To 2

            If asToken(iIndex) = "" Then

                Return New Date(iYear, iMonth, 1)

            End If

        Next iIndex

        ' LAST is 31 so that counting runs to the end of any month. Day counting then clamps to
        ' the last day, and weekday counting ends on the last occurrence.
        If asToken(0) = "FIRST" Then

            iCount = 1

        ElseIf asToken(0) = "LAST" Then

            iCount = 31

        Else

            ' Takes the leading digits of the ordinal, so "3RD" gives 3. A token with no leading
            ' digit falls back to the first of the month.
            For iIndex = 0 To asToken(0).Length - 1

                If Asc(asToken(0).Chars(iIndex)) < 48 Or _
                    Asc(asToken(0).Chars(iIndex)) > 57 Then
                    Exit For
                End If

            Next iIndex

            If iIndex = 0 Then

                Return New Date(iYear, iMonth, 1)

            End If

            iCount = Integer.Parse(asToken(0).Substring(0, iIndex))

        End If

        'map the week day or business day symbol to months of year
        Select Case asToken(1).Substring(0, 2).ToUpper

            ' Only the first two characters of the day symbol matter, so "CDMONTH" means calendar
            ' and "WED" means Wednesday. A symbol shorter than two characters throws in Substring.
            Case "DA", "CD"

                eType = enuDayType.enuCalendar

            Case "WD"

                eType = enuDayType.enuWeekday

            Case "BD"

                eType = enuDayType.enuBussiness

            Case "MO"

                eDay = DayOfWeek.Monday

            Case "TU"

                eDay = DayOfWeek.Tuesday

            Case "WE"

                eDay = DayOfWeek.Wednesday

            Case "TH"

                eDay = DayOfWeek.Thursday

            Case "FR"

                eDay = DayOfWeek.Friday

            Case "SA"

                eDay = DayOfWeek.Saturday

            Case "SU"

                eDay = DayOfWeek.Sunday

            Case Else

                Return New Date(iYear, iMonth, 1)
        
        End Select

        ' A third token starting with C anchors on dTrade's month, the contract month. Anything
        ' else anchors on the month before.
        If asToken(2).Substring(0, 1).ToUpper = "C" Then

            dContract = New Date(iYear, iMonth, 1)

        Else

            dContract = New Date(iCtYear, iCtMonth, 1)

        End If

        'go to the nth business day of the current month
        If eType <> enuDayType.enuInvalid Then

            iMonth = dContract.Month
            ' Day types count calendar days from the first, so the nth day is day n, stopped at
            ' the month's last day. Weekday and business-day types adjust that day only
            ' afterwards. For example, "3RD BD" starts from the 3rd.
            For iIndex = 2 To iCount

                dContract = dContract.AddDays(1)

                If dContract.Month <> iMonth Then

                    dContract = dContract.AddDays(-1)
                    Exit For

                End If

            Next

        Else

            iIndex   = 0
            iMonth   = dContract.Month
            dDay     = dContract

            Dim bOk  As Boolean

            bOk = True

            ' Counts occurrences of eDay through the month and stops on the nth. For example, "3RD
            ' WE" in a month that starts on a Monday finds the 3rd, 10th and 17th, giving the
            ' 17th.
            Do While (dContract.Month = iMonth)

                If dContract.DayOfWeek = eDay Then

                    dDay = dContract
                    iIndex = iIndex + 1
                    
                    If iIndex = iCount Then
                        bOk = False
                        Exit Do
                    End If
                End If

                dContract = dContract.AddDays(1)

            Loop

            ' Did not find count Weekdays in month or if so, then they were on the
            ' 30th and 31st.
            If (bOk) Then

                ' With fewer than iCount occurrences (always the case for LAST), dContract ends on
                ' the first of the next month. The last occurrence found, held in dDay, is
                ' returned instead.
                If dDay <> dContract Then

                    Return dDay

                End If

            End If
            ' A weekday found by count is already final, so treating it as a calendar day skips
            ' any further adjustment.
            eType = enuDayType.enuCalendar

        End If

        Dim dResult As Date

        Select Case eType

        Case enuDayType.enuCalendar

            dResult = dContract

        Case enuDayType.enuWeekday

            dResult = CUtility.MakeBusinessDate(dContract, False)

        Case enuDayType.enuBussiness

            ' The day is passed at 23:59 (1439 minutes) rather than midnight, and only the date
            ' part of the result is kept.
            dResult = oTP.MakeTradeDate(dContract.Date.AddMinutes(1439))

        Case Else

            dResult = dContract

        End Select

        Return dResult.Date

    End Function

    ' Format 3:
    '   <op1> <count> [cal | week] <op2> <dde> [ contract | trade ]
    '   4th CD Prior Last CDmonthContract
    '   1st BD After 5th DA monthContract
    '   note - generic 2nd operand is business day vs. weekday
    '   note - 4th operand(3) is also ordinal. This code assumes same as 2nd operand
    '

    Private Function CalcDateByRule6(ByVal asToken()   As String, _
                                     ByVal sRule       As String, _
                                     ByVal dTrade      As Date, _
                                     ByVal oTP         As INSTradePeriodPC) As Date

        Const sPROC_NAME  As String = "modFutureUtils.CalcDateByRule6"

        Dim dContract   As Date = Date.MinValue
        Dim dDay        As Date = Date.MinValue
        Dim iMonth      As Integer
        Dim iYear       As Integer
        Dim iCtMonth    As Integer
        Dim iCtYear     As Integer
        Dim I           As Integer
        Dim iBefore     As Integer
        Dim iCount      As Integer
        Dim eDay        As DayOfWeek
        Dim eType       As enuDayType
        Dim eOffsetType As enuDayType
        Dim dAdjusted   As Date

        I          = 0
        eDay       = DayOfWeek.Sunday
        eType      = enuDayType.enuInvalid

        If asToken.Length < 6 Then
        
            Return New Date(dTrade.Year, dTrade.Month, 1)

        End If

        iMonth    = dTrade.Month
        iYear     = dTrade.Year

        If iMonth = 1 Then

            iCtMonth = 12
            iCtYear  = iYear - 1

        Else

            iCtMonth = iMonth - 1
            iCtYear  = iYear

        End If

        For I = 0 To 5

            If asToken(I) = "" Then

                Return New Date(iYear, iMonth, 1)

            End If
        Next I

        ' RIGHT NOW WE ONLY HANDLE 3 AND 4 - CAL OR WEEK
        iBefore = Integer.Parse(asToken(0))

        ' Token 0, parsed just above, must be a bare integer such as "4", because Integer.Parse
        ' throws on a suffix like "TH". Only the first character of token 1 picks the offset unit:
        ' C or D for calendar, W for weekday, B for business day.
        Select Case asToken(1).Chars(0)

            Case "C"c, "D"c

                eOffsetType = enuDayType.enuCalendar

            Case "W"c

                eOffsetType = enuDayType.enuWeekday

            Case "B"c

                eOffsetType = enuDayType.enuBussiness
            
            Case Else
                Return New Date(iYear, iMonth, 1)
        
        End Select

        ' RIGHT NOW WE ONLY HANDLE 4
        Select Case asToken(2)

            Case "PRIOR"

                ' PRIOR makes the offset negative, so "4 CD PRIOR" becomes minus 4.
                iBefore = iBefore * -1

            Case "AFTER"

                ' DO NOTHING

            Case Else

                Return New Date(iYear, iMonth, 1)
            
        End Select

        ' Token 3 follows the same ordinal rules as token 0 of Format 1.
        If asToken(3) = "FIRST" Then

            iCount = 1

        ElseIf asToken(3) = "LAST" Then

            iCount = 31

        Else

            For I = 0 To asToken(3).Length - 1

                If Not Char.IsDigit(asToken(3)(I)) Then Exit For

            Next I

            If I = 0 Then

                Return New Date(iYear, iMonth, 1)

            End If

            iCount = Integer.Parse(asToken(3).Substring(0, I))

        End If

        Select Case asToken(4).Substring(0, 2).ToUpper

            Case "DA", "CD"

                eType = enuDayType.enuCalendar

            Case "WD"

                eType = enuDayType.enuWeekday

            Case "BD"

                eType = enuDayType.enuBussiness

            Case "MO"

                eDay = DayOfWeek.Monday

            Case "TU"

                eDay = DayOfWeek.Tuesday

            Case "WE"

                eDay = DayOfWeek.Wednesday

            Case "TH"

                eDay = DayOfWeek.Thursday

            Case "FR"

                eDay = DayOfWeek.Friday

            Case "SA"

                eDay = DayOfWeek.Saturday

            Case "SU"

                eDay = DayOfWeek.Sunday

            Case Else

                Return New Date(iYear, iMonth, 1)

        End Select

        If asToken(5).Substring(0, 1).ToUpper = "C" Then

            dContract = New Date(iYear, iMonth, 1)

        Else

            dContract = New Date(iCtYear, iCtMonth, 1)

        End If

        If eType <> enuDayType.enuInvalid Then

            iMonth = dContract.Month

            For I = 2 To iCount

                dContract = dContract.AddDays(1)

                If dContract.Month <> iMonth Then

                    dContract = dContract.AddDays(-1)
                    Exit For

                End If

            Next

        Else

            I      = 0
            iMonth = dContract.Month
            dDay   = dContract

            Dim bOk As Boolean

            bOk = True

            Do While (dContract.Month = iMonth)

                If dContract.DayOfWeek = eDay Then

                    dDay = dContract
                    I    = I + 1

                    If I = iCount Then

                        bOk = False
                        Exit Do

                    End If

                End If

                dContract = dContract.AddDays(1)

            Loop

            If (bOk) Then

                If dDay <> dContract Then

                    Return dDay

                End If

            End If
            eType = enuDayType.enuCalendar
        End If

        ' dAdjusted is the anchor after applying its own day type. It is the starting point for
        ' weekday and business-day offsets.
        Select Case eType

            Case enuDayType.enuCalendar

                dAdjusted = dContract.Date.AddMinutes(1439)

            Case enuDayType.enuWeekday

                dAdjusted = CUtility.MakeBusinessDate(dContract, False)

            Case enuDayType.enuBussiness

                dAdjusted = oTP.MakeTradeDate(dContract.Date.AddMinutes(1439))

        End Select

        ' business days after trade
        Select Case eOffsetType

            ' A calendar offset is applied to the unadjusted anchor, not to dAdjusted. For
            ' example, "4 CD PRIOR LAST CD CONTRACT" for a 30-day contract month anchors on the
            ' 30th and returns the 26th.
            Case enuDayType.enuCalendar

                dContract = dContract.AddDays(iBefore)

            Case enuDayType.enuWeekday

                dContract = CUtility.NextBusinessDate(dAdjusted, iBefore)

            Case enuDayType.enuBussiness

                dContract = oTP.DateBarsAfter(dAdjusted, iBefore)

        End Select


        Return dContract.Date

    End Function

    '  FUNCTION: ForexGlobalCurrencyIndicator
    '
    '   PURPOSE: determine if a particular forex cross is the global currency crossed
    '            to the alternate currency or if the global currency is the alternate currency
    '            i.e. given an exchanges global currency and the alt. IB cash currency
    '            return if the global currency is the cross currency, the alt.
    '            currency is the cross currency or neither (for mixed negations)
    '            if sGlobalCurrency is "" then return enuGCI_Crossed 
    '
    '    INPUT: sCrossRate        - the currency cross rate string e.g. "USD.CAD"
    '           sGlobalCurrency   - the exchanges global currency i.e. "USD"
    '
    '   RETURN: the enum enuGlobalCurrencyIndicator
    '
    '     DATE: Sep. 20, 2010

    Public Function ForexGlobalCurrencyIndicator(ByVal sCrossRate       As String, _
                                                 ByVal sGlobalCurrency  As String) As enuGlobalCurrencyIndicator

        Const sPROC_NAME  As String = "modFuturesUtils.ForexGlobalCurrencyIndicator"

        Dim sNativeErrorStack As String = String.Empty

        Try

            ' A string shorter than six characters cannot hold two three-letter codes.
            If sCrossRate.Length < 6 Then
                Return enuGlobalCurrencyIndicator.enuInvalid
            End If

            ' Compares the last three characters, then 0 to 2, ignoring case. For "USDCAD", a global
            ' currency of "CAD" gives Secondary and "USD" gives Primary. The second code is tested
            ' first, so it wins if both match. An empty sGlobalCurrency matches neither and gives
            ' Crossed.
            If String.Compare(sCrossRate.Substring(sCrossRate.Length - 3, 3), sGlobalCurrency, True) = 0 Then
                Return enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter

            ElseIf String.Compare(sCrossRate.Substring(0, 3), sGlobalCurrency, True) = 0 Then
                Return enuGlobalCurrencyIndicator.enuGlobalCurrencyBase
            Else
                Return enuGlobalCurrencyIndicator.enuGlobalCurrencyNotPresent
            End If
        
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrorStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorStack, False)

        End Try

    End Function
        
End Module
