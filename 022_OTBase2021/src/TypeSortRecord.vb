Imports OTBase2021.OTUtilities
Imports System.Runtime.InteropServices

''' <summary>
''' Strings cross COM as BSTRs. nRecord and the three data fields travel alongside the symbol key.
''' </summary>
<Guid("4F1BD03C-79F2-48DF-8314-76CA7321FCDA")> _
Public Structure TypeSortRecord 'Used by the World and by Symbol Finder.
    <MarshalAs(UnmanagedType.BStr)> Dim sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
	<MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
    Dim nSymbolType As enuSymbolType ' V3.00 6/30/00
    Dim nRecord As Integer			'   V7.0.31 (8/31/07)
    'Data fields:
    Dim fDataSingle As Single		'	V7.0.31 (9/12/07)
    Dim nDataInteger As Integer		'	V7.0.78 (8/6/08)
    <MarshalAs(UnmanagedType.BStr)> Dim sDataString As String		'	V7.0.104 (12/15/09)
End Structure
