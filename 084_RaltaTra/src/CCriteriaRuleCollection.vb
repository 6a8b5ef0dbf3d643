' Keeps an ordered list of criteria rules and exposes it to COM. Factory methods build a rule of a
' given kind, append it, and return the same instance so the caller can keep setting it up. Every
' member except the Item setter wraps its list call in a handler whose filter is
' FilterNativeException. When that filter accepts an exception, the error is logged with the stack
' trace and the native details from sNATErrorInfo, and the member returns its type's default
' (Nothing, 0 or False) instead of throwing. Exceptions the filter rejects go on to the caller.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Imports System.Runtime.InteropServices
Imports EldeLin.modOTError
Imports OSUtility
Imports OSWinUtility

''' <summary>
''' The three GUIDs are the class, interface and event identifiers that ComClass uses for COM
''' registration, so changing them breaks existing COM clients. Storage comes from CollectionBase,
''' whose List property holds untyped objects.
''' </summary>
<ComClass("CDEB0116-7CD8-4D5A-B465-6EF6BB11D5AD", "A0EAB86E-0A6F-483D-8227-E6068D210A71", "A799B86B-F216-4C0E-A986-1D163A832587")> _
Public Class CCriteriaRuleCollection
    Inherits CollectionBase

    ''' <summary>
    ''' The getter casts the stored object back to CCriteriaRule. If an index outside 0 to Count-1
    ''' raises an exception the filter accepts, the getter logs it and returns Nothing.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As CCriteriaRule
        Get

            Dim sNATErrorInfo As String = String.Empty

            Try
                Item = CType(List.Item(index), CCriteriaRule)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
            End Try

        End Get
        Set(ByVal Value As CCriteriaRule)

            ' The setter has no handler, so an out-of-range index or a failed validation goes
            ' straight to the caller.
            List(index) = Value

        End Set
    End Property

    ''' <summary>
    ''' The argument is returned unchanged after it is appended, which allows code such as oRule =
    ''' coll.Add(New CCriteriaRule(...)).
    ''' </summary>
    Public Function Add(ByVal value As CCriteriaRule) As CCriteriaRule

        Dim sNATErrorInfo As String = String.Empty

        Try
            '   Add the new object to the collection...
            List.Add(value)

            Add = value
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' The placeholder rule is labelled "[New Criteria]", marked enuBlank, and has its SymbolCount
    ''' set to 0 before it is appended at the end.
    ''' </summary>
    Public Function AddRule_Blank() As CCriteriaRule

        Dim sNATErrorInfo As String = String.Empty

        Try
            Dim oRule As New CCriteriaRule("[New Criteria]")
            oRule.CriteriaRuleType = enuCriteriaRuleType.enuBlank
            oRule.SymbolCount = 0

            '   Add the new object to the collection...
            List.Add(oRule)

            AddRule_Blank = oRule
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' The rule text is stored as given, and the rule is tagged enuFundamentalFormula. Nothing here
    ''' checks whether the formula is valid.
    ''' </summary>
    Public Function AddRule_FundamentalFormula(ByVal sRuleText As String) As CCriteriaRule

        Dim sNATErrorInfo As String = String.Empty

        Try
            Dim oRule As New CCriteriaRule(sRuleText)
            oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalFormula

            '   Add the new object to the collection...
            List.Add(oRule)

            AddRule_FundamentalFormula = oRule
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' This works the same way as AddRule_FundamentalFormula, except that the rule is tagged
    ''' enuTechnicalFormula.
    ''' </summary>
    Public Function AddRule_TechnicalFormula(ByVal sRuleText As String) As CCriteriaRule

        Dim sNATErrorInfo As String = String.Empty

        Try
            Dim oRule As New CCriteriaRule(sRuleText)
            oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula

            '   Add the new object to the collection...
            List.Add(oRule)

            AddRule_TechnicalFormula = oRule
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' The final True argument picks the constructor form for an upper bound. AddRule_LowerRange
    ''' calls the same form with False.
    ''' </summary>
    Public Function AddRule_UpperRange(ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, ByVal decUpperValue As Decimal) As CCriteriaRule

        Dim sNATErrorInfo As String = String.Empty

        Try
            Dim oRule As New CCriteriaRule(sFieldShortName, sFieldDisplayName, decUpperValue, True)

            '   Add the new object to the collection...
            List.Add(oRule)

            AddRule_UpperRange = oRule
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' The same four-argument constructor is called with False, which marks decLowerValue as a
    ''' lower bound.
    ''' </summary>
    Public Function AddRule_LowerRange(ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, ByVal decLowerValue As Decimal) As CCriteriaRule

        Dim sNATErrorInfo As String = String.Empty

        Try
            Dim oRule As New CCriteriaRule(sFieldShortName, sFieldDisplayName, decLowerValue, False)

            '   Add the new object to the collection...
            List.Add(oRule)

            AddRule_LowerRange = oRule
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
        End Try

    End Function

    Public Function AddRule_Range(ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, ByVal decLowerValue As Decimal, ByVal decUpperValue As Decimal) As CCriteriaRule

        Dim sNATErrorInfo As String = String.Empty

        Try
            ' This constructor takes the upper value before the lower one. For example,
            ' AddRule_Range("x", "X", 10, 50) passes 50 and then 10.
            Dim oRule As New CCriteriaRule(sFieldShortName, sFieldDisplayName, decUpperValue, decLowerValue)

            '   Add the new object to the collection...
            List.Add(oRule)

            AddRule_Range = oRule
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' The result is -1 when the rule is not in the list. If the filter accepts an exception, the
    ''' function returns 0, which is also a valid position.
    ''' </summary>
    Public Function IndexOf(ByVal oCriteriaRule As CCriteriaRule) As Integer

        Dim sNATErrorInfo As String = String.Empty

        Try
            IndexOf = List.IndexOf(oCriteriaRule)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Valid positions run from 0 to Count. Inserting at Count appends, and the rules from the
    ''' index onward move one place later.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal oCriteriaRule As CCriteriaRule)

        Dim sNATErrorInfo As String = String.Empty

        Try
            List.Insert(index, oCriteriaRule)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
        End Try

    End Sub

    Public Function Remove(ByVal oCriteriaRule As CCriteriaRule) As Boolean

        Dim sNATErrorInfo As String = String.Empty

        Try
            ' Any exception from List.Remove is caught by this inner handler and reported as
            ' False, so the outer filtered handler does not see it. CollectionBase throws when the
            ' rule is not present, so False covers both an absent rule and a failed removal.
            Try
                '   Remove the object from the collection...
                List.Remove(oCriteriaRule)

                Remove = True

                Exit Function
            Catch ex As Exception
                Remove = False

                Exit Function
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
        End Try

    End Function

    Public Function Contains(ByVal oCriteriaRule As CCriteriaRule) As Boolean

        Dim sNATErrorInfo As String = String.Empty

        Try
            ' Membership is checked with the object's Equals, which for a reference type without
            ' an override means identity.
            Contains = CType(List.Contains(oCriteriaRule), Boolean)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATErrorInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATErrorInfo, False)
        End Try

    End Function
End Class
