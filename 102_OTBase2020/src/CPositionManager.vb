Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' Holds the positions of one account, at most one per symbol and symbol type, keyed by Key(). It
''' can cross remoting boundaries by reference, since it inherits MarshalByRefObject.
''' </summary>
Public Class CPositionManager
	Inherits MarshalByRefObject
	Implements IPositionManager
	
    '*******************************************************************************************************
    '                                       Member Variables
    '*******************************************************************************************************
    
    Private msID As String
    Private msAccountName As String
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private msGrouping As String
    ''' <summary>
    ''' Keyed by Key(symbol, type). Entries are unique per key, and AddPosition keeps the first one
    ''' it is given.
    ''' </summary>
    Private mcolPositions As Dictionary(Of String, IPosition)
    
    '*******************************************************************************************************
    '                                       Interface Implementations
    '*******************************************************************************************************
    
    '******************************************************************************
    'Description:  Put the position in byte format in the passed binary writer
    'Parameters:   The writer to write to
    'Returns:      Nothing
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/25/08  Added binary support
    '******************************************************************************
    Private Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IPositionManager.ToBinary
        Dim colPositions As List(Of IPosition)
        Dim lNumPositions As Integer
        Dim lPosition As Integer
        
        ' The write order here must match the read order in FromBinary exactly. Grouping is not
        ' part of the stream, so a loaded manager keeps whatever Grouping it already had.
        CBinaryUtils.StringToBinary(msID, oWriter)
        CBinaryUtils.StringToBinary(msAccountName, oWriter)
        CBinaryUtils.StringToBinary(msSymbol, oWriter)
        CBinaryUtils.StringToBinary(msCountry, oWriter)
        CBinaryUtils.StringToBinary(msExchange, oWriter)
        ' Stored as Int16, and FromBinary reads it back with ReadInt16. An enum value outside the
        ' Int16 range would not survive the cast.
        oWriter.Write(CShort(mnSymbolType))
        
        'Write the positions
        colPositions = Positions
        ' The Int32 count goes before the positions so the reader knows how many CPosition records
        ' follow.
        lNumPositions = colPositions.Count
        oWriter.Write(lNumPositions)
        
        For lPosition = 0 To colPositions.Count - 1
            colPositions(lPosition).ToBinary(oWriter)
        Next lPosition
    End Sub
    
    '******************************************************************************
    'Description:  Extract the position from the binary reader
    'Parameters:   The reader to read from
    'Returns:      Nothing
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/25/08  Added binary support
    '******************************************************************************
    Private Sub FromBinary(ByVal oReader As BinaryReader) Implements IPositionManager.FromBinary
        Dim lNumPositions As Integer
        Dim lPosition As Integer
        Dim oPosition As IPosition
        
        ' ID must be read before any position is added, because AddPosition stamps each position's
        ' ManagerID with msID.
        msID = CBinaryUtils.StringFromBinary(oReader)
        msAccountName = CBinaryUtils.StringFromBinary(oReader)
        msSymbol = CBinaryUtils.StringFromBinary(oReader)
        msCountry = CBinaryUtils.StringFromBinary(oReader)
        msExchange = CBinaryUtils.StringFromBinary(oReader)
        mnSymbolType = CType(oReader.ReadInt16, enuSymbolType)
        
        'Get the positions
        lNumPositions = oReader.ReadInt32
        ' The positions are appended to whatever is already held, with no Clear first. A record
        ' whose symbol and type are already present is dropped by AddPosition.
        For lPosition = 0 To lNumPositions - 1
            ' Each record is read back as a CPosition, whatever concrete type wrote it.
            oPosition = New CPosition
            oPosition.FromBinary(oReader)
            AddPosition(oPosition)
        Next lPosition
    End Sub
    
    '******************************************************************************
    'Description:  Create a deep copy of ourselves
    'Parameters:   None
    'Returns:      The cloned object
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/25/08  Created.
    '******************************************************************************
    Private Function Clone() As IPositionManager Implements IPositionManager.Clone
        Dim oClone As IPositionManager
        Dim oPosition As IPosition
        
        ' ID is set before any positions are added, so every cloned position takes the clone's ID
        ' as its ManagerID.
        oClone = New CPositionManager
        
        oClone.ID = msID
        oClone.AccountName = msAccountName
        oClone.Symbol = msSymbol
        oClone.Country = msCountry
        oClone.Exchange = msExchange
        oClone.SymbolType = mnSymbolType
        oClone.Grouping = msGrouping
        
        For Each oPosition In Positions
            AddPosition(oPosition.Clone)
            ' The clone gets its own copies of the positions, so later changes to one manager's
            ' positions do not show in the other.
            oClone.AddPosition(oPosition.Clone)
        Next oPosition
        
        Clone = oClone
    End Function
    
    '******************************************************************************
    '* Description: Take the passed PortfolioManager and copy its properties to
    '*              this one
    '* Parameters:  The passed object
    '* Returns:     Nothing
    '******************************************************************************
    Private Sub CopyProperties(ByVal oSource As IPositionManager) Implements IPositionManager.CopyProperties
        Dim oPosition As IPosition
        
        ' The ID is copied first, so the positions added below get this manager's ID, which now
        ' equals the source's.
        msID = oSource.ID
        msAccountName = oSource.AccountName
        msSymbol = oSource.Symbol
        msCountry = oSource.Country
        msExchange = oSource.Exchange
        mnSymbolType = oSource.SymbolType
        
        ' Clearing first makes the result match the source instead of merging with it. The
        ' source's positions are cloned, not shared.
        mcolPositions.Clear()
        For Each oPosition In oSource.Positions
            AddPosition(oPosition.Clone)
        Next oPosition
    End Sub
    
    '******************************************************************************
    'Description:  Remove all positions from the portfolio
    'Parameters:   None
    'Returns:      Nothing
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/26/08  Created.
    '******************************************************************************
    Private Sub ClearPositions() Implements IPositionManager.ClearPositions
        mcolPositions.Clear()
    End Sub
    
    '******************************************************************************
    'Description:  Remove the specified position
    'Parameters:   The position to remove
    'Returns:      Nothing
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/26/08  Created.
    '******************************************************************************
    Private Sub RemovePosition(ByVal oPosition As IPosition) Implements IPositionManager.RemovePosition
        Dim sKey As String
        
        'Remove the item if it exists
        sKey = Key(oPosition.Symbol, oPosition.SymbolType)
        If mcolPositions.ContainsKey(sKey) Then
            mcolPositions.Remove(sKey)
        End If
    End Sub
    
    '******************************************************************************
    'Description:  Check if we contain the specified position
    'Parameters:   The symbol and symbol type of the position to check for
    'Returns:      True if it is present
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/26/08  Created.
    '******************************************************************************
    Private Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IPositionManager.ContainsPosition
        Dim sKey As String
        
        sKey = Key(sSymbol, nSymbolType)
        ' The match is on the exact string from Key(), so symbols differing only in case count as
        ' different positions.
        ContainsPosition = mcolPositions.ContainsKey(sKey)
    End Function
    
    '******************************************************************************
    'Description:  Return all positions of the specified type
    'Parameters:   The symbol type
    'Returns:      All positions of that type
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/26/08  Created.
    '******************************************************************************
    Private Function PositionsByType(ByVal nSymbolType As enuSymbolType) As List(Of IPosition) Implements IPositionManager.PositionsByType
        Dim colPositions As List(Of IPosition)
        Dim oPosition As IPosition
        
        colPositions = New List(Of IPosition)
        ' The result is a new list, but it holds the same position objects, not copies.
        For Each oPosition In mcolPositions.Values
            If (oPosition.SymbolType = nSymbolType) Then
                colPositions.Add(oPosition)
            End If
        Next oPosition
        
        PositionsByType = colPositions
    End Function
    
    '******************************************************************************
    'Description:  Add the passed position to us
    'Parameters:   The position
    'Returns:      Nothing
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/26/08  Created.
    '******************************************************************************
    Private Sub AddPosition(ByVal oPosition As IPosition) Implements IPositionManager.AddPosition
        Dim sKey As String
        
        'Add the passed position only if there is none with the same key yet
        sKey = Key(oPosition.Symbol, oPosition.SymbolType)
        If Not mcolPositions.ContainsKey(sKey) Then
            ' Links the position back to this manager. It takes whatever msID holds at the time of
            ' the call.
            oPosition.ManagerID = msID
            mcolPositions.Add(sKey, oPosition)
        End If
    End Sub
    
    '******************************************************************************
    'Description:  Count the open positions
    'Parameters:
    'Returns:      The count
    '
    'Modification history
    '
    ' Date      Reason
    ' 11/29/07  Created
    '******************************************************************************
    Private Function NumActive() As Integer Implements IPositionManager.NumActive
        Dim lCount As Integer
        Dim oPosition As IPosition
        
        For Each oPosition In mcolPositions.Values
            'We count the position as open if it has any shares
            If oPosition.AggregateQuantity <> 0 Then
                lCount = lCount + 1
            End If
        Next
        
        NumActive = lCount
    End Function
    
    '******************************************************************************
    'Description:  Count the pending positions
    'Parameters:
    'Returns:      The count
    '
    'Modification history
    '
    ' Date      Reason
    ' 11/29/07  Created
    '******************************************************************************
    Private Function NumPending() As Integer Implements IPositionManager.NumPending
        Dim lCount As Integer
        Dim oPosition As IPosition
        
        For Each oPosition In mcolPositions.Values
            'If there are no closeable shares and there are pending
            If oPosition.CloseableQuantity = 0 Then
                If (oPosition.PendingBuyQuantity <> 0) OrElse (oPosition.PendingSellQuantity <> 0) Then
                    lCount = lCount + 1
                End If
            End If
        Next
        
        NumPending = lCount
    End Function
    
    '******************************************************************************
    'Description:  Calculate the value of all positions held
    'Parameters:
    'Returns:      The value
    '
    'Modification history
    '
    ' Date      Reason
    ' 06/15/07  Created
    '******************************************************************************
    Private Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double Implements IPositionManager.AllPositionsValue
        Dim dValue As Double
        Dim oPosition As IPosition
        
        For Each oPosition In mcolPositions.Values
            ' Positions with no last price yet (zero or below) are left out instead of being
            ' valued at zero. The And here evaluates both sides.
            If (oPosition.AggregateQuantity <> 0) And (oPosition.LastPrice > 0) Then
                'Add appropriate value, based on position type
                If (oPosition.SymbolType = enuSymbolType.enuSymbolTypeFuture) OrElse (oPosition.SymbolType = enuSymbolType.enuSymbolTypeForex) OrElse (oPosition.SymbolType = enuSymbolType.enuSymbolTypeOption) Then
                    dValue = dValue + CalcMarginBasedOpenPL(oPosition, oPosition.LastPrice, oPosition.AggregateQuantity, oOTUtility, oTelvoDexager)
                Else
                    dValue = dValue + CalcStocksOpenPL(oPosition.AggregateQuantity, oPosition.LastPrice)
                End If
            End If
        Next
        
        AllPositionsValue = dValue
    End Function
    
    '******************************************************************************
    'Description:  Calculate the value of all long positions
    'Parameters:
    'Returns:      The value
    '
    'Modification history
    '
    ' Date      Reason
    ' 06/15/07  Created
    '******************************************************************************
    Private Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double Implements IPositionManager.LongPositionsValue
        Dim dValue As Double
        Dim oPosition As IPosition
        
        For Each oPosition In mcolPositions.Values
            ' Only quantities above zero count here, so flat and short positions are skipped.
            If (oPosition.AggregateQuantity > 0) And (oPosition.LastPrice > 0) Then
                'Add appropriate value, based on position type
                If (oPosition.SymbolType = enuSymbolType.enuSymbolTypeFuture) OrElse (oPosition.SymbolType = enuSymbolType.enuSymbolTypeForex) OrElse (oPosition.SymbolType = enuSymbolType.enuSymbolTypeOption) Then
                    dValue = dValue + CalcMarginBasedOpenPL(oPosition, oPosition.LastPrice, oPosition.AggregateQuantity, oOTUtility, oTelvoDexager)
                Else
                    dValue = dValue + CalcStocksOpenPL(oPosition.AggregateQuantity, oPosition.LastPrice)
                End If
            End If
        Next
        
        LongPositionsValue = dValue
    End Function
    
    '******************************************************************************
    'Description:  Calculate the value of all short positions
    'Parameters:
    'Returns:      The value
    '
    'Modification history
    '
    ' Date      Reason
    ' 06/15/07  Created
    '******************************************************************************
    Private Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double Implements IPositionManager.ShortPositionsValue
        Dim dValue As Double
        Dim oPosition As IPosition
        
        For Each oPosition In mcolPositions.Values
            ' Only quantities below zero count here. The negative quantity is passed on unchanged
            ' to the P&L helpers.
            If (oPosition.AggregateQuantity < 0) And (oPosition.LastPrice > 0) Then
                'Add appropriate value, based on position type
                If (oPosition.SymbolType = enuSymbolType.enuSymbolTypeFuture) OrElse (oPosition.SymbolType = enuSymbolType.enuSymbolTypeForex) OrElse (oPosition.SymbolType = enuSymbolType.enuSymbolTypeOption) Then
                    dValue = dValue + CalcMarginBasedOpenPL(oPosition, oPosition.LastPrice, oPosition.AggregateQuantity, oOTUtility, oTelvoDexager)
                Else
                    dValue = dValue + CalcStocksOpenPL(oPosition.AggregateQuantity, oPosition.LastPrice)
                End If
            End If
        Next
        
        ShortPositionsValue = dValue
    End Function
    
    '******************************************************************************
    'Description:  Return the symbols for which we have positions
    'Parameters:   The symbols array to redim & fill
    '              The symbol types array to redim & fill
    'Returns:      The count
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/22/09  Created
    '******************************************************************************
    Private Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IPositionManager.GetSymbols
        Dim lIndex As Integer
        Dim colPositions As List(Of IPosition)
        Dim oPosition As IPosition
        
        ' With no positions the arrays are left as the caller passed them, and 0 is returned.
        If (mcolPositions.Count > 0) Then
            ReDim asSymbols(0 To mcolPositions.Count - 1)
            ReDim anSymbolTypes(0 To mcolPositions.Count - 1)
            colPositions = mcolPositions.Values.ToList
            
            ' Both arrays are filled in the same order, so the same index gives a symbol and its
            ' symbol type.
            For lIndex = 0 To colPositions.Count - 1
                oPosition = colPositions(lIndex)
                asSymbols(lIndex) = oPosition.Symbol
                anSymbolTypes(lIndex) = oPosition.SymbolType
            Next lIndex
            
            GetSymbols = mcolPositions.Count
        End If
    End Function
    
    '******************************************************************************
    'Description:  The ID
    'Parameters:   None
    'Returns:      None
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/25/08  Created
    '******************************************************************************
    Private Property ID() As String Implements IPositionManager.ID
        Get
            ID = msID
        End Get
        Set(ByVal Value As String)
            msID = Value
        End Set
    End Property
    
    '******************************************************************************
    'Description:  The account name
    'Parameters:   None
    'Returns:      None
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/25/08  Created
    '******************************************************************************
    Private Property AccountName() As String Implements IPositionManager.AccountName
        Get
            AccountName = msAccountName
        End Get
        Set(ByVal Value As String)
            msAccountName = Value
        End Set
    End Property
    
    '******************************************************************************
    'Description:  The symbol
    'Parameters:   None
    'Returns:      None
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/25/08  Created
    '******************************************************************************
    Private Property Symbol() As String Implements IPositionManager.Symbol
        Get
            Symbol = msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property
    
    '******************************************************************************
    'Description:  The country 
    'Parameters:   None
    'Returns:      None
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/25/08  Created
    '******************************************************************************
    Private Property Country() As String Implements IPositionManager.Country
        Get
            Country = msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property
    
    '******************************************************************************
    'Description:  The exchange
    'Parameters:   None
    'Returns:      None
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/25/08  Created
    '******************************************************************************
    Private Property Exchange() As String Implements IPositionManager.Exchange
        Get
            Exchange = msExchange
        End Get
        Set(ByVal Value As String)
            msExchange = Value
        End Set
    End Property
    
    '******************************************************************************
    'Description:  The symbol type
    'Parameters:   None
    'Returns:      None
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/25/08  Created
    '******************************************************************************
    Private Property SymbolType() As enuSymbolType Implements IPositionManager.SymbolType
        Get
            SymbolType = mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property
    
    '******************************************************************************
    'Description:  Grouping
    'Parameters:   None
    'Returns:      None
    '
    'Modification history
    '
    ' Date      Reason
    ' 12/21/10  Added
    '******************************************************************************
    Private Property Grouping() As String Implements IPositionManager.Grouping
        Get
            Grouping = msGrouping
        End Get
        Set(ByVal value As String)
            msGrouping = value
        End Set
    End Property
    
    '*******************************************************************************************************
    '                                       Properties
    '*******************************************************************************************************
    
    '******************************************************************************
    'Description:  Access to items by symbol & type
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/26/08  Created
    '******************************************************************************
    Private Property Item(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition Implements IPositionManager.Item
        Get
            Dim sKey As String
            
            ' Returns Nothing when no position has this symbol and type.
            sKey = Key(sSymbol, nSymbolType)
            If mcolPositions.ContainsKey(sKey) Then
                Item = mcolPositions(sKey)
            End If
        End Get
        
        Set(ByVal Value As IPosition)
            Dim sKey As String
            
            sKey = Key(sSymbol, nSymbolType)
            ' The setter only replaces an existing entry and never adds one. The stored key stays
            ' the one built from the arguments, and ManagerID is not set, so Value should carry
            ' the same symbol and type.
            If mcolPositions.ContainsKey(sKey) Then
                mcolPositions(sKey) = Value
            End If
        End Set
    End Property
    
    '******************************************************************************
    'Description:  Return the positions
    '
    'Modification history
    '
    ' Date      Reason
    ' 07/14/08  Moved from CPortfolio
    '******************************************************************************
    Private ReadOnly Property Positions() As List(Of IPosition) Implements IPositionManager.Positions
        Get
            Dim oPositions As List(Of IPosition)
            
            'Copy our positions to a new collection
            oPositions = New List(Of IPosition)
            If (mcolPositions.Count > 0) Then
                oPositions.AddRange(mcolPositions.Values)
            End If
            
            Positions = oPositions
        End Get
    End Property
    
    '******************************************************************************
    'Description:    Sort so positions are in order with shorts first, then long.
    '                               This way, positions show up from most negative to most positive.
    '                               Useful for UIs.
    'Parameters:   None
    'Returns: Positions
    '
    'Modification history
    '
    ' Date      Reason
    ' 3/8/11    Created
    '******************************************************************************
    Private ReadOnly Property PositionsShortFirst() As List(Of IPosition) Implements IPositionManager.PositionsShortFirst
        Get
            Dim oOrderedPositions As List(Of IPosition)
            Dim oPosition, oLongPosition As IPosition
            
            'Copy our positions to a new collection
            oOrderedPositions = New List(Of IPosition)
            If (mcolPositions.Count > 0) Then
                ' Two passes put shorts first, then zero and long quantities. Within each group
                ' the dictionary's enumeration order is kept.
                For Each oPosition In mcolPositions.Values
                    If oPosition.AggregateQuantity < 0 Then
                        ' Unlike Positions, this list holds clones, so edits made through it do
                        ' not reach the stored positions.
                        oOrderedPositions.Add(oPosition.Clone)
                    End If
                Next
                For Each oLongPosition In mcolPositions.Values
                    If oLongPosition.AggregateQuantity >= 0 Then
                        oOrderedPositions.Add(oLongPosition.Clone)
                    End If
                Next
            End If
            
            PositionsShortFirst = oOrderedPositions
        End Get
    End Property
    
    '******************************************************************************
    'Description:   Return the number of positions
    '
    'Modification history
    '
    ' Date      Reason
    ' 3/8/11    Created
    '******************************************************************************
    Private ReadOnly Property NumPositions() As Integer Implements IPositionManager.NumPositions
        Get
            NumPositions = mcolPositions.Count
        End Get
    End Property
    
    '******************************************************************************
    'Description:  Return the number of positions for a certain symbol type.
    '
    'Modification history
    '
    ' Date      Reason
    ' 3/21/13   Created
    '******************************************************************************
    Private ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer Implements IPositionManager.NumPositionsByType
        Get
            Dim lCount As Integer
            Dim oPosition As IPosition
            
            For Each oPosition In mcolPositions.Values
                If oPosition.SymbolType = nSymbolType Then
                    lCount = lCount + 1
                End If
            Next
            
            NumPositionsByType = lCount
        End Get
    End Property
    
    '******************************************************************************
    'Description:  Return a string key from the position components
    'Parameters:   None
    'Returns:      None
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/26/08  Created
    '******************************************************************************
    Private Function Key(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As String
        ' The key is the symbol, a semicolon, then the enum member name. For example, symbol "AB"
        ' with enuSymbolTypeFuture gives "AB;enuSymbolTypeFuture".
        Key = sSymbol & ";" & nSymbolType.ToString
    End Function
    
    '*******************************************************************************************************
    '                                       Interface Implementations
    '*******************************************************************************************************
    
    '******************************************************************************
    'Description:  Compare ourselves to the passed object and return:
    '               0   - objects are identical
    '               > 0 - we are larger than the passed object
    '               < 0 - we are smaller than the passed object
    'Parameters:   The object to compare to us
    'Returns:      An integer as outlined above
    '
    'Modification history
    '
    ' Date      Reason
    ' 01/25/08  Created
    '******************************************************************************
    Public Function CompareTo(ByVal oObject As Object) As Integer
        Dim sNativeStack As String = ""
        Dim lCompareResult As Integer
        Dim oSource As IPositionManager
        Dim lID As Integer
        Dim colSourcePositions As List(Of IPosition)
        Dim colPositions As List(Of IPosition)
        
        Try
        
            ' A null object or any object that is not an IPositionManager sorts as smaller (-1).
            If oObject Is Nothing Then
                CompareTo = -1
                Exit Function
            End If
            
            If Not TypeOf oObject Is IPositionManager Then
                CompareTo = -1
                Exit Function
            End If
            
            oSource = oObject
            
            'Compare properties. Ensures no stack overflow
            lCompareResult = String.Compare(msID, oSource.ID)
            If lCompareResult <> 0 Then
                CompareTo = lCompareResult
                Exit Function
            End If
            
            lCompareResult = oSource.AccountName.CompareTo(msAccountName)
            If lCompareResult <> 0 Then
                CompareTo = lCompareResult
                Exit Function
            End If
            
            lCompareResult = oSource.Country.CompareTo(msCountry)
            If lCompareResult <> 0 Then
                CompareTo = lCompareResult
                Exit Function
            End If
            
            lCompareResult = oSource.Exchange.CompareTo(msExchange)
            If lCompareResult <> 0 Then
                CompareTo = lCompareResult
                Exit Function
            End If
            
            lCompareResult = oSource.Symbol.CompareTo(msSymbol)
            If lCompareResult <> 0 Then
                CompareTo = lCompareResult
                Exit Function
            End If
            
            lCompareResult = CType(oSource.SymbolType, [Enum]).CompareTo(mnSymbolType)
            If lCompareResult <> 0 Then
                CompareTo = lCompareResult
                Exit Function
            End If
            
            'Compare the positions
            colPositions = Positions
            colSourcePositions = oSource.Positions
            
            ' A different number of positions decides the result before any position is compared.
            lCompareResult = colPositions.Count.CompareTo(colSourcePositions.Count)
            If lCompareResult <> 0 Then
                CompareTo = lCompareResult
                Exit Function
            End If
            
            ' Positions are compared pairwise by list index, so equal sets held in a different
            ' order can compare as unequal.
            For lID = 0 To colPositions.Count - 1
                lCompareResult = colPositions(lID).CompareTo(colSourcePositions(lID))
                If lCompareResult <> 0 Then
                    CompareTo = lCompareResult
                    Exit Function
                End If
            Next lID
            
            'If we get here the objects are equal
            CompareTo = lCompareResult
            
        Catch oExcept As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(oExcept, [Err].Number, [Err].Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function
End Class
