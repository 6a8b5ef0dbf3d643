''' <summary>
''' A dated history entry holding an interest rate and separate TypeIVParams for calls and puts,
''' ordered and searched by date against either another record or a bare Date.
''' </summary>
Public Structure TypeOptionableHistoryRecord
    Implements IComparable

    #Region "Member Variables"

    Public [Date] As Date
    Public fInterestRate As Single
    Public tParamsCalls As TypeIVParams
    Public tParamsPuts As TypeIVParams

    #End Region

    #Region "Public Methods"

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf (obj) Is TypeOptionableHistoryRecord Then
            Return [Date].CompareTo(CType(obj, TypeOptionableHistoryRecord).Date)
        Else
            Debug.Assert(TypeOf (obj) Is Date)
            Return [Date].CompareTo(CType(obj, Date))
        End If
    End Function

    #End Region

End Structure
