' Keeps one account's positions for a manager, keyed by symbol plus symbol type, and exposes them
' through IPositionManager. AddPosition is the only path that fills the dictionary. It ignores a
' repeated key and stamps each position with the manager's current ID, so FromBinary,
' CopyProperties and Clone set the ID before adding. ToBinary and FromBinary share one stream
' layout: five strings, a 16-bit symbol type, a 32-bit count and then each position's own record,
' read back in the same order. The totals and counters walk the dictionary's values, while
' Positions and PositionsShortFirst hand callers new lists.
Imports System.IO

''' <summary>
''' Inheriting MarshalByRefObject lets callers in another application domain reach this instance
''' through a proxy instead of receiving a copy.
''' </summary>
Public Class CPositionManager
  Inherits MarshalByRefObject
  Implements IPositionManager

  Private msID As String
  Private msAccountName As String
  Private msSymbol As String
  Private msCountry As String
  Private msExchange As String
  Private mnSymbolType As enuSymbolType
  Private msGrouping As String
  ''' <summary>
  ''' Position store keyed by Key(symbol, type), so a symbol held both as a future and as an option
  ''' occupies two separate entries.
  ''' </summary>
  Private mcolPositions As Generic.Dictionary(Of String, IPosition)

  Public Sub New()
    mcolPositions = New Generic.Dictionary(Of String, IPosition)
  End Sub

