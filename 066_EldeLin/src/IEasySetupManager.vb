Imports System.Runtime.InteropServices
Imports System.Collections.Generic

''' <summary>
''' Defines the interface to the EasySetupManager.
''' </summary>
''' <remarks></remarks>
<Guid("88A74343-B699-41C9-BB62-AA7F3B9324A4")> _
Public Interface IEasySetupManager

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the default setup to display on the chart.  Specific to this chart.
    ''' </summary>
    Property DefaultSetup() As String

    ''' <summary>
    ''' Gets or sets the default setup used by all charts.
    ''' </summary>
    Property GlobalDefaultSetup() As String

    ''' <summary>
    ''' Gets the flag indicating whether to use the default setup when no signal is triggered by this chart.
    ''' </summary>
    Property UseDefaultSetupWhenNoSignal() As Boolean

    ''' <summary>
    ''' Gets the number of EasySetup defined.
    ''' </summary>
    ReadOnly Property NumSquaresDefined() As Integer

    ''' <summary>
    ''' Gets the list of setups.
    ''' </summary>
    ReadOnly Property Setups() As IList(Of IEasySetup)

    ''' <summary>
    ''' Gets the setup with the specific name.
    ''' </summary>
    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup
#End Region

#Region "Methods"
    ''' <summary>
    ''' Loads all the EasySetup from the XML document provided.
    ''' </summary>
    ''' <param name="sPath">Path to the XML document to load.</param>
    ''' <remarks></remarks>
    Sub Load(ByVal sPath As String)

    ''' <summary>
    ''' Saves the EasySetup as XML.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Save()

    ''' <summary>
    ''' Compiles all the columns in the EasySetup.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Compile()

    ''' <summary>
    ''' Dispose all internal indicators used by the EasySetups.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Dispose()

    ''' <summary>
    ''' Starts the easy setup editor.
    ''' </summary>
    ''' <returns>True if the user clicked OK, false otherwise.</returns>
    ''' <remarks></remarks>
    Function Edit() As Boolean

    ''' <summary>
    ''' Tries to get the setup with the provided name.
    ''' </summary>
    ''' <param name="sName">Name of the setup to search for.</param>
    ''' <param name="oSetup">[OUTPUT] Setup in the manager.</param>
    ''' <returns>True if the setup was found, false otherwise.</returns>
    ''' <remarks></remarks>
    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean

    ''' <summary>
    ''' Creates a timeframe code for the EasySetup cell from a given periodicity and compression.
    ''' </summary>
    ''' <param name="nPeriodicity">Periodicity of the timeframe.</param>
    ''' <param name="nCompression">Compression of the timeframe.</param>
    ''' <returns>The timeframe code.</returns>
    ''' <remarks></remarks>
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Decodes a timeframe code for the EasySetup cell into a periodicity and compression.
    ''' </summary>
    ''' <param name="sCode">Code of the timeframe to decode.</param>
    ''' <param name="nPeriodicity">[OUTPUT] Periodicity of the code.</param>
    ''' <param name="nCompression">[OUTPUT] Compression of the code.</param>
    ''' <returns>True if the code is decoded, false otherwise.</returns>
    ''' <remarks></remarks>
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean
#End Region

#Region "Easy Setup Draw Info"
    ''' <summary>
    ''' Gets the ColorIndex corresponding to a given color.
    ''' </summary>
    ''' <param name="nColor">Color to check.</param>
    ''' <returns>The corresponding ColorIndex.</returns>
    ''' <remarks></remarks>
    Function GetColorIndex(ByVal nColor As Integer) As Integer

    ''' <summary>
    ''' Gets the Color corresponding to a given ColorIndex.
    ''' </summary>
    ''' <param name="nColorIndex">ColorIndex to check.</param>
    ''' <returns>The corresponding Color.</returns>
    ''' <remarks></remarks>
    Function GetColor(ByVal nColorIndex As Integer) As Integer

    ''' <summary>
    ''' Gets the GDI version of the Color corresponding to a given ColorIndex.
    ''' </summary>
    ''' <param name="nColorIndex">ColorIndex to check.</param>
    ''' <returns>The corresponding GDI Color.</returns>
    ''' <remarks></remarks>
    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer

    ''' <summary>
    ''' Gets the formula associated with a given column and rule priority in an EasySetup.
    ''' </summary>
    ''' <param name="sSetupName">Name of the easy setup.</param>
    ''' <param name="nColumn">Column in the easy setup to look at.</param>
    ''' <param name="nRulePriority">Priority of the rule in the easy setup cell.</param>
    ''' <param name="sFormula">[OUTPUT] Formula associated with the easy setup, column and rule priority.</param>
    ''' <returns>True if a formula was found, false otherwise</returns>
    ''' <remarks></remarks>
    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, _
                            ByRef sFormula As String) As Boolean

    ''' <summary>
    ''' Extracts the draw color information from the inverted color cell data.
    ''' </summary>
    ''' <param name="nActivePeriodicity">Periodicity of the current chart.</param>
    ''' <param name="nActiveCompression">Compression of the current chart.</param>
    ''' <param name="sSetupData">Compressed inverted color string to extract information from.</param>
    ''' <param name="anColors">[OUTPUT] Colors to draw for each time frame associated with the cell and easy setup</param>
    ''' <param name="abCurrentTimeframe">[OUTPUT] Flags indicating if the color indicates rules in the current chart timeframe.</param>
    ''' <returns>The number of sub columns in the easy setup cell; -1 on errors.</returns>
    ''' <remarks></remarks>
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, _
                             ByVal sSetupData As String, ByRef anColors As Integer(), ByRef abCurrentTimeframe As Boolean()) As Integer

    ''' <summary>
    ''' Extracts tooltip information from the inverted color cell data.
    ''' </summary>
    ''' <param name="nActivePeriodicity">Periodicity of the current chart.</param>
    ''' <param name="nActiveCompression">Compression of the current chart.</param>
    ''' <param name="sSetupData">Compressed inverted color string to extract information from.</param>
    ''' <returns>The tooltip to display for the chart.</returns>
    ''' <remarks></remarks>
    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String
#End Region
End Interface
