Option Explicit On 

Imports EldeLin
Imports Microsoft.Win32
Imports System.IO
Imports System.Data.OleDb

''' <summary>
''' One zone's offset and daylight saving rule. Bias is in minutes and UTC = local + Bias, so a zone
''' five hours behind UTC has Bias 300 and 10:00 local is 15:00 UTC. Daylight time adds DaylightBias
''' on top, e.g. 300 + -60 = 240.
''' </summary>
Friend Class CTimeZone
    Implements INSTimeZone

    ' GetTimeZoneInformation return value
    Private Const TIME_ZONE_ID_INVALID As Integer = &HFFFFFFFF

    ' API declarations
    Private Declare Function NativeGetTimeZoneInformation Lib "kernel32" Alias "GetTimeZoneInformation" (ByRef lpTimeZoneInformation As TIME_ZONE_INFORMATION) As Integer

    ''' <summary>
    ''' kernel32's answer on Windows. Where kernel32 is missing (Mono on Linux) the same fields come
    ''' from the system's zone (an IANA zone there): its offset, and the daylight rule in force today.
    ''' </summary>
    Private Function GetTimeZoneInformation(ByRef lpTimeZoneInformation As TIME_ZONE_INFORMATION) As Integer
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return NativeGetTimeZoneInformation(lpTimeZoneInformation)

        Dim oZone As TimeZoneInfo = TimeZoneInfo.Local
        With lpTimeZoneInformation
            .Bias = CInt(-oZone.BaseUtcOffset.TotalMinutes)
            For Each oRule As TimeZoneInfo.AdjustmentRule In oZone.GetAdjustmentRules()
                If oRule.DateStart <= Today AndAlso oRule.DateEnd >= Today AndAlso oRule.DaylightDelta <> TimeSpan.Zero Then
                    .DaylightBias = CInt(-oRule.DaylightDelta.TotalMinutes)
                    .DaylightDate = SystemTimeFromTransition(oRule.DaylightTransitionStart)
                    .StandardDate = SystemTimeFromTransition(oRule.DaylightTransitionEnd)
                End If
            Next
            For nChar As Integer = 0 To Math.Min(oZone.StandardName.Length, 31) - 1
                .StandardName(nChar) = CShort(AscW(oZone.StandardName(nChar)))
            Next
            For nChar As Integer = 0 To Math.Min(oZone.DaylightName.Length, 31) - 1
                .DaylightName(nChar) = CShort(AscW(oZone.DaylightName(nChar)))
            Next
        End With
        Return 0
    End Function

    ''' <summary>
    ''' A yearly rule as SYSTEMTIME holds it: year 0, the month, weekday and week (5 = last); a rule on
    ''' a fixed day keeps this year's date.
    ''' </summary>
    Private Function SystemTimeFromTransition(ByVal oTransition As TimeZoneInfo.TransitionTime) As SYSTEMTIME
        Dim tTime As New SYSTEMTIME
        With tTime
            .wMonth = CShort(oTransition.Month)
            .wHour = CShort(oTransition.TimeOfDay.Hour)
            .wMinute = CShort(oTransition.TimeOfDay.Minute)
            If oTransition.IsFixedDateRule Then
                .wYear = CShort(Year(Today))
                .wDay = CShort(oTransition.Day)
            Else
                .wDayOfWeek = CShort(oTransition.DayOfWeek)
                .wDay = CShort(oTransition.Week)
            End If
        End With
        Return tTime
    End Function

    ' Members for property: SupportDaylight
    Private mbSupportDaylight As Boolean
    ' Members for property: Bias
    Private mdBias As Double
    ' Members for property: StandardBias
    Private mdStandardBias As Double
    ' Members for property: DaylightBias
    Private mdDaylightBias As Double
    ' Members for property: StandardDate
    Private mtStandardDate As SYSTEMTIME
    ' Members for property: DaylightDate
    Private mtDaylightDate As SYSTEMTIME
    ' Members for property: DisplayName
    Private msDisplayName As String
    Private msStandardName As String
    Private msDaylightName As String
    ' Members for property: Id
    Private meId As enuNSTimeZone

    ' Time zone information as stored in binary form (value "TZI") in the registry
    Private Structure TIME_ZONE_INFORMATION_REG
        Public Bias As Integer
        Public StandardBias As Integer
        Public DaylightBias As Integer
        Public StandardDate As SYSTEMTIME
        Public DaylightDate As SYSTEMTIME

        ''' <summary>
        ''' 3 Integers of 4 bytes each plus two SYSTEMTIME blocks. LoadFromRegistry rejects any TZI
        ''' value shorter than this before reading it.
        ''' </summary>
        Public Shared ReadOnly Property Size() As Integer
            Get
                Dim nLongCount As Integer = 3
                Dim nLong As Integer
                Return nLongCount * Len(nLong) + 2 * SYSTEMTIME.Size
            End Get
        End Property

        ''' <summary>
        ''' The read order must match the registry layout: three Int32 biases, then the standard
        ''' date, then the daylight date. Each read advances the reader, so reordering these lines
        ''' shifts every field.
        ''' </summary>
        Public Sub FromBinary(ByVal oReader As BinaryReader)
            Bias = oReader.ReadInt32()
            StandardBias = oReader.ReadInt32()
            DaylightBias = oReader.ReadInt32()
            StandardDate.FromBinary(oReader)
            DaylightDate.FromBinary(oReader)
        End Sub
    End Structure

    ' Implement INSTimeZone interface

    Public Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As INSTimeZone, ByVal bUseDST As Boolean) As Date Implements INSTimeZone.ConvertDateTo
        ' Goes through UTC. Adding this zone's bias gives UTC, and subtracting the target's bias
        ' gives target local time. Both daylight checks use the source date dDate.
        Dim dDateConverted As Date

        ' The same zone returns the date unchanged and skips FixDate.
        If oTimeZoneTo.Id = meId Then
            Return dDate
        End If

        If bUseDST Then
            If DateInDaylightRange(dDate) Then
                dDateConverted = dDate.AddMinutes(Bias + DaylightBias)
            Else
                dDateConverted = dDate.AddMinutes(Bias)
            End If
        Else
            dDateConverted = dDate.AddMinutes(Bias)
        End If

        If bUseDST Then
            If oTimeZoneTo.DateInDaylightRange(dDate) Then
                dDateConverted = dDateConverted.AddMinutes(-(oTimeZoneTo.Bias + oTimeZoneTo.DaylightBias))
            Else
                dDateConverted = dDateConverted.AddMinutes(-oTimeZoneTo.Bias)
            End If
        Else
            dDateConverted = dDateConverted.AddMinutes(-oTimeZoneTo.Bias)
        End If

        Return modTradePeriodUtils.FixDate(dDateConverted)
    End Function

    ''' <summary>
    ''' The mirror of ConvertDateTo. The source zone's bias takes the date to UTC, then this zone's
    ''' bias takes it to local time.
    ''' </summary>
    Public Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As INSTimeZone, ByVal bUseDST As Boolean) As Date Implements INSTimeZone.ConvertDateFrom
        Dim dDateConverted As Date

        If oTimeZoneFrom.Id = meId Then
            Return dDate
        End If

        If bUseDST Then
            If oTimeZoneFrom.DateInDaylightRange(dDate) Then
                dDateConverted = dDate.AddMinutes(oTimeZoneFrom.Bias + oTimeZoneFrom.DaylightBias)
            Else
                dDateConverted = dDate.AddMinutes(oTimeZoneFrom.Bias)
            End If
        Else
            dDateConverted = dDate.AddMinutes(oTimeZoneFrom.Bias)
        End If

        If bUseDST Then
            If DateInDaylightRange(dDate) Then
                dDateConverted = dDateConverted.AddMinutes(-(Bias + DaylightBias))
            Else
                dDateConverted = dDateConverted.AddMinutes(-Bias)
            End If
        Else
            dDateConverted = dDateConverted.AddMinutes(-Bias)
        End If

        Return modTradePeriodUtils.FixDate(dDateConverted)
    End Function

    Public ReadOnly Property DaylightName() As String
        Get
            Return msDaylightName
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return msDisplayName
        End Get
    End Property

    Public ReadOnly Property StandardName() As String
        Get
            Return msStandardName
        End Get
    End Property

    Public ReadOnly Property SupportDaylight() As Boolean
        Get
            SupportDaylight = mbSupportDaylight
        End Get
    End Property

    Public Property DefaultTimeZone() As Boolean

        Get
            Return mbDefault
        End Get

        Set(ByVal Value As Boolean)
            mbDefault = Value
        End Set
    End Property

    ''' <summary>
    ''' With daylight support off this is always False. Both transitions are computed for the year
    ''' of dDate.
    ''' </summary>
    Public Function DateInDaylightRange(ByVal dDate As Date) As Boolean Implements INSTimeZone.DateInDaylightRange
        Dim bInDST As Boolean
        Dim nYear As Integer
        Dim dStandardDate, dDaylightDate As Date

        ' Return True if the given date is in daylight saving time.

        nYear = Year(dDate)
        bInDST = False

        If mbSupportDaylight Then

            dDaylightDate = DaylightStartDate(nYear)
            dStandardDate = StandardStartDate(nYear)

            ' When daylight starts after standard in the same year, e.g. October and April,
            ' daylight time is everything outside the April–October window.
            If dDaylightDate < dStandardDate Then
                ' Northern Hemisphere
                bInDST = (dDate >= dDaylightDate And dDate < dStandardDate)
            Else
                ' Southern Hemisphere
                bInDST = Not (dDate >= dStandardDate And dDate < dDaylightDate)
            End If

        End If

        Return bInDST
    End Function

    ''' <summary>
    ''' UTC to local: subtracts the bias. With Bias 300, 15:00 UTC becomes 10:00.
    ''' </summary>
    Public Function ConvertDateFromUTC(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
        Dim dDateConverted As Date

        If bUseDST Then
            If DateInDaylightRange(dDate) Then
                dDateConverted = dDate.AddMinutes(-(Bias + DaylightBias))
            Else
                dDateConverted = dDate.AddMinutes(-Bias)
            End If
        Else
            dDateConverted = dDate.AddMinutes(-Bias)
        End If

        Return modTradePeriodUtils.FixDate(dDateConverted)
    End Function
    Public Function ConvertDateToUTC(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
        Dim dDateConverted As Date

        If bUseDST Then
            If DateInDaylightRange(dDate) Then
                dDateConverted = dDate.AddMinutes(Bias + DaylightBias)
            Else
                dDateConverted = dDate.AddMinutes(Bias)
            End If
        Else
            dDateConverted = dDate.AddMinutes(Bias)
        End If

        Return modTradePeriodUtils.FixDate(dDateConverted)
    End Function

    ''' <summary>
    ''' nDayOfWeek runs 1 = Sunday to 7 = Saturday, and nOccurence is clamped to 1–5, where 5 means
    ''' the last one in the month. In February 2001 the 1st is a Thursday, so Sunday gives an offset
    ''' of 1 - 5 = -4, wrapped to 3, which is Feb 4. Adding 28 days lands on Mar 4, so the date
    ''' steps back one week to Feb 25.
    ''' </summary>
    Private Function WeekdayOccurenceDate(ByVal nYear As Integer, ByVal nMonth As Integer, ByVal nDayOfWeek As Integer, ByVal nOccurence As Integer) As Date
        Dim dTemp As Date
        Dim nDayToMonth As Integer

        If nOccurence < 1 Then nOccurence = 1
        If nOccurence > 5 Then nOccurence = 5

        dTemp = DateSerial(nYear, nMonth, 1)
        ' Get the number of days difference between the
        ' 1st day of a month, and the specified occurence on
        ' a particular weekday (nOccurence)
        nDayToMonth = nDayOfWeek - Weekday(dTemp, FirstDayOfWeek.Sunday)
        If nDayToMonth < 0 Then
            nDayToMonth = 7 + nDayToMonth
        End If
        ' Move the starting day ahead by 7 days for each week
        ' in the given occurence
        nDayToMonth = nDayToMonth + ((nOccurence - 1) * 7)
        WeekdayOccurenceDate = DateAdd(DateInterval.Day, nDayToMonth, dTemp)

        ' If the resulting date falls on a week that spans two months
        ' and therefore, neither of the months the given occurence
        ' of the weekday, go back a week.
        If nMonth <> Month(WeekdayOccurenceDate) Then
            ' Only a 5th occurrence can overflow the month, so one step back always lands inside
            ' it.
            WeekdayOccurenceDate = DateAdd(DateInterval.WeekOfYear, -1, WeekdayOccurenceDate)
        End If
    End Function

    ''' <summary>
    ''' The inverse of WeekdayOccurenceDate. The count is the number of weekly steps from the 1st up
    ''' to the date.
    ''' </summary>
    Private Function WeekdayOccurenceDay(ByVal dDate As Date) As Integer
        Dim dTemp As Date
        Dim nOccurence As Integer

        ' Returns the occurence number in the given date's month
        ' for example, the occurence of the dDate for February 3, 2001 is 1.

        dTemp = DateSerial(Year(dDate), Month(dDate), 1)
        ' Drops the time of day so a late hour on the same day does not change the count.
        dDate = DateValue(CStr(dDate))
        Do While dTemp <= dDate
            nOccurence = nOccurence + 1
            dTemp = DateAdd(DateInterval.WeekOfYear, 1, dTemp)
        Loop

        ' A 4th occurrence that is also the last in the month is reported as 5. This way 5 always
        ' means "last", the same as the registry encoding. Sunday Feb 25, 2001 counts 4, and a
        ' week later is March, so it becomes 5.
        If nOccurence = 4 Then
            ' The occurence may be the 4th week
            ' Check if this is also the last week
            If Month(DateAdd(DateInterval.WeekOfYear, 1, dDate)) <> Month(dDate) Then
                nOccurence = nOccurence + 1
            End If
        End If

        WeekdayOccurenceDay = nOccurence
    End Function

    ' Look for the time zone data stored in the registry
    Public Function LoadFromRegistry(ByVal nId As enuNSTimeZone, ByVal sTZKey As String) As Boolean

        Dim ktzReg As RegistryKey
        Dim obtzi() As Byte
        Dim tztReg As TIME_ZONE_INFORMATION_REG
        Dim otziReg As BinaryReader
        Dim otzi As New TIME_ZONE_INFORMATION

        ' Set first, so the Id is kept even when this returns False.
        meId = nId

        If nId = 0 Then
            ' Special case for time zone id 0, this component will look for the system-defined time zone
            ' This does not realy tie to the registry so get the information via API call.

            ' Get the time zone information.
            ' This function queries the registry for information about
            ' daylight saving time (whether supported, how much it
            ' affects bias, etc).
            otzi.Initialize()
            ' Err.Raise throws, so a failed call leaves every other field unset.
            If GetTimeZoneInformation(otzi) = TIME_ZONE_ID_INVALID Then
                ' This call should never fail!
                Err.Raise(-2147220500, "CTimeZone.Initialize", "GetTimeZoneInformation() API failed.")
            End If

            ' Store the time zone info
            mdBias = otzi.Bias
            mdStandardBias = otzi.StandardBias
            mdDaylightBias = otzi.DaylightBias
            mtStandardDate = otzi.StandardDate
            mtDaylightDate = otzi.DaylightDate
            ' NOTE: Ignore the Display, Std and Dlt key as this information is already supplied by windows control panel.
            msDisplayName = "(System)"
            ' 32 is the length of the WCHAR name arrays in TIME_ZONE_INFORMATION.
            msStandardName = StringFromWChar(otzi.StandardName, 32)
            msDaylightName = StringFromWChar(otzi.DaylightName, 32)
        Else

            ' Open the registry time Key
            ktzReg = Registry.LocalMachine.OpenSubKey(sTZKey)

            If ktzReg Is Nothing Then
                ' Time zone key not in the registry, this should never happen unless the user did a "clean up" of their registry
                ' hence we do not need to log this as error, only as informational purposes.
                Log("CTimeZone.Initialize: Key not found in registry. Time zone id=" & nId & ", Registry key=" & sTZKey)
                ' False tells the caller to fall back to the database row. The names stay Nothing.
                Return False
            End If

            ' Display name, standard, and daylight names and the difference in time (denoted by Bias) is stored in the registry.
            msDisplayName = DirectCast(ktzReg.GetValue("Display", ""), String)
            msStandardName = DirectCast(ktzReg.GetValue("Std", ""), String)
            msDaylightName = DirectCast(ktzReg.GetValue("Dlt", ""), String)

            ' Bias and other related time zone information is stored in a binary form (can't be a coincidence as this is
            ' the same information stored in TIME_ZONE_INFORMATION struct. Also this information is "more" updated
            ' with the latest OS version (than taking it from the Access database table.

            obtzi = ktzReg.GetValue("TZI")
            ktzReg.Close()
            ' A short value is refused so the reader cannot run past the end. A longer value is
            ' accepted and the extra bytes are ignored.
            If obtzi Is Nothing OrElse obtzi.Length < TIME_ZONE_INFORMATION_REG.Size Then
                ' This is an error. We do expect this information to be available in the registry. This could be
                ' a registry corruption? Anyway, just use the information stored in the database - not so current.
                Log("CTimeZone.Initialize: Time Zone information (binary data) not found in registry. Time zone id=" & nId & ", Registry key=" & sTZKey)
                Return False
            End If

            ' Convert the binary information into time zone information
            otziReg = New BinaryReader(New MemoryStream(obtzi))
            tztReg.FromBinary(otziReg)
            ' Closing the reader also closes the MemoryStream.
            otziReg.Close()

            ' Store the time zone info
            mdBias = tztReg.Bias
            mdStandardBias = tztReg.StandardBias
            mdDaylightBias = tztReg.DaylightBias
            mtStandardDate = tztReg.StandardDate
            mtDaylightDate = tztReg.DaylightDate

        End If

        ' Missing names are only logged. The zone still counts as loaded.
        If msDisplayName = "" Or msStandardName = "" Or msDaylightName = "" Then
            Log("CTimeZone.LoadFromRegistry: One or more information not found in registry. Time zone id=" & nId & ", Registry key=" & sTZKey & ", DisplayName=" & msDisplayName & ", StandardName=" & msStandardName & ", DaylightName=" & msDaylightName)
        End If

        ' Daylight saving time is specified if month is not zero.
        mbSupportDaylight = (mtStandardDate.wMonth <> 0)

        Return True
    End Function

    ' Return information from an ADO recordset based on a
    ' database table.
    Public Function LoadFromRecordset(ByVal oTZRecord As Common.DbDataReader) As Boolean

        ' Get the time zone information
        ' This function asssume that all the information is
        ' found in the table on disk.
        meId = CType(oTZRecord.GetInt32(oTZRecord.GetOrdinal("TimeZoneId")), enuNSTimeZone)
        ' Every column read here must exist and be non-null, or the Get call throws. StandardName
        ' and DaylightName are not set here, so they keep whatever LoadFromRegistry read before it
        ' returned False.
        msDisplayName = CStr(oTZRecord.GetString(oTZRecord.GetOrdinal("DisplayName")))
        mdBias = oTZRecord.GetDouble(oTZRecord.GetOrdinal("Bias"))
        mbSupportDaylight = oTZRecord.GetBoolean(oTZRecord.GetOrdinal("SupportDaylight"))
        If mbSupportDaylight Then
            mdStandardBias = oTZRecord.GetDouble(oTZRecord.GetOrdinal("StandardBias"))
            mdDaylightBias = oTZRecord.GetDouble(oTZRecord.GetOrdinal("DaylightBias"))
            ' The stored value is a sample date. Only its month, weekday, occurrence and time are
            ' kept, and the year is dropped. Sunday Feb 25, 2001 02:00 becomes February, Sunday,
            ' occurrence 5 (last), 02:00.
            mtDaylightDate = SystemTimeFromDateTZ(oTZRecord.GetDateTime(oTZRecord.GetOrdinal("DaylightDate")))
            mtStandardDate = SystemTimeFromDateTZ(oTZRecord.GetDateTime(oTZRecord.GetOrdinal("StandardDate")))
        Else
            mdStandardBias = 0#
            mdDaylightBias = 0#
            ' An all-zero SYSTEMTIME converts to Date.MinValue in DateFromSystemTime.
            mtDaylightDate = Nothing
            mtStandardDate = Nothing
        End If

        Return True
    End Function

    ' Convert a SYSTEMTIME date/time information structure into a date value.
    ' Parameters are:
    '   tTime - Input, The date in SYSTEMTIME structure
    '   nRefYear - In case the SYSTEMTIME structure's wYear (year component) is zero, this parameter provides the actual year value to use.
    ' Notes:
    '   The SYSTEMTIME structure has the representation of the first Wednesday of April as 
    '   having the values of April (Month), Wednesday (DayOfWeek) with year (wYear) equal 1
    '   and with wDay (Day value) equal to 1. The wYear of zero implies that the day of the
    '   week is the first occurence of the value specified in wMonth. This is confusing since
    '   the wMonth with wDay value implies that we need to deal with the week number in forming
    '   a useful date information.
    '
    '   In reality the wDay value is interpreted to denote the week number, in this case when
    '   wYear is zero, and wDay is 1 to 5.
    '
    '   In a nutshell the wYear / wDay interpretation goes this way:
    '
    '       If wYear is zero then
    '           wDay is a number between 1 to 5 and denotes the week number (or occurence) 
    '           in the wMonth / wDayOfWeek time.
    Private Function DateFromSystemTime(ByRef tTime As SYSTEMTIME, ByVal nRefYear As Integer) As Date

        ' Check the month value (1 to 12), or year value or day value
        ' as these are guaranteed to be non-zero. If any of them
        ' is zero we assume the date/month/year information is not
        ' filled in.

        With tTime
            ' An all-zero structure means no rule, and Date.MinValue is returned.
            If .wDay = 0 And .wDayOfWeek = 0 And .wHour = 0 And .wMilliseconds = 0 And .wMinute = 0 And .wMonth = 0 And .wSecond = 0 And .wYear = 0 Then
                DateFromSystemTime = Date.MinValue
            ElseIf .wYear = 0 Then

                ' Year can be zero since it is not used, while the DAY is a weird value (5 to be precise)
                ' This denotes, for the given month the last occurence of the day-of-week day
                ' (for month of January 2001 the 5th Monday denotes 29th). In this case, the Year
                ' information is NOT available, and a year needs to be supplied. This function
                ' takes the year information via the nRefYear parameter.

                If nRefYear = 0 Then
                    nRefYear = Year(Today())
                End If
                ' wDayOfWeek counts 0 = Sunday, so +1 maps it to the 1 = Sunday convention of
                ' WeekdayOccurenceDate. wDay is used as the occurrence number. Milliseconds are
                ' ignored.
                DateFromSystemTime = WeekdayOccurenceDate(nRefYear, .wMonth, .wDayOfWeek + 1, .wDay).Add(New TimeSpan(.wHour, .wMinute, .wSecond))

            Else

                ' Year is defined, so create the date from the individual date values.
                DateFromSystemTime = New Date(
                    .wYear,
                    .wMonth,
                    .wDay,
                    .wHour,
                    .wMinute,
                    .wSecond)

            End If
        End With

    End Function

    Private Function SystemTimeFromDateTZ(ByVal dDate As Date) As SYSTEMTIME
        Dim tTime As New SYSTEMTIME
        With tTime
            .wMonth = Month(dDate)
            ' Year 0 marks a yearly rule, so DateFromSystemTime recomputes the date for whatever
            ' year is asked.
            .wYear = 0
            .wHour = Hour(dDate)
            .wMinute = Minute(dDate)
            .wSecond = Second(dDate)
            ' Stored as 0 = Sunday, the SYSTEMTIME convention.
            .wDayOfWeek = Weekday(dDate, FirstDayOfWeek.Sunday) - 1
            .wDay = WeekdayOccurenceDay(dDate)
        End With
        Return tTime
    End Function

    Public ReadOnly Property Bias() As Double Implements INSTimeZone.Bias
        Get
            Bias = mdBias
        End Get
    End Property

    ''' <summary>
    ''' Hours east of UTC. Bias 300 gives -5, and Bias -330 gives 5.5, so half-hour zones survive.
    ''' </summary>
    Public ReadOnly Property DiffGMT() As Double Implements INSTimeZone.DiffGMT
        Get
            Return -mdBias / 60
        End Get
    End Property

    Public ReadOnly Property DaylightBias() As Double Implements INSTimeZone.DaylightBias
        Get
            DaylightBias = mdDaylightBias
        End Get
    End Property
    Public ReadOnly Property Id() As enuNSTimeZone Implements INSTimeZone.Id
        Get
            Id = meId
        End Get
    End Property

    ''' <summary>
    ''' nYear is used only for yearly rules. 0 means the current year.
    ''' </summary>
    Public ReadOnly Property DaylightStartDate(ByVal nYear As Integer) As Date
        Get
            Return DateFromSystemTime(mtDaylightDate, nYear)
        End Get
    End Property

    Public ReadOnly Property StandardBias() As Double Implements INSTimeZone.StandardBias
        Get
            StandardBias = mdStandardBias
        End Get
    End Property

    Public ReadOnly Property StandardStartDate(ByVal nYear As Integer) As Date
        Get
            Return DateFromSystemTime(mtStandardDate, nYear)
        End Get
    End Property

    ' Members for property: DefaultTimeZone
    Private mbDefault As Boolean

End Class
