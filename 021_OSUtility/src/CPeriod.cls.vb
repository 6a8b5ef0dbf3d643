Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError


'''---------------------------------------------------------------------------------------
''' Class: CPeriod
''' <summary>
''' Period Class.  A period can either represent Time based data (e.g. 5 minutes)
''' or Tick based data (e.g. 100 ticks) or indentified by a special value such as
''' PERIODICITY_PERCENTRANGE, PERIODICITY_RENKO or PERIODICITY_VOLUME.
''' </summary>
''' <remarks></remarks>
'''---------------------------------------------------------------------------------------
<Serializable()> _
<ComClass("0F1E2033-8254-4E9F-AF1B-2BB3A28B3B12", "B1602916-A4D2-45A9-BDA0-DBDF4E066113")> _
Partial Public Class CPeriod
    Implements System.Collections.IComparer
    Implements System.Collections.Generic.IComparer(Of CPeriod)
    Implements System.IComparable
    Implements EldeLin.IPeriod

    ''' <summary>
    ''' Analysis switches for this period: AnalyzeStrategies and AnalyzePatterns read and write them
    ''' one at a time, Analyze reports True when either is set and sets both together, and the copy
    ''' constructor carries them over.
    ''' </summary>
    Private mbAnalyzeStrategies As Boolean
    Private mbAnalyzePatterns As Boolean
    ''' <summary>
    ''' Number of bars to load, exposed as LastBars, which also implements IPeriod.NumBarsToLoad;
    ''' nothing in the class validates or clamps it.
    ''' </summary>
    Private mnLastBars As Integer
    ''' <summary>
    ''' Minimum record count exposed through MinRecs; the class only stores and copies it.
    ''' </summary>
    Private mnMinRecs As Integer

    ''' <summary>
    ''' The main timeframe. For plain periodicities mnCompression is a bar count, for example 5 with
    ''' minutes for 5-minute bars. For three-line-break and Heikin-Ashi periods built by
    ''' GetTimeframe it holds the base timeframe packed by the two-argument CodeCompression. For
    ''' range, renko and point-and-figure, and for volume in a unit other than points, it holds one
    ''' of the other packed codes, so it must not be read as a plain count for those.
    ''' </summary>
    Private mnPeriodicity As EldeLin.enuPeriodicity
    Private mnCompression As Short
    ''' <summary>
    ''' Base timeframe that the main bars are built from. GetTimeframe sets it equal to the main
    ''' timeframe for plain time-based periods and to minutes/1 for ticks. GetDescription prints it
    ''' after the main part only when it differs from the main periodicity.
    ''' </summary>
    Private mnBasePeriodicity As EldeLin.enuPeriodicity
    Private mnBaseCompression As Short
    ''' <summary>
    ''' Pipe-separated parameter string (value|unit|ATR periods|user parameter|update-on-ticks flag)
    ''' as built by BuildPeriodParamsString and split again by ParsePeriodParams; a periodicity that
    ''' HasParameters accepts cannot be described without it.
    ''' </summary>
    Private msParameters As String

    ''' <summary>
    ''' The wording of GetDescription: regular (upper case), nice case, short and extra short, each
    ''' also translated (TL).
    ''' </summary>
    Public Enum enuCPeriodDescription
        ''' <summary>
        ''' The members take the default values 0 to 7 in this order, and TestPC loops from
        ''' enuRegular to enuXShortTL, so any member added inside that range becomes part of the
        ''' round-trip test.
        ''' </summary>
        enuRegular
        enuRegularTL
        enuNiceCase
        enuNiceCaseTL
        enuShort
        enuShortTL
        enuXShort
        enuXShortTL
    End Enum

    ''' <summary>
    ''' Leaves every field at its default (periodicity and compression zero, both analysis flags
    ''' False, a Nothing parameter string) until Initialize or one of the description setters fills
    ''' them.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The base timeframe is the timeframe itself, as the profile's default timeframes set it.
    ''' </summary>
    Public Sub New(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short)
        ' Passes String.Empty as parameters. For a periodicity that HasParameters accepts, any
        ' later GetDescription call on this period therefore throws its no-parameters exception,
        ' so the five-argument constructor is needed for those.
        Initialize(nPeriodicity, nCompression, nPeriodicity, nCompression, String.Empty)
    End Sub

    Public Sub New(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As EldeLin.enuPeriodicity, ByVal nBaseCompression As Short, ByVal sParameters As String)
        ' Stores the arguments unchanged through Initialize and packs nothing. A three-line-break
        ' whose base is itself must therefore receive a compression already packed by the
        ' two-argument CodeCompression, because that is what GetDescription decodes as its base in
        ' that case.
        Initialize(nPeriodicity, nCompression, nBasePeriodicity, nBaseCompression, sParameters)
    End Sub

    ''' <summary>
    ''' Copies the timeframe and the analysis settings of oPeriod.
    ''' </summary>
    Public Sub New(ByVal oPeriod As CPeriod)
        ' Reads oPeriod's private fields directly and has no Try, so a Nothing oPeriod raises a
        ' NullReferenceException straight to the caller.
        Initialize(oPeriod.mnPeriodicity, oPeriod.mnCompression, oPeriod.mnBasePeriodicity, oPeriod.mnBaseCompression, oPeriod.msParameters)
        ' The analysis settings are copied after Initialize, which does not touch them. Clone is
        ' built on this constructor, so any new field must be copied here to survive Clone.
        mbAnalyzeStrategies = oPeriod.mbAnalyzeStrategies
        mbAnalyzePatterns = oPeriod.mbAnalyzePatterns
        mnLastBars = oPeriod.mnLastBars
        mnMinRecs = oPeriod.mnMinRecs
    End Sub

    '---------------------------------------------------------------------------------------
    ' Method: Initialize
    '---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Initialize the CPeriod
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="nBasePeriodicity"></param>
    ''' <param name="nBaseCompression"></param>
    ''' <param name="sParameters"></param>
    ''' <remarks>
    ''' USED IN VB60!
    ''' </remarks>
    '''---------------------------------------------------------------------------------------
    Public Sub Initialize( _
        ByVal nPeriodicity As EldeLin.enuPeriodicity, _
        ByVal nCompression As Short, _
        ByVal nBasePeriodicity As EldeLin.enuPeriodicity, _
        ByVal nBaseCompression As Short, _
        ByVal sParameters As String)

        ' Passed to FilterNativeException in the Catch filter and appended to the logged stack
        ' trace; each guarded member in the class declares its own copy.
        Dim sNativeInfo As String = String.Empty

        Try
            ' The fields are stored exactly as given: no range check, no packing and no defaulting
            ' of a Nothing parameter string. GetDescription later fails for a parameterized
            ' periodicity whose string is empty or Nothing.
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression
            mnBasePeriodicity = nBasePeriodicity
            mnBaseCompression = nBaseCompression
            msParameters = sParameters

            If HasParameters(nPeriodicity) Then
                If Not msParameters Is Nothing Then
                    If msParameters.Length > 0 Then

                    End If
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            ' Reached only when FilterNativeException returns True in the When clause; any other
            ' exception propagates to the caller. After logging, the member returns normally, so a
            ' function returns whatever its result variable holds, which is the type's default if
            ' nothing was assigned yet. Most members below repeat this pattern.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    '---------------------------------------------------------------------------------------
    ' Method: Compare
    '---------------------------------------------------------------------------------------
    ''' <summary>
    ''' IComparer:  Compares the two items.  This function can be used as a callback function
    ''' e.g. for a sort function.
    ''' </summary>
    ''' <param name="x">Period 1</param>
    ''' <param name="y">Period 2</param>
    ''' <returns>
    ''' The function returns
    ''' -1... if Period 1 is less than Period 2
    ''' 0.... if they are identical
    ''' 1.... if Period 1 is greater than Period 2
    ''' </returns>
    ''' <remarks>
    ''' Be sure before you make modifications to this code that the modifications
    ''' apply to
    '''    CPeriodicity 
    '''    CPeriodicity.Compare
    '''    they are coded identical.
    ''' We had to replicate code because we cannot pass an object into VB60, only 
    ''' variant types it seems so we used CPeriodicity in the VB6 instead.
    ''' </remarks>
    '''---------------------------------------------------------------------------------------
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim sNativeInfo As String = String.Empty

        Try
            ' The TypeOf tests are joined with Or, so both always run. The mismatch exception is
            ' raised inside the Try, so it reaches the caller unless the When filter accepts it,
            ' in which case Compare logs it and returns 0.
            If Not TypeOf x Is CPeriod Or Not TypeOf y Is CPeriod Then
                Throw New System.ArgumentException("Invalid object type (!=CPeriod).", x.ToString & "; " & y.ToString)
            Else
                Dim oX As CPeriod = DirectCast(x, CPeriod)
                Dim oY As CPeriod = DirectCast(y, CPeriod)

                ' Only periodicity and compression take part. Base timeframe and parameters are
                ' ignored, so two range periods with different bases but equal packed compressions
                ' compare as 0. Compare1 and CompareTo both route here.
                Compare = ComparePC(oX.Periodicity, oX.Compression, oY.Periodicity, oY.Compression)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns a signed order value; its sign, not its size, carries the result. Equal
    ''' periodicities give the raw compression difference, so 5 minutes against 15 minutes yields
    ''' -10. Unequal periodicities take one of two paths: one when an enum value is 1 or below, and
    ''' one that scales daily-and-longer timeframes to daily bars.
    ''' </summary>
    Private Function ComparePC(ByVal nPeriodicityX As EldeLin.enuPeriodicity, ByVal nCompressionX As Short, ByVal nPeriodicityY As EldeLin.enuPeriodicity, ByVal nCompressionY As Short) As Integer

        If nPeriodicityX = nPeriodicityY Then
            ' Example: daily 10 against daily 3 gives 7 rather than 1, so callers must test only
            ' the sign.
            ComparePC = nCompressionX - nCompressionY
        Else
            ' When either enum value is 1 or below, no day scaling happens. If both or neither
            ' periodicity is calculated, the numeric enum difference orders them. Otherwise the
            ' calculated one sorts after the other: 1 when X is calculated, -1 when Y is.
            If nPeriodicityX <= 1 OrElse nPeriodicityY <= 1 Then
                If IsCalculated(nPeriodicityX) = IsCalculated(nPeriodicityY) Then
                    ComparePC = CType(nPeriodicityX, Integer) - CType(nPeriodicityY, Integer)
                ElseIf IsCalculated(nPeriodicityX) = True Then
                    ComparePC = 1
                Else
                    ComparePC = -1
                End If
            Else
                'MTS VERSION...
                Dim ftaDaily As EldeLin.INSTradePeriodPC = goTradePeriodMgr(EldeLin.enuPeriodicity.enuPeriodDaily, 1)
                Dim ftaWeekly As EldeLin.INSTradePeriodPC = goTradePeriodMgr(EldeLin.enuPeriodicity.enuPeriodWeekly, 1)
                ' dt is the weekly trade date that PrevTradeDate returns for a fixed anchor date
                ' made into a weekly trade date; only the distance between the two dates matters
                ' below.
                Dim dt As Date = ftaWeekly.PrevTradeDate(ftaWeekly.MakeTradeDate(New Date(2009, 11, 22)))
                ' nBarsPerDay is the absolute number of daily trade bars between those two weekly
                ' trade dates, that is, the daily bars spanned by one weekly step; Math.Abs makes
                ' the counting direction irrelevant. With a five-bar week it is 5.
                Dim nBarsPerDay As Integer = Math.Abs(ftaDaily.NumTradeBarsBetween(ftaWeekly.MakeTradeDate(New Date(2009, 11, 22)), dt))
                ' Both start at 0. A periodicity not listed below (minutes, ticks or a calculated
                ' one with an enum value above 1) therefore counts as 0 days and sorts before any
                ' daily-or-longer period with a positive count.
                Dim nDaysPerX As Integer
                Dim nDaysPerY As Integer

                ' Days per bar, traced with nBarsPerDay = 5: daily n gives n, weekly 2 gives 10,
                ' monthly 1 gives Round(22.0) = 22, quarterly 1 gives 65 and yearly 1 gives 260.
                If nPeriodicityX = EldeLin.enuPeriodicity.enuPeriodDaily Then
                    nDaysPerX = nCompressionX
                ElseIf nPeriodicityX = EldeLin.enuPeriodicity.enuPeriodWeekly Then
                    nDaysPerX = (nBarsPerDay * nCompressionX)
                ElseIf nPeriodicityX = EldeLin.enuPeriodicity.enuPeriodMonthly Then
                    ' Math.Round is applied to the per-month count before multiplying by the
                    ' compression, so rounding happens once per month unit rather than on the
                    ' total; by default Math.Round sends .5 values to the nearest even number.
                    nDaysPerX = CInt(Math.Round(nBarsPerDay * 4.4) * nCompressionX)
                ElseIf nPeriodicityX = EldeLin.enuPeriodicity.enuPeriodQuarterly Then
                    nDaysPerX = nBarsPerDay * 13 * nCompressionX
                ElseIf nPeriodicityX = EldeLin.enuPeriodicity.enuPeriodYearly Then
                    nDaysPerX = nBarsPerDay * 52 * nCompressionX
                End If

                ' Same table for Y. The two blocks must stay identical, or comparing X with Y and
                ' Y with X would disagree and a sort relying on them could fail.
                If nPeriodicityY = EldeLin.enuPeriodicity.enuPeriodDaily Then
                    nDaysPerY = nCompressionY
                ElseIf nPeriodicityY = EldeLin.enuPeriodicity.enuPeriodWeekly Then
                    nDaysPerY = (nBarsPerDay * nCompressionY)
                ElseIf nPeriodicityY = EldeLin.enuPeriodicity.enuPeriodMonthly Then
                    nDaysPerY = CInt(Math.Round(nBarsPerDay * 4.4) * nCompressionY)
                ElseIf nPeriodicityY = EldeLin.enuPeriodicity.enuPeriodQuarterly Then
                    nDaysPerY = nBarsPerDay * 13 * nCompressionY
                ElseIf nPeriodicityY = EldeLin.enuPeriodicity.enuPeriodYearly Then
                    nDaysPerY = nBarsPerDay * 52 * nCompressionY
                End If

                ' Equal day counts fall back to the enum difference. Daily 5 and weekly 1 (5 days
                ' when nBarsPerDay = 5) are therefore ordered by their enum values and never
                ' reported as equal, since the periodicities differ on this path.
                If nDaysPerX > nDaysPerY Then
                    ComparePC = 1
                ElseIf nDaysPerX = nDaysPerY Then
                    ComparePC = CType(nPeriodicityX, Integer) - CType(nPeriodicityY, Integer)
                Else
                    ComparePC = -1
                End If
            End If
        End If

    End Function


    '---------------------------------------------------------------------------------------
    ' Procedure : Compare1
    ' DateTime  : 10/11/2004 14:35
    ' Purpose   : needed for typed IComparer.Compare
    '---------------------------------------------------------------------------------------
    '
    ''' <summary>
    '''  !!! DO NOT USE OR CALL THIS METHOD DIRECTLY : Its a Workaround to Fix DataTransfer Version One Problem
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Compare1(ByVal x As CPeriod, ByVal y As CPeriod) As Integer Implements System.Collections.Generic.IComparer(Of CPeriod).Compare

        Dim sNativeInfo As String = String.Empty

        Try
            ' Goes through the untyped Compare, so the generic IComparer(Of CPeriod) interface
            ' gets the same type check and the same ComparePC rules.
            Compare1 = Me.Compare(x, y)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '---------------------------------------------------------------------------------------
    ' Method: CompareTo
    '---------------------------------------------------------------------------------------
    ''' <summary>
    ''' IComparable:  Compare this with the other object.
    ''' </summary>
    ''' <param name="obj">Other object to compare with this.</param>
    ''' <returns>
    ''' The function returns
    ''' -1... if this object is less than the other Object
    ''' 0.... if they are identical
    ''' 1.... if this is greater than the other Object
    ''' </returns>
    ''' <remarks></remarks>
    '''---------------------------------------------------------------------------------------
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        Dim sNativeInfo As String = String.Empty

        Try
            ' Me is the left operand, so a negative result means this period orders before obj;
            ' obj must be a CPeriod or the type check in Compare throws.
            CompareTo = Compare(Me, obj)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    '-----------------------------------------------------------
    ' Method: GetDescription from CPeriodicity
    '-----------------------------------------------------------
    ''' <summary>
    ''' Returns the descriptive string given an (initialized) CPeriodicity object.
    ''' </summary>
    ''' <param name="oPeriod">Initialized CPeriodicity object.</param>
    ''' <param name="nFormat">Format to specify the creation of the description.</param>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function GetDescription( _
        ByVal oPeriod As CPeriod, _
        ByVal nFormat As enuCPeriodDescription) As String

        Dim sNativeInfo As String = String.Empty

        Try
            ' Expands the period into its five stored values and calls the six-argument overload;
            ' a Nothing oPeriod throws inside the Try.
            GetDescription = GetDescription(oPeriod.Periodicity, oPeriod.Compression, _
                oPeriod.BasePeriodicity, oPeriod.BaseCompression, _
                oPeriod.Parameters, nFormat)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Method: GetDescription
    ' Parameters/Options to create the timeframe with:
    '   Intraday Descriptions:
    '       3 min              --> 3 MINUTES   (after 1999 --> 10 MIN..)
    '       3 ticks
    '   Timebased Descriptions:
    '       daily, 10 days
    '       weekly, 3 weeks
    '       monthly, 5 months
    '       quarterly, 5 quarters
    '       yearly, 3 years
    '   AlphaChart Non-Timebased Descriptions:
    '       percentrange 2
    '       ate 25 ticks
    '       volume 500 oi
    '       volume 50000 shares
    '       renko 2.3333
    '       pointandfigure 2.555
    '   Chart Pattern Descriptions:
    '       descombination
    '   If compression is greater than 1, the plural form of the timeframe description
    '   is built (n minutes, n days..)
    '-----------------------------------------------------------
    ''' <summary>
    ''' Returns the descriptive string of the period given its members.
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Private Shared Function GetDescription( _
        ByVal nPeriodicity As EldeLin.enuPeriodicity, _
        ByVal nCompression As Short, _
        ByVal nFormat As enuCPeriodDescription) As String

        ' Passes the periodicity as its own base with an empty parameter string. For
        ' three-line-break, the packed compression is then decoded as the base. For periodicities
        ' that need parameters, the core throws, which is why GetTimeframe uses the four-argument
        ' overload for those.
        GetDescription = GetDescription(nPeriodicity, nCompression, nPeriodicity, nCompression, "", nFormat)

    End Function

    '-----------------------------------------------------------
    ' Method: GetDescription
    ' Parameeters passed in in string format this time
    '-----------------------------------------------------------
    ''' <summary>
    ''' Returns the descriptive string of the period given its members.
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="sParams"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Private Shared Function GetDescription( _
        ByVal nPeriodicity As EldeLin.enuPeriodicity, _
        ByVal nCompression As Short, _
        ByVal sParams As String, _
        ByVal nFormat As enuCPeriodDescription) As String

        ' Like the three-argument overload but keeps sParams. GetTimeframe passes it after
        ' ParseTimeframe has rebuilt it from the text, so parameterized candidates can be rendered
        ' for comparison.
        GetDescription = GetDescription(nPeriodicity, nCompression, nPeriodicity, nCompression, sParams, nFormat)

    End Function

    '-----------------------------------------------------------
    ' Method: GetDescription
    '-----------------------------------------------------------
    ''' <summary>
    ''' Returns the descriptive string of the period given its members.
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="sParameters">The parameters are when GetDescription is called from VB60.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function GetDescription( _
        ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, _
        ByVal nBasePeriodicity As EldeLin.enuPeriodicity, ByVal nBaseCompression As Short, _
        ByVal sParameters As String, _
        ByVal nFormat As enuCPeriodDescription) As String

        ' Holds the result. It starts as Nothing and is returned as Nothing if an accepted
        ' exception is logged before any branch assigns it.
        Dim nResult As String
        Dim fParamValue As Single
        Dim nATRPeriods As Integer
        Dim fUserParam1 As Single
        Dim bUpdateOnTicks As Boolean
        Dim sTB As String
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sPcUnit As String = String.Empty
            Dim sParamUnit As EldeLin.enuPriceUnit = enuPriceUnit.enuPriceUnitPoints

            ' A non-empty parameter string is always parsed, even for plain periodicities that
            ' never print it. ParsePeriodParams fills the value, unit, ATR count, user parameter
            ' and tick flag used to build the unit suffix below.
            If Not sParameters Is Nothing AndAlso sParameters.Length > 0 Then
                ParsePeriodParams(sParameters, sParamUnit, fParamValue, nATRPeriods, fUserParam1, bUpdateOnTicks)
            ElseIf CPeriod.HasParameters(nPeriodicity) Then
                ' The periodicity in the message is the enum member name with its leading
                ' enuPeriod removed, so enuPeriodRange reads Range.
                Throw New System.ApplicationException("No parameters passed in for " & _
                    nPeriodicity.ToString.Substring("enuPeriod".Length))
            Else
                ' NaN marks that no parameter value exists. Only branches for periodicities that
                ' HasParameters accepts print fParamValue, and those never reach this line.
                fParamValue = Single.NaN
            End If

            ' Builds sPcUnit, the suffix printed right after the value. Points give S or P in the
            ' short formats and Shares or Pt otherwise, with S and Shares used only for volume.
            ' Percent gives %. Any other unit gives A(n) or AV(n) in the short formats and Atr(n)
            ' or AvgVol(n) otherwise, n being the ATR period count. For example, range 2 in points
            ' prints 2PT in the regular format after ToUpper.
            If CPeriod.HasParameters(nPeriodicity) Then
                If sParamUnit = EldeLin.enuPriceUnit.enuPriceUnitPoints Then
                    If nFormat = enuCPeriodDescription.enuShort OrElse _
                    nFormat = enuCPeriodDescription.enuShortTL OrElse _
                    nFormat = enuCPeriodDescription.enuXShort OrElse _
                    nFormat = enuCPeriodDescription.enuXShortTL Then
                        sPcUnit = modUtility.TIIf(nPeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume, "S", "P")
                    Else
                        sPcUnit = modUtility.TIIf(nPeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume, "Shares", "Pt")
                    End If
                ElseIf sParamUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
                    sPcUnit = "%"
                ElseIf nFormat = enuCPeriodDescription.enuShort OrElse _
                nFormat = enuCPeriodDescription.enuShortTL OrElse _
                nFormat = enuCPeriodDescription.enuXShort OrElse _
                nFormat = enuCPeriodDescription.enuXShortTL Then
                    sPcUnit = modUtility.TIIf(nPeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume, "AV(", "A(") & nATRPeriods.ToString & ")"
                Else
                    sPcUnit = modUtility.TIIf(nPeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume, "AvgVol(", "Atr(") & nATRPeriods.ToString & ")"
                End If
                ' A non-zero user parameter is appended as ;R<value>, for example ;R1.5.
                ' ParseTimeframe reads it back by skipping the ';' and one letter, so the marker
                ' must stay a single letter.
                If fUserParam1 <> 0 Then
                    sPcUnit = sPcUnit & ";R" & Format$(fUserParam1)
                End If
                ' T or B closes the description of a period with a separate base, and
                ' ParseTimeframe reads a trailing T as update-on-ticks. sTB stays Nothing for
                ' periodicities without parameters, whose branches never print it.
                sTB = modUtility.TIIf(bUpdateOnTicks, "T", "B")
            End If

            ' One Select per wording, each with the same periodicity cases. A calculated
            ' periodicity whose base is itself prints only its own part. Otherwise the base is
            ' described recursively in the same wording through the three-argument overload: range
            ' 2 points on 5-minute bars gives RANGE - 2PT/5 MINUTES:T in enuRegular.
            Select Case nFormat
                Case enuCPeriodDescription.enuRegular
                    Select Case nPeriodicity

                        Case EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
                            ' A 3-line-break that is its own base holds its real base in the
                            ' packed compression, which is decoded and printed, as in the other
                            ' formats.
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak Then
                                ' Resolves to the three-argument DecodeCompression. It overwrites
                                ' the ByVal copies of nBasePeriodicity and nBaseCompression with
                                ' the top 4 bits and the low 12 bits of nCompression, and only the
                                ' recursive call below sees the decoded values.
                                DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)
                                nResult = "3LINE BREAK" & " - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            Else
                                nResult = "3LINE BREAK" & " - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            End If

                        ' Volume, range, renko and point-and-figure print the value and the
                        ' uppercased unit; the /base:T-or-B tail is added only when the base
                        ' differs from the periodicity itself.
                        Case EldeLin.enuPeriodicity.enuPeriodVolume
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume Then
                                ' With the base equal to the periodicity only value and unit
                                ' appear, for example VOLUME - 500SHARES; this is also the head
                                ' GetTimeframe regenerates when it matches volume text.
                                nResult = "VOLUME" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "VOLUME" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRange
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRange Then
                                nResult = "RANGE" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "RANGE" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenkoV2
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2 Then
                                nResult = "RENKO1" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "RENKO1" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenko
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko Then
                                nResult = "RENKO" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "RENKO" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodHeikinAshi
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi Then
                                ' Heikin-Ashi prints no value or unit because HasParameters is
                                ' False for it; only a different base follows the dash.
                                nResult = "HEIKINASHI"
                            Else
                                nResult = "HEIKINASHI" & " - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodPointAndFigure
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure Then
                                nResult = "POINT&FIGURE" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "POINT&FIGURE" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        ' Compression 1 or less, including 0 and negatives, prints the singular
                        ' form; higher values print the count, so 5 gives 5 TICKS. GetTimeframe
                        ' relies on this exact text to recognize the period.
                        Case EldeLin.enuPeriodicity.enuPeriodTicks
                            nResult = modUtility.TIIf(nCompression <= 1, "TICK", Format(nCompression) & " TICKS")

                        Case EldeLin.enuPeriodicity.enuPeriodMinutes
                            ' Minutes print 1 MINUTE for compression 1 or less, so the leading
                            ' digit lets GetTimeframe read '1 minute' back as minutes 1.
                            nResult = modUtility.TIIf(nCompression <= 1, "1 MINUTE", Format(nCompression) & " MINUTES")

                        Case EldeLin.enuPeriodicity.enuPeriodDaily
                            nResult = modUtility.TIIf(nCompression <= 1, "DAILY", Format(nCompression) & " DAYS")

                        Case EldeLin.enuPeriodicity.enuPeriodWeekly
                            nResult = modUtility.TIIf(nCompression <= 1, "WEEKLY", Format(nCompression) & " WEEKS")

                        Case EldeLin.enuPeriodicity.enuPeriodMonthly
                            nResult = modUtility.TIIf(nCompression <= 1, "MONTHLY", Format(nCompression) & " MONTHS")

                        Case EldeLin.enuPeriodicity.enuPeriodQuarterly
                            nResult = modUtility.TIIf(nCompression <= 1, "QUARTERLY", Format(nCompression) & " QUARTERS")

                        Case EldeLin.enuPeriodicity.enuPeriodYearly
                            nResult = modUtility.TIIf(nCompression <= 1, "YEARLY", Format(nCompression) & " YEARS")

                        ' enuPeriodAll prints a fixed word. Any periodicity without a case, such
                        ' as Kagi or enuPeriodInvalid, falls to UNKNOWN in every wording.
                        Case EldeLin.enuPeriodicity.enuPeriodAll
                            nResult = "ALL"

                        Case Else
                            nResult = "UNKNOWN"

                    End Select

                Case enuCPeriodDescription.enuRegularTL
                    Select Case nPeriodicity

                        Case EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak Then
                                DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)
                                nResult = "3LINE BREAK" & " - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            Else
                                ' The TL wordings pass a template with %1 to %4 markers and the
                                ' values as separate arguments to TL; the recursive base
                                ' description is produced in the same TL wording before it is
                                ' inserted.
                                nResult = TL("3LINE BREAK - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodVolume
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume Then
                                nResult = TL("VOLUME - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("VOLUME - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRange
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRange Then
                                nResult = TL("RANGE - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("RANGE - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenkoV2
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2 Then
                                nResult = TL("RENKO1 - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("RENKO1 - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenko
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko Then
                                nResult = TL("RENKO - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("RENKO - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodHeikinAshi
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi Then
                                nResult = TL("HEIKINASHI")
                            Else
                                nResult = TL("HEIKINASHI - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodPointAndFigure
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure Then
                                nResult = TL("POINT&FIGURE - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("POINT&FIGURE - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodTicks
                            ' TIIf is an ordinary function, so both TL calls run before it picks
                            ' one; the compression is passed to TL as the raw Short value.
                            nResult = modUtility.TIIf(nCompression <= 1, TL("TICK"), TL("%1 TICKS", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodMinutes
                            nResult = modUtility.TIIf(nCompression <= 1, TL("1 MINUTE"), TL("%1 MINUTES", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodDaily
                            nResult = modUtility.TIIf(nCompression <= 1, TL("DAILY"), TL("%1 DAYS", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodWeekly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("WEEKLY"), TL("%1 WEEKS", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodMonthly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("MONTHLY"), TL("%1 MONTHS", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodQuarterly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("QUARTERLY"), TL("%1 QUARTERS", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodYearly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("YEARLY"), TL("%1 YEARS", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodAll
                            nResult = TL("ALL")

                        Case Else
                            nResult = "UNKNOWN"

                    End Select

                ' Nice case keeps the unit suffix in its own case (Pt, Shares, Atr(n)) instead of
                ' uppercasing it, giving for example Range - 2Pt/5 Minutes:T.
                Case enuCPeriodDescription.enuNiceCase
                    Select Case nPeriodicity

                        Case EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak Then
                                DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)
                                nResult = "3Line Break" & " - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            Else
                                nResult = "3Line Break" & " - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodVolume
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume Then
                                nResult = "Volume" & " - " & Format(fParamValue) & sPcUnit
                            Else
                                nResult = "Volume" & " - " & Format(fParamValue) & sPcUnit & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRange
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRange Then
                                nResult = "Range" & " - " & Format(fParamValue) & sPcUnit
                            Else
                                nResult = "Range" & " - " & Format(fParamValue) & sPcUnit & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenkoV2
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2 Then
                                nResult = "Renko1" & " - " & Format(fParamValue) & sPcUnit
                            Else
                                nResult = "Renko1" & " - " & Format(fParamValue) & sPcUnit & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenko
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko Then
                                nResult = "Renko" & " - " & Format(fParamValue) & sPcUnit
                            Else
                                nResult = "Renko" & " - " & Format(fParamValue) & sPcUnit & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodHeikinAshi
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi Then
                                nResult = "HeikinAshi"
                            Else
                                nResult = "HeikinAshi" & " - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodPointAndFigure
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure Then
                                nResult = "Point&Figure" & " - " & Format(fParamValue) & sPcUnit
                            Else
                                nResult = "Point&Figure" & " - " & Format(fParamValue) & sPcUnit & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodTicks
                            nResult = modUtility.TIIf(nCompression <= 1, "Tick", Format(nCompression) & " Ticks")

                        Case EldeLin.enuPeriodicity.enuPeriodMinutes
                            nResult = modUtility.TIIf(nCompression <= 1, "1 Minute", Format(nCompression) & " Minutes")

                        Case EldeLin.enuPeriodicity.enuPeriodDaily
                            nResult = modUtility.TIIf(nCompression <= 1, "Daily", Format(nCompression) & " Days")

                        Case EldeLin.enuPeriodicity.enuPeriodWeekly
                            nResult = modUtility.TIIf(nCompression <= 1, "Weekly", Format(nCompression) & " Weeks")

                        Case EldeLin.enuPeriodicity.enuPeriodMonthly
                            nResult = modUtility.TIIf(nCompression <= 1, "Monthly", Format(nCompression) & " Months")

                        Case EldeLin.enuPeriodicity.enuPeriodQuarterly
                            nResult = modUtility.TIIf(nCompression <= 1, "Quarterly", Format(nCompression) & " Quarters")

                        Case EldeLin.enuPeriodicity.enuPeriodYearly
                            nResult = modUtility.TIIf(nCompression <= 1, "Yearly", Format(nCompression) & " Years")

                        Case EldeLin.enuPeriodicity.enuPeriodAll
                            nResult = "All"

                        Case Else
                            ' Nice case answers Unknown here while the other seven wordings answer
                            ' UNKNOWN. GetTimeframe compares case-insensitively, so the difference
                            ' shows only in displayed text.
                            nResult = "Unknown"

                    End Select

                Case enuCPeriodDescription.enuNiceCaseTL
                    Select Case nPeriodicity

                        Case EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak Then
                                DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)
                                nResult = TL("3Line Break - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                            Else
                                nResult = TL("3Line Break - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodVolume
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume Then
                                nResult = TL("Volume - %1%2", Format(fParamValue), sPcUnit)
                            Else
                                nResult = TL("Volume - %1%2/%3:%4", Format(fParamValue), sPcUnit, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRange
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRange Then
                                nResult = TL("Range - %1%2", Format(fParamValue), sPcUnit)
                            Else
                                nResult = TL("Range - %1%2/%3:%4", Format(fParamValue), sPcUnit, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenkoV2
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2 Then
                                nResult = TL("Renko1 - %1%2", Format(fParamValue), sPcUnit)
                            Else
                                nResult = TL("Renko1 - %1%2/%3:%4", Format(fParamValue), sPcUnit, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenko
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko Then
                                nResult = TL("Renko - %1%2", Format(fParamValue), sPcUnit)
                            Else
                                nResult = TL("Renko - %1%2/%3:%4", Format(fParamValue), sPcUnit, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodHeikinAshi
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi Then
                                nResult = TL("HeikinAshi")
                            Else
                                nResult = TL("HeikinAshi - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodPointAndFigure
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure Then
                                nResult = TL("Point&Figure - %1%2", Format(fParamValue), sPcUnit)
                            Else
                                nResult = TL("Point&Figure - %1%2/%3:%4", Format(fParamValue), sPcUnit, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodTicks
                            nResult = modUtility.TIIf(nCompression <= 1, TL("Tick"), TL("%1 Ticks", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodMinutes
                            nResult = modUtility.TIIf(nCompression <= 1, TL("1 Minute"), TL("%1 Minutes", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodDaily
                            nResult = modUtility.TIIf(nCompression <= 1, TL("Daily"), TL("%1 Days", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodWeekly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("Weekly"), TL("%1 Weeks", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodMonthly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("Monthly"), TL("%1 Months", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodQuarterly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("Quarterly"), TL("%1 Quarters", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodYearly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("Yearly"), TL("%1 Years", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodAll
                            nResult = TL("All")

                        Case Else
                            nResult = "UNKNOWN"

                    End Select

                ' The short wording joins the base with a comma instead of a slash, as in RN -
                ' 2P,5 M:T. ParseTimeframe splits a base off only at '/', so such text takes its
                ' dash-only path.
                Case enuCPeriodDescription.enuShort
                    Select Case nPeriodicity

                        Case EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak Then
                                DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)
                                nResult = "3LPB" & " - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            Else
                                nResult = "3LPB" & " - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodVolume
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume Then
                                nResult = "VOL" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "VOL" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "," & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRange
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRange Then
                                nResult = "RN" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "RN" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "," & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenkoV2
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2 Then
                                nResult = "RK" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "RK" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "," & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        ' Renko and RenkoV2 both print RK in the short wordings, so their texts
                        ' are identical. GetTimeframe tests RenkoV2 first, which decides how such
                        ' text is read back.
                        Case EldeLin.enuPeriodicity.enuPeriodRenko
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko Then
                                nResult = "RK" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "RK" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "," & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodHeikinAshi
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi Then
                                nResult = "HA"
                            Else
                                nResult = "HA" & " - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodPointAndFigure
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure Then
                                nResult = "P&F" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "P&F" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "," & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        ' The short wordings abbreviate most units but keep DAY/DAYS for daily (3
                        ' DAYS), while the extra short ones use 3 D.
                        Case EldeLin.enuPeriodicity.enuPeriodTicks
                            nResult = modUtility.TIIf(nCompression <= 1, "T", Format(nCompression) & " T")

                        Case EldeLin.enuPeriodicity.enuPeriodMinutes
                            nResult = modUtility.TIIf(nCompression <= 1, "1 M", Format(nCompression) & " M")

                        Case EldeLin.enuPeriodicity.enuPeriodDaily
                            nResult = modUtility.TIIf(nCompression <= 1, "DAY", Format(nCompression) & " DAYS")

                        Case EldeLin.enuPeriodicity.enuPeriodWeekly
                            nResult = modUtility.TIIf(nCompression <= 1, "WK", Format(nCompression) & " WK")

                        Case EldeLin.enuPeriodicity.enuPeriodMonthly
                            nResult = modUtility.TIIf(nCompression <= 1, "MN", Format(nCompression) & " MN")

                        Case EldeLin.enuPeriodicity.enuPeriodQuarterly
                            nResult = modUtility.TIIf(nCompression <= 1, "QT", Format(nCompression) & " QT")

                        Case EldeLin.enuPeriodicity.enuPeriodYearly
                            nResult = modUtility.TIIf(nCompression <= 1, "YR", Format(nCompression) & " YR")

                        Case EldeLin.enuPeriodicity.enuPeriodAll
                            nResult = "ALL"

                        Case Else
                            nResult = "UNKNOWN"

                    End Select

                Case enuCPeriodDescription.enuShortTL
                    Select Case nPeriodicity

                        Case EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak Then
                                DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)
                                nResult = TL("3LPB - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                            Else
                                nResult = TL("3LPB - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodVolume
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume Then
                                nResult = TL("VOL - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("VOL - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRange
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRange Then
                                nResult = TL("RN - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("RN - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenkoV2
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2 Then
                                nResult = TL("RK - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("RK - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenko
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko Then
                                nResult = TL("RK - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("RK - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodHeikinAshi
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi Then
                                nResult = TL("HA")
                            Else
                                nResult = TL("HA - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodPointAndFigure
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure Then
                                nResult = TL("P&F - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("P&F - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodTicks
                            nResult = modUtility.TIIf(nCompression <= 1, TL("T"), TL("%1 T", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodMinutes
                            nResult = modUtility.TIIf(nCompression <= 1, TL("1 M"), TL("%1 M", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodDaily
                            nResult = modUtility.TIIf(nCompression <= 1, TL("DAY"), TL("%1 DAYS", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodWeekly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("WK"), TL("%1 WK", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodMonthly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("MN"), TL("%1 MN", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodQuarterly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("QT"), TL("%1 QT", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodYearly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("YR"), TL("%1 YR", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodAll
                            nResult = TL("ALL")

                        Case Else
                            nResult = "UNKNOWN"

                    End Select

                ' Extra short drops the spaces around the dash only for three-line-break
                ' (3LPB-...), separates the base with a slash again and reduces All to A.
                Case enuCPeriodDescription.enuXShort
                    Select Case nPeriodicity

                        Case EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak Then
                                DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)
                                nResult = "3LPB" & "-" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            Else
                                nResult = "3LPB" & "-" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodVolume
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume Then
                                nResult = "V" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "V" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRange
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRange Then
                                nResult = "RN" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "RN" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenkoV2
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2 Then
                                nResult = "RK" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "RK" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenko
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko Then
                                nResult = "RK" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "RK" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodHeikinAshi
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi Then
                                nResult = "HA"
                            Else
                                nResult = "HA" & " - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodPointAndFigure
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure Then
                                nResult = "PF" & " - " & Format(fParamValue) & sPcUnit.ToUpper
                            Else
                                nResult = "PF" & " - " & Format(fParamValue) & sPcUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & sTB
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodTicks
                            nResult = modUtility.TIIf(nCompression <= 1, "T", Format(nCompression) & " T")

                        Case EldeLin.enuPeriodicity.enuPeriodMinutes
                            nResult = modUtility.TIIf(nCompression <= 1, "1 M", Format(nCompression) & " M")

                        Case EldeLin.enuPeriodicity.enuPeriodDaily
                            nResult = modUtility.TIIf(nCompression <= 1, "D", Format(nCompression) & " D")

                        Case EldeLin.enuPeriodicity.enuPeriodWeekly
                            nResult = modUtility.TIIf(nCompression <= 1, "W", Format(nCompression) & " W")

                        Case EldeLin.enuPeriodicity.enuPeriodMonthly
                            nResult = modUtility.TIIf(nCompression <= 1, "MN", Format(nCompression) & " MN")

                        Case EldeLin.enuPeriodicity.enuPeriodQuarterly
                            nResult = modUtility.TIIf(nCompression <= 1, "Q", Format(nCompression) & " Q")

                        Case EldeLin.enuPeriodicity.enuPeriodYearly
                            nResult = modUtility.TIIf(nCompression <= 1, "Y", Format(nCompression) & " Y")

                        Case EldeLin.enuPeriodicity.enuPeriodAll
                            nResult = "A"

                        Case Else
                            nResult = "UNKNOWN"

                    End Select

                Case enuCPeriodDescription.enuXShortTL
                    Select Case nPeriodicity

                        Case EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak Then
                                DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)
                                nResult = TL("3LPB-%1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                            Else
                                nResult = TL("3LPB-%1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodVolume
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume Then
                                nResult = TL("V - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("V - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRange
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRange Then
                                nResult = TL("RN - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("RN - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenkoV2
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2 Then
                                nResult = TL("RK - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("RK - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodRenko
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko Then
                                nResult = TL("RK - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("RK - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodHeikinAshi
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi Then
                                nResult = TL("HA")
                            Else
                                nResult = TL("HA - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodPointAndFigure
                            If nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure Then
                                nResult = TL("PF - %1%2", Format(fParamValue), sPcUnit.ToUpper)
                            Else
                                nResult = TL("PF - %1%2/%3:%4", Format(fParamValue), sPcUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), sTB)
                            End If

                        Case EldeLin.enuPeriodicity.enuPeriodTicks
                            nResult = modUtility.TIIf(nCompression <= 1, TL("T"), TL("%1 T", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodMinutes
                            nResult = modUtility.TIIf(nCompression <= 1, TL("1 M"), TL("%1 M", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodDaily
                            nResult = modUtility.TIIf(nCompression <= 1, TL("D"), TL("%1 D", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodWeekly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("W"), TL("%1 W", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodMonthly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("MN"), TL("%1 MN", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodQuarterly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("Q"), TL("%1 Q", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodYearly
                            nResult = modUtility.TIIf(nCompression <= 1, TL("Y"), TL("%1 Y", nCompression))

                        Case EldeLin.enuPeriodicity.enuPeriodAll
                            nResult = TL("A")

                        Case Else
                            nResult = "UNKNOWN"

                    End Select

                Case Else
                    nResult = "UNKNOWN"

            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            ' An accepted exception anywhere above, including the no-parameters exception, is
            ' logged here and execution continues to the Return with nResult as far as it was set.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

        ' Single exit for all wordings. After an accepted exception the result can be Nothing,
        ' which the StrComp tests in GetTimeframe treat as an empty string.
        Return nResult

    End Function

    ''' <summary>
    ''' Returns a CPeriodicity (CPeriodicity::periodicity, compresison..)
    ''' from the string representation of a period.
    ''' e.g. $Description = "5 min"
    ''' </summary>
    ''' <param name="sDescription">Descriptive string of the period object.</param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="nFormat">Format of the description</param>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub GetTimeframe( _
        ByVal sDescription As String, _
        ByVal nFormat As enuCPeriodDescription, _
        ByRef nPeriodicity As EldeLin.enuPeriodicity, _
        ByRef nCompression As Short, _
        Optional ByRef nBasePeriodicity As EldeLin.enuPeriodicity = EldeLin.enuPeriodicity.enuPeriodTicks, _
        Optional ByRef nBaseCompression As Short = 0, _
        Optional ByRef sParameters As String = Nothing)

        Dim sNativeInfo As String = String.Empty
        Dim sBasePeriodicity As String, sDescr As String
        Dim nUnit As EldeLin.enuPriceUnit, fValue As Single

        Try
            ' The outputs start as the sentinel -100 and compression 1; if no case below matches,
            ' the caller gets -100 together with the parsed leading number.
            nPeriodicity = -100 'Constants.PERIODICITY_NONE
            nCompression = 1

            ' Empty or blank text leaves periodicity -100 and compression 1 and does not touch the
            ' base or parameter outputs, so a description setter given such text keeps its old
            ' base and parameters.
            If sDescription Is Nothing OrElse sDescription.Trim.Length = 0 Then Exit Sub

            ' A single Replace pass turns two spaces into one, but a run of three or four spaces
            ' still leaves two, and such text will not match any generated description.
            sDescription = sDescription.Replace("  ", " ")
            ' Splits the text into parts. The head, plus the parameter text for slash text, goes
            ' into sBasePeriodicity and the part after the dash into sDescr. For text with a dash,
            ' sParameters, nUnit and fValue are rebuilt from the parameter characters; text
            ' without one leaves sParameters as the caller passed it.
            ParseTimeframe(sDescription, sBasePeriodicity, sDescr, sParameters, nUnit, fValue)

            ' Takes the longest numeric prefix of up to five characters as the compression, so '15
            ' minutes' yields 1 and then 15; a prefix beyond the Short range makes CShort throw
            ' inside the Try.
            If IsNumeric(Left$(sDescription, 1)) Then
                nCompression = CShort(Left$(sDescription, 1))
            End If
            If IsNumeric(Left$(sDescription, 2)) Then
                nCompression = CShort(Left$(sDescription, 2))
            End If
            If IsNumeric(Left$(sDescription, 3)) Then
                nCompression = CShort(Left$(sDescription, 3))
            End If
            If IsNumeric(Left$(sDescription, 4)) Then
                nCompression = CShort(Left$(sDescription, 4))
            End If
            If IsNumeric(Left$(sDescription, 5)) Then
                nCompression = CShort(Left$(sDescription, 5))
            End If
            ' Zero, negative or absent numbers become 1, matching the singular texts such as DAILY
            ' that GetDescription prints for compression 1 or less.
            If nCompression <= 0 Then nCompression = 1

            ' Select Case True evaluates the case expressions in order and stops at the first
            ' True, so candidates are generated only until one matches. Plain periodicities are
            ' compared with the whole text, calculated ones with the head that ParseTimeframe
            ' split off.
            Select Case True
                ' Example: '5 minutes' in enuRegular generates 5 MINUTES, which matches under
                ' vbTextCompare. The result is minutes 5, and the time-based rule at the end makes
                ' minutes 5 the base too.
                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodMinutes, nCompression, nFormat), sDescription, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMinutes

                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodDaily, nCompression, nFormat), sDescription, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodDaily

                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodWeekly, nCompression, nFormat), sDescription, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodWeekly

                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodMonthly, nCompression, nFormat), sDescription, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMonthly

                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodQuarterly, nCompression, nFormat), sDescription, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodQuarterly

                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodYearly, nCompression, nFormat), sDescription, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodYearly

                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodTicks, nCompression, nFormat), sDescription, vbTextCompare) = 0
                    ' Ticks get a fixed base of minutes 1 because IsTimeBased is False for ticks,
                    ' so the rule at the end does not set one.
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodTicks
                    nBasePeriodicity = EldeLin.enuPeriodicity.enuPeriodMinutes
                    nBaseCompression = 1

                'CHART PATTERN?
                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodThreeLineBreak, nCompression, nFormat).Split("-"c)(0).Trim, sBasePeriodicity, vbTextCompare) = 0
                    ' Chart patterns and calculated periodicities compare only the head before the
                    ' base (sBasePeriodicity); a 3-line-break's candidate text carries its decoded
                    ' base, so only its part before the first '-' is compared. The base text is
                    ' then parsed through a recursive call.
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
                    ' The recursive call parses the base text into nBasePeriodicity and
                    ' nBaseCompression. Both are then packed into the main compression as (base <<
                    ' 12) + compression, which GetDescription decodes again when the base equals
                    ' three-line-break. The recursion receives no sParameters, so the outer
                    ' parameters stay as ParseTimeframe left them.
                    GetTimeframe(sDescr, nFormat, nBasePeriodicity, nBaseCompression)
                    nCompression = CodeCompression(nBasePeriodicity, nBaseCompression)

                ' Heikin-Ashi compares its whole head, such as HeikinAshi from 'HeikinAshi - 5
                ' Minutes' in nice case, and stores its base and packed compression the same way
                ' as three-line-break.
                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodHeikinAshi, nCompression, nFormat), sBasePeriodicity, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi
                    GetTimeframe(sDescr, nFormat, nBasePeriodicity, nBaseCompression)
                    nCompression = CodeCompression(nBasePeriodicity, nBaseCompression)


                'NON-TIMEBASED PERIODICITY?
                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodVolume, nCompression, sParameters, nFormat), sBasePeriodicity, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume
                    GetTimeframe(sDescr, nFormat, nBasePeriodicity, nBaseCompression)
                    ' Volume in points stores compression 1. Any other unit packs unit and value
                    ' with CodeCompressionV1, where a value of 2.5 becomes 25 in the low 13 bits.
                    If nUnit = EldeLin.enuPriceUnit.enuPriceUnitPoints Then
                        nCompression = 1
                    Else
                        nCompression = CodeCompressionV1(nUnit, fValue)
                    End If

                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodRange, nCompression, sParameters, nFormat), sBasePeriodicity, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRange
                    GetTimeframe(sDescr, nFormat, nBasePeriodicity, nBaseCompression)
                    ' Range, RenkoV2 and point-and-figure pack with CodeCompressionV1 (unit from
                    ' bit 13 up, value in tenths below), while Renko uses the three-field
                    ' CodeCompression that also keeps the base compression.
                    nCompression = CodeCompressionV1(nUnit, fValue)

                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodRenkoV2, nCompression, sParameters, nFormat), sBasePeriodicity, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2
                    GetTimeframe(sDescr, nFormat, nBasePeriodicity, nBaseCompression)
                    nCompression = CodeCompressionV1(nUnit, fValue)

                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodRenko, nCompression, sParameters, nFormat), sBasePeriodicity, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko
                    GetTimeframe(sDescr, nFormat, nBasePeriodicity, nBaseCompression)
                    ' Packs the base compression from bit 10, the unit in bits 8-9 and the value
                    ' in twentieths in the low byte; base 5 with value 2.5 gives 5120 + unit * 256
                    ' + 50.
                    nCompression = CodeCompression(nBaseCompression, nUnit, fValue)

                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodPointAndFigure, nCompression, sParameters, nFormat), sBasePeriodicity, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure
                    GetTimeframe(sDescr, nFormat, nBasePeriodicity, nBaseCompression)
                    nCompression = CodeCompressionV1(nUnit, fValue)

                ' All and Invalid come last. The Invalid candidate generates the UNKNOWN text
                ' (Unknown in nice case), so text reading unknown maps to enuPeriodInvalid.
                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodAll, nCompression, nFormat), sDescription, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodAll

                Case StrComp(GetDescription(EldeLin.enuPeriodicity.enuPeriodInvalid, nCompression, nFormat), sDescription, vbTextCompare) = 0
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid

            End Select

            ' Plain time-based periods become their own base, while ticks, -100 and calculated
            ' periods keep the base set above. Heikin-Ashi is both time-based and calculated, so
            ' it is excluded here. And is used, so both tests always run.
            If IsTimeBased(nPeriodicity) And IsCalculated(nPeriodicity) = False Then
                nBasePeriodicity = nPeriodicity
                nBaseCompression = nCompression
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    '---------------------------------------------------------------------------------------
    ' Property: Intraday
    '---------------------------------------------------------------------------------------
    ''' <summary>
    ''' True if the current period is an intraday period.
    ''' </summary>
    Public ReadOnly Property Intraday() As Boolean Implements EldeLin.IPeriod.Intraday
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' Tests only the stored main periodicity, so only minutes and ticks count as
                ' intraday, whatever the base timeframe.
                Intraday = IsIntradayPeriodicity(mnPeriodicity)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    '---------------------------------------------------------------------------------------
    ' Property: TimeBased
    '---------------------------------------------------------------------------------------
    ''' <summary>
    ''' True if the current period is time based.
    ''' </summary>
    Public ReadOnly Property TimeBased() As Boolean Implements EldeLin.IPeriod.TimeBased
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' Also True for Heikin-Ashi, whose bars are calculated but time-based; ticks and
                ' the other calculated types give False.
                TimeBased = IsTimeBased(mnPeriodicity)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    '---------------------------------------------------------------------------------------
    ' Property: Calculated
    '---------------------------------------------------------------------------------------
    ''' <summary>
    ''' True if the current period is a calculated time frame such as Renko.
    ''' </summary>
    Public ReadOnly Property Calculated() As Boolean Implements EldeLin.IPeriod.Calculated
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' Heikin-Ashi is True here and in TimeBased at once, while ticks are neither
                ' calculated nor time-based.
                Calculated = IsCalculated(mnPeriodicity)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    '---------------------------------------------------------------------------------------
    ' Method: IsIntradayPeriodicity
    '---------------------------------------------------------------------------------------
    ''' <summary>
    ''' True if the period is an intraday period.
    ''' </summary>
    ''' <param name="nPeriodicity">The Period's periodicity.</param>
    ''' <returns>True if the period is based on trade bars.</returns>
    ''' <remarks>
    ''' Use a static reference to this function. It is an alternative to using
    ''' CPeriod.Intraday which works on the current instance.
    ''' </remarks>
    '''---------------------------------------------------------------------------------------
    Public Shared Function IsIntradayPeriodicity(ByVal nPeriodicity As EldeLin.enuPeriodicity) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' Only minutes and ticks count as intraday. FieldPrefix uses this to print their
            ' compression even when it is 1, as in m1_.
            IsIntradayPeriodicity = nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMinutes OrElse _
                 nPeriodicity = EldeLin.enuPeriodicity.enuPeriodTicks

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '---------------------------------------------------------------------------------------
    ' Method: IsTimeBased
    '---------------------------------------------------------------------------------------
    ''' <summary>
    ''' True if the period is time based.
    ''' </summary>
    ''' <returns>
    ''' True if the period is an intraday period or
    ''' interpolated from an intraday period or
    ''' if its derived from using a time-based base period
    ''' (HA for example).
    ''' </returns>
    ''' <remarks>
    ''' Use a static reference to this function. It is an alternative to using
    ''' CPeriod.TimeBased which works on the current instance.
    ''' </remarks>
    '''---------------------------------------------------------------------------------------
    Public Shared Function IsTimeBased(ByVal nPeriodicity As EldeLin.enuPeriodicity) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' Seven periodicities: minutes, the five from daily to yearly, and Heikin-Ashi. Ticks,
            ' All and the other calculated types are not time-based.
            IsTimeBased = nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMinutes OrElse _
                 nPeriodicity = EldeLin.enuPeriodicity.enuPeriodDaily OrElse _
                 nPeriodicity = EldeLin.enuPeriodicity.enuPeriodWeekly OrElse _
                 nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMonthly OrElse _
                 nPeriodicity = EldeLin.enuPeriodicity.enuPeriodQuarterly OrElse _
                 nPeriodicity = EldeLin.enuPeriodicity.enuPeriodYearly OrElse _
                 nPeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '---------------------------------------------------------------------------------------
    ' Method: IsCalculated (True if the current period is a calculated time frame such as Renko)
    '---------------------------------------------------------------------------------------
    ''' <summary>
    ''' True if the period is calculated.
    ''' </summary>
    ''' <returns>
    ''' True if the period is one of a list of 'known' periods.  They are either time-based
    ''' or have a calculated base.
    ''' </returns>
    ''' <remarks>
    ''' Use a static reference to this function. It is an alternative to using
    ''' CPeriod.Calculated which works on the current instance.
    ''' </remarks>
    '''---------------------------------------------------------------------------------------
    Public Shared Function IsCalculated(ByVal nPeriodicity As EldeLin.enuPeriodicity) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' Eight periodicities count as calculated. ComparePC uses this to sort calculated ones
            ' after the rest when an enum value of 1 or below is involved, and GetTimeframe uses
            ' it to keep them from becoming their own base.
            IsCalculated = nPeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodKagi OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2 OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRange OrElse _
                 nPeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    '-----------------------------------------------------------
    ' Property: HasParameters
    ' This routine returns a boolean on whether we use parameters
    ' when asking for the time series for this timeframe.
    '-----------------------------------------------------------
    ''' <summary>
    ''' True if the timeframe maybe needs parameters.
    ''' (Not True for ticks or minutes.)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Use a static reference to this function.
    ''' </remarks>
    Public Shared Function HasParameters(ByVal nPeriodicity As EldeLin.enuPeriodicity) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' Six periodicities need a parameter string. Three-line-break and Heikin-Ashi are
            ' calculated but take none, so GetDescription does not demand one for them and prints
            ' no value or T/B tail.
            HasParameters = nPeriodicity = EldeLin.enuPeriodicity.enuPeriodKagi OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRange OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2 OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Property: NonTimeBased
    '-----------------------------------------------------------
    ''' <summary>
    ''' True if the timeframe is non-Timebased (ticks and calculated bars).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Use a static reference to this function.
    ''' </remarks>
    Public Shared Function IsNonTimeBased(ByVal nPeriodicity As EldeLin.enuPeriodicity) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' Ticks plus every calculated type except Heikin-Ashi; SetPCFromFuzzyDescription skips
            ' its 1000 cap for these.
            IsNonTimeBased = nPeriodicity = EldeLin.enuPeriodicity.enuPeriodTicks OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRange OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodKagi OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2 OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure OrElse _
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Function Clone() As CPeriod

        Dim sNativeInfo As String = String.Empty

        Try
            ' All fields are value types or an immutable String, so the copy constructor yields a
            ' period that shares no changeable state with this one.
            Clone = New CPeriod(Me)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Property AnalyzeStrategies() As Boolean

        Get
            Dim sNativeInfo As String = String.Empty

            Try
                AnalyzeStrategies = mbAnalyzeStrategies

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal bAnalyzeStrategies As Boolean)

            mbAnalyzeStrategies = bAnalyzeStrategies

        End Set

    End Property

    Public Property AnalyzePatterns() As Boolean

        Get
            Dim sNativeInfo As String = String.Empty

            Try
                AnalyzePatterns = mbAnalyzePatterns

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal bAnalyzePatterns As Boolean)

            mbAnalyzePatterns = bAnalyzePatterns

        End Set

    End Property

    Public Property Analyze() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' Or on two Booleans makes Analyze True when either flag is set; setting it writes
                ' the same value into both flags.
                Analyze = mbAnalyzeStrategies Or mbAnalyzePatterns

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal bAnalyze As Boolean)

            mbAnalyzeStrategies = bAnalyze
            mbAnalyzePatterns = bAnalyze

        End Set
    End Property

    ''' <summary>
    ''' Implements IPeriod.NumBarsToLoad under a different name, so interface callers reach
    ''' mnLastBars through NumBarsToLoad.
    ''' </summary>
    Public Property LastBars() As Integer Implements EldeLin.IPeriod.NumBarsToLoad

        Get
            Dim sNativeInfo As String = String.Empty

            Try
                LastBars = mnLastBars

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal nLastBars As Integer)

            mnLastBars = nLastBars

        End Set
    End Property

    Public Property MinRecs() As Integer

        Get
            Dim sNativeInfo As String = String.Empty

            Try
                MinRecs = mnMinRecs

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal nMinRecs As Integer)

            mnMinRecs = nMinRecs

        End Set

    End Property


    ''' <summary>
    ''' Read-only: periodicity and compression change only through Initialize, the description
    ''' setters and the SetPCFromFuzzyDescription methods.
    ''' </summary>
    Public ReadOnly Property Periodicity() As EldeLin.enuPeriodicity

        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Periodicity = mnPeriodicity

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public ReadOnly Property Compression() As Short
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Compression = mnCompression

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public ReadOnly Property BasePeriodicity() As EldeLin.enuPeriodicity
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                BasePeriodicity = mnBasePeriodicity

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public ReadOnly Property BaseCompression() As Short
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                BaseCompression = mnBaseCompression

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' The interface implementations return the fields directly, without the logging wrapper the
    ''' public getters use.
    ''' </summary>
    Private ReadOnly Property IPeriod_Periodicity() As EldeLin.enuPeriodicity Implements EldeLin.IPeriod.Periodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Private ReadOnly Property IPeriod_Compression() As Short Implements EldeLin.IPeriod.Compression
        Get
            Return mnCompression
        End Get
    End Property

    Private ReadOnly Property IPeriod_BasePeriodicity() As EldeLin.enuPeriodicity Implements EldeLin.IPeriod.BasePeriodicity
        Get
            Return mnBasePeriodicity
        End Get
    End Property

    Private ReadOnly Property IPeriod_BaseCompression() As Short Implements EldeLin.IPeriod.BaseCompression
        Get
            Return mnBaseCompression
        End Get
    End Property


    Public ReadOnly Property Parameters() As String Implements EldeLin.IPeriod.Parameters
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Parameters = msParameters

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Public Property Description() As String Implements EldeLin.IPeriod.Description
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' For a parameterized periodicity without parameters the core GetDescription
                ' throws inside its own Try; this getter sees that exception only if the core's
                ' When filter rejects it.
                Description = GetDescription(mnPeriodicity, mnCompression, mnBasePeriodicity, _
                    mnBaseCompression, msParameters, CPeriod.enuCPeriodDescription.enuRegular)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal sDescription As String)

            ' The fields are passed ByRef, so GetTimeframe writes periodicity, compression, base
            ' and parameters in place. Text without a dash leaves msParameters untouched. Empty
            ' text resets periodicity to -100 and compression to 1 and leaves base and parameters
            ' as they were.
            GetTimeframe(sDescription, enuCPeriodDescription.enuRegular, _
                mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)

        End Set

    End Property

    Public Property DescriptionNiceCase() As String
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                DescriptionNiceCase = GetDescription(mnPeriodicity, mnCompression, _
                    mnBasePeriodicity, mnBaseCompression, msParameters, CPeriod.enuCPeriodDescription.enuNiceCase)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal sDescription As String)

            ' Each setter parses with the same wording its getter prints, so text from one wording
            ' property must be set back through that same property to match.
            GetTimeframe(sDescription, enuCPeriodDescription.enuNiceCase, _
                mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)

        End Set

    End Property

    Public Property DescriptionNiceCaseTL() As String
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                DescriptionNiceCaseTL = GetDescription(mnPeriodicity, mnCompression, _
                    mnBasePeriodicity, mnBaseCompression, msParameters, CPeriod.enuCPeriodDescription.enuNiceCaseTL)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal sDescription As String)

            GetTimeframe(sDescription, enuCPeriodDescription.enuNiceCaseTL, _
                mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)

        End Set

    End Property

    Public Property DescriptionTL() As String Implements EldeLin.IPeriod.DescriptionTL
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                DescriptionTL = GetDescription(mnPeriodicity, mnCompression, _
                    mnBasePeriodicity, mnBaseCompression, msParameters, CPeriod.enuCPeriodDescription.enuRegularTL)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal sDescription As String)

            ' The candidates are generated with TL at parse time, so translated text parses back
            ' only while TL returns the same wording it did when the text was produced.
            GetTimeframe(sDescription, enuCPeriodDescription.enuRegularTL, _
                mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)

        End Set

    End Property

    Public Property ShortDescription() As String Implements EldeLin.IPeriod.ShortDescription
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ShortDescription = GetDescription(mnPeriodicity, mnCompression, _
                    mnBasePeriodicity, mnBaseCompression, msParameters, CPeriod.enuCPeriodDescription.enuShort)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal sDescription As String)

            GetTimeframe(sDescription, enuCPeriodDescription.enuShort, _
                mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)

        End Set
    End Property

    Public Property ShortDescriptionTL() As String Implements EldeLin.IPeriod.ShortDescriptionTL
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ShortDescriptionTL = GetDescription(mnPeriodicity, mnCompression, _
                    mnBasePeriodicity, mnBaseCompression, msParameters, CPeriod.enuCPeriodDescription.enuShortTL)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal sDescription As String)

            GetTimeframe(sDescription, enuCPeriodDescription.enuShortTL, _
                mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)

        End Set
    End Property


    Public Property XShortDescription() As String Implements EldeLin.IPeriod.XShortDescription
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                XShortDescription = GetDescription(mnPeriodicity, mnCompression, _
                    mnBasePeriodicity, mnBaseCompression, msParameters, CPeriod.enuCPeriodDescription.enuXShort)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal sDescription As String)

            GetTimeframe(sDescription, enuCPeriodDescription.enuXShort, _
                 mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)

        End Set
    End Property

    Public Property XShortDescriptionTL() As String Implements EldeLin.IPeriod.XShortDescriptionTL
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                XShortDescriptionTL = GetDescription(mnPeriodicity, mnCompression, _
                    mnBasePeriodicity, mnBaseCompression, msParameters, CPeriod.enuCPeriodDescription.enuXShortTL)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal sDescription As String)

            GetTimeframe(sDescription, enuCPeriodDescription.enuXShortTL, _
                mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)

        End Set
    End Property


    Public Overrides Function ToString() As String

        Dim sNativeInfo As String = String.Empty

        Try
            ' Uses the translated short wording, so this text depends on TL and differs from
            ' Description.
            ToString = ShortDescriptionTL

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Set periodicity and compression from a string
    '-----------------------------------------------------------
    Public Sub SetPCFromFuzzyDescription(ByVal sDescription As String)

        Dim sNativeInfo As String = String.Empty

        Try
            ' Runs the guessing first, then clamps its result again: compression 0 or less becomes
            ' 1, compressions above 1000 are cut to 1000 for periodicities IsNonTimeBased rejects,
            ' and LimitCompression runs once more. Only periodicity and compression are written;
            ' base and parameters stay as they were.
            SetPCFromFuzzyDescriptionUnSafe(sDescription)

            'correct for Compression
            Dim nPeriodicity As EldeLin.enuPeriodicity = mnPeriodicity
            Dim nCompression As Short = mnCompression

            If nCompression <= 0 Then
                nCompression = 1
            End If

            ' Example: daily 5000 is cut to 1000, while ticks 5000 keeps its value because ticks
            ' are non-time-based; weekly above 15 has already been reset to 1 by LimitCompression.
            If Not CPeriod.IsNonTimeBased(nPeriodicity) AndAlso nCompression > 1000 Then
                nCompression = 1000
            End If

            nCompression = LimitCompression(nPeriodicity, nCompression)

            mnPeriodicity = nPeriodicity
            mnCompression = nCompression

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    '-----------------------------------------------------------
    ' Method: SetPCFromFuzzyDescriptionUnSafe
    ' purpose:  attempts to guess the periodicity and compression
    ' from a string description.
    '-----------------------------------------------------------
    Public Sub SetPCFromFuzzyDescriptionUnSafe(ByVal sDescription As String)

        Dim sNativeInfo As String = String.Empty
        Dim nPeriodicity As EldeLin.enuPeriodicity
        Dim nCompression As Short

        Try
            Dim i As Integer

            ' Starts as enuPeriodInvalid. Each test below fires only while nothing has matched, so
            ' the order of the tests decides which reading wins.
            nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid

            ' The daily test comes first, so it needs no state check: a D among the first four
            ' characters means daily, as with '5 day', where D is at position 3. InStr is 1-based
            ' and returns 0 when the text lacks the letter, which the range checks reject.
            i = InStr(sDescription, "D", vbTextCompare)
            If i >= 1 And i <= 4 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodDaily

            i = InStr(sDescription, "W", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 AndAlso i <= 4 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodWeekly

            i = InStr(sDescription, "MN", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 AndAlso i <= 4 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMonthly

            i = InStr(sDescription, "MO", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 AndAlso i <= 4 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMonthly

            i = InStr(sDescription, "Q", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 AndAlso i <= 4 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodQuarterly

            i = InStr(sDescription, "Y", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 AndAlso i <= 4 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodYearly

            ' From here single letters may sit up to position 5: '15 min' has no earlier letter
            ' and finds M at position 4, giving minutes. Because M, T, V and R are tested before
            ' the multi-letter names, 'RK' is read as range (R at position 1) before the renko
            ' tests run.
            i = InStr(sDescription, "M", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 AndAlso i <= 5 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMinutes

            i = InStr(sDescription, "T", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 AndAlso i <= 5 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodTicks

            i = InStr(sDescription, "V", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 AndAlso i <= 5 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume

            i = InStr(sDescription, "R", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 AndAlso i <= 5 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRange

            ' The multi-letter tests from here on match anywhere in the text, except 3L, which
            ' must start within the first three characters.
            i = InStr(sDescription, "3L", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 AndAlso i <= 3 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak

            ' RK1 and RENKO1 are tested before RK and RENKO because the shorter names are
            ' contained in the longer ones.
            i = InStr(sDescription, "RK1", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2

            i = InStr(sDescription, "RENKO1", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2

            i = InStr(sDescription, "RK", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko

            i = InStr(sDescription, "RENKO", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko

            i = InStr(sDescription, "HA", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi

            i = InStr(sDescription, "HeikinAshi", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi

            i = InStr(sDescription, "Point&Figure", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure

            i = InStr(sDescription, "P&F", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure

            i = InStr(sDescription, "PF", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure

            i = InStr(sDescription, "KG", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodKagi

            i = InStr(sDescription, "KAGI", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodKagi

            i = InStr(sDescription, "PF", vbTextCompare)
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid AndAlso i >= 1 Then nPeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure

            ' Same leading-number rule as GetTimeframe; nCompression is still 0 when no number
            ' leads, which the line after these tests turns into 1.
            If IsNumeric(Left$(sDescription, 1)) Then
                nCompression = CShort(Left$(sDescription, 1))
            End If
            If IsNumeric(Left$(sDescription, 2)) Then
                nCompression = CShort(Left$(sDescription, 2))
            End If
            If IsNumeric(Left$(sDescription, 3)) Then
                nCompression = CShort(Left$(sDescription, 3))
            End If
            If IsNumeric(Left$(sDescription, 4)) Then
                nCompression = CShort(Left$(sDescription, 4))
            End If
            If IsNumeric(Left$(sDescription, 5)) Then
                nCompression = CShort(Left$(sDescription, 5))
            End If

            If nCompression <= 0 Then nCompression = 1

            ' Keeps the compression for weekly up to 15 and for the listed intraday, daily and
            ' calculated types. Monthly, quarterly, yearly and anything unmatched get 1, so '3
            ' months' ends as monthly 1.
            nCompression = LimitCompression(nPeriodicity, nCompression)

            mnPeriodicity = nPeriodicity
            mnCompression = nCompression

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    '-----------------------------------------------------------
    ' Method: Key
    '-----------------------------------------------------------
    ''' <summary>
    ''' A key representing this period and values used to build it.
    ''' </summary>
    ''' <returns>String.</returns>
    ''' <remarks></remarks>
    Public Function Key() As String

        Dim sNativeInfo As String = String.Empty

        Try
            ' Built from the five stored timeframe values only. The analysis flags and bar counts
            ' are not part of it, so periods differing only in those share a key.
            Key = MakeKey(mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Generates a key based on this periods params.  This key may be used for indexing and 
    ''' other means of uniquely identifying this particular period.
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="nBasePeriodicity"></param>
    ''' <param name="nBaseCompression"></param>
    ''' <param name="sParameters"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeKey( _
        ByVal nPeriodicity As EldeLin.enuPeriodicity, _
        ByVal nCompression As Short, _
        ByVal nBasePeriodicity As EldeLin.enuPeriodicity, _
        ByVal nBaseCompression As Short, _
        ByVal sParameters As String _
    ) As String

        Dim sNativeInfo As String = String.Empty

        Try
            ' Periodicity and compression are padded to three digits, the base values are not
            ' padded, and a Nothing parameter string becomes empty. Compression 5 with base
            ' compression 5 and no parameters gives <p>_005_<bp>_5_, where <p> and <bp> are the
            ' enum values.
            MakeKey = Format$(CInt(nPeriodicity), "000") & "_" & Format$(CInt(nCompression), "000") & _
                "_" & Format$(CInt(nBasePeriodicity), "0") & "_" & Format$(CInt(nBaseCompression), "0") & "_" & _
                TIIf(sParameters Is Nothing, "", sParameters)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' FieldPrefixVB60
    '-----------------------------------------------------------
    Public Function FieldPrefixVB60(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As String

        Dim sNativeInfo As String = String.Empty

        Try
            FieldPrefixVB60 = FieldPrefix(nPeriodicity, nCompression)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' FieldPrefix
    '-----------------------------------------------------------
    Public Function FieldPrefix() As String

        Dim sNativeInfo As String = String.Empty

        Try
            ' Uses only periodicity and compression; base and parameters do not appear in the
            ' prefix.
            FieldPrefix = FieldPrefix(mnPeriodicity, mnCompression)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' FieldPrefix
    '-----------------------------------------------------------
    '''<summary>
    ''' The Field prefix identifies the intraday Periodicity and
    ''' compression in a prefix string. We omit it only when
    ''' Periodicity is daily and compression 1.
    '''</summary>
    '''<param name="nPeriodicity">The timeframe's periodicity</param>
    '''<param name="nCompression">The timeframe's compression</param>
    '''<returns>(t/i/d/w/m/q/y|CC_)+</returns>
    '''<remarks>
    ''' Only existing primarily or TFO back compatibility:
    ''' Deprecated (2008.07.24)
    ''' </remarks>
    Public Shared Function FieldPrefix(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As String

        Dim sNativeInfo As String = String.Empty

        Try
            Dim sReturn As String = ""
            ' One lowercase letter per periodicity, the same table DeductPrefix reads back: o for
            ' monthly, s for volume, p for three-line-break, e and n for the two renkos, x for
            ' point-and-figure. Any other periodicity, such as Kagi or All, gets no letter.
            Select Case nPeriodicity
                Case EldeLin.enuPeriodicity.enuPeriodYearly
                    sReturn = "y"
                Case EldeLin.enuPeriodicity.enuPeriodQuarterly
                    sReturn = "q"
                Case EldeLin.enuPeriodicity.enuPeriodMonthly
                    sReturn = "o"
                Case EldeLin.enuPeriodicity.enuPeriodWeekly
                    sReturn = "w"
                Case EldeLin.enuPeriodicity.enuPeriodDaily
                    sReturn = "d"
                Case EldeLin.enuPeriodicity.enuPeriodMinutes
                    sReturn = "m"
                Case EldeLin.enuPeriodicity.enuPeriodTicks
                    sReturn = "t"
                Case EldeLin.enuPeriodicity.enuPeriodVolume
                    sReturn = "s"
                Case EldeLin.enuPeriodicity.enuPeriodRange
                    sReturn = "r"
                Case EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
                    sReturn = "p"
                Case EldeLin.enuPeriodicity.enuPeriodRenkoV2
                    sReturn = "e"
                Case EldeLin.enuPeriodicity.enuPeriodRenko
                    sReturn = "n"
                Case EldeLin.enuPeriodicity.enuPeriodPointAndFigure
                    sReturn = "x"
                Case EldeLin.enuPeriodicity.enuPeriodHeikinAshi
                    sReturn = "h"
            End Select
            ' The count is printed when above 1 or for an intraday periodicity, and an underscore
            ' always follows. Daily 1 gives d_, daily 5 gives d5_, minutes 1 gives m1_, and an
            ' unlettered periodicity with compression 1 gives just _.
            If nCompression > 1 OrElse IsIntradayPeriodicity(nPeriodicity) Then
                sReturn = sReturn & Format$(nCompression)
            End If

            sReturn = sReturn & "_"

            FieldPrefix = sReturn

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' DeductPrefixVB60
    '-----------------------------------------------------------
    Public Function DeductPrefixVB60(ByVal sFieldName As String, ByRef nPeriodicity As EldeLin.enuPeriodicity, ByRef nCompression As Short, ByRef sCleanFieldName As String) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            DeductPrefixVB60 = DeductPrefix(sFieldName, nPeriodicity, nCompression, sCleanFieldName)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' DeductPrefix
    '-----------------------------------------------------------
    ''' <summary>
    ''' Guesses about timeframe based on string prefix.
    ''' The indicator (i.e. PRJM) may have a suffux that tells its timebase.
    ''' </summary>
    ''' <param name="sFieldName"></param>
    ''' <param name="nPeriodicity">Returns Periodicity if determined.</param>
    ''' <param name="nCompression">Returns Compression if determined.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Only existing primarily or TFO back compatibility:
    ''' Deprecated (2008.07.24)
    ''' </remarks>
    Public Shared Function DeductPrefix(ByVal sFieldName As String, ByRef nPeriodicity As EldeLin.enuPeriodicity, ByRef nCompression As Short, ByRef sCleanFieldName As String) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' Names shorter than three characters come back unchanged with False, and the ByRef
            ' periodicity and compression are left untouched.
            If Len(sFieldName) < 3 Then
                sCleanFieldName = sFieldName
                Return False
            End If

            Dim sType As String
            Dim bReturn As Boolean = False
            Dim nl As Integer

            ' The first character, lowercased, picks the periodicity from the FieldPrefix table; a
            ' letter outside the table leaves nPeriodicity as passed and bReturn False for now.
            sType = LCase$(Left$(sFieldName, 1))

            nCompression = 1

            Select Case sType
                Case "y"           'yearly
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodYearly
                    bReturn = True

                Case "q"           'quarterly
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodQuarterly
                    bReturn = True

                Case "o"           'monthly
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMonthly
                    bReturn = True

                Case "w"
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodWeekly
                    bReturn = True

                Case "d"
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodDaily
                    bReturn = True

                Case "m"
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMinutes
                    bReturn = True

                Case "t"
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodTicks
                    bReturn = True

                Case "s"
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodVolume
                    bReturn = True

                Case "r"
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRange
                    bReturn = True

                Case "p"
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
                    bReturn = True

                Case "e"
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenkoV2
                    bReturn = True

                Case "n"
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodRenko
                    bReturn = True

                Case "x"
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodPointAndFigure
                    bReturn = True

                Case "h"
                    nPeriodicity = EldeLin.enuPeriodicity.enuPeriodHeikinAshi
                    bReturn = True
            End Select

            ' Tries three, two, then one digit after the letter; the width that matches fixes
            ' where the underscore must be and how many characters are cut. For 'm15_close',
            ' Mid(2,3) = '15_' is not numeric but Mid(2,2) = '15' is, so the compression is 15.
            ' The last 9 - 4 = 5 characters give 'close', and position 4 holds '_', so the result
            ' is True.
            If IsNumeric(Mid(sFieldName, 2, 3)) Then
                nCompression = CShort(Mid(sFieldName, 2, 3))
                nl = Len(sFieldName) - 5
                If nl > 0 Then
                    sCleanFieldName = Right$(sFieldName, nl)
                    ' The underscore test replaces the letter test's result, so once a name
                    ' follows the prefix, the answer depends on the separator position. With
                    ' nothing after the prefix, as in 'd5_', the letter test's result stands and
                    ' sCleanFieldName is left as passed.
                    bReturn = (Mid(sFieldName, 5, 1) = "_")
                End If

            ElseIf IsNumeric(Mid(sFieldName, 2, 2)) Then
                nCompression = CShort(Mid(sFieldName, 2, 2))
                nl = Len(sFieldName) - 4
                If nl > 0 Then
                    sCleanFieldName = Right$(sFieldName, nl)
                    bReturn = (Mid(sFieldName, 4, 1) = "_")
                End If

            ElseIf IsNumeric(Mid(sFieldName, 2, 1)) Then
                nCompression = CShort(Mid(sFieldName, 2, 1))
                nl = Len(sFieldName) - 3
                If nl > 0 Then
                    sCleanFieldName = Right$(sFieldName, nl)
                    bReturn = (Mid(sFieldName, 3, 1) = "_")
                End If

            Else
                nCompression = 1
                nl = Len(sFieldName) - 2
                If nl > 0 Then
                    sCleanFieldName = Right$(sFieldName, nl)
                    bReturn = (Mid(sFieldName, 2, 1) = "_")
                End If

            End If

            ' Without a recognized prefix the outputs are reset to ticks, compression 0 and the
            ' untouched name.
            If Not bReturn Then
                'No timeframe prefix
                nPeriodicity = EldeLin.enuPeriodicity.enuPeriodTicks
                nCompression = 0
                sCleanFieldName = sFieldName
            End If

            DeductPrefix = bReturn

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Method: BuildPeriodParamsString
    '-----------------------------------------------------------
    ''' <summary>
    ''' Construct the parameters string.
    ''' </summary>
    ''' <param name="fValue"></param>
    ''' <param name="nUnit"></param>
    ''' <param name="nATRPeriods"></param>
    ''' <param name="fUserParam1"></param>
    ''' <param name="bUpdateOnTicks"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' See also
    ''' <see>TFO.Symbol.SetTimeframe(string)</see>
    ''' <see>TFO.Symbol.ParseTimeframe</see>
    ''' </remarks>
    Public Shared Function BuildPeriodParamsString( _
        ByVal fValue As Single, _
        ByVal nUnit As EldeLin.enuPriceUnit, _
        ByVal nATRPeriods As Integer, _
        ByVal fUserParam1 As Single, _
        ByVal bUpdateOnTicks As Boolean _
        ) As String
        'coupled with change to Tfo.CPeriod.GetDescription

        Dim sNativeInfo As String = String.Empty

        Try
            ' Five fields joined by '|': the value, the unit as its numeric enum value, the ATR
            ' periods, the user parameter, and 1 or 0 for update-on-ticks, for example
            ' 2.5|<unit>|14|0|1. ParsePeriodParams reads them back by position with the matching
            ' US-format helpers, so field order and count must change in both places together.
            BuildPeriodParamsString = _
                modDBUtils.NumericToUS(fValue) & "|" & _
                nUnit & "|" & _
                modDBUtils.NumericToUS(nATRPeriods) & "|" & _
                modDBUtils.NumericToUS(fUserParam1) & "|" & _
                modDBUtils.NumericToUS(modUtility.TIIf(bUpdateOnTicks, 1, 0))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    '-----------------------------------------------------------
    ' Method: CodeCompressionV1
    ' purpose:  assigns a compression value to a timeframe
    ' based on the parameters. 
    '----------------------------------------------------------
    ''' <summary>
    ''' Return a packed compression code for timeframe descriptor:
    ''' </summary>
    ''' <param name="nParamUnit">Type of unit</param>
    ''' <param name="fParamValue">Value for given unit</param>
    ''' <returns>Compression code</returns>
    ''' <remarks>
    ''' Primarily used for backwards compattible data (TFO legacy data)
    ''' - the unit is stored from bit 13 up, the value * 10 in the 13 bits below
    '''   13 bits = 8191 (max)
    ''' - RA (Legacy) Compression Code: Range
    ''' </remarks>
    Public Shared Function CodeCompressionV1(ByVal nParamUnit As EldeLin.enuPriceUnit, ByVal fParamValue As Single) As Short

        Dim sNativeInfo As String = String.Empty

        Try
            ' The unit goes from bit 13 up and the value in tenths into the low 13 bits, so unit u
            ' and value 2.5 give u * 8192 + 25. CShort rounds the tenths, so 2.54 stores 25. The
            ' whole code must fit a Short, which limits the unit to 0 to 3 and the value to 819.1.
            CodeCompressionV1 = (nParamUnit << 13) + CShort(fParamValue / 0.1)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Method: DecodeCompressionV1
    '-----------------------------------------------------------
    ''' <summary>
    ''' Decode a packed compression code for timeframe descriptor.
    ''' </summary>
    ''' <param name="nCompression">Packed compression code</param>
    ''' <param name="nParamUnit">Decoded Unit Type</param>
    ''' <param name="fParamValue">Decoded Unit Value</param>
    ''' <returns>True if OK</returns>
    ''' <remarks>
    ''' Primarily used for backwards compattible data (TFO legacy data)
    ''' </remarks>
    Public Shared Function DecodeCompressionV1(ByVal nCompression As Short, ByRef nParamUnit As EldeLin.enuPriceUnit, ByRef fParamValue As Single) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' Reverses CodeCompressionV1. The arithmetic shift right by 13 yields the unit.
            ' Shifting left 3 and then right 3 as Short keeps the low 13 bits with bit 12 as sign,
            ' so 3 * 8192 + 25 decodes to unit 3 and 2.5, while stored tenths of 4096 or more come
            ' back negative.
            nParamUnit = CType(nCompression >> 13, EldeLin.enuPriceUnit)
            fParamValue = CShort(CShort(nCompression << 3) >> 3) * 0.1

            DecodeCompressionV1 = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Method: CodeCompression
    ' purpose:  assigns a compression value to a timeframe
    '   from the base compression (bits 10 and up), the unit in
    '   which we describe the compression value (Dollar, %, ATR . . .)
    '   (bits 8-9) and the compression value in steps of 0.05
    '   (low 8 bits), based on the parameters.
    '----------------------------------------------------------
    Public Shared Function CodeCompression( _
        ByVal nBaseCompression As Short, _
        ByVal nParamUnit As EldeLin.enuPriceUnit, _
        ByVal fParamValue As Single) _
    As Short

        Dim sNativeInfo As String = String.Empty

        Try
            ' Packs the base compression from bit 10, the unit at bits 8-9 and the value in steps
            ' of 0.05 into the low 8 bits; base 5, unit 1 and value 2.5 give 5120 + 256 + 50 =
            ' 5426. Nothing masks the fields, so a value above 12.75 or a unit above 3 runs into
            ' the next field.
            CodeCompression = (nBaseCompression << 10) + CShort(nParamUnit << 8) + CShort(fParamValue / 0.05)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Method: DecodeCompression
    '-----------------------------------------------------------
    Public Shared Function DecodeCompression( _
        ByVal nCompression As Short, _
        ByRef nBaseCompression As Short, _
        ByRef nParamUnit As EldeLin.enuPriceUnit, _
        ByRef fParamValue As Single) _
    As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' Reverses CodeCompression: the shift by 10 returns the base compression, the unit
            ' comes from bits 8-9, and the value is the low byte times 0.05, so 5426 decodes to
            ' base 5, unit 1 and 2.5. The shifts act on Short, so the top bit of each extracted
            ' field is read as a sign.
            nBaseCompression = nCompression >> 10
            nParamUnit = CType((nCompression << 6) >> 14, EldeLin.enuPriceUnit)
            fParamValue = ((nCompression << 8) >> 8) * 0.05

            DecodeCompression = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Method: CodeCompressionFromBaseTimeframeVB6
    '-----------------------------------------------------------
    Public Function CodeCompressionFromBaseTimeframeVB6 _
    (ByVal nBasePeriodicity As EldeLin.enuPeriodicity, _
     ByVal nBaseCompression As Short) _
    As Short

        Dim sNativeInfo As String = String.Empty

        Try
            ' Instance form of the two-argument CodeCompression. The CType converts to the
            ' parameter's own type, so the result equals that of the shared call.
            CodeCompressionFromBaseTimeframeVB6 = CodeCompression( _
                CType(nBasePeriodicity, EldeLin.enuPeriodicity), nBaseCompression)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Method: CodeCompression
    '-----------------------------------------------------------
    Public Shared Function CodeCompression _
    (ByVal nBasePeriodicity As EldeLin.enuPeriodicity, _
     ByVal nBaseCompression As Short) _
    As Short

        Dim sNativeInfo As String = String.Empty

        Try
            ' The base periodicity goes from bit 12 up and the base compression into the low 12
            ' bits, so base compression 5 gives (base << 12) + 5. This is the code GetTimeframe
            ' stores for three-line-break and Heikin-Ashi and GetDescription decodes; the sum must
            ' fit a Short.
            CodeCompression = (nBasePeriodicity << 12) + nBaseCompression

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Method: DecodeCompression
    '-----------------------------------------------------------
    Public Shared Function DecodeCompression _
    (ByVal nCompression As Short, _
        ByRef nBasePeriodicity As EldeLin.enuPeriodicity, _
        ByRef nBaseCompression As Short) _
    As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' Splits the code back into base periodicity (bits 12 up) and base compression (low 12
            ' bits, with bit 11 read as a sign by the Short shift pair), so compressions from 0 to
            ' 2047 round-trip unchanged.
            nBasePeriodicity = CType(nCompression >> 12, EldeLin.enuPeriodicity)
            nBaseCompression = CShort(CShort(nCompression << 4) >> 4)

            DecodeCompression = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Method: ParsePeriodParams
    '-----------------------------------------------------------
    ''' <summary>
    ''' Parse the parameters string and return components.
    ''' </summary>
    ''' <param name="sParams"></param>
    ''' <param name="nParamType"></param>
    ''' <param name="fParamValue"></param>
    ''' <param name="nATRPeriods"></param>
    ''' <param name="fUserParam1"></param>
    ''' <param name="bUpdateOnTicks"></param>
    ''' <remarks></remarks>
    Public Shared Sub ParsePeriodParams(ByVal sParams As String, ByRef nParamType As EldeLin.enuPriceUnit, ByRef fParamValue As Single, _
                                        ByRef nATRPeriods As Integer, ByRef fUserParam1 As Single, ByRef bUpdateOnTicks As Boolean)

        Dim sNativeInfo As String = String.Empty

        Try
            ' Trims first, then rejects an empty result with an ApplicationException raised inside
            ' the Try; GetDescription calls this only with a string of non-zero length.
            sParams = sParams.Trim

            If sParams Is Nothing OrElse sParams = String.Empty Then
                Throw New System.ApplicationException("No parameters specified for calculated period.")
            End If

            ' Fields by position: value, unit, ATR periods, user parameter, update-on-ticks. The
            ' value is always read, but unit and ATR periods only when at least three fields
            ' exist, so a two-field string keeps the points unit. '2.5|1|14|0|1' gives 2.5, unit
            ' 1, 14 periods, 0 and True.
            Dim aParams() As String = sParams.Split("|"c)
            Dim l As Integer

            'Convert to number in US format.
            fParamValue = Convert.ToSingle(modDBUtils.StringToDecimalUS(aParams(0)))
            nParamType = enuPriceUnit.enuPriceUnitPoints
            nATRPeriods = 0
            fUserParam1 = 0.0F
            ' Defaults used when fields are absent: points, 0 ATR periods, user parameter 0 and
            ' update on ticks True, as for a bare value such as '2.5'.
            bUpdateOnTicks = True

            l = aParams.Length
            If l >= 3 Then
                nParamType = modDBUtils.StringToIntegerUS(aParams(1))
                nATRPeriods = modDBUtils.StringToIntegerUS(aParams(2))
                If l >= 4 Then
                    ' The user parameter and the tick flag are optional tail fields; a flag field
                    ' of 0 means bars, any other integer means ticks.
                    fUserParam1 = Convert.ToSingle(modDBUtils.StringToDecimalUS(aParams(3)))
                    If l >= 5 Then
                        bUpdateOnTicks = modDBUtils.StringToIntegerUS(aParams(4)) <> 0
                    End If
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    '-----------------------------------------------------------
    ' Method: IsNonTimeBasedVB60
    '-----------------------------------------------------------
    <Obsolete("Use static period of CPeriod directly. This method is only used from VB60!")> _
    Public Function IsNonTimeBasedVB60(ByVal nPeriodicity As EldeLin.enuPeriodicity) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' Instance wrapper around the shared test, like the two beside it; it returns the
            ' shared result unchanged unless an accepted exception makes it return False.
            IsNonTimeBasedVB60 = CPeriod.IsNonTimeBased(nPeriodicity)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Method: IsCalculatedVB60
    '-----------------------------------------------------------
    <Obsolete("Use static period of CPeriod directly. This method is only used from VB60!")> _
    Public Function IsCalculatedVB60(ByVal nPeriodicity As EldeLin.enuPeriodicity) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            IsCalculatedVB60 = CPeriod.IsCalculated(nPeriodicity)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '-----------------------------------------------------------
    ' Method: IsIntradayPeriodicityVB60
    '-----------------------------------------------------------
    <Obsolete("Use static period of CPeriod directly. This method is only used from VB60!")> _
    Public Function IsIntradayPeriodicityVB60(ByVal nPeriodicity As EldeLin.enuPeriodicity) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            IsIntradayPeriodicityVB60 = CPeriod.IsIntradayPeriodicity(nPeriodicity)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' nNumTests and nNumFailed are ByRef accumulators, so callers start them at 0 or keep running
    ''' totals across calls.
    ''' </summary>
    Public Sub Test(ByRef nNumTests As Integer, ByRef nNumFailed As Integer)

        Dim sNativeInfo As String = String.Empty

        Try
            ' Covers twelve periodicities: invalid, ticks, volume, range, three-line-break,
            ' minutes, the five from daily to yearly, and All.
            TestPC(EldeLin.enuPeriodicity.enuPeriodInvalid, nNumTests, nNumFailed)
            TestPC(EldeLin.enuPeriodicity.enuPeriodTicks, nNumTests, nNumFailed)
            TestPC(EldeLin.enuPeriodicity.enuPeriodVolume, nNumTests, nNumFailed)
            TestPC(EldeLin.enuPeriodicity.enuPeriodRange, nNumTests, nNumFailed)
            TestPC(EldeLin.enuPeriodicity.enuPeriodThreeLineBreak, nNumTests, nNumFailed)
            TestPC(EldeLin.enuPeriodicity.enuPeriodMinutes, nNumTests, nNumFailed)
            TestPC(EldeLin.enuPeriodicity.enuPeriodDaily, nNumTests, nNumFailed)
            TestPC(EldeLin.enuPeriodicity.enuPeriodWeekly, nNumTests, nNumFailed)
            TestPC(EldeLin.enuPeriodicity.enuPeriodMonthly, nNumTests, nNumFailed)
            TestPC(EldeLin.enuPeriodicity.enuPeriodQuarterly, nNumTests, nNumFailed)
            TestPC(EldeLin.enuPeriodicity.enuPeriodYearly, nNumTests, nNumFailed)
            TestPC(EldeLin.enuPeriodicity.enuPeriodAll, nNumTests, nNumFailed)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Counts one test per periodicity but one failure per wording and compression, so one call can
    ''' add up to 8 * 15 = 120 failures while nNumTests grows by 1.
    ''' </summary>
    Private Shared Sub TestPC(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)

        nNumTests += 1
        For nDescr As CPeriod.enuCPeriodDescription = CPeriod.enuCPeriodDescription.enuRegular To CPeriod.enuCPeriodDescription.enuXShortTL
            For nCompress As Short = 1 To 15
                Dim s As String = GetDescription(nPeriodicity, nCompress, nDescr)
                Dim nP As EldeLin.enuPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid
                Dim nC As Short = -5
                ' The description is lowercased before parsing to exercise the case-insensitive
                ' StrComp matching in GetTimeframe; nP and nC start at values that GetTimeframe
                ' must overwrite.
                GetTimeframe(LCase$(s), nDescr, nP, nC)
                ' Invalid and All pass with any compression, since their texts carry no number;
                ' every other periodicity must come back with the same periodicity and
                ' compression.
                If Not (nPeriodicity = nP And (nCompress = nC Or nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid Or nPeriodicity = EldeLin.enuPeriodicity.enuPeriodAll)) Then
                    nNumFailed += 1
                End If
            Next nCompress
        Next nDescr

    End Sub

    '-----------------------------------------------------------
    ' Method: LimitCompression
    '-----------------------------------------------------------
    Private Shared Function LimitCompression(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As Short

        ' Select Case runs only the first matching case and has no fall-through, so the listed
        ' periodicities with empty bodies keep their compression. Weekly above 15 becomes 1, and
        ' every periodicity without a case becomes 1.
        Select Case nPeriodicity
            Case EldeLin.enuPeriodicity.enuPeriodWeekly
                If nCompression > 15 Then
                    nCompression = 1
                End If

            Case EldeLin.enuPeriodicity.enuPeriodRenko
            Case EldeLin.enuPeriodicity.enuPeriodHeikinAshi
            Case EldeLin.enuPeriodicity.enuPeriodPointAndFigure
            Case EldeLin.enuPeriodicity.enuPeriodRenkoV2
            Case EldeLin.enuPeriodicity.enuPeriodKagi
            Case EldeLin.enuPeriodicity.enuPeriodThreeLineBreak
            Case EldeLin.enuPeriodicity.enuPeriodRange
            Case EldeLin.enuPeriodicity.enuPeriodVolume
            Case EldeLin.enuPeriodicity.enuPeriodTicks
            Case EldeLin.enuPeriodicity.enuPeriodMinutes
            Case EldeLin.enuPeriodicity.enuPeriodDaily
            Case Else
                nCompression = 1
        End Select

        LimitCompression = nCompression

    End Function

    ''' <summary>
    ''' Splits a description at its first dash. Slash text such as 'RANGE - 2PT;R1.5/5 MINUTES:T'
    ''' yields the main text 'RANGE - 2PT;R1.5', the base '5 MINUTES', points, value 2, user
    ''' parameter 1.5 and update-on-ticks. Dash-only text yields head and tail and reads a value
    ''' from the start of the whole text. Text without a dash, or starting with one, is returned
    ''' whole in both outputs.
    ''' </summary>
    Private Shared Sub ParseTimeframe(ByVal sDescription As String, ByRef sMainDescription As String, ByRef sBaseDescription As String, ByRef sParameters As String, ByRef nParamUnit As EldeLin.enuPriceUnit, ByRef fParamValue As Single)

        Dim fValue As String = Nothing
        Dim i As Integer
        Dim a() As String
        Dim sParams As String
        Dim nEndParen As Integer
        Dim nEnd As Integer
        ' Defaults carried into the parameter string when the text does not set them: 14 ATR
        ' periods and update on ticks. They reach BuildPeriodParamsString even for points or
        ' percent units.
        Dim nATRPeriods As Integer = 14
        Dim fLwUsrParm As Single
        Dim bUpdTks As Boolean = True

        ' Only the first dash splits; a dash at index 0 counts as no dash, so a leading minus sign
        ' is never taken as the separator.
        i = sDescription.IndexOf("-")

        If i > 0 Then
            If sDescription.Contains("/") Then
                ' Splitting on both '/' and ':' yields the parameter text, the base text and the
                ' T/B flag in that order.
                a = sDescription.Substring(i + 1).Trim.Split("/:".ToCharArray)
                sParams = a(0)
                sMainDescription = sDescription.Substring(0, i).Trim & " - " & sParams
                If a.Length > 1 Then
                    sBaseDescription = a(1)
                    If a.Length > 2 Then
                        'This version always includes a T or B at the end
                        bUpdTks = (a(2).Trim.ToUpper = "T")
                    End If
                Else
                    ' When the slash lies before the dash, the part after the dash splits into a
                    ' single piece and the base text becomes NA.
                    sBaseDescription = "NA"
                End If


                i = 0

                ' Collects the number: characters up to the first '%', letter or whitespace, so
                ' '2.5PT' gives '2.5'. Signs and separators are collected too and left for
                ' IsNumeric to judge.
                While i < sParams.Length AndAlso sParams.Chars(i) <> "%"c AndAlso Char.IsLetter(sParams.Chars(i)) = False AndAlso Char.IsWhiteSpace(sParams.Chars(i)) = False
                    fValue &= sParams.Chars(i)
                    i += 1
                End While
                If i < sParams.Length Then
                    ' The character after the number picks the unit. S, P or p means points; A or
                    ' a means ATR, with the period count read between the next '(' and ')'; %
                    ' means percent; anything else also means points. '2ATR(20)' gives ATR with 20
                    ' periods.
                    Select Case sParams.Chars(i)
                        Case "S"c, "P"c, "p"c
                            nParamUnit = EldeLin.enuPriceUnit.enuPriceUnitPoints
                            i += 1
                        Case "A"c, "a"c
                            nParamUnit = EldeLin.enuPriceUnit.enuPriceUnitATR
                            nEndParen = sParams.IndexOf("(", i + 1)
                            nEnd = sParams.IndexOf(")", nEndParen + 1)
                            nATRPeriods = CInt(sParams.Substring(nEndParen + 1, nEnd - nEndParen - 1))
                            i = nEnd
                        Case "%"c
                            nParamUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent
                            i += 1
                        Case Else
                            nParamUnit = EldeLin.enuPriceUnit.enuPriceUnitPoints
                            i += 1
                    End Select
                Else
                    ' A number with no unit character after it is discarded, so 'RANGE - 2/5
                    ' MINUTES' produces an empty parameter string.
                    fValue = String.Empty
                End If
                If Not fValue Is Nothing AndAlso fValue.Length > 0 AndAlso IsNumeric(fValue) Then
                    fParamValue = CSng(fValue)
                    ' A ';' after the unit introduces the user parameter; the one letter after it,
                    ' the R that GetDescription writes, is skipped before the rest is converted.
                    nEnd = sParams.IndexOf(";", i)
                    If nEnd >= i Then
                        nEnd += 1
                        If Char.IsLetter(sParams(nEnd)) Then
                            nEnd += 1
                        End If
                        fLwUsrParm = CSng(sParams.Substring(nEnd))
                    Else
                        fLwUsrParm = 0.0F
                    End If

                    ' The parameter string is rebuilt from the parsed pieces rather than copied
                    ' from the text, so the candidates GetTimeframe generates see the same numbers
                    ' in the builder's own format.
                    sParameters = CPeriod.BuildPeriodParamsString(fParamValue, nParamUnit, nATRPeriods, fLwUsrParm, bUpdTks)

                Else
                    sParameters = ""
                End If

            Else
                'periodicities like 3LINEBREAK, KAGI...
                sMainDescription = sDescription.Substring(0, i).Trim
                ' Dash-only text such as 'HeikinAshi - 5 Minutes' splits into the head
                ' 'HeikinAshi' and the tail '5 Minutes'; the value scan below starts at the
                ' beginning of the whole text, not at the tail.
                sBaseDescription = sDescription.Substring(i + 1).Trim

                i = 0
                nParamUnit = EldeLin.enuPriceUnit.enuPriceUnitPoints
                ' A non-digit first character is consumed as a unit marker: % means percent, A or
                ' a means ATR, anything else leaves points. 'HeikinAshi - 5 Minutes' skips the H
                ' and stops at the letter e, so no value is found and sParameters becomes empty.
                ' '3LINE BREAK - 5 MINUTES' starts with a digit and yields value 3 in points.
                If Not Char.IsDigit(sDescription.Chars(0)) Then
                    i += 1

                    Select Case sDescription.Chars(0)
                        Case "%"c
                            nParamUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent
                        Case "A"c, "a"c
                            nParamUnit = EldeLin.enuPriceUnit.enuPriceUnitATR
                        Case Else

                    End Select
                End If

                While i < sDescription.Length AndAlso Char.IsLetter(sDescription.Chars(i)) = False AndAlso Char.IsWhiteSpace(sDescription.Chars(i)) = False
                    fValue &= sDescription.Chars(i)
                    i += 1
                End While
                If Not fValue Is Nothing AndAlso fValue.Length > 0 AndAlso IsNumeric(fValue) Then
                    fParamValue = CSng(fValue)
                    ' Dash-only text always gets 0 ATR periods, no user parameter and update on
                    ' ticks True, unlike the 14-period default of the slash path.
                    sParameters = CPeriod.BuildPeriodParamsString(fParamValue, nParamUnit, 0, 0.0F, True)
                Else
                    sParameters = ""
                End If

            End If
        Else
            ' Without a dash, both outputs receive the whole text, and sParameters, nParamUnit and
            ' fParamValue keep the values the caller passed in.
            sMainDescription = sDescription
            sBaseDescription = sDescription
            sParams = ""
        End If

    End Sub

End Class
