' Provides tolerance-based comparisons and small numeric helpers for price data. The comparison
' functions share one result convention: -1, 0 or 1 for below, within tolerance or above. The
' price, mixed-type and percentage variants all delegate to CompareSingles or CompareDoubles.
' NumDecimals counts decimal places, and GetDPPricePrecission takes the most of these over a bar's
' open, high, low and close, with a floor set by the last close. Every routine wraps its body in
' the same handler: when FilterNativeException accepts an exception, it is logged and the routine
' returns whatever its result held, so an Integer result never assigned comes back as 0.
Imports System.Runtime.InteropServices
Imports EldeLin

Public Module modMathUtils

   ''' <summary>
   ''' Tolerance for price comparisons: two prices closer than 0.01 compare equal, so 10.004 against
   ''' 10.0 gives 0 while 10.02 against 10.0 gives 1. CompareSinglesPct also applies it to
   ''' fractional changes.
   ''' </summary>
   Public Const PRICE_EPSILON As Single = 0.01
   ''' <summary>
   ''' Precision that CompareDoubles falls back to when it is handed zero or a negative value.
   ''' </summary>
   Public Const DEFAULT_DOUBLE_PRECISION As Double = 0.00001

   ''' <summary>
   ''' The result is CompareSingles with PRICE_EPSILON as the tolerance, so any -1/0/1 decision
   ''' about prices follows that constant.
   ''' </summary>
   Public Function ComparePrices(fPrice1 As Single, _
                                 fPrice2 As Single) As Integer
      '-------------------------------------------------------------------
      'Purpose    : Compare 2 prices according to Pricing EPSILON
      '
      'INPUT      :
      'OUTPUT     :
      '
      'MODIFIED   :
      'REVISED    :
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         ComparePrices = CompareSingles(fPrice1, fPrice2, PRICE_EPSILON)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' The Single is widened to Double before the subtraction, and widening carries the Single's
   ''' rounding (Single 0.1 becomes about 0.10000000149). dPrecision therefore needs to be wider
   ''' than that error. A zero or negative dPrecision becomes DEFAULT_DOUBLE_PRECISION inside
   ''' CompareDoubles.
   ''' </summary>
   Public Function CompareDoubleToSingle(dDouble As Double, _
                                         fSingle As Single, _
                                         dPrecision As Double) As Integer
      '-------------------------------------------------------------------
      'Purpose    : Compare Double to Single according to Double Precission
      '
      'INPUT      :
      'OUTPUT     :
      '
      'MODIFIED   :
      'REVISED    :
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         CompareDoubleToSingle = CompareDoubles(dDouble, fSingle, dPrecision)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' Mirror of CompareDoubleToSingle with the arguments in the other order, so the sign is
   ''' reversed: a Single above the Double gives 1.
   ''' </summary>
   Public Function CompareSingleToDouble(fSingle As Single, _
                                         dDouble As Double, _
                                         dPrecision As Double) As Integer
      '-------------------------------------------------------------------
      'Purpose    : Compare Single to Double according to Double Precission
      '
      'INPUT      :
      'OUTPUT     :
      '
      'MODIFIED   :
      'REVISED    :
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         CompareSingleToDouble = CompareDoubles(fSingle, dDouble, dPrecision)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' Returns 0 when the values differ by less than fPrecission, otherwise -1 if fValue1 is the
   ''' smaller and 1 if it is the larger. Unlike CompareDoubles, a zero or negative fPrecission is
   ''' used as given, so no difference then counts as within tolerance.
   ''' </summary>
   Public Function CompareSingles(fValue1 As Single, _
                                  fValue2 As Single, _
                                  fPrecission As Single) As Integer
      '-------------------------------------------------------------------
      'Purpose    : Compare 2 singles according to Single Precission
      '
      'INPUT      :
      'OUTPUT     :
      '
      'MODIFIED   :
      'REVISED    :
      '-------------------------------------------------------------------
      Dim fDiff As Single
      Dim sNativeError As String = String.Empty

      Try
         fDiff = fValue1 - fValue2
         ' The test is strict: a difference equal to the tolerance or larger is not treated as
         ' equal.
         If Math.Abs(fDiff) < fPrecission Then
            CompareSingles = 0
            Exit Function
         ElseIf fDiff < 0 Then
            CompareSingles = -1
         Else
            CompareSingles = 1
         End If

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   Public Function CompareDoubles(dValue1 As Double, _
                                  dValue2 As Double, _
                                  dPrecision As Double) As Integer
      '-------------------------------------------------------------------
      'Purpose    : Compare 2 doubles according to Double Precission
      '
      'INPUT      :
      'OUTPUT     :
      '
      'MODIFIED   :
      'REVISED    :
      '-------------------------------------------------------------------
      Dim dDiff As Double
      Dim sNativeError As String = String.Empty

      Try
         ' dPrecision is passed ByVal, so this substitution stays local to the call. Example:
         ' CompareDoubles(1.000004, 1.0, 0) uses 0.00001; the difference 0.000004 is below it, so
         ' the result is 0.
         If dPrecision <= 0 Then dPrecision = DEFAULT_DOUBLE_PRECISION

         dDiff = dValue1 - dValue2
         If Math.Abs(dDiff) < dPrecision Then
            CompareDoubles = 0
            Exit Function
         ElseIf dDiff < 0 Then
            CompareDoubles = -1
         Else
            CompareDoubles = 1
         End If

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' Number of decimals to show for prices at record nRec. It is the most decimals among that
   ''' record's open, high, low and close, raised to a floor that depends on the last record's close
   ''' rather than on record nRec.
   ''' </summary>
   Public Function GetDPPricePrecission(oDP As CNSDPBase, _
                                        nRec As Integer) As Integer
      '-------------------------------------------------------------------
      'Purpose    : Returns the Decimal Places for the given Data
      '
      'INPUT      : CNSDPBase
      '             absolute Index
      'OUTPUT     : Data Precission
      '
      'MODIFIED   : 12/09/03
      '               - Change the rule for getting the decimals
      'REVISED    :
      '-------------------------------------------------------------------
      Dim i_Decs As Integer
      Dim sNativeError As String = String.Empty

      Try
         ' An out-of-range record yields 2, and so does any nRec when NumRec is 0. This keeps the
         ' later read of Close(NumRec - 1) from running on an empty series. Or evaluates both
         ' sides, which reads only NumRec here.
         If nRec < 0 Or nRec >= oDP.NumRec Then
            GetDPPricePrecission = 2
            Exit Function
         End If

         '--Must evaluate NumDecimals for O-H-L-C values, and return
         '  the max number of decimals only.
         i_Decs = Math.Max(NumDecimals(oDP.Open(nRec)), _
                   Math.Max(NumDecimals(oDP.High(nRec)), _
                    Math.Max(NumDecimals(oDP.Low(nRec)), _
                             NumDecimals(oDP.Close(nRec)))))
         ' Example: a last close of 1.25 with a bar whose values have at most 5 decimals gives
         ' Max(4, 5) = 5. A last close of 250 with 1 decimal gives Max(2, 1) = 2. The boundaries
         ' are strict, so a last close of exactly 2 takes the 3-decimal floor and exactly 10 the
         ' 2-decimal floor.
         Select Case oDP.Close(oDP.NumRec - 1)
            Case Is < 2
               GetDPPricePrecission = Math.Max(4, i_Decs)
            Case Is < 10
               GetDPPricePrecission = Math.Max(3, i_Decs)
            Case Else
               GetDPPricePrecission = Math.Max(2, i_Decs)
         End Select

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
            ex.StackTrace & vbCrLf & vbCrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try
   End Function

   ''' <summary>
   ''' Turns a ratio into a percentage change relative to 1: 1.05 gives about 5, 0.97 about -3 and 1
   ''' gives 0. The small offsets come from Single rounding.
   ''' </summary>
   Public Function MakePercent(fValue As Single) As Single
      '-------------------------------------------------------------------
      'Purpose  : Return # % out of a value
      '
      'Returns  :
      'Parameters  :
      'Created  : 22/06/2008
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         MakePercent = (fValue - 1) * 100

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' Compares the relative change from fValue1 to fValue2 against fMaxPct, which is in the same
   ''' fractional units as the change (0.02 for 2%). Returns 0 within the limit, otherwise 1 if
   ''' fValue2 is higher and -1 if it is lower.
   ''' </summary>
   Public Function CompareSinglesPct(fValue1 As Single, _
                                     fValue2 As Single, _
                                     fMaxPct As Single) As Integer
      '-------------------------------------------------------------------
      'Purpose  : Compare 2 singles according to Percentage MAX
      '
      'Returns  :
      'Parameters  :
      'Created  : 14/05/2008
      '-------------------------------------------------------------------
      Dim fDiffPct As Single
      Dim sNativeError As String = String.Empty

      Try
         ' A zero fValue1 raises no exception in Single arithmetic; the ratio becomes infinite or
         ' NaN and lands in one of the nonzero branches.
         fDiffPct = (fValue2 - fValue1) / fValue1
         ' Going through CompareSingles adds PRICE_EPSILON of slack, so the result is 0 whenever
         ' the absolute change is below fMaxPct + 0.01. Example with fMaxPct 0.02: 100 to 102.5 is
         ' 0.025, only 0.005 over, so 0; 100 to 104 is 0.04, 0.02 over, so 1; 100 to 95 is -0.05,
         ' so -1.
         If CompareSingles(Math.Abs(fDiffPct), fMaxPct, PRICE_EPSILON) <= 0 Then
            CompareSinglesPct = 0
            Exit Function
         ElseIf fDiffPct < 0 Then
            CompareSinglesPct = -1
         Else
            CompareSinglesPct = 1
         End If

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' Clamps val in place into the range min to max: with bounds 0 and 10, 15 becomes 10 and -3
   ''' becomes 0.
   ''' </summary>
   Public Sub IntRangeCheck(ByRef val As Integer, min As Integer, max As Integer)
      '-------------------------------------------------------------------
      'Purpose  : Assign lower/upper limit values
      '
      'Returns  : Nothing
      'Parameters  : byRef val = ORIGINAL VALUE...RETURNS AJUSTED VALUE
      '              min = LOWER BOUND VALUE
      '              max = UPPER BOUND VALUE
      'Created  : 20 May 94
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         ' The upper bound is applied first, so when min is greater than max the result is min.
         If val > max Then val = max
         If val < min Then val = min

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Sub

   ''' <summary>
   ''' Multiplies nBase down to 2 in Double, so 5 gives 5*4*3*2 = 120. Bases of 0, 1 or less never
   ''' enter the loop and give 1. Double overflow produces Infinity rather than an exception, which
   ''' happens from 171 upward.
   ''' </summary>
   Public Function Factorial(nBase As Integer) As Double
      '-------------------------------------------------------------------
      'Purpose  : Returns the n! Factorial
      '
      'Returns  : double
      'Parameters  : nBase = Base number (1, 2, 3, ... etc)
      'Created  : 12/04/2005
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         Dim n As Integer
         Dim dResult As Double

         dResult = 1
         n = nBase
         Do While n >= 2
            dResult *= n
            n -= 1
         Loop

         Factorial = dResult

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try
   End Function

   ''' <summary>
   ''' True only when sData is the word held by Boolean.FalseString or Boolean.TrueString, compared
   ''' without regard to case. So "TRUE" and "false" pass, while "1", "yes" or a value with
   ''' surrounding spaces does not.
   ''' </summary>
   Public Function IsBool(sData As String) As Boolean
      '-------------------------------------------------------------------
      'Purpose  :
      'Parameters  :
      '
      'Returns  :
      'Created  : 14/09/2011
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         IsBool = (StrComp(Boolean.FalseString, sData, CompareMethod.Text) = 0) Or (StrComp(Boolean.TrueString, sData, CompareMethod.Text) = 0)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' Counts decimal places by shifting the number left one digit at a time until its fractional
   ''' part is within 1e-8 of zero. Example: 1.25 becomes 12.5 and then 125, giving 2; an integer
   ''' gives 0; 1/3 never settles and gives 8. Floor rounds toward negative infinity, so -1.25 also
   ''' gives 2.
   ''' </summary>
   Public Function NumDecimals(fNumber As Double) As Integer
      '-------------------------------------------------------------------
      'Purpose  :
      'Returns  :
      'Parameters  :
      'Created  :
      'REVISED  : 12/09/03 - Add a new condition...stop adding 0's if
      '                      a big integer is added...ex: 130451.45612322
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty
      Dim nCnt As Integer

      Try
         ' The floor is kept as a Double, so large scaled values are compared with their own
         ' integer part. If the gap does not close, the cap of 8 ends the
         ' loop.
         Do While nCnt < 8 And (Math.Abs(fNumber - Math.Floor(fNumber)) > 0.00000001)
            fNumber *= 10
            nCnt += 1
         Loop

         NumDecimals = nCnt

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

End Module
