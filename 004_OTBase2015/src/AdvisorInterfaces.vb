' Declares two COM-visible contracts, both marked obsolete: an advisor with a string key, a name
' and four memo texts, and a collection of advisors. The collection's lookups and removals take
' Integer keys, and AddAdvisor returns an Integer, while IAdvisor.Key itself is a String.
#If COMPILED Then
	Imports OTInterfaces2015
#End If

Imports System
Imports System.Runtime.InteropServices

''' <EXCLUDE />
<Guid("53B2112E-BCE9-44E1-8118-20C167A55A34")> _
<Obsolete("No longer supported - will be removed in the future.")> _
Public Interface IAdvisor
	''' <summary>
	''' Returns the four memo texts through ByRef arguments, in the same order that SetMemoStrings
	''' takes them.
	''' </summary>
	Sub GetMemoStrings(ByRef sOpen As String, ByRef sCancel As String, ByRef sReplace As String, ByRef sClose As String)
	Sub SetMemoStrings(ByVal sOpen As String, ByVal sCancel As String, ByVal sReplace As String, ByVal sClose As String)
	Property Key() As String
	Property Name() As String
End Interface
''' <EXCLUDE />
<Guid("558CBDB3-4F10-4C90-AF2E-D1E4111D0DFF")> _
<Obsolete("No longer supported - will be removed in the future.")> _
Public Interface IAdvisorCollection
	Sub ClearAdvisors()
	Sub RemoveAdvisor(ByVal nKey As Integer)
	Function ContainsAdvisor(ByVal nKey As Integer) As Boolean
	Function AddAdvisor(ByVal oAdvisor As IAdvisor) As Integer
	ReadOnly Property AdvisorByKey(ByVal nKey As Integer) As IAdvisor
	ReadOnly Property Advisors() As IAdvisor()
	ReadOnly Property ActliAlphaKey() As Integer
End Interface
