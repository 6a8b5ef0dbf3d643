''' <summary>
''' Declares an editable list of IPosition entries, reached by object or by index and read back
''' whole, by account or by closed date; the Guid attribute fixes its COM identity.
''' </summary>
<Guid("c74a2674-7fdd-4b48-9b1d-a271edecfc37")> _
Public Interface IPositionHistoryList

    Sub ClearPositions()
    Function AddPosition(ByVal oHistPosition As IPosition) As Integer
    Sub RemovePosition(ByVal oHistPosition As IPosition)
    Sub RemovePositionAt(ByVal nIndex As Integer)
    Function IndexOfPosition(ByVal oHistPosition As IPosition) As Integer
    Function PositionsByAccount(ByVal sAccountName As String) As IPosition()
    Function PositionsByAccount(ByVal sAccountName As String, ByVal dClosedDate As Date) As IPosition()

    ''' <summary>
    ''' Position has a setter, so the entry at nIndex can be replaced in place.
    ''' </summary>
    Property Position(ByVal nIndex As Integer) As IPosition
    ReadOnly Property Positions(ByVal dClosedDate As Date) As IPosition()
    ReadOnly Property Positions() As IPosition()
    ReadOnly Property NumPositions() As Integer

End Interface
