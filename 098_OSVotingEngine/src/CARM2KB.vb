' Builds market-state keys from price bars and looks them up in a binary knowledge base of
' historical trade statistics. The constructor reads factor definitions and bucket ranges from an
' INI file and, when a knowledge base file is named, loads its records into a table indexed by
' commodity block and by kind, where a kind is a system, signal and term combination. Callers fill
' an ARM2_PivotPoint with GetPivotPionts and pass it to CalcKey, which turns each factor into a
' value and a one-letter bucket. They then pass that key output to FetchRecord, which returns the
' statistics of the first matching record that meets the lookup thresholds. The factor list and
' its ranges are shared by CalcKey, CalcBucket and FetchRecord, so the key positions used by
' records in the file line up with the INI factor order.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

Friend Class CARM2KB

    ''' <summary>
    ''' Caps anFound in GetPivotPionts. The caller's pivot arrays need index 10 in their second
    ''' dimension, because a push made when the count is 9 writes there.
    ''' </summary>
    Private Const MAXNUM_PIVOTPOINT As Integer = 10
    ''' <summary>
    ''' Fixed number of key slots per knowledge base record. LoadFromFile always reads this many
    ''' chars and this many Int16 act values, whatever the real key length.
    ''' </summary>
    Private Const MAXNUM_ACT_FACTORS As Short = 8
    ''' <summary>
    ''' Number of kinds per commodity block. IndexOfKB gives 71 systems four consecutive slots each,
    ''' so the largest index is 280 + 3 = 283.
    ''' </summary>
    Private Const MAXNUM_KINDS_KB As Integer = 284

    Private Const INI_SECT_ARM2 As String = "ARM2"
    ''' <summary>
    ''' Section used when no knowledge base file is given; the constructor then reads only factor
    ''' names from it, never ranges.
    ''' </summary>
    Private Const INI_SECT_ARM2R3 As String = "ARM2REL3"

    Public Const ARM2SYSTERM As enuTerm = enuTerm.enuTermMedium
    Public Const KBLookupDisabled As Integer = -999

    ''' <summary>
    ''' SeekPivot handles only Forward and Backward; any other value makes it return 0.
    ''' </summary>
    Private Enum enuDirection As Integer
        enuDirectionForward = 0
        enuDirectionBackward = 1
        enuDirectionUndefined = 999
    End Enum

    ''' <summary>
    ''' The numeric values double as the type codes stored in ARM2_PivotPoint.anType: 0 marks a peak
    ''' and 1 a valley.
    ''' </summary>
    Public Enum enuPivotType As Short
        enuPivotTypePeak = 0
        enuPivotTypeValley = 1
    End Enum

    ''' <summary>
    ''' No member has the value 0, so a factor whose type the constructor never sets (a D key with
    ''' an unrecognised second letter) falls to the Case Else of CalcKey and always keys as Z.
    ''' </summary>
    Private Enum enuFactorType As Short
        enuFactorTypeRetracement = 1
        enuFactorTypeTrendAngle = 2
        enuFactorTypeChannel = 3
        enuFactorTypeCycle = 4
        enuFactorTypePrice = 5
        enuFactorTypePeriod = 6
        enuFactorTypeBolWidth = 9
        enuFactorTypeTriangle = 10
        enuFactorTypeMovAvg = 11
        enuFactorTypeDreTracemenOfClose = 12
        enuFactorTypeDailyDataDiff = 13
        enuFactorTypeDailyBarProb = 14
        enuFactorTypeDailyBarPattern = 15
        enuFactorTypeDreTracemenOfHigh = 16
        enuFactorTypeDreTracemenOfLow = 17
        enuFactorTypeDreTracemenOfOpen = 18
        enuFactorTypeDayOfWeek = 19
        enuFactorTypeVolumeRetracement = 21
        enuFactorTypeVolumeDirection = 22
    End Enum

    ''' <summary>
    ''' One INI-defined key factor. The meaning of nPoint depends on the type: it is a pivot slot
    ''' for pivot-based factors and a bar count or offset for the daily ones. Range holds the
    ''' ascending bucket bounds used by CalcBucket and stays Nothing when no knowledge base file was
    ''' given.
    ''' </summary>
    Private Structure KeyFactor
        Dim nPoint As Short
        Dim enuType As enuFactorType
        Dim enuTerm As enuTerm
        Dim sName As String
        Dim Range() As Double
    End Structure

    ''' <summary>
    ''' Thresholds that FetchRecord applies to a matching record. nMinAdvisor is compared with the
    ''' gain hit percentage, nMinHits with the gain hit count, fMinDeviation with gain mean minus
    ''' gain deviation, and fMinRewardRisk with gain mean plus loss mean.
    ''' </summary>
    Public Structure TypeKBLookup
        Public ReadOnly nMinAdvisor As Integer            '33%-60% for KBL
        Public ReadOnly nMinHits As Integer
        Public ReadOnly fMinDeviation As Single
        Public ReadOnly fMinRewardRisk As Single

        Public Sub New(ByVal nMinAdvisor As Integer, ByVal nMinHits As Integer, ByVal fMinDeviation As Single, ByVal fMinRewardRisk As Single)
            Me.nMinAdvisor = nMinAdvisor
            Me.nMinHits = nMinHits
            Me.fMinDeviation = fMinDeviation
            Me.fMinRewardRisk = fMinRewardRisk
        End Sub
    End Structure

    ''' <summary>
    ''' One knowledge base record. Key(i) is the bucket letter required for the factor whose 1-based
    ''' position in the INI key list is nAct(i); the remaining fields are the gain and loss
    ''' statistics returned on a match.
    ''' </summary>
    Public Structure TypeKBUnit
        'Defines a Knowledge Base Record
        Dim Key() As Char
        Dim nAct() As Short
        Dim fGainMean As Single
        Dim nGainHits As Short
        Dim fGainDevs As Single
        Dim fLossMean As Single
        Dim nLossHits As Short
        Dim fLossDevs As Single

        ''' <summary>
        ''' Reads one fixed-size record: eight chars, eight Int16 act values, then the six
        ''' statistics in declaration order. A Chr(0) in the key ends it, and Key and nAct are cut
        ''' to the entries before it. The remaining act values are still read and dropped, so the
        ''' stream stays aligned for the next record. Example: key chars 'A', 'c', Chr(0) and so on
        ''' give a two-element key with nAct(0) and nAct(1) filled. A leading Chr(0) leaves an empty
        ''' key, which FetchRecord never matches. Only exceptions accepted by the native exception
        ''' filter are logged here; all others propagate to the caller.
        ''' </summary>
        Sub LoadFromFile(ByVal oBinaryReader As System.IO.BinaryReader)
            Dim sNativeException As String = String.Empty
            Const METHOD_NAME As String = "LoadFromFile()"
            Try
                ReDim Key(MAXNUM_ACT_FACTORS - 1)
                ReDim nAct(MAXNUM_ACT_FACTORS - 1)
                Key = oBinaryReader.ReadChars(MAXNUM_ACT_FACTORS)
                Dim ndx As Integer = 0
                Do
                    If ndx < Key.GetLength(0) - 1 Then
                        If Key(ndx) = Chr(0) Then
                            ' ReDim Preserve to ndx - 1 keeps exactly ndx entries. After this,
                            ' Key.GetLength(0) - 1 is below ndx, so every later slot goes to the
                            ' discard branch.
                            ReDim Preserve Key(ndx - 1)
                            ReDim Preserve nAct(ndx - 1)
                            oBinaryReader.ReadInt16()
                        Else
                            nAct(ndx) = oBinaryReader.ReadInt16
                        End If
                    Else
                        oBinaryReader.ReadInt16()
                    End If
                    ndx += 1
                Loop Until ndx > 7

                ' Statistics follow the eight act values; the order of these reads is the on-disk
                ' field order.
                fGainMean = oBinaryReader.ReadSingle
                nGainHits = oBinaryReader.ReadInt16
                fGainDevs = oBinaryReader.ReadSingle
                fLossMean = oBinaryReader.ReadSingle
                nLossHits = oBinaryReader.ReadInt16
                fLossDevs = oBinaryReader.ReadSingle

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeException)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
            End Try

        End Sub
    End Structure

    ''' <summary>
    ''' Per-term pivot lists. The first index of anPoint and anType is the term value, slot 0 is the
    ''' current bar, and later slots go back in time with alternating peak (0) and valley (1) codes.
    ''' The arrays must be allocated by the caller before GetPivotPionts runs.
    ''' </summary>
    Public Class ARM2_PivotPoint

        '  Holds the pivot points that were found.
        Public anFound() As Integer                  '  Number of pivot points that where found.
        Public anPoint(,) As Integer                 '  holds the bar number for each of the pivot points found.
        Public anType(,) As Integer                  '  holds the pivot type of each pivot found.

        ''' <summary>
        ''' Fills one term's row from the per-bar tables anPPivots and anVPivots, which give, for
        ''' each bar, the index of an earlier peak and an earlier valley. Slot 0 gets today with
        ''' type 999, and slots 1 and 2 get the nearest peak and valley from SeekPivot, newest
        ''' first. The loop then walks bars backward, appending an alternating pivot whenever the
        ''' table points earlier than the last one stored.
        ''' </summary>
        Public Sub GetPivotPionts(ByVal nToday As Integer, ByVal nEnd As Integer, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByRef anPPivots() As Integer, ByRef anVPivots() As Integer, ByVal enuTerm As enuTerm)
            Dim sNativeException As String = String.Empty
            Const METHOD_NAME As String = "GetPivotPoints()"
            Try
                Dim nNextVPivot As Integer
                Dim nNextPPivot As Integer
                Dim bPushUS As Boolean

                Dim nVPivot As Integer
                Dim nPPivot As Integer

                ' Type 999 is neither peak nor valley, so slot 0 only records the current bar;
                ' GetKeyOfCycle uses its bar number as the start of the current partial cycle.
                anType(enuTerm, 0) = 999
                anPoint(enuTerm, 0) = nToday

                ' The peak search result goes into nVPivot and the valley result into nPPivot. The
                ' comparison below only orders them by bar number, and the type codes written
                ' follow this assignment.
                nVPivot = SeekPivot(enuPivotType.enuPivotTypePeak, enuDirection.enuDirectionBackward, afClose, afHigh, afLow, nToday, nEnd, anPPivots, anVPivots, enuTerm)
                nPPivot = SeekPivot(enuPivotType.enuPivotTypeValley, enuDirection.enuDirectionBackward, afClose, afHigh, afLow, nToday, nEnd, anPPivots, anVPivots, enuTerm)

                ' A zero from either search, or both returning the same bar, leaves anFound for
                ' this term untouched, so pivot-based factors see whatever count it held before.
                If nVPivot = 0 Or nPPivot = 0 Or nVPivot = nPPivot Then
                    Exit Sub
                End If

                ' The later bar becomes slot 1. Example: a peak at bar 95 and a valley at bar 88
                ' store type 0 at 95 in slot 1 and type 1 at 88 in slot 2.
                If nVPivot > nPPivot Then
                    anType(enuTerm, 1) = 0
                    anPoint(enuTerm, 1) = nVPivot
                    anType(enuTerm, 2) = 1
                    anPoint(enuTerm, 2) = nPPivot
                Else
                    anType(enuTerm, 1) = 1
                    anPoint(enuTerm, 1) = nPPivot
                    anType(enuTerm, 2) = 0
                    anPoint(enuTerm, 2) = nVPivot
                End If
                anFound(enuTerm) = 2

                ' Reuses the ByVal nToday as the loop counter, leaving the caller's value
                ' unaffected. Each bar adds at most one pivot, and only one whose bar number is
                ' below the last stored one, so the list stays strictly decreasing and
                ' alternating.
                For nToday = nToday To 0 Step -1
                    nNextPPivot = anPPivots(nToday)
                    nNextVPivot = anVPivots(nToday)
                    bPushUS = False

                    ' Stops at the cap or when either table holds a negative entry for this bar.
                    If anFound(enuTerm) >= MAXNUM_PIVOTPOINT OrElse (nNextPPivot < 0 Or nNextVPivot < 0) Then
                        Exit For
                    End If

                    If (anType(enuTerm, anFound(enuTerm)) = 0 AndAlso nNextVPivot < anPoint(enuTerm, anFound(enuTerm))) Then
                        anFound(enuTerm) += 1
                        anType(enuTerm, anFound(enuTerm)) = 1
                        anPoint(enuTerm, anFound(enuTerm)) = nNextVPivot
                        bPushUS = True
                    End If

                    ' bPushUS stops a valley and a peak from both being added on the same bar.
                    ' After a valley push the last type is 1, so without it this test could pass
                    ' at once.
                    If (Not bPushUS AndAlso anType(enuTerm, anFound(enuTerm)) = 1 AndAlso nNextPPivot < anPoint(enuTerm, anFound(enuTerm))) Then
                        anFound(enuTerm) += 1
                        anType(enuTerm, anFound(enuTerm)) = 0
                        anPoint(enuTerm, anFound(enuTerm)) = nNextPPivot
                    End If

                Next nToday

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeException)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
            End Try

        End Sub

        ''' <summary>
        ''' Returns a pivot bar index, or 0 when none is found. Forward search returns the first
        ''' table entry after nStart that falls in the range nStart exclusive to nEnd inclusive.
        ''' Backward search starts from the table's peak and valley for nStart, and may replace the
        ''' older of the two kinds with a more extreme bar found between the newer pivot and nStart.
        ''' </summary>
        Private Function SeekPivot(ByVal PivoType As enuPivotType, ByVal enuDir As enuDirection, ByVal afClose() As Single, ByVal afhigh() As Single, ByVal afLow() As Single, ByVal nStart As Integer, ByVal nEnd As Integer, ByVal anPPivots() As Integer, ByVal anVPivots() As Integer, ByVal EnuTerm As enuTerm) As Integer
            Dim i As Integer
            Dim nPivot As Integer
            Dim nPPivot0 As Integer
            Dim nVPivot0 As Integer
            Dim nTempPercent As Integer
            Dim nPercent As Integer

            ' Only term values 0 to 2 are accepted as pivot rows; anything else returns 0, which
            ' makes GetPivotPionts exit early.
            If (CInt(EnuTerm) < 0 Or CInt(EnuTerm) > 2) Then
                SeekPivot = 0

            ElseIf enuDir = enuDirection.enuDirectionForward Then    '  Going forward.
                If PivoType = enuPivotType.enuPivotTypePeak Then     '  Looking for peak.
                    nPPivot0 = nStart + 1
                ElseIf PivoType = enuPivotType.enuPivotTypeValley Then    '   Looking for valley.
                    nVPivot0 = nStart + 1
                End If
                For i = nStart + 1 To nEnd
                    If PivoType = enuPivotType.enuPivotTypePeak Then
                        nPivot = anPPivots(i)
                    Else
                        nPivot = anVPivots(i)
                    End If
                    If nPivot > nStart And nPivot <= nEnd Then
                        SeekPivot = nPivot
                        Exit Function
                    End If
                Next i
                SeekPivot = 0

            ElseIf enuDir = enuDirection.enuDirectionBackward Then       '  Going backward.
                nPPivot0 = anPPivots(nStart)
                nVPivot0 = anVPivots(nStart)
                ' A table entry of 0 or less means no earlier pivot is known for this bar, so
                ' backward search gives up.
                If nPPivot0 <= 0 Or nVPivot0 <= 0 Then
                    SeekPivot = 0
                    Exit Function
                End If


                ' Minimum percent move for replacing the table pivot: 8, 5 or 3 depending on the
                ' term. The threshold then ratchets up as better bars are found, so the search
                ' ends on the largest move.
                Select Case EnuTerm
                    Case enuTerm.enuTermLong
                        nPercent = 8
                    Case enuTerm.enuTermMedium
                        nPercent = 5
                    Case enuTerm.enuTermShort
                        nPercent = 3
                End Select

                ' When the peak is newer, it is the newest pivot and is returned unchanged if a
                ' peak was requested.
                If nPPivot0 > nVPivot0 Then
                    If (PivoType = enuPivotType.enuPivotTypePeak) Then             '  Looking for peaks.
                        SeekPivot = nPPivot0
                    Else
                        ' Scans the bars between the newest peak and today, newest first, for the
                        ' deepest low relative to today's close. nTempPercent is an Integer, so
                        ' the percentage is rounded before comparing, and with >= an older bar
                        ' wins a tie. Example, medium term: with a close of 100, a low of 94 gives
                        ' 6 and replaces the table valley, and a bar further back with a low of 93
                        ' gives 7 and replaces it again. A zero close skips every bar and returns
                        ' the table valley.
                        For i = nStart - 1 To nPPivot0 + 1 Step -1
                            If (afClose(nStart) <> 0) Then
                                nTempPercent = 100 * (afClose(nStart) - afLow(i)) / afClose(nStart)
                                If (nTempPercent >= nPercent) Then
                                    nVPivot0 = i
                                    nPercent = nTempPercent
                                End If
                            End If
                        Next i
                        SeekPivot = nVPivot0
                    End If

                Else
                    If (PivoType = enuPivotType.enuPivotTypeValley) Then           '  Looking for valleys.
                        SeekPivot = nVPivot0
                    Else
                        ' Mirror of the valley scan: looks for the highest high above today's
                        ' close between the newest valley and today.
                        For i = nStart - 1 To nVPivot0 + 1 Step -1
                            If (afClose(nStart) <> 0) Then
                                nTempPercent = 100.0 * (afhigh(i) - afClose(nStart)) / afClose(nStart)
                                If (nTempPercent >= nPercent) Then
                                    nPPivot0 = i
                                    nPercent = nTempPercent
                                End If
                            End If
                        Next i
                        SeekPivot = nPPivot0
                    End If
                End If
            Else
                SeekPivot = 0

            End If


        End Function

    End Class

    ''' <summary>
    ''' Output of CalcKey, with one element per INI factor in factor order. FetchRecord matches
    ''' records against KeyString and prints KeyValue in its info text.
    ''' </summary>
    Public Class ARM2_CalcKeyOutput

        '  A key made up of elements.  Each element maps to a range defined in the INI file.
        Public KeyString() As Char
        '  Each elements numeric value.
        Public KeyValue() As Double

    End Class

    ''' <summary>
    ''' Result of FetchRecord. The statistics stay zero when nothing qualifies, and skbInfo is only
    ''' set on a match.
    ''' </summary>
    Public Class ARM2_KBOutput

        Public fGMean As Single
        Public nGHits As Short
        Public fGDevs As Single
        Public fLMean As Single
        Public nLHits As Short
        Public fLDevs As Single
        Public skbInfo As String

    End Class

    ''' <summary>
    ''' Knowledge base records indexed by commodity block and by kind from IndexOfKB. Each cell is
    ''' Nothing unless the INI status section gave that kind a record count.
    ''' </summary>
    Private matKBUnit(,)() As TypeKBUnit
    ''' <summary>
    ''' Factor definitions in INI key order; element i is the factor that record act value i + 1
    ''' refers to.
    ''' </summary>
    Private maoFactor() As KeyFactor

    ''' <summary>
    ''' Reads KEY1, KEY2 and so on from the chosen section until a key is missing, classifying each
    ''' name. Only when a knowledge base file is given does it then read RANGE1 onward for every
    ''' factor and load the file. An empty INI file name throws before anything is read.
    ''' </summary>
    Public Sub New(ByVal sIniFile As String, ByVal sKBFile As String)

        Const METHOD_NAME As String = "New()"

        ' With no knowledge base file, the REL3 section is used and ranges are never loaded, so
        ' CalcBucket returns a space for every factor.
        Dim sFactorSection As String = IIf(sKBFile = String.Empty, INI_SECT_ARM2R3, INI_SECT_ARM2)
        Dim nFactor As Integer
        Dim nColNdx, nIterat As Integer
        Dim sKey As String
        Dim sValue As String

        If sIniFile = "" Then Throw New System.Exception("A ini file was not specified.")

        ReDim maoFactor(-1)
        sKey = "KEY1"
        sValue = CIni.LoadStringFromIni(sIniFile, sFactorSection, sKey, "")
        nFactor = 1

        Do Until sValue = ""

            ReDim Preserve maoFactor(maoFactor.GetLength(0))
            maoFactor(nFactor - 1).sName = sValue
            ' The exact names PRC and PERIOD, and any name containing DATE, take precedence over
            ' the first-letter rules; their term stays at the structure default.
            If sValue = "PRC" Then
                maoFactor(nFactor - 1).enuType = enuFactorType.enuFactorTypePrice
            ElseIf sValue = "PERIOD" Then
                maoFactor(nFactor - 1).enuType = enuFactorType.enuFactorTypePeriod

            ElseIf (InStr(sValue, "DATE") <> 0) Then
                maoFactor(nFactor - 1).enuType = enuFactorType.enuFactorTypeDayOfWeek
            Else
                ' A first letter of S, M or L sets the term and hands the rest of the name to
                ' SetupTermType. D selects a daily bar factor by its second letter, with the third
                ' character as a digit count; for example, DC3 gives a close retracement with
                ' nPoint 3. Any other first letter throws.
                Select Case sValue(0)
                    Case "S"
                        maoFactor(nFactor - 1).enuTerm = enuTerm.enuTermShort
                        If Not SetupTermType(maoFactor(nFactor - 1), sIniFile, sValue) Then Exit Sub
                    Case "M"
                        maoFactor(nFactor - 1).enuTerm = enuTerm.enuTermMedium
                        If Not SetupTermType(maoFactor(nFactor - 1), sIniFile, sValue) Then Exit Sub
                    Case "L"
                        maoFactor(nFactor - 1).enuTerm = enuTerm.enuTermLong
                        If Not SetupTermType(maoFactor(nFactor - 1), sIniFile, sValue) Then Exit Sub
                    Case "D"
                        Select Case sValue(1)
                            Case "C"
                                maoFactor(nFactor - 1).enuType = enuFactorType.enuFactorTypeDreTracemenOfClose
                            Case "D"
                                maoFactor(nFactor - 1).enuType = enuFactorType.enuFactorTypeDailyDataDiff
                            Case "P"
                                maoFactor(nFactor - 1).enuType = enuFactorType.enuFactorTypeDailyBarProb
                            Case "T"
                                maoFactor(nFactor - 1).enuType = enuFactorType.enuFactorTypeDailyBarPattern
                            Case "H"
                                maoFactor(nFactor - 1).enuType = enuFactorType.enuFactorTypeDreTracemenOfHigh
                            Case "L"
                                maoFactor(nFactor - 1).enuType = enuFactorType.enuFactorTypeDreTracemenOfLow
                            Case "O"
                                maoFactor(nFactor - 1).enuType = enuFactorType.enuFactorTypeDreTracemenOfOpen
                        End Select
                        ' Asc minus 48 turns a digit character into its value; a non-digit third
                        ' character gives a value outside 0 to 9 without raising an error.
                        maoFactor(nFactor - 1).nPoint = Asc(sValue(2)) - 48
                    Case Else
                        Throw New System.Exception("Bad term value in key value '" & sValue & "' for key " & nFactor & " in " & sIniFile)
                End Select
            End If

            nFactor = (nFactor + 1)
            sKey = "KEY" & nFactor
            sValue = CIni.LoadStringFromIni(sIniFile, sFactorSection, sKey, "")

        Loop

        If sKBFile <> "" Then
            For nColNdx = 0 To maoFactor.GetLength(0) - 1
                sKey = "RANGE" & nColNdx + 1
                '  Format is +050.00 (xx.xx) for overlay, ine style for the rest.
                sValue = CIni.LoadStringFromIni(sIniFile, sFactorSection, sKey, "")
                ' Bounds are separated by space, comma, space, and the last character of the line
                ' is cut from the final bound before conversion. Example: "-10 , 0 , 10 , 20"
                ' followed by one terminating character gives the bounds -10, 0, 10 and 20.
                Dim sRangeArray() As String = Split(sValue, " , ")
                sRangeArray(sRangeArray.GetLength(0) - 1) = Mid(sRangeArray(sRangeArray.GetLength(0) - 1), 1, Len(sRangeArray(sRangeArray.GetLength(0) - 1)) - 1)
                ReDim maoFactor(nColNdx).Range(sRangeArray.GetLength(0) - 1)
                For nIterat = 0 To sRangeArray.GetLength(0) - 1
                    maoFactor(nColNdx).Range(nIterat) = ConvertStringToDouble(sRangeArray(nIterat))
                    If nIterat > 0 Then
                        ' Bounds must be strictly increasing, and equal neighbours also throw.
                        ' CalcBucket's + and - checks treat the first and last bounds as the
                        ' minimum and maximum.
                        If (maoFactor(nColNdx).Range(nIterat) <= maoFactor(nColNdx).Range(nIterat - 1)) Then
                            Throw New System.Exception("Ranges not in ascending order: " & sValue)
                        End If
                    End If
                Next nIterat
            Next nColNdx

            ' The file is loaded only after every factor's ranges have passed the ordering check.
            If Not LoadKBToMemory(sIniFile, sKBFile) Then Throw New System.Exception("Unable to load knowledgebase.")
        End If

    End Sub

    ''' <summary>
    ''' Sets the type and pivot slot from the second and third characters of an S, M or L key. The
    ''' digit is offset so that nPoint is the oldest (highest) slot the factor reads. Retracement
    ''' adds 1, so MR1 gives 2 and uses slots 0 to 2, with slot 0 being the current bar. Trend angle
    ''' and channel add 2, so MA1 gives 3 and uses slots 1 to 3. Cycle keeps the digit as the cycle
    ''' count. Any other letter throws; otherwise the result is True.
    ''' </summary>
    Private Function SetupTermType(ByRef oFactor As KeyFactor, ByVal sIniFile As String, ByVal sParm As String) As Boolean

        Const METHOD_NAME As String = "SetupTermType()"

        Select Case sParm.Chars(1)
            Case "R"
                oFactor.enuType = enuFactorType.enuFactorTypeRetracement
                oFactor.nPoint = Asc(sParm.Chars(2)) - 48 + 1
            Case "A"
                oFactor.enuType = enuFactorType.enuFactorTypeTrendAngle
                oFactor.nPoint = Asc(sParm.Chars(2)) - 48 + 2
            Case "C"
                oFactor.enuType = enuFactorType.enuFactorTypeCycle
                oFactor.nPoint = Asc(sParm.Chars(2)) - 48
            Case "W"
                oFactor.enuType = enuFactorType.enuFactorTypeChannel
                oFactor.nPoint = Asc(sParm.Chars(2)) - 48 + 2
            Case Else
                Throw New System.Exception("Bad key type in key value '" & sParm & "' for key " & oFactor.sName & " in " & sIniFile)
        End Select

        SetupTermType = True


    End Function

    ''' <summary>
    ''' Sizes the table from the INI, then fills it by reading the binary file sequentially. The
    ''' file therefore has to hold exactly the records that the INI counts announce, in block, kind
    ''' and record order; kinds with no count take no bytes.
    ''' </summary>
    Private Function LoadKBToMemory(ByVal sIniFile As String, ByVal sKBName As String) As Boolean

        Dim sSection As String
        Dim sKey As String
        Dim sValue As String

        Dim nBlk, nIndex1 As Integer
        Dim nKeyStatus As Short
        Dim nCmdtys As Short
        Dim nCmdtyIterat As Integer

        Dim fs As System.IO.FileStream
        Dim br As System.IO.BinaryReader
        Dim col As System.Collections.SortedList

        ' File names containing stock or funds, in any case, get a single block. Otherwise there
        ' is one block per consecutive COMMODITY_n key starting at 0, so a gap ends the count, and
        ' no keys at all gives zero blocks with nothing read.
        If (InStr(System.IO.Path.GetFileName(sKBName).ToLower, "stock") <> 0) Or (InStr(System.IO.Path.GetFileName(sKBName).ToLower, "funds") <> 0) Then    '  Works for all stock knowledge bases.
            nCmdtys = 1                                                            '  StoKBL.ran contains 615 units
        Else
            nCmdtys = 0
            sSection = "CANNED SETTINGS"
            sKey = "COMMODITY_" & nCmdtys
            sValue = CIni.LoadStringFromIni(sIniFile, sSection, sKey, "")
            Do Until sValue = ""
                nCmdtys = nCmdtys + (1)
                sKey = "COMMODITY_" & nCmdtys
                sValue = CIni.LoadStringFromIni(sIniFile, sSection, sKey, "")
            Loop
        End If

        ReDim matKBUnit(nCmdtys - 1, MAXNUM_KINDS_KB - 1)    '  KB unit is 284

        For nBlk = 0 To matKBUnit.GetLength(0) - 1
            sSection = "KBSTATUS COMMODITY " & nBlk
            ' Each entry in the block's status section gives a kind and its record count. The key
            ' text from its fifth character onward is the 1-based kind number, and the value is
            ' the count. Example: a key whose tail is 12 with value 30 makes kind 11 hold 30
            ' records.
            col = CIni.LoadSectionFromIni(sIniFile, sSection, "0")
            For nCmdtyIterat = 0 To col.Count - 1
                sValue = CStr(col.GetKey(nCmdtyIterat))
                sValue = (CDbl(Mid(sValue, 5)) - 1)
                ' A count of 0 gives an empty array rather than Nothing, so that kind reads no
                ' bytes but FetchRecord still scans it and finds nothing.
                ReDim matKBUnit(nBlk, CInt(sValue))(CShort(col.GetByIndex(nCmdtyIterat)) - 1)
            Next nCmdtyIterat
        Next nBlk

        fs = New System.IO.FileStream(sKBName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        br = New System.IO.BinaryReader(fs)

        For nBlk = 0 To matKBUnit.GetLength(0) - 1
            ' Reading follows kind index order, not the order of the status entries.
            For nKeyStatus = 0 To matKBUnit.GetLength(1) - 1
                If Not matKBUnit(nBlk, nKeyStatus) Is Nothing Then
                    nIndex1 = 0
                    For nIndex1 = 0 To matKBUnit(nBlk, nKeyStatus).GetLength(0) - 1
                        matKBUnit(nBlk, nKeyStatus)(nIndex1).LoadFromFile(br)
                    Next nIndex1
                End If
            Next nKeyStatus
        Next nBlk

        fs.Close()

        Return True

    End Function

    ''' <summary>
    ''' Maps the system, parameters, signal and term to a kind, then scans that kind's records for
    ''' the commodity block in file order. It returns the first record whose key matches and whose
    ''' statistics pass tKBSettings. It returns Nothing when oKeyInfo is Nothing or the kind has no
    ''' records, and a zeroed output without info text when the kind index is out of range or no
    ''' record qualifies. nStep tracks progress for the log line written before an exception is
    ''' rethrown.
    ''' </summary>
    Public Function FetchRecord(ByVal sSystem As String, ByVal afResParm() As Single, ByVal Signal As Char, ByVal nModelTerm As enuTerm, ByVal nCmdtyIndx As Integer, ByVal tKBSettings As TypeKBLookup, ByVal oKeyInfo As ARM2_CalcKeyOutput) As ARM2_KBOutput

        Const METHOD_NAME As String = "FetchRecord()"

        Dim nStep As Integer
        Dim nEntry As Integer
        Dim nLen As Integer

        Dim nKBIndex As Integer                        '  Which part of the KB to search.
        Dim tKBOutput As New ARM2_KBOutput
        Dim nKeyNdx As Integer                         '  current index.
        Dim nKeyMatch As Boolean                       '  Flag to signal match.
        Dim bIsStatsOk As Boolean                      '  Is the statistic good enough.
        Dim sTemp As String                            '  Temporary String.
        Dim sTerm As Char
        Dim nKeys As Integer

        Try
            nStep = 1
            If oKeyInfo Is Nothing Then
                Return Nothing
            End If

            tKBOutput.fGMean = 0
            tKBOutput.nGHits = 0
            tKBOutput.fGDevs = 0
            tKBOutput.fLMean = 0
            tKBOutput.nLHits = 0
            tKBOutput.fLDevs = 0

            ' sSystem is ByVal here but passed ByRef below, so a parameter-specific name such as
            ' STO-P9 replaces the base name, both for the index and for the info text.
            FindSystemNameByParm(sSystem, afResParm)

            nStep = 5
            nKBIndex = IndexOfKB(sSystem, Signal, nModelTerm)
            nStep = 6
            If nKBIndex < 0 Or nKBIndex >= MAXNUM_KINDS_KB Then
                Return tKBOutput
            End If
            nStep = 7
            ' nCmdtyIndx has to be a valid block index; an out-of-range value throws and is logged
            ' with step 7.
            If matKBUnit(nCmdtyIndx, nKBIndex) Is Nothing Then Return Nothing

            nStep = 8
            For nEntry = 0 To matKBUnit(nCmdtyIndx, nKBIndex).GetLength(0) - 1
                nStep = 9
                nLen = matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).Key.GetLength(0)

                nStep = 10
                If (nLen = 0) Then
                    nKeyMatch = False
                Else
                    nKeyMatch = True
                End If

                ' Each key character is compared with the current key at the factor named by its
                ' 1-based act value. Example: Key 'B', 'a' with nAct 3, 1 matches when
                ' KeyString(2) is B and KeyString(0) is a. An act value of 0 ends the test as a
                ' mismatch.
                For nKeys = 0 To nLen - 1
                    If matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nAct(nKeys) = 0 Then nKeyMatch = False : Exit For
                    If matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).Key(nKeys) <> oKeyInfo.KeyString(matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nAct(nKeys) - 1) Then nKeyMatch = False : Exit For
                Next nKeys

                If nKeyMatch Then  '   A match was found. Test the signal.

                    nStep = 2
                    ' A matched record that fails a threshold is skipped and the scan continues,
                    ' so a later record can still be returned.
                    bIsStatsOk = True
                    If matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nGainHits = 0 And matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nLossHits = 0 Then bIsStatsOk = False
                    If (matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).fGainMean - matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).fGainDevs < tKBSettings.fMinDeviation) Then bIsStatsOk = False
                    If (matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).fGainMean + matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).fLossMean < tKBSettings.fMinRewardRisk) Then bIsStatsOk = False
                    If (matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nGainHits < tKBSettings.nMinHits) Then bIsStatsOk = False
                    If bIsStatsOk Then     '  count is high enough to be of sigificance.
                        nStep = 3
                        ' Win rate as a percentage of all hits. Example: 30 gain hits and 20 loss
                        ' hits give 60, which passes an nMinAdvisor of 50. The earlier test rules
                        ' out both counts being zero.
                        If 100.0F * matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nGainHits / CShort(matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nGainHits + matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nLossHits) < tKBSettings.nMinAdvisor Then bIsStatsOk = False
                        If bIsStatsOk Then

                            nStep = 4
                            ' The term letter is used only in the info text; terms other than
                            ' long, medium and short print as M.
                            Select Case nModelTerm
                                Case enuTerm.enuTermLong
                                    sTerm = "L"c
                                Case enuTerm.enuTermMedium
                                    sTerm = "M"c
                                Case enuTerm.enuTermShort
                                    sTerm = "S"c
                                Case Else
                                    sTerm = "M"c
                            End Select

                            tKBOutput.skbInfo = "System:" & sSystem & ", Signal:" & Signal & ", Term:" & sTerm & vbNewLine & "Key:" & New String(matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).Key) & vbNewLine & "FactorValues: "

                            ' Lists each keyed factor as name=value(letter), using the same act
                            ' index as the match test.
                            For nKeyNdx = 0 To nLen - 1
                                sTemp = maoFactor(matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nAct(nKeyNdx) - 1).sName & "=" & Format(oKeyInfo.KeyValue(matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nAct(nKeyNdx) - 1), "0.00") & "(" & matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).Key(nKeyNdx) & ")"
                                tKBOutput.skbInfo = tKBOutput.skbInfo & sTemp
                                If nKeyNdx <> nLen - 1 Then tKBOutput.skbInfo = tKBOutput.skbInfo & ", "
                            Next nKeyNdx

                            tKBOutput.skbInfo = tKBOutput.skbInfo & vbNewLine & "Knowledge Base Statistics:" & vbNewLine
                            tKBOutput.fGMean = matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).fGainMean
                            tKBOutput.nGHits = matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nGainHits
                            tKBOutput.fGDevs = matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).fGainDevs
                            tKBOutput.fLMean = matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).fLossMean
                            tKBOutput.nLHits = matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).nLossHits
                            tKBOutput.fLDevs = matKBUnit(nCmdtyIndx, nKBIndex)(nEntry).fLossDevs

                            sTemp = "Gmean=" & Format(tKBOutput.fGMean, "0.00") & ", GHits=" & Format(tKBOutput.nGHits, "0.00") & ", Gdevs=" & Format(tKBOutput.fGDevs, "0.00") & vbNewLine & "Lmean=" & Format(tKBOutput.fLMean, "0.00") & ", Lhits=" & Format(tKBOutput.nLHits, "0") & ", Ldevs=" & Format(tKBOutput.fLDevs, "0.00")
                            tKBOutput.skbInfo = tKBOutput.skbInfo & sTemp

                            ' The first qualifying record wins.
                            Exit For

                        End If
                    End If
                End If

            Next nEntry

            Return tKBOutput

        Catch ex As Exception
            ' The step number shows how far the lookup got before the failure.
            modOTError.Log("Fetch Record: " & nStep)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Replaces a base system name with a parameter-specific variant when the first parameter, and
    ''' for MV2-C also the second, equals one of the listed values. Other values leave the name
    ''' unchanged, so the base kind is used. Comparisons are exact Single equality, so 0.3F matches
    ''' only that exact representation. Example: STO-P with afResParm(0) = 9 becomes STO-P9.
    ''' </summary>
    Private Sub FindSystemNameByParm(ByRef sSystem As String, ByVal afResParm() As Single)

        If sSystem = "STO-P" Then
            If afResParm(0) = 13 Then
                sSystem = "STO-P13"
                Exit Sub
            ElseIf afResParm(0) = 9 Then
                sSystem = "STO-P9"
                Exit Sub
            ElseIf afResParm(0) = 17 Then
                sSystem = "STO-P17"
                Exit Sub
            End If
        End If
        If sSystem = "GAP-B" Then
            If afResParm(1) = 0.3F Then
                sSystem = "GAP-B03"
                Exit Sub
            ElseIf afResParm(1) = 0.1F Then
                sSystem = "GAP-B01"
                Exit Sub
            End If
        End If
        If sSystem = "KBA-C" Then
            If afResParm(0) = 17 Then
                sSystem = "KBA-C17"
                Exit Sub
            ElseIf afResParm(0) = 13 Then
                sSystem = "KBA-C13"
                Exit Sub
            End If
        End If
        If sSystem = "ROC-X" Then
            If afResParm(0) = 13 Then
                sSystem = "ROC-X13"
                Exit Sub
            ElseIf afResParm(0) = 9 Then
                sSystem = "ROC-X9"
                Exit Sub
            End If
        End If
        If sSystem = "MV2-C" Then
            If afResParm(0) = 10 And afResParm(1) = 40 Then
                sSystem = "MV2-C10"
                Exit Sub
            ElseIf afResParm(0) = 21 And afResParm(1) = 55 Then
                sSystem = "MV2-C21"
                Exit Sub
            End If
        End If

    End Sub


    ''' <summary>
    ''' Gives the offset of a signal and term pair within a system's four kinds: L long 0, L medium
    ''' 1, S long 2, S medium 3. Anything else, including the short term, gives -1.
    ''' </summary>
    Private Function nRetVal(ByVal Signal As Char, ByVal enuTerm As enuTerm) As Integer

        If (Signal = "L"c And enuTerm = enuTerm.enuTermLong) Then
            nRetVal = 0
        ElseIf (Signal = "L"c And enuTerm = enuTerm.enuTermMedium) Then
            nRetVal = 1
        ElseIf (Signal = "S"c And enuTerm = enuTerm.enuTermLong) Then
            nRetVal = 2
        ElseIf (Signal = "S"c And enuTerm = enuTerm.enuTermMedium) Then
            nRetVal = 3
        Else
            nRetVal = -1
        End If

    End Function

    ''' <summary>
    ''' Each system name owns four consecutive kinds, starting at a multiple of 4, and the nRetVal
    ''' offset is added to that base. Example: RSI-C with signal S and medium term gives 160 + 3 =
    ''' 163. Unknown names and unsupported signal and term pairs give -1, and FetchRecord then
    ''' returns a zeroed output.
    ''' </summary>
    Private Function IndexOfKB(ByVal sSystem As String, ByVal Signal As Char, ByVal enuTerm As enuTerm) As Integer

        If nRetVal(Signal, enuTerm) < 0 Then
            IndexOfKB = -1
            Exit Function
        End If

        If sSystem = "ADX-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm)
        ElseIf sSystem = "BND-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 4
        ElseIf sSystem = "BOL-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 8
        ElseIf sSystem = "BOL-T" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 12
        ElseIf sSystem = "CCI-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 16
        ElseIf sSystem = "CCI-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 20
        ElseIf sSystem = "CCI-FP" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 24
        ElseIf sSystem = "CCI-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 28
        ElseIf sSystem = "CHA-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 32
        ElseIf sSystem = "CHA-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 36
        ElseIf sSystem = "CN-BH" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 40
        ElseIf sSystem = "CN-CA" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 44
        ElseIf sSystem = "CN-DS" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 48
        ElseIf sSystem = "CN-EL" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 52
        ElseIf sSystem = "CN-HAM" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 56
        ElseIf sSystem = "CN-HMR" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 60
        ElseIf sSystem = "CN-IHM" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 64
        ElseIf sSystem = "CN-MES" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 68
        ElseIf sSystem = "CN-PL" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 72
        ElseIf sSystem = "DMI-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 76
        ElseIf sSystem = "GAP-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 80
        ElseIf sSystem = "GAP-B01" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 84
        ElseIf sSystem = "GAP-B03" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 88
        ElseIf sSystem = "KBA-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 92
        ElseIf sSystem = "KBA-C13" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 96
        ElseIf sSystem = "KBA-C17" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 100
        ElseIf sSystem = "MAC-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 104
        ElseIf sSystem = "MAC-M" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 108
        ElseIf sSystem = "MFR-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 112
        ElseIf sSystem = "MFR-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 116
        ElseIf sSystem = "MFR-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 120
        ElseIf sSystem = "MOM-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 124
        ElseIf sSystem = "MV2-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 128
        ElseIf sSystem = "MV2-C10" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 132
        ElseIf sSystem = "MV2-C21" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 136
        ElseIf sSystem = "ROC-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 140
        ElseIf sSystem = "ROC-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 144
        ElseIf sSystem = "ROC-X" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 148
        ElseIf sSystem = "ROC-X9" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 152
        ElseIf sSystem = "ROC-X13" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 156
        ElseIf sSystem = "RSI-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 160
        ElseIf sSystem = "RSI-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 164
        ElseIf sSystem = "RSI-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 168
        ElseIf sSystem = "RWI-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 172
        ElseIf sSystem = "SAR-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 176
        ElseIf sSystem = "STO-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 180
        ElseIf sSystem = "STO-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 184
        ElseIf sSystem = "STO-M" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 188
        ElseIf sSystem = "STO-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 192
        ElseIf sSystem = "STO-P9" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 196
        ElseIf sSystem = "STO-P13" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 200
        ElseIf sSystem = "STO-P17" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 204
        ElseIf sSystem = "TLN-BL" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 208
        ElseIf sSystem = "TLN-BM" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 212
        ElseIf sSystem = "TLN-BS" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 216
        ElseIf sSystem = "TLN-RL" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 220
        ElseIf sSystem = "TLN-RM" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 224
        ElseIf sSystem = "TLN-RS" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 228
        ElseIf sSystem = "TRU" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 232
        ElseIf sSystem = "TRX-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 236
        ElseIf sSystem = "TXM-FP" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 240
        ElseIf sSystem = "TXM-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 244
        ElseIf sSystem = "VAP-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 248
        ElseIf sSystem = "VAP-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 252
        ElseIf sSystem = "VAP-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 256
        ElseIf sSystem = "VOL-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 260
        ElseIf sSystem = "VOL-T" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 264
        ElseIf sSystem = "VTY-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 268
        ElseIf sSystem = "WLR-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 272
        ElseIf sSystem = "WLR-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 276
        ElseIf sSystem = "WLR-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 280
        Else
            '    Problem - use default.
            IndexOfKB = -1
        End If

    End Function

    ''' <summary>
    ''' Maps a commodity symbol to a number from 1 to 19; an unlisted symbol falls out of the Select
    ''' and returns the Short default of 0.
    ''' </summary>
    Public Shared Function GetCommodityIndex(ByVal sCommodity As String) As Short

        Select Case sCommodity
            Case "CC" : Return 1
            Case "KC" : Return 2
            Case "CT" : Return 3
            Case "JY" : Return 4
            Case "PB" : Return 5
            Case "BO" : Return 6
            Case "W" : Return 7
            Case "SP" : Return 8
            Case "SM" : Return 9
            Case "DX" : Return 10
            Case "MB" : Return 11
            Case "CD" : Return 12
            Case "GC" : Return 13
            Case "LC" : Return 14
            Case "LB" : Return 15
            Case "JO" : Return 16
            Case "PA" : Return 17
            Case "PL" : Return 18
            Case "SI" : Return 19
        End Select

    End Function

    ''' <summary>
    ''' Computes one value and one bucket character per factor, in factor order, for bar nToday.
    ''' Factors that lack enough history, enough pivots or a non-zero divisor get the value 0 and
    ''' the letter Z, which a record key can match like any other letter. Pivot-based factors read
    ''' oPivotPoint, so its rows for the terms in use must already be filled.
    ''' </summary>
    Public Function CalcKey(ByVal nToday As Integer, ByVal dToday As Date, ByVal fPeriodVal As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single, ByVal oPivotPoint As ARM2_PivotPoint) As ARM2_CalcKeyOutput

        Const METHOD_NAME As String = "CalcKey()"
        Dim nTodayMinusNPoint As Integer
        Dim nTodayMinusNPointMinus1 As Integer
        Dim nTodayMinusNPointMinus1Index, nFactorIndex, nPointIndex As Integer
        Dim bUnseletableVal As Boolean
        Dim nBitResult As Integer
        Dim fDiff As Single
        Dim oCalcKeyOutput As New ARM2_CalcKeyOutput

        ' Both arrays are sized to the factor count, so key positions line up with maoFactor and
        ' with the act values in the records.
        ReDim oCalcKeyOutput.KeyValue(maoFactor.GetLength(0) - 1)
        ReDim oCalcKeyOutput.KeyString(maoFactor.GetLength(0) - 1)

        For nFactorIndex = 0 To maoFactor.GetLength(0) - 1
            oCalcKeyOutput.KeyValue(nFactorIndex) = 0
            Select Case maoFactor(nFactorIndex).enuType
                Case enuFactorType.enuFactorTypePrice
                    oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, afClose(nToday))
                    oCalcKeyOutput.KeyValue(nFactorIndex) = afClose(nToday)
                Case enuFactorType.enuFactorTypePeriod
                    If fPeriodVal = 0 Then
                        oCalcKeyOutput.KeyString(nFactorIndex) = "Z"
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 0
                    Else
                        oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, fPeriodVal)
                        oCalcKeyOutput.KeyValue(nFactorIndex) = fPeriodVal
                    End If
                Case enuFactorType.enuFactorTypeRetracement
                    Call GetKeyOfRetracement(nFactorIndex, oCalcKeyOutput.KeyString, oCalcKeyOutput.KeyValue, afHigh, afLow, afClose, maoFactor(nFactorIndex).enuTerm, oPivotPoint, maoFactor(nFactorIndex).nPoint)
                Case enuFactorType.enuFactorTypeCycle
                    ' Passes nPoint * 2 + 2 as the number of pivots required and nPoint as the
                    ' cycle count. Example: MC2 needs pivots up to slot 6.
                    Call GetKeyOfCycle(nFactorIndex, oCalcKeyOutput.KeyString, oCalcKeyOutput.KeyValue, maoFactor(nFactorIndex).enuTerm, oPivotPoint, maoFactor(nFactorIndex).nPoint * 2 + 2, maoFactor(nFactorIndex).nPoint)
                Case enuFactorType.enuFactorTypeChannel
                    Call GetKeyofChannel(nFactorIndex, oCalcKeyOutput.KeyString, oCalcKeyOutput.KeyValue, afHigh, afLow, afClose, maoFactor(nFactorIndex).enuTerm, oPivotPoint, maoFactor(nFactorIndex).nPoint, enuFactorType.enuFactorTypeChannel)
                Case enuFactorType.enuFactorTypeTrendAngle
                    Call GetKeyofChannel(nFactorIndex, oCalcKeyOutput.KeyString, oCalcKeyOutput.KeyValue, afHigh, afLow, afClose, maoFactor(nFactorIndex).enuTerm, oPivotPoint, maoFactor(nFactorIndex).nPoint, enuFactorType.enuFactorTypeTrendAngle)
                Case enuFactorType.enuFactorTypeDreTracemenOfClose, enuFactorType.enuFactorTypeDreTracemenOfHigh, enuFactorType.enuFactorTypeDreTracemenOfLow, enuFactorType.enuFactorTypeDreTracemenOfOpen
                    ' Three bars are used: the later one (nToday - nPoint + 1), the middle one and
                    ' the earlier one. The value is the later bar's move from the middle bar, as a
                    ' percentage of the earlier bar's distance from the middle bar. Example, DC1
                    ' with closes 96, 100 and 98 for bars nToday - 2, nToday - 1 and nToday: 100 *
                    ' (98 - 100) / |96 - 100| = -50.
                    nTodayMinusNPoint = nToday - maoFactor(nFactorIndex).nPoint + 1
                    nTodayMinusNPointMinus1 = nToday - maoFactor(nFactorIndex).nPoint    '  current bar being tested
                    nTodayMinusNPointMinus1Index = nToday - maoFactor(nFactorIndex).nPoint - 1     '  previous bar
                    If nTodayMinusNPoint < 0 Or nTodayMinusNPointMinus1 < 0 Or nTodayMinusNPointMinus1Index < 0 Then
                        oCalcKeyOutput.KeyString(nFactorIndex) = "Z"
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 0
                        Exit Select
                    End If
                    ' Each branch also requires the earlier and middle values to differ; when they
                    ' are equal, the Else branch gives Z.
                    If maoFactor(nFactorIndex).enuType = enuFactorType.enuFactorTypeDreTracemenOfClose And afClose(nTodayMinusNPointMinus1Index) <> afClose(nTodayMinusNPointMinus1) Then             '  not divide by zero
                        fDiff = afClose(nTodayMinusNPointMinus1Index) - afClose(nTodayMinusNPointMinus1)
                        fDiff = Math.Abs(fDiff)
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 100.0 * (afClose(nTodayMinusNPoint) - afClose(nTodayMinusNPointMinus1)) / fDiff
                        oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, oCalcKeyOutput.KeyValue(nFactorIndex))
                    ElseIf maoFactor(nFactorIndex).enuType = enuFactorType.enuFactorTypeDreTracemenOfHigh And afHigh(nTodayMinusNPointMinus1Index) <> afHigh(nTodayMinusNPointMinus1) Then             '  not divide by zero
                        fDiff = afHigh(nTodayMinusNPointMinus1Index) - afHigh(nTodayMinusNPointMinus1)
                        fDiff = Math.Abs(fDiff)
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 100.0 * (afHigh(nTodayMinusNPoint) - afHigh(nTodayMinusNPointMinus1)) / fDiff
                        oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, oCalcKeyOutput.KeyValue(nFactorIndex))
                    ElseIf maoFactor(nFactorIndex).enuType = enuFactorType.enuFactorTypeDreTracemenOfLow And afLow(nTodayMinusNPointMinus1Index) <> afLow(nTodayMinusNPointMinus1) Then             '  not divide by zero
                        fDiff = afLow(nTodayMinusNPointMinus1Index) - afLow(nTodayMinusNPointMinus1)
                        fDiff = Math.Abs(fDiff)
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 100.0 * (afLow(nTodayMinusNPoint) - afLow(nTodayMinusNPointMinus1)) / fDiff
                        oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, oCalcKeyOutput.KeyValue(nFactorIndex))
                    ElseIf maoFactor(nFactorIndex).enuType = enuFactorType.enuFactorTypeDreTracemenOfOpen And afOpen(nTodayMinusNPointMinus1Index) <> afOpen(nTodayMinusNPointMinus1) Then             '  not divide by zero
                        fDiff = afOpen(nTodayMinusNPointMinus1Index) - afOpen(nTodayMinusNPointMinus1)
                        fDiff = Math.Abs(fDiff)
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 100.0 * (afOpen(nTodayMinusNPoint) - afOpen(nTodayMinusNPointMinus1)) / fDiff
                        oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, oCalcKeyOutput.KeyValue(nFactorIndex))
                    Else
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 0
                        oCalcKeyOutput.KeyString(nFactorIndex) = "Z"
                    End If

                Case enuFactorType.enuFactorTypeDailyBarProb
                    nTodayMinusNPoint = nToday - maoFactor(nFactorIndex).nPoint + 1
                    nTodayMinusNPointMinus1 = nToday - maoFactor(nFactorIndex).nPoint    '  current bar being tested
                    If nTodayMinusNPoint < 0 Or nTodayMinusNPointMinus1 < 0 Then
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 0
                        oCalcKeyOutput.KeyString(nFactorIndex) = "Z"
                        Exit Select
                    End If
                    ' Two bits, each set when close is at or above open: the later bar is worth 2
                    ' and the middle bar 1, so values run from 0 to 3.
                    nBitResult = BitValue(afClose(nTodayMinusNPoint), afOpen(nTodayMinusNPoint))
                    oCalcKeyOutput.KeyValue(nFactorIndex) = nBitResult * 2
                    nBitResult = BitValue(afClose(nTodayMinusNPointMinus1), afOpen(nTodayMinusNPointMinus1))
                    oCalcKeyOutput.KeyValue(nFactorIndex) += nBitResult
                    oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, oCalcKeyOutput.KeyValue(nFactorIndex))
                Case enuFactorType.enuFactorTypeDailyDataDiff
                    nTodayMinusNPoint = nToday - maoFactor(nFactorIndex).nPoint + 1
                    nTodayMinusNPointMinus1 = nToday - maoFactor(nFactorIndex).nPoint    '  current bar being tested
                    If nTodayMinusNPoint < 0 Or nTodayMinusNPointMinus1 < 0 Then
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 0
                        oCalcKeyOutput.KeyString(nFactorIndex) = "Z"
                        Exit Select
                    End If
                    ' Four bits comparing the later bar with the bar before it, weighted high 8,
                    ' low 4, open 2 and close 1, with equal values counting as 1. Example: a
                    ' higher high, lower low, higher open and higher close give 8 + 0 + 2 + 1 =
                    ' 11.
                    nBitResult = BitValue(afHigh(nTodayMinusNPoint), afHigh(nTodayMinusNPointMinus1))
                    oCalcKeyOutput.KeyValue(nFactorIndex) = nBitResult * 8
                    nBitResult = BitValue(afLow(nTodayMinusNPoint), afLow(nTodayMinusNPointMinus1))
                    oCalcKeyOutput.KeyValue(nFactorIndex) += nBitResult * 4
                    nBitResult = BitValue(afOpen(nTodayMinusNPoint), afOpen(nTodayMinusNPointMinus1))
                    oCalcKeyOutput.KeyValue(nFactorIndex) += nBitResult * 2
                    nBitResult = BitValue(afClose(nTodayMinusNPoint), afClose(nTodayMinusNPointMinus1))
                    oCalcKeyOutput.KeyValue(nFactorIndex) += nBitResult * 1
                    oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, oCalcKeyOutput.KeyValue(nFactorIndex))
                Case enuFactorType.enuFactorTypeDailyBarPattern
                    bUnseletableVal = False
                    ' Builds an nPoint-bit number from the nPoint bars ending at nToday, with the
                    ' oldest bar as the highest bit. Example with nPoint 3: up, down and up bars
                    ' give 4 + 0 + 1 = 5. KeyValue was set to 0 above, so the sum starts from
                    ' there.
                    For nPointIndex = 1 To maoFactor(nFactorIndex).nPoint
                        nTodayMinusNPoint = nToday - maoFactor(nFactorIndex).nPoint + nPointIndex
                        If nTodayMinusNPoint < 0 Then
                            oCalcKeyOutput.KeyValue(nFactorIndex) = 0
                            oCalcKeyOutput.KeyString(nFactorIndex) = "Z"
                            bUnseletableVal = True
                            Exit For
                        End If
                        nBitResult = BitValue(afClose(nTodayMinusNPoint), afOpen(nTodayMinusNPoint))
                        oCalcKeyOutput.KeyValue(nFactorIndex) += CSng(nBitResult * (2 ^ (maoFactor(nFactorIndex).nPoint - nPointIndex)))
                    Next nPointIndex
                    If bUnseletableVal Then Exit Select
                    oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, oCalcKeyOutput.KeyValue(nFactorIndex))
                Case enuFactorType.enuFactorTypeDayOfWeek
                    ' DayOfWeek numbers Sunday as 0 through Saturday as 6.
                    oCalcKeyOutput.KeyValue(nFactorIndex) = CInt(dToday.DayOfWeek)
                    oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, oCalcKeyOutput.KeyValue(nFactorIndex))
                Case enuFactorType.enuFactorTypeVolumeRetracement
                    ' Same three-bar retracement as the price versions, applied to volume.
                    nTodayMinusNPoint = nToday - maoFactor(nFactorIndex).nPoint + 1
                    nTodayMinusNPointMinus1 = nToday - maoFactor(nFactorIndex).nPoint    '  current bar being tested
                    nTodayMinusNPointMinus1Index = nToday - maoFactor(nFactorIndex).nPoint - 1     '  previous bar
                    If nTodayMinusNPoint < 0 Or nTodayMinusNPointMinus1 < 0 Or nTodayMinusNPointMinus1Index < 0 Then
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 0
                        oCalcKeyOutput.KeyString(nFactorIndex) = "Z"
                        Exit Select
                    End If
                    fDiff = afVolume(nTodayMinusNPointMinus1Index) - afVolume(nTodayMinusNPointMinus1)
                    fDiff = Math.Abs(fDiff)
                    If fDiff <> 0 Then            '  not divide by zero
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 100.0 * (afVolume(nTodayMinusNPoint) - afVolume(nTodayMinusNPointMinus1)) / fDiff
                        oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, oCalcKeyOutput.KeyValue(nFactorIndex))
                    Else
                        oCalcKeyOutput.KeyValue(nFactorIndex) = 0
                        oCalcKeyOutput.KeyString(nFactorIndex) = "Z"
                    End If
                Case enuFactorType.enuFactorTypeVolumeDirection
                    ' Like the bar pattern, but each bit records whether volume is at or above the
                    ' previous bar's volume, so the oldest bar used must have an index of 1 or
                    ' more.
                    For nPointIndex = 1 To maoFactor(nFactorIndex).nPoint
                        nTodayMinusNPoint = nToday - maoFactor(nFactorIndex).nPoint + nPointIndex
                        If nTodayMinusNPoint < 1 Then                               '  1 since we need previous bar
                            oCalcKeyOutput.KeyValue(nFactorIndex) = 0
                            oCalcKeyOutput.KeyString(nFactorIndex) = "Z"
                            Exit For
                        End If
                        nBitResult = BitValue(afVolume(nTodayMinusNPoint), afVolume(nTodayMinusNPoint - 1))
                        oCalcKeyOutput.KeyValue(nFactorIndex) += CSng(nBitResult * (2 ^ (maoFactor(nFactorIndex).nPoint - nPointIndex)))
                    Next nPointIndex
                    ' KeyString elements start as Chr(0), so a Z here can only come from the loop
                    ' above.
                    If oCalcKeyOutput.KeyString(nFactorIndex) = "Z" Then Exit Select
                    oCalcKeyOutput.KeyString(nFactorIndex) = CalcBucket(nFactorIndex, oCalcKeyOutput.KeyValue(nFactorIndex))
                Case Else
                    oCalcKeyOutput.KeyString(nFactorIndex) = "Z"
                    oCalcKeyOutput.KeyValue(nFactorIndex) = 0
            End Select
        Next nFactorIndex

        Return oCalcKeyOutput

    End Function

    ''' <summary>
    ''' Uses three consecutive pivots: nStart is slot nPPoint - 2 (the newest), nMiddle is the next
    ''' one and nEnd is the oldest. When the newest is a valley, a line runs through the lows at
    ''' nStart and nEnd, and the distance is how far the middle high lies above it. Otherwise the
    ''' line runs through the highs, and the distance is how far the middle low lies below it. Trend
    ''' angle is the slope per bar and channel is the distance, both as a percentage of the close at
    ''' nStart.
    ''' </summary>
    Private Sub GetKeyofChannel(ByVal ndxKey As Integer, ByRef sKeyString() As Char, ByRef afKeyValue() As Double, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal enuTerm As enuTerm, ByVal oPivotPoint As ARM2_PivotPoint, ByVal nPPoint As Integer, ByVal enuFacType As enuFactorType)

        Dim nStart As Integer
        Dim nMiddle As Integer
        Dim nEnd As Integer
        Dim nType As Integer
        Dim dblTrendAngle As Double
        Dim dblDistance As Double

        dblTrendAngle = 0
        dblDistance = 0

        ' The pivot list has to reach slot nPPoint.
        If oPivotPoint.anFound(enuTerm) < nPPoint Then
            sKeyString(ndxKey) = "Z"
            afKeyValue(ndxKey) = 0
            Exit Sub
        End If

        nStart = oPivotPoint.anPoint(enuTerm, nPPoint - 2)
        nMiddle = oPivotPoint.anPoint(enuTerm, nPPoint - 1)
        nEnd = oPivotPoint.anPoint(enuTerm, nPPoint)
        nType = oPivotPoint.anType(enuTerm, nPPoint - 2)

        ' Equal bars would divide by zero in the slope, and a zero close would do so in the
        ' percentage.
        If nStart = nEnd Or afClose(nStart) = 0 Then
            sKeyString(ndxKey) = "Z"
            afKeyValue(ndxKey) = 0
            Exit Sub
        End If

        ' Example: valley lows of 50 at bar 100 and 46 at bar 80 give a slope of 0.2 per bar. A
        ' high of 55 at bar 90 then sits 55 - (46 + 0.2 * 10) = 7 above the line.
        If nType = 1 Then
            dblTrendAngle = (afLow(nStart) - afLow(nEnd)) / (nStart - nEnd)
            dblDistance = afHigh(nMiddle) - (afLow(nEnd) + dblTrendAngle * (nMiddle - nEnd))
        Else
            dblTrendAngle = (afHigh(nStart) - afHigh(nEnd)) / (nStart - nEnd)
            dblDistance = afHigh(nEnd) + dblTrendAngle * (nMiddle - nEnd) - afLow(nMiddle)
        End If

        ' With a close of 52 at nStart, the example gives an angle of 100 * 0.2 / 52 = 0.38 and a
        ' channel of 7 * 100 / 52 = 13.46.
        If enuFacType = enuFactorType.enuFactorTypeTrendAngle Then
            afKeyValue(ndxKey) = 100 * dblTrendAngle / afClose(nStart)
            sKeyString(ndxKey) = CalcBucket(ndxKey, afKeyValue(ndxKey))
        ElseIf enuFacType = enuFactorType.enuFactorTypeChannel Then
            afKeyValue(ndxKey) = dblDistance * 100 / afClose(nStart)
            sKeyString(ndxKey) = CalcBucket(ndxKey, afKeyValue(ndxKey))
        End If

    End Sub

    ''' <summary>
    ''' Compares the current partial cycle with the average of nCycle earlier full cycles. The
    ''' partial cycle runs from the current bar in slot 0 back to slot 2. Each full cycle is the bar
    ''' gap between slots 2k and 2k + 2, which hold pivots of the same type because the list
    ''' alternates after slot 1. After the loop nCount is nCycle + 1, so dividing by nCount - 1
    ''' averages over nCycle. Example: slots 0, 2, 4 and 6 at bars 100, 90, 75 and 55 give an
    ''' average of 17.5 and a value of 10 * 100 / 17.5 = 57.14.
    ''' </summary>
    Private Sub GetKeyOfCycle(ByVal ndxKey As Integer, ByRef sKeyString() As Char, ByRef adblKeyValue() As Double, ByVal enuTerm As enuTerm, ByVal oPivotPoint As ARM2_PivotPoint, ByVal npPoint As Integer, ByVal nCycle As Integer)

        Dim dblSumOfCycles As Double
        Dim nCount As Integer
        Dim nFrom As Integer
        Dim nTo As Integer

        dblSumOfCycles = 0

        If oPivotPoint.anFound(enuTerm) < npPoint Then
            sKeyString(ndxKey) = "Z"
            adblKeyValue(ndxKey) = 0
            Exit Sub
        End If

        nFrom = oPivotPoint.anPoint(enuTerm, 0)
        nTo = oPivotPoint.anPoint(enuTerm, 2)

        For nCount = 1 To nCycle
            dblSumOfCycles = dblSumOfCycles + (oPivotPoint.anPoint(enuTerm, nCount * 2) - oPivotPoint.anPoint(enuTerm, nCount * 2 + 2))
        Next nCount

        dblSumOfCycles = dblSumOfCycles / (nCount - 1)

        ' A zero average gives Z instead of dividing.
        If dblSumOfCycles <> 0 Then
            adblKeyValue(ndxKey) = (nFrom - nTo) * 100 / dblSumOfCycles
            sKeyString(ndxKey) = CalcBucket(ndxKey, adblKeyValue(ndxKey))
        Else
            sKeyString(ndxKey) = "Z"
            adblKeyValue(ndxKey) = 0
        End If

    End Sub

    ''' <summary>
    ''' Measures where the close at slot nPPoint - 2 sits relative to the swing between the two
    ''' older pivots. If the middle pivot is a valley, the value is the close's height above that
    ''' low as a percentage of the swing up to the older pivot's high. Otherwise it is the close's
    ''' distance from the middle peak's high as a percentage of the swing down to the older low,
    ''' which is negative when the close is below the peak. Example: a low of 40, high of 60 and
    ''' close of 55 give 75 in the valley case, and a high of 60, low of 40 and close of 55 give -25
    ''' in the peak case.
    ''' </summary>
    Private Sub GetKeyOfRetracement(ByVal ndxKey As Integer, ByRef sKeyString() As Char, ByRef adblKeyValue() As Double, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal enuTerm As enuTerm, ByVal oPivotPoint As ARM2_PivotPoint, ByVal nPPoint As Integer)

        Dim nCp, nNP2Up, nNP1 As Integer
        Dim dblRetracement As Double

        dblRetracement = 0

        If oPivotPoint.anFound(enuTerm) < nPPoint Then
            sKeyString(ndxKey) = "Z"
            adblKeyValue(ndxKey) = 0
            Exit Sub
        End If

        nCp = oPivotPoint.anPoint(enuTerm, nPPoint - 2)
        nNP2Up = oPivotPoint.anPoint(enuTerm, nPPoint - 1)
        nNP1 = oPivotPoint.anPoint(enuTerm, nPPoint)

        If oPivotPoint.anType(enuTerm, nPPoint - 1) = 1 Then
            If afHigh(nNP1) <> afLow(nNP2Up) Then
                dblRetracement = 100.0 * (afClose(nCp) - afLow(nNP2Up)) / (afHigh(nNP1) - afLow(nNP2Up))
            Else
                sKeyString(ndxKey) = "Z"
                adblKeyValue(ndxKey) = 0
                Exit Sub
            End If
        Else
            If afHigh(nNP2Up) <> afLow(nNP1) Then
                dblRetracement = (afClose(nCp) - afHigh(nNP2Up)) / (afHigh(nNP2Up) - afLow(nNP1)) * 100
            Else
                sKeyString(ndxKey) = "Z"
                adblKeyValue(ndxKey) = 0
                Exit Sub
            End If
        End If

        adblKeyValue(ndxKey) = dblRetracement
        sKeyString(ndxKey) = CalcBucket(ndxKey, adblKeyValue(ndxKey))

    End Sub

    ''' <summary>
    ''' Converts a value to a letter by locating it among the factor's ascending bounds. A value
    ''' above the last bound gives +, and one below the first gives -. Otherwise the index of the
    ''' first interval containing the value becomes a letter: lower case from a when the value is
    ''' negative, upper case from A when it is not. A value on a shared bound falls in the lower
    ''' interval. Example with bounds -10, 0, 10 and 20: 5 gives B, -5 gives a, 0 gives A and 25
    ''' gives +. With no bounds loaded, the result is a space.
    ''' </summary>
    Private Function CalcBucket(ByVal ndxFac As Integer, ByVal fValue As Double) As Char

        Dim nRangeIndex As Integer

        If maoFactor(ndxFac).Range Is Nothing Then
            Return " "c
        ElseIf fValue > maoFactor(ndxFac).Range(maoFactor(ndxFac).Range.GetLength(0) - 1) Then
            Return "+"c
        ElseIf fValue < maoFactor(ndxFac).Range(0) Then
            Return "-"c
        End If
        For nRangeIndex = 0 To maoFactor(ndxFac).Range.GetLength(0) - 2
            If fValue >= maoFactor(ndxFac).Range(nRangeIndex) And fValue <= maoFactor(ndxFac).Range(nRangeIndex + 1) Then
                Exit For
            End If
        Next nRangeIndex
        If (fValue < 0) Then
            Return Chr(97 + nRangeIndex)
        Else
            Return Chr(65 + nRangeIndex)
        End If
    End Function

    ''' <summary>
    ''' Returns 1 when x is at or above y, so ties count as a rise in every bit pattern built from
    ''' it.
    ''' </summary>
    Private Function BitValue(ByVal x As Single, ByVal y As Single) As Integer

        If x >= y Then
            Return 1
        Else
            Return 0
        End If

    End Function

End Class
