Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' This Dispose is an ordinary member, not IDisposable.Dispose, so a Using block will not call it;
''' call it explicitly when finished. CodeTimeframe and DecodeTimeframe must stay mirror images: a
''' code produced by one has to decode to the same periodicity and compression, or stored column
''' timeframes change meaning. A palette of at most 128 entries fits in a single byte per index,
''' since 128 is below 256. GetColor and GetColorGDI differ in byte order. A .NET Color.ToArgb value
''' is laid out as &amp;HAARRGGBB, while a GDI or VB6 color is &amp;H00BBGGRR. Pure red is therefore
''' &amp;HFFFF0000 in the first form and &amp;H000000FF in the second. Passing one where the other
''' is expected swaps red and blue. Setups is read in list order, so keep it sorted where it is
''' built rather than reordering it in each form.
''' </summary>
<Guid("594D8F46-C378-4CF7-ABDD-FDBFD13AFAC7")> Public Interface IEasySetupManager 

	''' <summary>Default setup name for a class where the chart created from (Template.vb). </summary>
    ''' <remarks>By assigning this to a CINSDP object which has no idea of IEasySetupManager, the developer makes the signals available for backtesting.
    ''' In C#: obj.Setup["SomeName"] = EasySetupManager.Setup["OtherName"];</remarks>
    Property DefaultSetup() As String

	''' The default setup name is global for all applications derived from this version of Inside
    Property GlobalDefaultSetup() As String

    ''' If this is set true, in situations in which the CINSDP object has no idea of IEasySetupManager and DefaultSetup will be used if no signal
    Property UseDefaultSetupWhenNoSignal() As Boolean


    ''' <summary>Returns the number of cells defined in IEasySetupColumn.Color property.</summary>
    ReadOnly Property NumSquaresDefined() As Integer

	''' Collection of type IEasySetup. Must be ordered! Instead of reordering within developer forms, a setup manager can return Collection ordered.
    ReadOnly Property Setups() As System.Collections.Generic.IList(Of IEasySetup)

	''' Gets setup based on name
    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup

	''' <summary>Loads the template from file.</summary>
    Sub Load(ByVal sPath As String)
    ''' New template writing 
    Sub Save()
    ''' Compiles all active templates and formulas
    Sub Compile()

    ''' Must use this instead of Delete. Removes everything, internally.
	Sub Dispose()

	''' <summary>Pops up the Setup Manager dialog for the user to edit signals and timeframes.</summary>
	''' <remarks>Automatically calls Load() after Setup Manager's dialog is closed with OK.</remarks>
	Function Edit() As Boolean
	
	''' <summary>Returns false if no setup available. </summary>
	Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean

    ''' <summary>
    ''' Builds the code used for this specific template.
    ''' </summary>
    ''' <param name="nPeriodicity">Timeframe Periodicity</param>
    ''' <param name="nCompression">Timeframe Compression</param>
    ''' <returns>The code in string format to store as the ColumnIndex</returns>
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Decodes the string code and returns the timeframe.
    ''' </summary>
    ''' <param name="sCode">Code in string format extracted from the ColumnIndex</param>
    ''' <param name="nPeriodicity">Base Timeframe Periodicities</param>
    ''' <param name="nCompression">Base Timeframe Compression</param>
    ''' <returns>Whether the code is a valid timeframe or not</returns>
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean


    ''' <summary>
    ''' Since there are maximum 128 colors in this enum, each color can be represented as a byte...
    ''' </summary>
    ''' <param name="nColor">A ColorIndex number that is cast from a ColorConstants</param>
    ''' <returns>The index to the color in the palette</returns>
    Function GetColorIndex(ByVal nColor As Integer) As Integer

    ''' <summary>
    ''' Since there are maximum 128 colors in this enum, each color can be represented as a byte...
    ''' </summary>
    ''' <param name="nColorIndex">Index in the color palette</param>
    ''' <returns>The color for the string based on the index that is represented as dotNET color</returns>
    Function GetColor(ByVal nColorIndex As Integer) As Integer

    ''' <summary>
    ''' Since there are maximum 128 colors in this enum, each color can be represented as a byte...
    ''' </summary>
    ''' <param name="nColorIndex">Index in the color palette</param>
    ''' <returns>The color for the string based on the index that is represented as VB6 color</returns>
    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer

    ''' <summary>
    ''' Used only during editing of the phases scripting language
    ''' </summary>
    ''' <param name="sSetupName">Setup name</param>
    ''' <param name="nColumn">Column to search for</param>
    ''' <param name="nRulePriority">Which color rule applies 1 to 5 or for exit rules 71 to 75?</param>
    ''' <param name="sFormula">Watch out for Unicode on nRulePriority >70. Internally, they are shifted by &H2000</param>
    ''' <returns>True if successful, false if not found.</returns>
    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean


    ''' <summary>
    ''' Extracts sub Color information from the color string visualization with timeframe
    '''
    ''' </summary>
    ''' <param name="nActivePeriodicity">Chart's current active periodicity</param>
    ''' <param name="nActiveCompression">Chart's current active compression</param>
    ''' <param name="sSetupData">DP's Setup data</param>
    ''' <param name="anColors">Extracted sub Colors based on timeframe integer values</param>
    ''' <param name="abCurrentTimeframe">If colors and values must be displayed</param>
    ''' <returns>The number of sub Color extracted. The actual count of sub Colors if no filter is applied onto it.</returns>
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer


    ''' <summary>
    ''' Extracts sub Color information from the color string visualization with timeframe
    ''' </summary>
    ''' <param name="nActivePeriodicity">Chart's current active periodicity</param>
    ''' <param name="nActiveCompression">Chart's current active compression</param>
    ''' <param name="sSetupData">DP's Setup data</param>
    ''' <param name="nSubColIndex">The number of the square on the tooltip text that must be extracted.</param>
    ''' <returns>"3" if the third square has information and a "+" if it applies only on a lower timeframe.</returns>
    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String

    End Interface
