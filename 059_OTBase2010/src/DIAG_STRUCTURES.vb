Option Explicit On
Option Strict On

''' <summary>
''' Fixed-size trend-line stack. nIdx is the next free slot, and nothing here grows atStack
''' beyond nMax.
''' </summary>
Public Structure tTEMPLINEARRAY
    Dim nMax As Integer
    Dim nIdx As Integer
    Dim atStack() As tTrendLine

    Public Sub New(ByVal nMax As Integer)
        Me.nMax = nMax
        Me.nIdx = 0
        ReDim atStack(nMax - 1)
    End Sub

    Public Sub Destroy()
        Me.nMax = 0
        Me.nIdx = 0
        ' Leaves an empty array rather than Nothing, so Length can still be read after
        ' Destroy.
        ReDim atStack(-1)
    End Sub

End Structure

Public Structure tHULL
    Dim nSize As Integer            ' Total number of elements stack can hold.
    Dim nSP As Integer             ' Points to next spot in stack.
    Dim anStack() As Integer        ' Really just holds an index (reference to external array member)
    Dim nAllocation As Integer

    ''' <summary>
    ''' Capacity is fixed at nStackSize, and nSP starts at the bottom.
    ''' </summary>
    Public Sub New(ByVal nStackSize As Integer)
        ReDim anStack(nStackSize - 1)
        nSP = 0
        nSize = nStackSize
        nAllocation = 0
    End Sub

    Public Sub Destroy()
        ReDim anStack(-1)
        Me.nSP = 0
        Me.nSize = 0
        Me.nAllocation = 0
    End Sub
End Structure
