Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' COM clients bind to this interface through the GUID above. Members are laid out in declaration
''' order, so inserting or reordering members breaks clients built against the current layout.
''' Columns hands out the list itself. TryGetColumn looks up a column by ordinal, from 1 to the
''' column count, and returns False when none matches. Read oColumn only after a True result.
''' </summary>
<Guid("7CB73EE5-C0D2-407E-9BB9-AB1EB37BCC4B")> Public Interface IEasySetup
    '-----------------------------------------------------------------------------
    'Purp: Name of this setup
    '-----------------------------------------------------------------------------
    ReadOnly Property Name As String
    '-----------------------------------------------------------------------------
    'Purp: Direct access to the columns of this setup
    '-----------------------------------------------------------------------------
    ReadOnly Property Columns As IList(Of IEasySetupColumn)
    '-----------------------------------------------------------------------------
    'Purp: Get a column
    '-----------------------------------------------------------------------------
    'Inputs: nOrdinal - column ordinal number (1..numcolumns)
    'Output: oColumn - the column
    'Retrun: false if not found
    '-----------------------------------------------------------------------------
    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean
End Interface

''' <summary>
''' Ordinal is writable, so any code that renumbers columns also changes which column gets the first
''' chance to supply a colour. With the timeframe layout below, a periodicity value of 2 with
''' compression 5 packs to 2 * 4096 + 5 = 8197. A compression above 4095 does not fit in the twelve
''' low bits. GetColor's nRuleTriggered runs from 1 to N+1 for N rules. With three rules, 4 is a
''' legal value one past the last rule. Read both ByRef outputs only when GetColor returns True.
''' </summary>
<Guid("15C07879-AE64-44C1-BB24-0E8F8C07F087")> Public Interface IEasySetupColumn
    '-----------------------------------------------------------------------------
    'Purp: Column ordinal number used to establish order between columns in a
    'setup (order of processing columns is significant, as the first column
    'processed that returns a valid color is used).
    '-----------------------------------------------------------------------------
    Property Ordinal As Integer
    '-----------------------------------------------------------------------------
    'Purp: Timeframe (periodicity in the upper four bits, compression in the
    'lower twelve bits) on which the conditions are calculated for this Column
    '-----------------------------------------------------------------------------
    Property Timeframe As Integer
    '-----------------------------------------------------------------------------
    'Purp: Get color for a particular record
    '-----------------------------------------------------------------------------
    'Inputs: oDP - datapoint object
    '       nRec - record number to be processed
    'Outputs: nRuleTriggered - rule that provided the color (index in column's
    '            color list, valid range 1..N+1, for N rules)
    '        nColorIndex - color index for this record
    'Return: true if a color was retrieved (meaning the rule was able to compute
    '        and it matched)
    '-----------------------------------------------------------------------------
    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer,
            ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean
End Interface

''' <summary>
''' Dispose is declared as an ordinary member rather than inherited from IDisposable. A Using block
''' therefore cannot take an IEasySetupManager, and callers must call Dispose themselves. The
''' default Setup indexer returns Nothing for an unknown name, while TryGetSetup reports that case
''' through its Boolean result. CodeTimeframe returns a String, and DecodeTimeframe takes that
''' String back. Use nPeriodicity and nCompression only when DecodeTimeframe returns True. For
''' GetColor, index 0 is the default (no) colour, and real palette entries start at 1.
''' ExtractDrawInfo and ExtractTooltipInfo take the active compression as Integer, unlike the Short
''' used by the timeframe codec, so convert before passing a Short. GetRuleFormula takes column
''' numbers from 1 to 3. It fills sFormula only for a True result.
''' </summary>
<Guid("9779A71A-5814-460F-B188-B67E8068E445")> Public Interface IEasySetupManager
    '-----------------------------------------------------------------------------
    'Purp: Current default setup. If empty string or a name that does not resolve
    'to any setup, then no setup should be used by default
    'Notes: by default, the default setup is used when the column receiving the
    'current setup does not have a signal / pattern at the current record. On
    'that scenario, the default setup should be used to try to get a color from
    'it for that record.
    '-----------------------------------------------------------------------------
    Property DefaultSetup() As String
    '-----------------------------------------------------------------------------
    'Purp: Default setting for the engine as to whether or not the default setup
    'should be used by default for the columns that currently assume no setup
    'at the current record.
    '-----------------------------------------------------------------------------
    Property UseDefaultSetupWhenNoSignal() As Boolean
    '-----------------------------------------------------------------------------
    'Purp: Total number of squares that are defined across all rules and setups
    '-----------------------------------------------------------------------------
    ReadOnly Property NumSquaresDefined() As Integer
    '-----------------------------------------------------------------------------
    'Purp: List of all setups
    '-----------------------------------------------------------------------------
    ReadOnly Property Setups As IList(Of IEasySetup)
    '-----------------------------------------------------------------------------
    'Purp: Indexer to setups by name
    'Return: the setup object; Null if setup not found
    '-----------------------------------------------------------------------------
    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup
    '-----------------------------------------------------------------------------
    'Purp: Load persisted information
    'Inputs: sPath - name of file (it is a binary file)
    '-----------------------------------------------------------------------------
    Sub Load(ByVal sPath As String)
    '-----------------------------------------------------------------------------
    'Purp: Save a persisted information
    '-----------------------------------------------------------------------------
    Sub Save()
    '-----------------------------------------------------------------------------
    ' Purp: Compile all EasySetups formulas, costs (ignored for EasySetups)
    Sub Compile()
    '-----------------------------------------------------------------------------
    'Purp: Releases any allocated resource
    '-----------------------------------------------------------------------------
    Sub Dispose()
    '------------------------------------------------------------------------------------------
    'Purp: Show dialog for user to manage setups (create / modify)
    'Returns: true if the user clicked OK
    '------------------------------------------------------------------------------------------
    Function Edit() As Boolean
    '-----------------------------------------------------------------------------
    'Purp: Try to get a setup by name
    'Inputs: sName - name of setup
    'Output: oSetup - the setup object
    'Return: true if succeeded
    '-----------------------------------------------------------------------------
    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean
    '-----------------------------------------------------------------------------
    'Purp: Encode periodicity / compression into a compact integer value for
    'storage purposes
    '-----------------------------------------------------------------------------
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    '-----------------------------------------------------------------------------
    'Purp: Extract periodicity / compression from a compact integer value
    '-----------------------------------------------------------------------------
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean
    '-----------------------------------------------------------------------------
    'Purp: Converts Color value to an index
    'Inputs: nColor - color value (assured to be in gEasySetupManager palette)
    'Return: default color index
    '-----------------------------------------------------------------------------
    Function GetColorIndex(ByVal nColor As Integer) As Integer
    '-----------------------------------------------------------------------------
    'Purps: Convert a color index for EasySetup (1..n), where zero is always
    'the default color (no color), to an actual Switch color (no transparency)
    'Input: nColorIndex - EasySetup color index
    'Return: Switch color (BGR)
    '-----------------------------------------------------------------------------
    Function GetColor(ByVal nColorIndex As Integer) As Integer
    '-----------------------------------------------------------------------------
    'Purps: Converts an easysetup color index to a GDI type color
    'Input: nColorIndex - EasySetup color index
    'Return: GDI color corresponding to the colorIndex or zero (white) for invalid cases
    '-----------------------------------------------------------------------------
    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer
    '-----------------------------------------------------------------------------
    'Purp: Provides a formula for the given setup, column, rule
    'Inputs: sSetupName - setup name
    '       nColumn - column number (1..3)
    '       nRulePriority - rule priority
    'Returns: true if succeeded
    '-----------------------------------------------------------------------------
    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer,
            ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean
    '-----------------------------------------------------------------------------
    'Purp: Serializes info for uesr in Charting
    'Inputs: sSetupData - info as saved in a DB field
    'Outputs: anColors - colors corresponding to the respective cells in a row (column)
    '       abCurrentTimeframe - true if the corresponding cell references the current timeframe
    '-----------------------------------------------------------------------------
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String,
            ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer
    '-----------------------------------------------------------------------------
    'Purp: Extract String for display as tooltip
    'Inputs: sSetupData - info as saved in a DB field
    'Returns: String appropriate for display as tooltip according the setup data
    '        and tooltip mode, or else Null if there is no applicable mode
    '-----------------------------------------------------------------------------
    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer,
            ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String
End Interface
