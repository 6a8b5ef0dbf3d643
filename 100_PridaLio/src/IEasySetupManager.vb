Imports System.Runtime.InteropServices

''' <summary>
''' Colors pass through three forms: OSABase color codes, color array indexes and GDI colors.
''' GetColorIndex and GetColor convert between the first two, and GetColorGDI goes from an index to
''' a GDI color. GetColorGDI's index is valid only between 0 and the number of colors. The GUID
''' fixes the COM identity, so changing it breaks registered clients.
''' </summary>
<GuidAttribute("6C7106AA-1195-4A13-A07A-10FED471376F")> _
Public Interface IEasySetupManager

#Region "Properties"

    ''' <summary>
    ''' Holds a setup name, the same key taken by the Setup indexer, TryGetSetup and
    ''' GetRuleFormula's sSetupName.
    ''' </summary>
    Property DefaultSetup() As String
    ''' <summary>
    ''' Only takes effect together with DefaultSetup, which names the setup to fall back to.
    ''' </summary>
    Property UseDefaultSetupWhenNoSignal() As Boolean

    ReadOnly Property NumSquaresDefined() As Integer
    ReadOnly Property Setups() As IList(Of IEasySetup)
    ''' <summary>
    ''' This is the default member, so manager("name") reaches it without naming it. TryGetSetup is
    ''' the variant that reports the lookup through a Boolean.
    ''' </summary>
    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup

#End Region

#Region "Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Loads the EasySetup definitions into memory.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Sub Load(ByVal sPath As String)

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Saves EasySetup definitions into a file.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Sub Save()

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Creates functions from conditions
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Sub Compile()

    '''--------------------------------------------------------------------------------
    ''' <summary>
    '''     Releases resources.
    ''' </summary>
    '''--------------------------------------------------------------------------------
    Sub Dispose()

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Invokes dynamic EasySetup editing UI.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Function Edit() As Boolean

    ''' <summary>
    ''' The Boolean result tells whether oSetup was filled. Check it before using oSetup.
    ''' </summary>
    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Converts Periodicity and Compression to a string because DynamicEasySetup require
    '''     only one parameter.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''  Decodes time frame from a string.
    ''' </summary>
    ''' <param name="sCode">
    '''  String
    '''</param>
    ''' -----------------------------------------------------------------------------
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Converts OSABase color code to color array index
    ''' </summary>
    ''' <param name="nColor">
    '''  Color
    '''</param>
    ''' -----------------------------------------------------------------------------
    Function GetColorIndex(ByVal nColor As Integer) As Integer


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Converts color index to OSABase color code
    ''' </summary>
    ''' <param name="nColorIndex">
    '''  Color index
    '''</param>
    ''' -----------------------------------------------------------------------------
    Function GetColor(ByVal nColorIndex As Integer) As Integer

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Converts color index to GDI color
    ''' </summary>
    ''' <param name="nColorIndex"></param>
    ''' <returns>If color index is between 0..max number of colors, color index is valid</returns>
    ''' -----------------------------------------------------------------------------
    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer

    ''' -----------------------------------------------------------------------------
    '''  <summary>
    '''         Returns rule formula.
    '''  </summary>
    '''   <param name="sSetupName">Name of the setup.</param>
    '''   <param name="nColumn">Index of a sub column (1..N)</param>
    '''   <param name="nRulePriority">Rule priority, 1 equals 1st rule, ...</param>
    ''' -----------------------------------------------------------------------------
    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, _
                            ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean

    ''' -----------------------------------------------------------------------------
    '''  <summary>
    '''         Extracts draw information.
    '''  </summary>
    ''' ----------------------------------------------------------------------------- 
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, _
                             ByVal sSetupData As String, ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer

    ''' <summary>
    ''' Takes the same active periodicity, compression and setup string as ExtractDrawInfo.
    ''' nSubColIndex picks one sub column, and GetRuleFormula documents sub columns as 1..N. Pass
    ''' the same setup string to both calls so the tooltip describes what was drawn.
    ''' </summary>
    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, _
                                ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String


#End Region

End Interface
