Imports OTBase2021.OTUtilities
Imports System.Runtime.InteropServices

''' <summary>
''' These Booleans have no MarshalAs attribute, so they use the default mapping, unlike the
''' VariantBool fields in TypeStrategyRecord.
''' </summary>
<Guid("A0E5AAB2-EB75-4071-B4E2-04E81FD5369A")> _
Public Structure TypeUserScale
    Dim tDevScale As tScale
    Dim tUserScale As tScale
    Dim bUsed As Boolean
    Dim bLogScale As Boolean
    Dim nChartZone As enuPCDChartZone
    Dim bUseThisScale As Boolean
End Structure

<Guid("2B826340-FAE5-4137-A76D-07C1047F4076")> _
Public Structure TypePatternSystemInfo '    V3.00 6/30/00     Structure containing plot pattern info... 
    <MarshalAs(UnmanagedType.BStr)> Dim sSystem As String 'Short Name of System.
    Dim nStartRec As Integer 'Starting bar: If enuNNGoodystrong, current bar must be enuNNGoodystrong+
    Dim nStrength As enuPatternPower
End Structure

<Guid("3039D31C-291F-497A-B55C-F3AE94A96026")> _
Public Structure TypePatternInfo
    <MarshalAs(UnmanagedType.BStr)> Dim sPattern As String 'The Database Enumeration Name for the pattern type.
    <MarshalAs(UnmanagedType.BStr)> Dim sShortName As String 'A name for the pattern.
    <MarshalAs(UnmanagedType.BStr)> Dim sDescription As String 'A description of the pattern.
    Dim nDirection As enuPatternDirection 'Bullish/neutral/Bearish/Both : used to locate the proper icon for displaying the pattern.
    Dim nStrength As enuPatternPower
    Dim dDate As Date
    Dim nBarsAgo As Integer
End Structure


#Region " Strategy Trading Records "

''' <summary>
''' VariantBool makes these flags two-byte VARIANT_BOOL values, where -1 is true and 0 is false.
''' That differs from the four-byte Bool fields elsewhere, and callers must use the same convention.
''' </summary>
<Guid("A05301F5-B531-405A-8E3D-03D6875B262B")> _
Public Structure TypeStrategyRecord 'Representation of a system/strategy for the strategy to be returned to the Genetic Algorithm and used to build the Strategies (On-Line and Backtests) dialog.
    <MarshalAs(UnmanagedType.BStr)> Dim sName As String         'System Full Name (e.g., "Speedy").
    <MarshalAs(UnmanagedType.BStr)> Dim sShortName As String    'Strategy Short Name (e.g., "SPEEDY-B&alt;.35-U&gt;.50").
    <MarshalAs(UnmanagedType.BStr)> Dim sType As String         'Strategy Type (e.g., "Pro Trade").
    <MarshalAs(UnmanagedType.VariantBool)> Dim bMechanicalExits As Boolean	'Are exits using the basic rules (True) or modified (False)? (new in V7.0.139) 
    <MarshalAs(UnmanagedType.VariantBool)> Dim bNonOptimized As Boolean			'Non-Optimized Mode? - adopted from ConfirmationObj  (new in V7.0.139) 
    <MarshalAs(UnmanagedType.VariantBool)> Dim bDynOptimized As Boolean			'Dynamic Optimized Mode? - (new in V7.0.139) 
    <MarshalAs(UnmanagedType.VariantBool)> Dim bUsesOptions As Boolean			    'Uses-Options - (new in V7.0.139) 
    <MarshalAs(UnmanagedType.VariantBool)> Dim bRunOnServer As Boolean			    'Running on Server - (new in V7.0.139) 
    <MarshalAs(UnmanagedType.BStr)> Dim sLastRun As String            	'Last time strategy ran - (new in V7.0.139) 
    <MarshalAs(UnmanagedType.BStr)> Dim sRunStatus As String            	'Run State - (new in V7.0.139) 
    <MarshalAs(UnmanagedType.BStr)> Dim sTimeframe As String            	'Timeframe - (new in V7.0.139) 
    <MarshalAs(UnmanagedType.BStr)> Dim sNotes As String            	'Informer Note - (new in V7.0.139) 
End Structure

#End Region


#Region "Type Plot Template"
''' <summary>
''' oPlottable is an interface reference, so copies of the template share one plottable object.
''' </summary>
<Guid("FBEF6470-85EE-4751-9CC8-0E7CAD42D3BB")> _
Public Structure TypePlotTemplate
    Dim nType As enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Dim sProgID As String
    Dim oPlottable As INSPlottable
    Dim nPlotarea As enuPCDChartZone
End Structure
#End Region
