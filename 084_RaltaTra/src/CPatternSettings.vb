' Holds the settings of one pattern: its name, id, enable flags, per-hit-type minimum hit and
' profit arrays, a strength list and a collection of subpatterns keyed by pattern code. CompareTo
' orders two instances by the enabled flag first, then by subpattern count, then by comparing
' subpatterns that share a code. Clone returns a member copy whose subpattern collection is
' rebuilt from cloned entries. Both methods log an exception through modOTError only when
' modOTError.FilterNativeException returns True, and then fall through to the function's default
' return value.
Imports EldeLin
Imports OSUtility
Imports EldeLin.modLocalize
Imports EldeLin.modConvert
Public Class CPatternSettings
    Implements IComparable
    Implements ICloneable
    Public sName As String
    Public nId As Short
    Public bEnabled As Boolean
    Public bUseTerm As Boolean
    Public bCPRM3 As Boolean

    Public anMinHits() As Integer '[nHitType] Min Hits per symbol (index = hittype)
    Public anMinHitsAuto() As Integer '[nHitType] Min Hits per symbol (index = hittype)
    Public afMinProfit() As Single
    Public afMinProfitAuto() As Single

    Public colStrength As SortedList

    ''' <summary>All Subpatterns defined for this pattern</summary>
    Public colSubPatterns As SortedList(Of String, CSubPatternSettings)

    ''' <summary>
    ''' Compare with other object for content
    ''' </summary>
    ''' <param name="oObject"></param>
    ''' <returns>-1 left smaller, 0 equal, +1 left bigger</returns>
    ''' <remarks></remarks>
    Public Function CompareTo(oObject As Object) As Integer Implements IComparable.CompareTo
        Dim sEx As String = String.Empty
        Try
            ' A non-null instance therefore always sorts after Nothing.
            If oObject Is Nothing Then Return 1 'no object is always smaller

            If Not TypeOf oObject Is CPatternSettings Then
                Throw New System.ArgumentException("Invalid object type (!=TypePatternPlotSettings).", oObject.ToString)
            End If ' If TypeOf...

            Dim oSecond As CPatternSettings = CType(oObject, CPatternSettings)

            ' Boolean.CompareTo ranks False below True, so a disabled pattern sorts before an
            ' enabled one whatever its subpatterns hold.
            Dim i As Integer = Me.bEnabled.CompareTo(oSecond.bEnabled)
            If i <> 0 Then Return i

            '-- SubPatterns
            i = colSubPatterns.Count.CompareTo(oSecond.colSubPatterns.Count)
            If i <> 0 Then Return i
            Dim oSub As CSubPatternSettings
            For Each oSub In colSubPatterns.Values
                ' Counts are already equal here, so a code missing from the other side means the
                ' sets differ, and this side is ranked bigger.
                If Not oSecond.colSubPatterns.ContainsKey(oSub.PatternCode) Then Return 1
                i = oSub.CompareTo(oSecond.colSubPatterns(oSub.PatternCode))
                If i <> 0 Then Return i
            Next

            Return 0
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEx)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & Environment.NewLine & Environment.NewLine & "NATIVE EXCEPTION INFO/STACK:" & Environment.NewLine & sEx, False)
        End Try
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim sEx As String = String.Empty
        Try
            ' MemberwiseClone copies references, so the min-hit and min-profit arrays and
            ' colStrength stay shared with the original; only the subpatterns are copied one by
            ' one below.
            Dim ps As CPatternSettings = CType(Me.MemberwiseClone, CPatternSettings)
            ' The comparer ignores case, so two codes that differ only in case land on one key,
            ' and the later entry overwrites the earlier.
            ps.colSubPatterns = New SortedList(Of String, CSubPatternSettings)(StringComparer.CurrentCultureIgnoreCase)
            Dim ss As CSubPatternSettings
            For Each ss In Me.colSubPatterns.Values
                ps.colSubPatterns(ss.PatternCode) = CType(ss.Clone, CSubPatternSettings)
            Next ' For Each...
            Return ps
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEx)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & Environment.NewLine & Environment.NewLine & "NATIVE EXCEPTION INFO/STACK:" & Environment.NewLine & sEx, False)
        End Try
    End Function
End Class
