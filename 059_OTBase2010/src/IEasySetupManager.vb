' Loads, edits, compiles and saves named setups, tracks a default setup, and converts between
' colours and colour indexes. It also converts a periodicity and compression to and from a string
' code, and extracts drawing colours and tooltip text from a setup data string for the active
' timeframe.
Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

''' <summary>
''' Summary description for IEasySetupManager.
''' </summary>
<Guid("200342f0-f3f1-4081-9044-d5bbfb06d09a")>
Public Interface IEasySetupManager
   Property DefaultSetup() As string
   Property UseDefaultSetupWhenNoSignal() As Boolean
   ReadOnly Property NumSquaresDefined() As Integer
   ReadOnly Property Setups() As IList(Of IEasySetup)
   Default Readonly Property Setup(sName as string) As IEasySetup

   Sub Load(sPath as string)
   Sub Save()
   Sub Compile()

   ''' <summary>
   ''' Dispose is a plain Sub here because the interface does not inherit IDisposable, so a Using
   ''' block over this type will not compile and Dispose must be called directly.
   ''' </summary>
   Sub Dispose()
   Function Edit() As Boolean
   Function TryGetSetup(sName as string, ByRef oSetup as IEasySetup) as Boolean
   Function CodeTimeframe(nPeriodicity As enuPeriodicity, nCompression As Short) As String
   Function DecodeTimeframe(sCode as string, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean
   Function GetColorIndex(nColor as Integer) as Integer 'Return index
   Function GetColor(nColorIndex as Integer) as integer
   Function GetColorGDI(nColorIndex as Integer) as integer
   Function GetRuleFormula(sSetupName as string, nColumn as integer, nRulePriority as Integer, ByRef sFormula as string) As Boolean
   Function ExtractDrawInfo(nActivePeriodicity as enuPeriodicity, nActiveCompression as Integer, sSetupData As String, ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer
   Function ExtractTooltipInfo(nActivePeriodicity As enuPeriodicity, nActiveCompression As Integer, sSetupData As String, nSubColIndex As Integer) As String
End Interface 'IEasySetupManager
