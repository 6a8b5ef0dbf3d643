' Declares a COM-visible, disposable module contract that keeps a list of rules. Each TypeRule
' holds a name, a rule kind, a priority, a maximum-or-minimum direction and a value. Initialize
' takes a parent handle and a flag for loading settings.
#If COMPILED Then
	Imports OTInterfaces2015
#End If

Imports System
Imports System.Runtime.InteropServices

''' <exclude />
<Guid("67D9E95F-C70E-436F-96ED-7B160B183900")> _
Public Interface IAutoGenModuleBase
	Inherits IDisposable

	Enum enuRuleType
		enuDescrete
		enuBalance
		enuGoal
		enuLimit
		enuNominal
		enuOutOfRange
	End Enum

	Enum enuMaxType
		enuMaximum
		enuMinimum
	End Enum

	<Guid("AC437DB5-D974-49EB-B1F5-39E131EC7350")> _
	Structure TypeRule
		Dim sName As String
		Dim nType As enuRuleType
		Dim dPriority As Double
		Dim nMaxType As enuMaxType
		Dim dValue As Double
	End Structure

	Function Collection() As List(Of TypeRule)

       Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
	Sub ShowUI()

	Sub AddRule(ByVal rule As TypeRule)
	''' <summary>
	''' Takes only a name, not a TypeRule, so rules to remove are picked by their sName field.
	''' </summary>
	Sub RemoveRules(ByVal sName As String)
End Interface
