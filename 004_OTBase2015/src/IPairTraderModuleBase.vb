#If COMPILED Then
	Imports OTInterfaces2015
#End If

Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' IPairTraderModuleBase
''' </summary>
<Guid("53DEBF78-1C03-47C6-930C-3EA9F6C0658F")> _
Public Interface IPairTraderModuleBase
	''' <exclude />
       Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
	''' <exclude />
	Sub ShowUI()
	''' <exclude />
	Sub Dispose()
	''' <exclude />
	Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
	''' <exclude />
	Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)
End Interface
