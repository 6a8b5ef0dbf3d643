' Declares an index-based list of historical positions: AddPosition returns an Integer, removal
' works by reference or by index, and reads can filter by account and, optionally, by a closed
' date.
Imports System
Imports System.Runtime.InteropServices

<Guid("EC774F73-F789-4267-8513-BB5F628ECD3F")>
Public Interface IPositionHistoryList

#Region " Methods "
    Sub ClearPositions()

    Function AddPosition(ByVal oHistPosition As IPosition) As Integer
    Sub RemovePosition(ByVal oHistPosition As IPosition)
    Sub RemovePositionAt(ByVal nIndex As Integer)

    Function IndexOfPosition(ByVal oHistPosition As IPosition) As Integer

    Function PositionsByAccount(ByVal sAccountName As String) As IPosition()
    Function PositionsByAccount(ByVal sAccountName As String, ByVal dClosedDate As Date) As IPosition()
#End Region

#Region " Properties "
    Default Property Position(ByVal nIndex As Integer) As IPosition
    ''' <summary>
    ''' Positions has a date-filtered overload beside the unfiltered one, mirroring the two
    ''' PositionsByAccount overloads; all four return arrays.
    ''' </summary>
    ReadOnly Property Positions(ByVal dClosedDate As Date) As IPosition()
    ReadOnly Property Positions() As IPosition()
    ReadOnly Property NumPositions() As Integer
#End Region

End Interface
