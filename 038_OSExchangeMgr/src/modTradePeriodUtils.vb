' Shared helpers for the trade period code: Win32 interop structures and kernel32 declarations for
' time-zone and file-search calls, error codes, periodicity limits, and date, string and
' OS-version utilities. Module-level globals hold state that other code reads and sets, such as
' the time-zone manager, the exchanges database connection, settings paths and an optional fixed
' market date that MyNow returns instead of the clock. The date helpers work at whole-second
' precision: FixDate drops milliseconds, and GetDateZero builds on it to anchor a date to the
' Sunday that starts its week. TIME_ZONE_INFORMATION needs Initialize before it is marshalled.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports EldeLin

Imports OSUtility       'For CADOConnection

Friend Module modTradePeriodUtils

    ' -----------------------------------------------------------------------------
    ' MODULE: modTradePeriodUtils
    '
    ' Description:
    ' Utility functions for trade period datatype(s).
    ' -----------------------------------------------------------------------------

    Public Structure SYSTEMTIME
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short

        ''' <summary>
        ''' Byte size of the serialized structure. Len of a Short is 2, so Size is 8 × 2 = 16, which
        ''' matches the eight Int16 reads in FromBinary.
        ''' </summary>
        Public Shared ReadOnly Property Size() As Integer
            Get
                Dim Code As Short
                Dim FilterCodeMsg As String = String.Empty

                Try

                    Size = 8 * Len(Code)

                Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, FilterCodeMsg)
                    modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & FilterCodeMsg, False)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Fills the fields from a stream in declaration order, two bytes each, which is 16 bytes
        ''' in total. The reader must be positioned at the start of a record written in this same
        ''' order.
        ''' </summary>
        Public Sub FromBinary(ByVal oReader As BinaryReader)
            Dim FilterCodeMsg As String = String.Empty

            Try

                wYear = oReader.ReadInt16
                wMonth = oReader.ReadInt16
                wDayOfWeek = oReader.ReadInt16
                wDay = oReader.ReadInt16
                wHour = oReader.ReadInt16
                wMinute = oReader.ReadInt16
                wSecond = oReader.ReadInt16
                wMilliseconds = oReader.ReadInt16

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, FilterCodeMsg)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & FilterCodeMsg, False)
            End Try
        End Sub
    End Structure

    ''' <summary>
    ''' Sequential layout with fixed 32-element name arrays, so the managed layout lines up with the
    ''' kernel32 structure that GetTimeZoneInformation fills.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure TIME_ZONE_INFORMATION
        Dim Bias As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32), VBFixedArray(31)> Dim StandardName() As Short
        Dim StandardDate As SYSTEMTIME
        Dim StandardBias As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32), VBFixedArray(31)> Dim DaylightName() As Short
        Dim DaylightDate As SYSTEMTIME
        Dim DaylightBias As Integer
        ''' <summary>
        ''' Must be called before the structure is passed to GetTimeZoneInformation. ByValArray
        ''' marshalling of StandardName and DaylightName needs arrays of exactly 32 elements, and
        ''' they are Nothing until they are ReDim'd here.
        ''' </summary>
        Public Sub Initialize()
            Dim FilterCodeMsg As String = String.Empty

            Try
                ' ReDim with an upper bound of 31 gives 32 elements, indexes 0 to 31, which
                ' matches SizeConst:=32.
                ReDim StandardName(31)
                ReDim DaylightName(31)

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, FilterCodeMsg)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & FilterCodeMsg, False)
            End Try
        End Sub
    End Structure
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure FILETIME
        Dim dwLowDateTime As Integer
        Dim dwHighDateTime As Integer
    End Structure
    ''' <summary>
    ''' Layout used with the ANSI FindFirstFileA/FindNextFileA entry points. The file names are
    ''' fixed-length strings of 260 and 14 characters, marshalled as ByValTStr.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure WIN32_FIND_DATA
        Dim dwFileAttributes As Integer
        Dim ftCreationTime As FILETIME
        Dim ftLastAccessTime As FILETIME
        Dim ftLastWriteTime As FILETIME
        Dim nFileSizeHigh As Integer
        Dim nFileSizeLow As Integer
        Dim dwReserved0 As Integer
        Dim dwReserved1 As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260), VBFixedString(260)> Dim cFileName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14), VBFixedString(14)> Dim cAlternate As String
    End Structure

    Declare Function GetTimeZoneInformation Lib "kernel32" (ByRef lpTimeZoneInformation As TIME_ZONE_INFORMATION) As Integer
    Declare Function FindFirstFile Lib "kernel32" Alias "FindFirstFileA" (ByVal lpFileName As String, ByRef lpFindFileData As WIN32_FIND_DATA) As Integer
    Declare Function FindNextFile Lib "kernel32" Alias "FindNextFileA" (ByVal hFindFile As Integer, ByRef lpFindFileData As WIN32_FIND_DATA) As Integer
    Declare Function GetFileAttributes Lib "kernel32" Alias "GetFileAttributesA" (ByVal lpFileName As String) As Integer
    Declare Function FindClose Lib "kernel32" (ByVal hFindFile As Integer) As Integer
    Declare Function FileTimeToLocalFileTime Lib "kernel32" (ByRef lpFileTime As FILETIME, ByRef lpLocalFileTime As FILETIME) As Integer
    Declare Function FileTimeToSystemTime Lib "kernel32" (ByRef lpFileTime As FILETIME, ByRef lpSystemTime As SYSTEMTIME) As Integer

    ''' <summary>
    ''' ERROR_BASE and ERROR_INVALIDPC share a value, and each later error code is one above the
    ''' previous one.
    ''' </summary>
    Public Const ERROR_BASE As Integer = &H800403E8
    Public Const ERROR_INVALIDPC As Integer = &H800403E8
    Public Const ERROR_INVALIDDATE As Integer = &H800403E9
    Public Const ERROR_INVALIDINTERVAL As Integer = &H800403EA
    Public Const ERROR_MAXTBO As Integer = &H800403EB
    Public Const ERROR_GETTIMEZONEINFO As Integer = &H800403EC
    Public Const TIME_ZONE_ID_INVALID As Integer = -1
    Public Const MAX_PATH As Short = 260

    ''' <summary>
    ''' Limit returned by MaxTBOSize for minute and non-time-based periodicities.
    ''' </summary>
    Public Const BASE_TBO_OFFSET As Integer = 500000
    Public Const COMPRESSION_LOADDATA As Short = 1

    ''' <summary>
    ''' The values combine as bit flags: Saturday (1) Or Sunday (2) gives
    ''' enuDailyBarsBothSundaySaturday (3).
    ''' </summary>
    Public Enum enuDailyBarsInWeekend
        enuNoDailyBarsInWeekend = 0
        enuDailyBarsSaturday = 1
        enuDailyBarsSunday = 2
        enuDailyBarsBothSundaySaturday = 3
    End Enum

    Public Enum enuOSVersion
        enuWinNT351 = 0     ' 3.x
        enuWinNT40          ' 4.0
        enuWin2000          ' 5.0
        enuWinXP            ' 5.1
        enuWinServer2003    ' 5.2
        enuWinNTx           ' unknown NT version
        enuWinVista         ' 6.x
        enuWin95            ' 4.0
        enuWin98            ' 4.10
        enuWinMe            ' 4.90
        enuWin9x            ' != 4.0, 4.10, 4.90; unknown
        enuWin32s           ' Probably not going to see this on an actual system

        enuError
    End Enum

    ''' <summary>
    ''' Process-wide state shared by every caller of this module. Nothing here initializes it, so
    ''' callers must assign these before using the helpers that read them.
    ''' </summary>
    Public goTZManager As CTimeZonesManager
    Public goSystemTimeZone As CTimeZone
    Public gdbExchanges As OSUtility.CADOConnection
    Public gsSettingsFile As String
    Public goIni As OSUtility.CIni
    Public gsAppPath As String

    'Fixed market date returned by MyNow() instead of the current date
    Public gbFixedMarketDate As Boolean
    Public gdMarketDate As Date

    Public DATE_SECOND As New TimeSpan(0, 0, 1)
    Public DATE_MINUTE As New TimeSpan(0, 1, 0)
    Public DATE_HOUR As New TimeSpan(1, 0, 0)
    ''' <summary>
    ''' Half a second, a tolerance for comparing dates that carry sub-second noise.
    ''' </summary>
    Public DATE_EPSILON As New TimeSpan(0, 0, 0, 0, 500)

    Public Const DATE_INVALID As Date = #12:00:00 AM#
    Public Const DATE_EARLIEST As Date = #1/1/1970#          'UNIX time/POSIX time/UNIX epoch
    Public Const DATE_LATEST As Date = #1/18/2038#

    Public Const DATE_ANCHOR_DAILY As Date = #10/23/1989#
    Public Const TP_RootDate As Date = #1/4/1998#


    'Returns the Sunday that starts the week of dDate; dDiffDateZero receives
    'the time elapsed since that Sunday.
    Public Function GetDateZero(ByVal dDate As Date, ByRef dDiffDateZero As Date) As Date
        ' Example: for a Wednesday at 10:30:15.250, FixDate first gives 10:30:15. The loop then
        ' steps back three days to the Sunday at midnight, and dDiffDateZero gets a Date whose
        ' ticks equal 3 days 10h30m15s.
        Dim dZero As Date

        dDate = FixDate(dDate)
        dZero = dDate.Date
        ' Walks back one day at a time. A date that is already a Sunday returns its own midnight.
        Do While dZero.DayOfWeek <> DayOfWeek.Sunday
            dZero = dZero.AddDays(-1)
        Loop
        ' The elapsed span is stored as a Date built from its tick count, so callers read it as an
        ' offset from DateTime's minimum value, not as a calendar date.
        dDiffDateZero = FixDate(New Date(dDate.Subtract(dZero).Ticks))
        GetDateZero = dZero

    End Function

    'Strips the milliseconds from a date.
    Public Function FixDate(ByVal dDate As Date) As Date
        ' Rebuilding from the components keeps year through second and sets milliseconds to zero.
        Return New Date(dDate.Year, dDate.Month, dDate.Day, dDate.Hour, dDate.Minute, dDate.Second)
    End Function

    Public Function TimeValueEx(ByVal dDate As Date) As Date
        ' TimeSerial keeps only hours, minutes and seconds, so the date part and the milliseconds
        ' are dropped.
        TimeValueEx = TimeSerial(Hour(dDate), Minute(dDate), Second(dDate))
    End Function

    Public Function SQLFixup(ByVal sStr As String) As String
        ' Turns each quote into a closing quote, a Chr(39) concatenation and a reopening quote.
        ' For example, O'Brien becomes O' & Chr(39)  & 'Brien. Because bAll is False, the search
        ' resumes after the inserted text, so the quotes inside the replacement are not matched
        ' again.
        ReplaceChar(sStr, "'", "' & Chr(39)  & '", CompareMethod.Binary, False)
        ' Applies the same rewriting to the pipe character, using Chr(124).
        ReplaceChar(sStr, "|", "' & Chr(124)  & '", CompareMethod.Binary, False)
        SQLFixup = sStr
    End Function

    ''' <summary>
    ''' Replaces occurrences of sChar in sStr in place. With bAll, each pass searches again from the
    ''' start of the string, so replacement text that contains sChar is rescanned, and the Counter
    ''' limit of 200 passes ends the loop. Without bAll, the next search starts just past the
    ''' inserted replacement, so each original occurrence is replaced once.
    ''' </summary>
    Public Sub ReplaceChar(ByRef sStr As String, _
                           ByVal sChar As String, _
                           ByVal sReplace As String, _
                           ByVal nCompareMode As VB.CompareMethod, _
                           ByVal bAll As Boolean)
        Dim Start As Integer
        Dim LLen As Integer
        Dim sLeft As String
        Dim Counter As Integer

        LLen = VB.Len(sChar)
        Counter = 0
        Start = InStr(1, sStr, sChar, nCompareMode)
        Do While Start > 0 And Counter < 200
            ' The new string is built from the text before the match, the replacement, and the
            ' rest of the string after the matched sChar.
            sLeft = VB.Left(sStr, Start - 1)
            sLeft = sLeft & sReplace
            sLeft = sLeft & VB.Mid(sStr, Start + LLen)
            sStr = sLeft

            If bAll Then
                Start = InStr(1, sStr, sChar, nCompareMode)
                Counter = Counter + 1
            Else
                Start = InStr(Start + VB.Len(sReplace), sStr, sChar, nCompareMode)
            End If
        Loop

    End Sub

    '
    ' Description: This function formats a date in the US format "MM/dd/yyyy HH:mm:ss"
    '
    ' Parameters: dDate: Valid date/time.
    ' Returns:  A string formatted in the american date/time format, "MM/dd/yyyy HH:mm:ss".
    '
    ' Algorithm: For each part of the date which must be zero-padded up to the left
    '           to satisfy the requested number of digits, Format is used to zero-pad
    '           the value.
    Public Function DateFormatToUS(ByVal dDate As Date) As String
        ' Hour returns 0 to 23, so the output is in 24-hour form. For example, 3:05:09 PM on a
        ' fifth of March gives "03/05/yyyy 15:05:09".
        DateFormatToUS = Format(Month(dDate), "00") & "/" & Format(dDate.Day, "00") & "/" & Format(Year(dDate), "0000") & " " & Format(Hour(dDate), "00") & ":" & Format(Minute(dDate), "00") & ":" & Format(Second(dDate), "00")
    End Function

    'Returns a string (without the NULL char) given the character array
    ' Parameters:
    '       awString            - Character array to be converted into a string
    '       nLen                - Length of the array
    ' Returns:
    '       A string (without the NULL char)
    '
    Public Function StringFromWChar(ByRef awString() As Short, ByVal nLen As Short) As String
        Dim sStr As String
        Dim j As Integer

        Try
            ' Reads at most nLen elements and stops at the first zero. Each nonzero element is
            ' appended as one UTF-16 character.
            For j = 0 To nLen - 1
                If awString(j) = 0 Then
                    Exit For
                End If
                sStr &= ChrW(awString(j))
            Next j
            StringFromWChar = sStr
        Catch ex As Exception
            ' On failure, the raw element values are logged as a comma-separated list, and the
            ' function returns an empty string.
            sStr = ""
            For j = 0 To nLen - 1
                sStr = sStr & Format(awString(j), "") & ","
            Next j
            modOTError.Log("StringFromWChar: WString=" & sStr)
            modOTError.LogError(ex, Err.Number, ex.Message, False)
            StringFromWChar = ""
        End Try

    End Function

    'Description: Cuts a zero terminated string at its first NULL character
    'and trims the leading/trailing spaces.
    Public Sub FixZStr(ByRef sz As String)
        Dim nPos As Integer

        ' A binary search for the null character. Everything from the first null onward is
        ' dropped, and surrounding spaces are trimmed after that.
        nPos = InStr(sz, vbNullChar, CompareMethod.Binary)
        If nPos > 0 Then
            sz = VB.Left(sz, nPos - 1)
        End If
        sz = Trim(sz)

    End Sub

    Public Function SafeGetAttr(ByVal sPath As String) As FileAttribute

        ' If GetAttr raises an error, for example for a missing path, the error is swallowed and
        ' the earlier Normal value is returned.
        On Error Resume Next
        SafeGetAttr = FileAttribute.Normal      '0 (some sort of safeguard)

        'Generates error 53 File not found
        SafeGetAttr = GetAttr(sPath)
        Err.Clear()

    End Function

    ' Arguments:
    '       nPeriodicity as enuPeriodicity: the chart periodicity
    '       nCompression as short:       the period compression
    '       dDate1 as date
    '       dDate2 as date
    '
    ' Returns:
    '       The number of periods between dDate1 and dDate2; -1 for an unknown periodicity.
    Public Function CalcDateDiffPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer

        Select Case nPeriodicity
            Case enuPeriodicity.enuPeriodMinutes
                If nCompression > 0 Then
                    ' The minute difference is divided by the compression, and CInt rounds to the
                    ' nearest integer. For example, 95 minutes at compression 30 is 3.17, which
                    ' gives 3. A compression of zero or less returns 0 and avoids dividing by
                    ' zero.
                    CalcDateDiffPC = CInt(DateDiff(DateInterval.Minute, dDate1, dDate2) / nCompression)
                Else
                    CalcDateDiffPC = 0
                End If
            Case enuPeriodicity.enuPeriodDaily
                CalcDateDiffPC = CInt(DateDiff(DateInterval.Day, dDate1, dDate2))
            Case enuPeriodicity.enuPeriodWeekly
                ' DateDiff with WeekOfYear counts the calendar-week boundaries crossed between the
                ' two dates, not whole seven-day spans.
                CalcDateDiffPC = CInt(DateDiff(DateInterval.WeekOfYear, dDate1, dDate2))
            Case enuPeriodicity.enuPeriodMonthly
                CalcDateDiffPC = CInt(DateDiff(DateInterval.Month, dDate1, dDate2))
            Case enuPeriodicity.enuPeriodQuarterly
                CalcDateDiffPC = CInt(DateDiff(DateInterval.Quarter, dDate1, dDate2))
            Case enuPeriodicity.enuPeriodYearly
                CalcDateDiffPC = CInt(DateDiff(DateInterval.Year, dDate1, dDate2))
            Case Else
                CalcDateDiffPC = -1
        End Select

    End Function

    'Returns the maximum number of trade periods for the given periodicity.
    Public Function MaxTBOSize(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

        ' The non-time-based check runs first, so those periodicities return BASE_TBO_OFFSET
        ' whatever their enum value.
        If OSUtility.CPeriod.IsNonTimeBased(nPeriodicity) Then
            MaxTBOSize = BASE_TBO_OFFSET
        Else
            Select Case nPeriodicity
                Case enuPeriodicity.enuPeriodMinutes
                    MaxTBOSize = BASE_TBO_OFFSET
                Case enuPeriodicity.enuPeriodDaily
                    MaxTBOSize = 14000
                Case enuPeriodicity.enuPeriodWeekly
                    MaxTBOSize = 2250
                Case enuPeriodicity.enuPeriodMonthly
                    MaxTBOSize = 480
                Case enuPeriodicity.enuPeriodQuarterly
                    MaxTBOSize = 160
                Case enuPeriodicity.enuPeriodYearly
                    MaxTBOSize = 40
                Case Else
                    ' Any time-based periodicity not listed above falls back to 10000.
                    MaxTBOSize = 10000
            End Select
        End If

    End Function

    Public Function IsIntradayPeriodicity(ByVal nPeriodicity As enuPeriodicity) As Boolean

        ' Description: Returns TRUE if an intraday periodicity is selected and returns
        '           FALSE otherwise.
        '
        ' Returns: TRUE if nPeriodicity is an intraday periodicity.
        '           FALSE if nPeriodicity is not an intraday periodicity.

        IsIntradayPeriodicity = OSUtility.CPeriod.IsIntradayPeriodicity(nPeriodicity)

    End Function

    ' Description: Returns the current date and time, or the fixed market date
    '           when one is set.
    Public Function MyNow() As Date

        ' The fixed market date lets the whole library run as if on a chosen day.
        If gbFixedMarketDate Then
            MyNow = gdMarketDate
        Else
            MyNow = Now
        End If

    End Function

    Public Function GetOSVersion() As enuOSVersion

        ' enuError is returned for any platform not matched below.
        GetOSVersion = enuOSVersion.enuError
        Select Case Environment.OSVersion.Platform
            Case PlatformID.Win32NT
                ' NT versions map by major version. Within major 5, the minor version 0, 1 or 2
                ' selects 2000, XP or Server 2003, and other minors fall to enuWinNTx. Major 6 is
                ' reported as Vista.
                Select Case Environment.OSVersion.Version.Major
                    Case 3
                        GetOSVersion = enuOSVersion.enuWinNT351
                    Case 4
                        GetOSVersion = enuOSVersion.enuWinNT40
                    Case 5
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                GetOSVersion = enuOSVersion.enuWin2000
                            Case 1
                                GetOSVersion = enuOSVersion.enuWinXP
                            Case 2
                                GetOSVersion = enuOSVersion.enuWinServer2003
                            Case Else
                                GetOSVersion = enuOSVersion.enuWinNTx
                        End Select
                    Case 6
                        GetOSVersion = enuOSVersion.enuWinVista
                    Case Else
                        GetOSVersion = enuOSVersion.enuWinNTx
                End Select
            Case PlatformID.Win32Windows
                ' And binds tighter than Or, so the Me test reads as (major 4 and minor at least
                ' 90) or major above 4. For example, 4.10 gives Win98, 4.90 gives WinMe, and 4.50
                ' gives enuWin9x.
                If Environment.OSVersion.Version.Major <= 4 And Environment.OSVersion.Version.Minor <= 0 Then
                    GetOSVersion = enuOSVersion.enuWin95
                ElseIf Environment.OSVersion.Version.Major = 4 And Environment.OSVersion.Version.Minor = 10 Then
                    GetOSVersion = enuOSVersion.enuWin98
                ElseIf Environment.OSVersion.Version.Major = 4 And Environment.OSVersion.Version.Minor >= 90 Or Environment.OSVersion.Version.Major > 4 Then
                    GetOSVersion = enuOSVersion.enuWinMe
                Else
                    GetOSVersion = enuOSVersion.enuWin9x
                End If
            Case PlatformID.Win32S
                GetOSVersion = enuOSVersion.enuWin32s
        End Select

    End Function

End Module