#Region "IPositionManager Implementation"

  ''' <summary>
  ''' Writes the header strings in the exact order FromBinary reads them, then the position count
  ''' and each position's record; the symbol type goes out as a 16-bit value, so the reader must use
  ''' ReadInt16.
  ''' </summary>
  Private Sub IPositionManager_ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements IPositionManager.ToBinary

    CBinaryUtils.StringToBinary(msID, oWriter)
    CBinaryUtils.StringToBinary(msAccountName, oWriter)
    CBinaryUtils.StringToBinary(msSymbol, oWriter)
    CBinaryUtils.StringToBinary(msCountry, oWriter)
    CBinaryUtils.StringToBinary(msExchange, oWriter)
    oWriter.Write(CShort(mnSymbolType))

    ' The count written and the records that follow come from the same fresh list, so they always
    ' agree.
    Dim colPositions As Generic.List(Of IPosition) = IPositionManager_Positions
    oWriter.Write(colPositions.Count)

    Dim i As Int32
    For i = 0 To colPositions.Count - 1
      Dim oPosition As IPosition = colPositions(i)
      oPosition.ToBinary(oWriter)
    Next

  End Sub

  ''' <summary>
  ''' The header is read before any position is added, so AddPosition stamps every loaded position
  ''' with the loaded ID rather than the previous one.
  ''' </summary>
  Private Sub IPositionManager_FromBinary(ByVal oReader As System.IO.BinaryReader) Implements IPositionManager.FromBinary

    msID = CBinaryUtils.StringFromBinary(oReader)
    msAccountName = CBinaryUtils.StringFromBinary(oReader)
    msSymbol = CBinaryUtils.StringFromBinary(oReader)
    msCountry = CBinaryUtils.StringFromBinary(oReader)
    msExchange = CBinaryUtils.StringFromBinary(oReader)
    mnSymbolType = CType(oReader.ReadInt16(), enuSymbolType)

    Dim i As Int32
    mcolPositions.Clear()
    ' The loop bound is evaluated once, so the 32-bit count is read a single time, right after the
    ' symbol type; a count of zero leaves the manager empty.
    For i = 0 To oReader.ReadInt32 - 1
      Dim oPosition As IPosition = New CPosition
      oPosition.FromBinary(oReader)
      ' Existing entries were cleared above; a second loaded position with the same key is dropped.
      IPositionManager_AddPosition(oPosition)
    Next

  End Sub

  Private Function IPositionManager_Clone() As IPositionManager Implements IPositionManager.Clone

    Dim oPositionManager As IPositionManager = New CPositionManager
    ' ID is assigned before positions are added, so the new manager's AddPosition stamps each
    ' cloned position with that ID.
    oPositionManager.ID = msID
    oPositionManager.AccountName = msAccountName
    oPositionManager.Symbol = msSymbol
    oPositionManager.Country = msCountry
    oPositionManager.Exchange = msExchange
    oPositionManager.SymbolType = mnSymbolType
    oPositionManager.Grouping = msGrouping

    For Each v As Object In IPositionManager_Positions
      Dim oPosition As IPosition = CType(v, IPosition)
      Me.IPositionManager_AddPosition(oPosition.Clone)
      ' The new manager receives the result of Clone, not this manager's position object.
      oPositionManager.AddPosition(oPosition.Clone)
    Next

    Return oPositionManager

  End Function

  ''' <summary>
  ''' Orders managers by ID, account name, country, exchange, symbol and symbol type, then by
  ''' position count, then position by position in Positions order; the first non-zero result is
  ''' returned. Nothing, or any object that is not a CPositionManager, gives -1.
  ''' </summary>
  Public Function CompareTo(ByVal oObject As Object) As Int32 Implements IPositionManager.CompareTo

    Const sPROCEDURE_NAME As String = "IPositionManager_CompareTo"
    Const sPARAM_NAME As String = "oObject"
    Dim sERR_MESSAGE As String = String.Empty

    Try

      If oObject Is Nothing Then
        Return -1
      Else
        If Not TypeOf (oObject) Is CPositionManager Then
          Return -1
        End If
      End If

      Dim oPositionManager As IPositionManager = CType(oObject, IPositionManager)

      Dim i As Int32
      Dim nComp As Int32

      nComp = oPositionManager.ID.CompareTo(msID)
      If nComp <> 0 Then Return nComp

      nComp = oPositionManager.AccountName.CompareTo(msAccountName)
      If nComp <> 0 Then Return nComp

      nComp = oPositionManager.Country.CompareTo(msCountry)
      If nComp <> 0 Then Return nComp

      nComp = oPositionManager.Exchange.CompareTo(msExchange)
      If nComp <> 0 Then Return nComp

      nComp = oPositionManager.Symbol.CompareTo(msSymbol)
      If nComp <> 0 Then Return nComp

      nComp = oPositionManager.SymbolType.CompareTo(mnSymbolType)
      If nComp <> 0 Then Return nComp

      Dim colPositions As Generic.List(Of IPosition) = IPositionManager_Positions
      Dim colOtherPositions As Generic.List(Of IPosition) = oPositionManager.Positions

      Dim nCount As Int32 = colPositions.Count
      ' Managers with different numbers of positions are ordered by count alone; for example, 3
      ' positions against 5 gives a negative result before any position is compared.
      nComp = nCount.CompareTo(colOtherPositions.Count)
      If nComp <> 0 Then Return nComp

      For i = 0 To colPositions.Count - 1
        nComp = colPositions(i).CompareTo(colOtherPositions(i))
        If nComp <> 0 Then Return nComp
      Next

      ' Reached with nComp 0 when every field and position matched, or when both managers hold no
      ' positions.
      Return nComp

    Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sERR_MESSAGE)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR_MESSAGE, False)
    End Try

  End Function


  ''' <summary>
  ''' ID is copied before the loop, so each clone added from the source is stamped with the source's
  ''' ID; existing positions are discarded first.
  ''' </summary>
  Private Sub IPositionManager_CopyProperties(ByVal oSource As IPositionManager) Implements IPositionManager.CopyProperties

    msID = oSource.ID
    msAccountName = oSource.AccountName
    msSymbol = oSource.Symbol
    msCountry = oSource.Country
    msExchange = oSource.Exchange
    mnSymbolType = oSource.SymbolType

    mcolPositions.Clear()

    For Each v As Object In oSource.Positions
      Dim oPosition As IPosition = CType(v, IPosition)
      IPositionManager_AddPosition(oPosition.Clone)
    Next

  End Sub

  Private Sub IPositionManager_ClearPositions() Implements IPositionManager.ClearPositions
    mcolPositions.Clear()
  End Sub

  ''' <summary>
  ''' Removal goes by the key built from the given position's symbol and type, so any stored
  ''' position with that pair is removed, not only the same object; a missing key is ignored.
  ''' </summary>
  Private Sub IPositionManager_RemovePosition(ByVal oPosition As IPosition) Implements IPositionManager.RemovePosition
    Dim sKey As String = Key(oPosition.Symbol, oPosition.SymbolType)
    If mcolPositions.ContainsKey(sKey) Then mcolPositions.Remove(sKey)
  End Sub

  Private Function IPositionManager_ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IPositionManager.ContainsPosition
    Dim sKey As String = Key(sSymbol, nSymbolType)
    Return (mcolPositions.ContainsKey(sKey))
  End Function

  ''' <summary>
  ''' The list holds the stored objects themselves, not clones, unlike PositionsShortFirst.
  ''' </summary>
  Private Function IPositionManager_PositionsByType(ByVal nSymbolType As enuSymbolType) As Generic.List(Of IPosition) Implements IPositionManager.PositionsByType

    Dim colPositions As New Generic.List(Of IPosition)

    For Each oPosition As IPosition In mcolPositions.Values
      If oPosition.SymbolType = nSymbolType Then
        colPositions.Add(oPosition)
      End If
    Next

    Return colPositions

  End Function

  ''' <summary>
  ''' On a duplicate key the call does nothing and the stored position stays. ManagerID is taken
  ''' from msID at the moment of adding, so changing ID later does not restamp positions already
  ''' held.
  ''' </summary>
  Private Sub IPositionManager_AddPosition(ByVal oPosition As IPosition) Implements IPositionManager.AddPosition

    Dim sKey As String = Key(oPosition.Symbol, oPosition.SymbolType)

    If Not mcolPositions.ContainsKey(sKey) Then
      oPosition.ManagerID = msID
      mcolPositions.Add(sKey, oPosition)
    End If

  End Sub

  ''' <summary>
  ''' Counts positions whose aggregate quantity is non-zero, whether long or short.
  ''' </summary>
  Private Function IPositionManager_NumActive() As Integer Implements IPositionManager.NumActive

    Dim nCount As Int32

    For Each oPosition As IPosition In mcolPositions.Values
      If oPosition.AggregateQuantity <> 0 Then
        nCount += 1
      End If
    Next

    Return nCount

  End Function

  ''' <summary>
  ''' A position counts when nothing can be closed yet but an order waits on either side. For
  ''' example, closeable 0 with pending buy 100 counts, while closeable 50 with pending sell 50 does
  ''' not.
  ''' </summary>
  Private Function IPositionManager_NumPending() As Integer Implements IPositionManager.NumPending

    Dim nCount As Int32

    For Each oPosition As IPosition In mcolPositions.Values
      If oPosition.CloseableQuantity = 0 Then
        If (oPosition.PendingBuyQuantity <> 0) Or (oPosition.PendingSellQuantity <> 0) Then
          nCount += 1
        End If
      End If
    Next

    Return nCount

  End Function

  ''' <summary>
  ''' Sums open profit or loss over positions that are open and have a positive last price. Futures,
  ''' forex and options go through CalcMarginBasedOpenPL with the position itself; every other type
  ''' goes through CalcStocksOpenPL with quantity and price.
  ''' </summary>
  Private Function IPositionManager_AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double Implements IPositionManager.AllPositionsValue

    Dim dTotalPL As Double

    For Each oPosition As IPosition In mcolPositions.Values
      If ((oPosition.AggregateQuantity <> 0) And (oPosition.LastPrice > 0)) Then
        If ((oPosition.SymbolType = enuSymbolType.enuSymbolTypeFuture) Or
            (oPosition.SymbolType = enuSymbolType.enuSymbolTypeForex) Or
            (oPosition.SymbolType = enuSymbolType.enuSymbolTypeOption)) Then

          dTotalPL += CalcMarginBasedOpenPL(oPosition, oPosition.LastPrice, oPosition.AggregateQuantity, oOTUtility, oTelvoDexager)
        Else
          dTotalPL += CalcStocksOpenPL(oPosition.AggregateQuantity, oPosition.LastPrice)
        End If
      End If
    Next

    Return dTotalPL

  End Function

  ''' <summary>
  ''' Same split as AllPositionsValue, restricted to long positions, meaning quantity above zero.
  ''' </summary>
  Private Function IPositionManager_LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double Implements IPositionManager.LongPositionsValue

    Dim dTotal As Double

    For Each oPosition As IPosition In mcolPositions.Values
      If ((oPosition.AggregateQuantity > 0) And (oPosition.LastPrice > 0)) Then
        If ((oPosition.SymbolType = enuSymbolType.enuSymbolTypeFuture) Or
            (oPosition.SymbolType = enuSymbolType.enuSymbolTypeForex) Or
            (oPosition.SymbolType = enuSymbolType.enuSymbolTypeOption)) Then

          dTotal += CalcMarginBasedOpenPL(oPosition, oPosition.LastPrice, oPosition.AggregateQuantity, oOTUtility, oTelvoDexager)
        Else
          dTotal += CalcStocksOpenPL(oPosition.AggregateQuantity, oPosition.LastPrice)
        End If
      End If
    Next

    Return dTotal

  End Function

  ''' <summary>
  ''' Same split as AllPositionsValue, restricted to short positions; the negative quantity is
  ''' passed through unchanged.
  ''' </summary>
  Private Function IPositionManager_ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double Implements IPositionManager.ShortPositionsValue

    Dim dTotal As Double

    For Each oPosition As IPosition In mcolPositions.Values
      If ((oPosition.AggregateQuantity < 0) And (oPosition.LastPrice > 0)) Then
        If ((oPosition.SymbolType = enuSymbolType.enuSymbolTypeFuture) Or
            (oPosition.SymbolType = enuSymbolType.enuSymbolTypeForex) Or
            (oPosition.SymbolType = enuSymbolType.enuSymbolTypeOption)) Then

          dTotal += CalcMarginBasedOpenPL(oPosition, oPosition.LastPrice, oPosition.AggregateQuantity, oOTUtility, oTelvoDexager)
        Else
          dTotal += CalcStocksOpenPL(oPosition.AggregateQuantity, oPosition.LastPrice)
        End If
      End If
    Next

    Return dTotal

  End Function

  ''' <summary>
  ''' Fills both ByRef arrays in parallel, with index i holding one position's symbol and type, and
  ''' returns their length. With no positions, the arrays are left as passed and the function falls
  ''' through to return 0.
  ''' </summary>
  Private Function IPositionManager_GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IPositionManager.GetSymbols

    If mcolPositions.Count > 0 Then
      ReDim asSymbols(mcolPositions.Count - 1)
      ReDim anSymbolTypes(mcolPositions.Count - 1)
      Dim colPositions As List(Of IPosition) = mcolPositions.Values.ToList

      Dim oPosition As IPosition
      For i As Integer = 0 To colPositions.Count - 1
        oPosition = colPositions(i)
        asSymbols(i) = oPosition.Symbol
        anSymbolTypes(i) = oPosition.SymbolType
      Next

      Return mcolPositions.Count
    End If

  End Function

  Private Property IPositionManager_ID() As String Implements IPositionManager.ID
    Get
      Return msID
    End Get
    Set(ByVal Value As String)
      msID = Value
    End Set
  End Property

  Private Property IPositionManager_AccountName() As String Implements IPositionManager.AccountName
    Get
      Return msAccountName
    End Get
    Set(ByVal Value As String)
      msAccountName = Value
    End Set
  End Property

  Private Property IPositionManager_Symbol() As String Implements IPositionManager.Symbol
    Get
      Return msSymbol
    End Get
    Set(ByVal Value As String)
      msSymbol = Value
    End Set
  End Property

  Private Property IPositionManager_Country() As String Implements IPositionManager.Country
    Get
      Return msCountry
    End Get
    Set(ByVal Value As String)
      msCountry = Value
    End Set
  End Property

  Private Property IPositionManager_Exchange() As String Implements IPositionManager.Exchange
    Get
      Return msExchange
    End Get
    Set(ByVal Value As String)
      msExchange = Value
    End Set
  End Property

  Private Property IPositionManager_Grouping() As String Implements IPositionManager.Grouping
    Get
      Return msGrouping
    End Get
    Set(ByVal Value As String)
      msGrouping = Value
    End Set
  End Property

  Private Property IPositionManager_SymbolType() As enuSymbolType Implements IPositionManager.SymbolType
    Get
      Return mnSymbolType
    End Get
    Set(ByVal Value As enuSymbolType)
      mnSymbolType = Value
    End Set
  End Property

  ''' <summary>
  ''' A missing key reads as Nothing. The setter only replaces an existing entry and stores Value as
  ''' given, without stamping ManagerID as AddPosition does.
  ''' </summary>
  Private Property IPositionManager_Item(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition Implements IPositionManager.Position
    Get
      Dim sKey As String = Key(sSymbol, nSymbolType)
      If mcolPositions.ContainsKey(sKey) Then
        Return mcolPositions.Item(sKey)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal Value As IPosition)
      Dim sKey As String = Key(sSymbol, nSymbolType)
      If mcolPositions.ContainsKey(sKey) Then mcolPositions.Item(sKey) = Value
    End Set
  End Property

  ''' <summary>
  ''' Copies the dictionary's values into a new list on each call, so callers may add or remove
  ''' items without touching the store, though the position objects themselves are shared.
  ''' </summary>
  Private ReadOnly Property IPositionManager_Positions() As Generic.List(Of IPosition) Implements IPositionManager.Positions
    Get
      Dim colPositions As New Generic.List(Of IPosition)
      If mcolPositions.Count > 0 Then
        colPositions.AddRange(mcolPositions.Values)
      End If
      Return colPositions
    End Get
  End Property

  ''' <summary>
  ''' Returns clones, with shorts first and then flat or long positions, each group in the
  ''' dictionary's enumeration order; a quantity of 0 lands in the second group.
  ''' </summary>
  Private ReadOnly Property IPositionManager_PositionsShortFirst() As Generic.List(Of IPosition) Implements IPositionManager.PositionsShortFirst
    Get
      Dim colPositions As New Generic.List(Of IPosition)
      If mcolPositions.Count > 0 Then

        For Each oPosition As IPosition In mcolPositions.Values
          If oPosition.AggregateQuantity < 0 Then
            colPositions.Add(oPosition.Clone)
          End If
        Next

        For Each oPosition As IPosition In mcolPositions.Values
          If oPosition.AggregateQuantity >= 0 Then
            colPositions.Add(oPosition.Clone)
          End If
        Next

      End If
      Return colPositions
    End Get
  End Property

  Private ReadOnly Property IPositionManager_NumPositions() As Integer Implements IPositionManager.NumPositions
    Get
      Return mcolPositions.Count
    End Get
  End Property

  Private ReadOnly Property IPositionManager_NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer Implements IPositionManager.NumPositionsByType
    Get
      Dim nNumPositions As Integer

      For Each oPosition As IPosition In mcolPositions.Values
        If oPosition.SymbolType = nSymbolType Then nNumPositions += 1
      Next

      Return nNumPositions

    End Get
  End Property

#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Joins the symbol and the enum member name with a semicolon, so "ABC" with enuSymbolTypeFuture
  ''' gives "ABC;enuSymbolTypeFuture"; every lookup, add and remove builds its key here.
  ''' </summary>
  Private Function Key(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As String
    Return sSymbol & ";" & nSymbolType.ToString
  End Function

#End Region

End Class
