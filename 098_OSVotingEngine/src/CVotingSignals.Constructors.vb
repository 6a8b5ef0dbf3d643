Option Strict Off
Option Explicit On


Partial Public Class CVotingSignals
  Inherits CVotingSignalsBase

  ''' <summary>
  ''' An empty set of voted signals for the block sUniqueId: no timeframe yet, and nNumChildSignals
  ''' child slots that the strategy fills with its blocks' signals.
  ''' </summary>
  Public Sub New(ByVal sUniqueId As String, ByVal bHasVote As Boolean, ByVal bHasTracks As Boolean, _
                 ByVal bHasFilters As Boolean, ByVal nNumChildSignals As Integer)
    msUniqueId = sUniqueId
    mbHasVote = bHasVote
    mbHasTracks = bHasTracks
    mbHasFilters = bHasFilters
    msSymbol = ""
    msCountry = ""
    msExchange = ""
    mcolSignals = New SortedList
    mcolAlignSignals = New SortedDictionary(Of String, CVotingSignalsBase)
    ReDim maoTree(nNumChildSignals - 1)
  End Sub

  ''' <summary>
  ''' Reads a set written by ToBinary (the results database), children included.
  ''' </summary>
  Public Sub New(ByVal oBinReader As IO.BinaryReader, ByVal adActualDPDates() As Date, ByVal oConditionsMgr As CConditionManager)
    mcolAlignSignals = New SortedDictionary(Of String, CVotingSignalsBase)
    FromBinary(oBinReader, adActualDPDates, oConditionsMgr)
  End Sub

End Class
