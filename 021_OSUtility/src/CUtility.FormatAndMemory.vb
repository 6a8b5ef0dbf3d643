' Display formatting for prices, dates, volumes and general numbers using the current culture,
' mapping of points between linear and logarithmic tScale ranges, and small environment queries
' for modifier keys, mouse buttons, memory and the first active network adapter, plus pass-through
' calls into modDBUtils for US number text and database compaction. ScaleCoordinates is the only
' entry to the two private scalers, which read both tScale structures and write the result through
' ByRef outputs. Each public member wraps its body in the same filtered Try that reports through
' modOTError.LogError with native exception detail. Option Compare Text makes plain string
' comparisons in this file case-insensitive.
Option Compare Text

Imports System.Globalization
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.DateAndTime
Imports C1.Win.C1Chart
Imports EldeLin
Imports EldeLin.modLocalize
Imports EldeLin.modOTError

Partial Public Class CUtility

    ''' <summary>
    ''' Shows at least two decimals without dropping digits: "0.00" pads or rounds, and if the plain
    ''' CStr text is longer, that text wins. For 1.5, "1.50" (4 characters) beats "1.5"; for 1.2345,
    ''' "1.2345" beats "1.23", so the extra digits are kept. Both texts use the current culture's
    ''' decimal separator.
    ''' </summary>
    Public Shared Function FormatPrice(fPrice As Single) As String

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            Dim sPrice As String
            sPrice = Format$(fPrice, "0.00")
            If Len(CStr(fPrice)) > Len(sPrice) Then
                sPrice = CStr(fPrice)
            End If

            Return sPrice

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            ' When the filter accepts the exception it is logged here and the function ends
            ' without a Return, so the caller gets the return type's default value, Nothing for
            ' this String.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the Single overload; because CStr of a Double carries more significant digits,
    ''' more inputs come back as their full CStr text instead of the two-decimal form.
    ''' </summary>
    Public Shared Function FormatPrice(fPrice As Double) As String

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            Dim sPrice As String
            sPrice = Format$(fPrice, "0.00")
            If Len(CStr(fPrice)) > Len(sPrice) Then
                sPrice = CStr(fPrice)
            End If

            Return sPrice

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Non-intraday periodicities get the culture's short date alone; intraday ones get a shortened
    ''' date without the year followed by the time, whose precision depends on nCompression.
    ''' CPeriod.IsIntradayPeriodicity decides which path is taken.
    ''' </summary>
    Public Shared Function FormatDate(dDate As Date, nPeriodicity As EldeLin.enuPeriodicity, nCompression As Integer) As String

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            Dim sDate As String

            sDate = Format$(dDate, "short date")
            If CPeriod.IsIntradayPeriodicity(nPeriodicity) Then
                ' The text is cut at the second date separator, so "dd/MM/yyyy" becomes "dd/MM ";
                ' where the year comes first, the text after the first separator is kept instead.
                ' It relies on the culture's pattern having two separators.
                Dim n As Integer = sDate.IndexOf(CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator)
                ' A separator that is missing (-1) or at index 0 fails n > 0, so the date part is
                ' dropped and only the time is returned.
                If n > 0 Then
                    n = sDate.IndexOf(CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator, n + 1)
                    If n > 0 Then
                        'just the date without year to prevent to many characters
                        If CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.StartsWith("y", StringComparison.OrdinalIgnoreCase) Then
                            ' Year comes first, so the month and day follow the first separator.
                            sDate = sDate.Substring(sDate.IndexOf(CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator) + 1) & " "
                        Else
                            sDate = sDate.Substring(0, n) & " "
                        End If
                    Else
                        ' Only one separator was found, so the date is dropped rather than shown
                        ' with its year, leaving the time alone.
                        sDate = ""
                    End If
                Else
                    sDate = ""
                End If
                ' A compression of 0 takes the long time pattern and any other value the short
                ' one; the date text already ends with a space when present, so no separator is
                ' added here.
                If nCompression = 0 Then
                    Return sDate & Format$(dDate, "long time")
                Else
                    Return sDate & Format$(dDate, "short time")
                End If
            Else
                ' Non-intraday periodicities return the full culture short date, year included,
                ' with no time.
                Return sDate
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Scales a volume for display: up to 1000 shows the whole number, below a million shows
    ''' thousands with one decimal and a K, otherwise millions with an M; the "%1" template and the
    ''' formatted number go through TL. Examples: 950 gives "950", 2500 gives "2.5 K", 3400000 gives
    ''' "3.4 M".
    ''' </summary>
    Public Shared Function FormatVolume(fVolume As Double) As String

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            ' The test is <= 1, so exactly 1000 still prints as "1000" while 1001 takes the K
            ' branch as 1.0; any negative volume also lands here and prints as a plain whole
            ' number.
            If fVolume / 1000.0 <= 1 Then
                Return Format$(fVolume, "0")
            ElseIf fVolume / 1000000.0 < 1 Then
                Return TL("%1 K", Format$(fVolume / 1000.0, "0.0"))
            Else
                'give a large amount M as volume in stead of K (when ~1000000.0 is passed)
                Return TL("%1 M", Format$(fVolume / 1000000.0, "0.0"))
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Picks a format by magnitude so the text stays short: fewer decimals as the absolute value
    ''' grows, scientific notation below 0.001, and thousands with a K suffix from 10000 up.
    ''' Negative numbers fall into the same bands through Math.Abs, and Format$ keeps their sign.
    ''' </summary>
    Public Shared Function FormatNumberEx(fNumber As Single) As String

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            Dim sFormat As String
            Dim sSuffix As String
            If fNumber = 0 Then
                sFormat = "0"
            ElseIf Math.Abs(fNumber) < 0.001 Then
                ' For example 0.0005 is formatted by the "scientific" named format as "5.00E-04",
                ' which the Replace below turns into "5.00E-4".
                sFormat = "scientific"
            ElseIf Math.Abs(fNumber) < 10.0! Then
                ' Bands: 5.5 gives "5.500", 42.1 gives "42.10", 512.3 gives "512.3", 9876.4 gives
                ' "9876".
                sFormat = "0.000"
            ElseIf Math.Abs(fNumber) < 100.0! Then
                sFormat = "0.00"
            ElseIf Math.Abs(fNumber) < 1000.0! Then
                sFormat = "0.0"
            ElseIf Math.Abs(fNumber) < 10000.0! Then
                sFormat = "0"
            Else
                ' From 10000 up the value is shown in whole thousands: 12345 becomes 12.345,
                ' formatted "0" as "12", then "12K". In the other branches sSuffix is never
                ' assigned, and concatenating Nothing adds nothing.
                sFormat = "0"
                fNumber /= 1000
                sSuffix = "K"
            End If
            ' Scientific text only arises below 0.001, so its exponent is negative; removing the
            ' zero after "E-" shortens "E-04" to "E-4", while a two-digit exponent such as "E-12"
            ' has no match and is left alone.
            Return Replace( _
                    Format$(fNumber, sFormat) & sSuffix _
                    , "E-0", "E-")

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Converts according to the value's Kind: Local and Unspecified values are treated as local
    ''' time and shifted to UTC, while a Utc value comes back unchanged.
    ''' </summary>
    Public Shared Function UniversalTime(dDate As Date) As DateTime

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            Return dDate.ToUniversalTime

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    Public Shared Function RoundDateToSecond(dDate As Date) As DateTime

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            ' Rebuilds the value from its parts down to whole seconds, so the fraction is dropped,
            ' not rounded up: 10:15:30.9 becomes 10:15:30. The new value's Kind is Unspecified
            ' whatever the input's Kind was.
            Return New DateTime(dDate.Year, dDate.Month, dDate.Day, dDate.Hour, dDate.Minute, dDate.Second)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    Public Function SingleToUSVB6(fValue As Single) As String

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            ' This and the Double and Integer overloads below hand the value straight to
            ' modDBUtils.NumericToUS and return its text.
            Return modDBUtils.NumericToUS(fValue)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    Public Function DoubleToUSVB6(fValue As Double) As String

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            Return modDBUtils.NumericToUS(fValue)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    Public Function LongToUSVB6(nValue As Integer) As String

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            Return modDBUtils.NumericToUS(nValue)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Maps one point from tFromScale into tToScale and returns it through fToX and fToY, choosing
    ''' the scaler by which scale is logarithmic.
    ''' </summary>
    Public Shared Sub ScaleCoordinates(ByRef tFromScale As tScale, bFromScaleIsLog As Boolean,
                                       ByRef tToScale As tScale, bToScaleIsLog As Boolean,
                                       fFromX As Single, fFromY As Single, _
                                       ByRef fToX As Single, ByRef fToY As Single)

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            ' A logarithmic target takes precedence: when both scales are log this branch runs and
            ' the source Y is interpolated linearly. A log source with a linear target takes the
            ' log of the source Y instead; with neither log, both axes map linearly.
            If bToScaleIsLog Then
                ScaleLogCoordinates(True, tFromScale, tToScale, fFromX, fFromY, fToX, fToY)
            ElseIf bFromScaleIsLog Then
                ScaleLogCoordinates(False, tFromScale, tToScale, fFromX, fFromY, fToX, fToY)
            Else
                ScaleLineairCoordinates(tFromScale, tToScale, fFromX, fFromY, fToX, fToY)
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Maps each axis as target origin plus source offset times the size ratio. Example: from
    ''' origin (0, 0) size 100 by 50 into origin (10, 20) size 200 by -100, point (25, 10) gives x =
    ''' 10 + 25 * 2 = 60 and y = 20 + 10 * -2 = 0; a negative height flips the axis.
    ''' </summary>
    Private Shared Sub ScaleLineairCoordinates(ByRef tFromScale As tScale, ByRef tToScale As tScale, _
                                            fFromX As Single, fFromY As Single, _
                                            ByRef fToX As Single, ByRef fToY As Single)

        Try
            ' A zero source width or height would give an infinite or undefined ratio, so the
            ' result is set to (0, 0) instead.
            If tFromScale.fWidth = 0 Or tFromScale.fHeight = 0 Then
                fToX = 0
                fToY = 0
                Exit Sub
            End If
            fToX = tToScale.fOriginX + (fFromX - tFromScale.fOriginX) * (tToScale.fWidth / tFromScale.fWidth)
            fToY = tToScale.fOriginY + (fFromY - tFromScale.fOriginY) * (tToScale.fHeight / tFromScale.fHeight)
        Catch ex As Exception
            ' Logs the input point and both scales, then rethrows to ScaleCoordinates, whose own
            ' handler decides what happens next.
            modOTError.Log("ScaleCoordinates: " & fFromX & "; " & fFromY)
            modOTError.Log(tFromScale.fOriginX & "; " & tFromScale.fOriginY)
            modOTError.Log(tFromScale.fWidth & "; " & tFromScale.fHeight)
            modOTError.Log(tToScale.fOriginX & "; " & tToScale.fOriginY)
            modOTError.Log(tToScale.fWidth & "; " & tToScale.fHeight)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Maps X linearly and Y between a linear and a logarithmic range. bInverseLog True
    ''' interpolates the source Y linearly in the log of the target range and exponentiates; False
    ''' takes the log of the source Y and spreads it linearly over the target height. Both ranges
    ''' are first shifted so both ends sit at 1 or above, keeping the logarithms finite, and the
    ''' target shift is removed at the end. There is no Try here, so anything thrown propagates to
    ''' ScaleCoordinates.
    ''' </summary>
    Private Shared Sub ScaleLogCoordinates(bInverseLog As Boolean,
                                            ByRef tFromScale As tScale, ByRef tToScale As tScale, _
                                            fFromX As Single, ByVal fFromY As Single, _
                                            ByRef fToX As Single, ByRef fToY As Single)

        If tFromScale.fWidth = 0 Or tFromScale.fHeight = 0 Then
            fToX = 0
            fToY = 0
            Exit Sub
        End If
        fToX = tToScale.fOriginX + (fFromX - tFromScale.fOriginX) * (tToScale.fWidth / tFromScale.fWidth)

        Dim fOffset As Single
        Dim fToOriginY As Single = tToScale.fOriginY
        ' A target origin below 1 is moved to 1 and the distance remembered in fOffset; for
        ' example origin 0 gives fOffset 1.
        If tToScale.fOriginY < 1 Then
            fOffset = 1 - tToScale.fOriginY
            fToOriginY = 1
        End If
        ' With a negative height the far end, origin plus height, can still be under 1; raising
        ' the origin by the absolute height puts that end at 1, and the same amount is added to
        ' fOffset.
        If fToOriginY + tToScale.fHeight < 1 Then
            fOffset = fOffset + Math.Abs(tToScale.fHeight)
            fToOriginY = fToOriginY + Math.Abs(tToScale.fHeight)
        End If

        Dim fFromOriginY As Single = tFromScale.fOriginY
        ' The source range gets the same shifts, applied directly to fFromY so the point keeps its
        ' place in the range; nothing is undone later because the result is in target units.
        If fFromOriginY < 1 Then
            fFromY = fFromY + 1 - tFromScale.fOriginY
            fFromOriginY = 1
        End If
        If fFromOriginY + tFromScale.fHeight < 1 Then
            fFromY = fFromY + Math.Abs(tFromScale.fHeight)
            fFromOriginY = fFromOriginY + Math.Abs(tFromScale.fHeight)
        End If

        If bInverseLog Then
            ' Worked case: target 1..100 (origin 1, height 99, no offset), source origin 0 height
            ' 10, fFromY 5. The source shift makes fFromY 6 and the origin 1, so fLogToY = 0 + (ln
            ' 100 - 0) * 5 / 10 ≈ 2.303 and fToY = e^2.303 ≈ 10, the geometric midpoint of 1 and
            ' 100.
            Dim fLogToY As Single = Math.Log(Math.Abs(fToOriginY)) + (Math.Log(Math.Abs(fToOriginY + tToScale.fHeight)) - Math.Log(Math.Abs(fToOriginY))) * (fFromY - fFromOriginY) / tFromScale.fHeight
            ' Exponents above 85 are pinned to 1E+38, kept under the Single maximum of about
            ' 3.4E+38; values under -95 are returned as 0.
            If fLogToY > 85 Then 'max exp 38
                fToY = 1.0E+38F
            ElseIf fLogToY < -95 Then
                fToY = 0
            Else
                fToY = CSng(Math.Exp(fLogToY))
            End If
        Else
            ' A source Y of exactly 0 after shifting would need Log(0); it is replaced by the
            ' origin when the height is non-negative, or by origin plus height when it is
            ' negative, both at least 1 after the shifts.
            If fFromY = 0 And tFromScale.fHeight >= 0 Then
                fFromY = fFromOriginY
            ElseIf fFromY = 0 And tFromScale.fHeight < 0 Then
                fFromY = fFromOriginY + tFromScale.fHeight
            End If
            ' Worked case: source 1..100 (origin 1, height 99), target origin 0 height 200, fFromY
            ' 10. The target shift gives fOffset 1 and origin 1, so fToY = 1 + (ln 10 - ln 1) *
            ' 200 / (ln 100 - ln 1) = 1 + 100 = 101, and subtracting fOffset below yields 100.
            fToY = fToOriginY + (Math.Log(Math.Abs(fFromY)) - Math.Log(Math.Abs(fFromOriginY))) * tToScale.fHeight / (Math.Log(Math.Abs(fFromOriginY + tFromScale.fHeight)) - Math.Log(Math.Abs(fFromOriginY)))
        End If

            ' Removes the target shift so the result is in the caller's target coordinates;
            ' fOffset stays 0 when no shift was needed.
            fToY = fToY - fOffset
    End Sub

    ''' <summary>
    ''' Writes origin and size into the caller's tScale through ByRef; these four fields are the
    ''' ones the scalers above read.
    ''' </summary>
    Public Shared Sub SetScale(ByRef tScaleNew As tScale, ByVal fX As Single, ByVal fY As Single _
                                , ByVal fWidth As Single, ByVal fHeight As Single)

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            tScaleNew.fOriginX = fX
            tScaleNew.fOriginY = fY
            tScaleNew.fWidth = fWidth
            tScaleNew.fHeight = fHeight

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Sub

    Public Shared Function RunningInIDE() As Boolean

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            ' Always returns False, so any caller branching on this takes the non-IDE path.
            Return False

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds a bit mask of the Alt, Ctrl and Shift keys held at the moment of the call, read from
    ''' the keyboard state rather than from an event; Ctrl plus Shift returns enuCtrlMask Or
    ''' enuShiftMask, and no key held returns 0.
    ''' </summary>
    Public Shared Function GetModifierKeys() As enuKeyMasks

        Dim sNativeExceptionInfo As String = String.Empty
        Dim nReturn As enuKeyMasks = 0
        Try

            If My.Computer.Keyboard.AltKeyDown Then
                nReturn = enuKeyMasks.enuAltMask
            End If
            If My.Computer.Keyboard.CtrlKeyDown Then
                nReturn = nReturn Or enuKeyMasks.enuCtrlMask
            End If
            If My.Computer.Keyboard.ShiftKeyDown Then
                nReturn = nReturn Or enuKeyMasks.enuShiftMask
            End If

            Return nReturn

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    Public Shared Function GetMouseButton(nEventMouseButtons As MouseButtons) As enuMouseButtons

        Dim sNativeExceptionInfo As String = String.Empty
        Dim nReturn As enuMouseButtons = 0
        Try

            ' Each test is an exact equality, so only a single-button value maps; a combined value
            ' such as Left Or Right equals none of the three and the result stays 0, as does None
            ' or any other button.
            If nEventMouseButtons = MouseButtons.Left Then nReturn = enuMouseButtons.enuLeftButton
            If nEventMouseButtons = MouseButtons.Middle Then nReturn = nReturn Or enuMouseButtons.enuMiddleButton
            If nEventMouseButtons = MouseButtons.Right Then nReturn = nReturn Or enuMouseButtons.enuRightButton

            Return nReturn

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    Public Function AvailableMemory() As Integer

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            ' Integer division of bytes by 1048576 (1024 * 1024) gives whole megabytes with the
            ' fraction dropped; for example 4294967296 bytes gives 4096.
            Return My.Computer.Info.AvailablePhysicalMemory \ 1048576  'in mbytes

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    Public Function ConsumedMemory() As Integer

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            ' WorkingSet is this process's working set in bytes, reduced to whole megabytes the
            ' same way.
            Return My.Application.Info.WorkingSet \ 1048576  'in mbytes

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Reports low memory when less than 200 MB of physical memory is free or the process uses more
    ''' than nMaxAllowed MB, and hands back both measured figures through nAvailable and nConsumed
    ''' whichever way the test goes.
    ''' </summary>
    Public Function RunningLowOnMemory(bForceGC As Boolean, nMaxAllowed As Integer, ByRef nAvailable As Integer, ByRef nConsumed As Integer) As Boolean

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            If bForceGC Then
                ' Collecting and then waiting for pending finalizers lets the measurement follow
                ' the finalizers' cleanup instead of running alongside it.
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
            nAvailable = AvailableMemory()
            nConsumed = ConsumedMemory()
            ' Examples: 150 available returns True whatever the consumption; 1000 available with
            ' 1700 consumed against a limit of 1600 returns True; 1000 and 900 returns False.
            Return nAvailable < 200 OrElse nConsumed > nMaxAllowed

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function
    Public Function RunningLowOnMemory(bForceGC As Boolean, ByRef nAvailable As Integer, ByRef nConsumed As Integer) As Boolean

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            ' Same check with a fixed process limit of 1600 MB.
            Return RunningLowOnMemory(bForceGC, 1600, nAvailable, nConsumed)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the physical address of the first interface whose status is Up, in the order
    ''' GetAllNetworkInterfaces lists them, as hex digits without separators; an empty string when
    ''' no interface is up or the enumeration throws.
    ''' </summary>
    Public Function GetMACAddress() As String

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            Try
                Dim oInterface As Net.NetworkInformation.NetworkInterface
                For Each oInterface In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
                    If oInterface.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up Then
                        Return oInterface.GetPhysicalAddress.ToString
                    End If
                Next
            Catch ex1 As Exception
                ' Failures while enumerating are logged and swallowed so the method still reaches
                ' the empty-string return below.
                LogException(ex1, False)
            End Try

            'nothing found
            Return ""

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    Public Function NeedToCompact(oINI As CIni, sSection As String, sPathDB As String) As Boolean

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            ' Forwards to modDBUtils.NeedToCompact with the same arguments; like the two members
            ' below, it adds only the shared exception handling.
            Return modDBUtils.NeedToCompact(oINI, sSection, sPathDB)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function


    Public Function DBCompact(sPath As String) As Boolean

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            Return modDBUtils.DBCompact(sPath)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Function

    Public Sub UpdateCompactedStatistics(oIni As CIni, sSection As String, sPathDB As String)

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            modDBUtils.UpdateCompactedStatistics(oIni, sSection, sPathDB)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                 "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                                 sNativeExceptionInfo, False)
        End Try
    End Sub

End Class
