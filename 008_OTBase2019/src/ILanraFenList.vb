Imports System.Runtime.InteropServices
Imports System
'*****************************************************************************
'Interface ILanraFenList
'*****************************************************************************

<Guid("58563E83-AD6D-4A05-9195-D879319D3C29")> _
Public Interface ILanraFenList
  ''' <summary>
  ''' Values are explicit, so a new member needs a number not already in use. Reusing one would
  ''' change the meaning of existing values.
  ''' </summary>
  <Guid("1D810511-900F-451A-9760-93959C7B5720")> _
  Enum enuListType
    enuSystemList = 0
    enuCustomList = 1
    enuIndustryGroupList = 2
    enuStaticSymbolList = 3
    enuCustomGroup = 4
    enuPairTrader = 5 'will not show in Scans collection
    enuOmniVest = 6 'will not show in Scans collection
  End Enum
  ''' <summary>
  ''' the list's name (i.e., GICS, RSI-Bullish, etc) pulled from Omni*
  ''' </summary>
  ''' <value>The name of the list</value>
  ''' <returns>The list's name</returns>
  ''' <remarks></remarks>
  Property Name() As String

  ''' <summary>
  ''' the list's GUID
  ''' </summary>
  ''' <value>the list's ID</value>
  ''' <returns>the list's ID</returns>
  ''' <remarks></remarks>
  Property Id() As String

  Property Script() As String

  Property IsAlwaysAnalyzed() As Boolean

  Property ListType() As enuListType
End Interface
