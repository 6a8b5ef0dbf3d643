Imports System.Runtime.InteropServices

''' <summary>
''' The GUID fixes this interface's COM identity. Changing it breaks every COM client built or
''' registered against the current value.
''' </summary>
<Guid("2A03CDEA-FBE9-4AC7-8B1D-1EEA6C274BC2")>
Public Interface IDynamicTrendManager

#Region "Properties"

    ''' <summary>
    ''' Holds a trend name, the same kind of key that the Trend indexer and TryGetTrend take.
    ''' </summary>
    Property DefaultTrend As String
    ''' <summary>
    ''' Trends lists every loaded definition. Trend and TryGetTrend pick one out of it by name.
    ''' </summary>
    ReadOnly Property Trends As IList(Of IDynamicTrend)
    ''' <summary>
    ''' This is the default member, so manager("name") reaches it without naming it. TryGetTrend
    ''' reports a lookup through a Boolean instead.
    ''' </summary>
    Default ReadOnly Property Trend(ByVal sName As String) As IDynamicTrend

#End Region

#Region "Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Loads the Trend definitions into memory.
    ''' </summary>
    ''' <param name="sPath">
    '''   The path to the trend data file.
    ''' </param>
    ''' -----------------------------------------------------------------------------
    Sub Load(ByVal sPath As String)

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Saves Trend definitions into a file.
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
    '''     Invokes dynamic Trend editing UI.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Function Edit() As Boolean

    ''' <summary>
    ''' The Boolean result tells whether oTrend was filled. Check it before using oTrend. The trend
    ''' comes back through the ByRef argument, not the return value.
    ''' </summary>
    Function TryGetTrend(ByVal sName As String, ByRef oTrend As IDynamicTrend) As Boolean
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Converts Periodicity and Compression to a string because DynamicTrend require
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
    '''  <summary>
    '''         Extracts draw information.
    '''  </summary>
    ''' <param name="bDisplayNumericValues">
    '''   Set this to TRUE if you want to display numeric values on charts.
    ''' </param>
    ''' -----------------------------------------------------------------------------
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, _
                             ByVal sDynamicTrendData As String, ByRef bDisplayNumericValues As Boolean, ByRef anColors() As Integer, _
                             ByRef anValues() As Integer) As Integer

#End Region

End Interface
