Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Collections.Generic

''' <summary>
''' The Guid fixes the COM identity. Dispose is a plain Sub, not IDisposable, so Using does not
''' apply. GetColor and GetColorGDI return integers in different formats for the same index, so
''' track which one a value came from before passing it on. CodeTimeframe and DecodeTimeframe must
''' stay inverse to each other. ExtractDrawInfo fills both arrays ByRef and returns a column count,
''' not a success flag.
''' </summary>
<Guid("586DBB8A-F23B-4DB4-8954-5236D4B86C21")>
Public Interface IEasySetupManager


#Region "Properties"

    ''' <summary>
    ''' DefaultSetup and GlobalDefaultSetup are two independent names. Setting one does not set the
    ''' other through this interface.
    ''' </summary>
    Property DefaultSetup() As String

    Property GlobalDefaultSetup() As String

    ''' <summary>
    ''' Boolean option read together with the default setup names.
    ''' </summary>
    Property UseDefaultSetupWhenNoSignal() As Boolean

    ''' <summary>
    ''' ReadOnly count. It cannot be changed through this interface.
    ''' </summary>
    ReadOnly Property NumSquaresDefined() As Integer

    ''' <summary>
    ''' ReadOnly stops only replacing the list. IList still exposes Add and Remove.
    ''' </summary>
    ReadOnly Property Setups() As IList(Of IEasySetup)

    ''' <param name="sName"></param>
    ''' <value>The specific IEasySetup object </value>
    ''' <returns>The IEasySetup object </returns>
    ''' <remarks></remarks>
    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup

#End Region

#Region "Methods"
    ''' <summary>
    ''' As in IDynamicTrendManager, Load takes a path and Save does not.
    ''' </summary>
    Sub Load(ByVal sPath As String)
    Sub Save()

    ''' <summary>
    ''' It compiles and calculates the setups
    ''' </summary>
    ''' <remarks></remarks>
    Sub Compile()

    ''' <summary>
    ''' Dispose setups (release resources)
    ''' </summary>
    ''' <remarks></remarks>
    Sub Dispose()

    ''' <summary>
    ''' Launches a setup edition dialog
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Edit() As Boolean

    ''' <summary>
    ''' Tries to get a setup collection item
    ''' </summary>
    ''' <param name="sName"></param>
    ''' <param name="oSetup"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean

    ''' <summary>
    ''' Builds a custom unique code for a timeframe. Include it in the rule strings. 
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Maps a timeframe code with the original periodicity and compression
    ''' </summary>
    ''' <param name="sCode"></param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean

    ''' <summary>
    ''' Gets color index by specifying the RGB color
    ''' </summary>
    ''' <param name="nColor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetColorIndex(ByVal nColor As Integer) As Integer

    ''' <summary>
    ''' Gets color by specifying a color index
    ''' </summary>
    ''' <param name="nColorIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetColor(ByVal nColorIndex As Integer) As Integer
    ''' <summary>
    ''' Gets color by specifying a color index (GDI color format)
    ''' </summary>
    ''' <param name="nColorIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer


    ''' <summary>
    ''' Gets the rule formula of the specific setup, column, and prerule priority
    ''' </summary>
    ''' <param name="sSetupName"></param>
    ''' <param name="nColumn"></param>
    ''' <param name="nRulePriority"></param>
    ''' <param name="sFormula"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean


    ''' <summary>
    ''' Extracts all draw information for Easy Setups from the vStartCol
    ''' </summary>
    ''' <param name="nActivePeriodicity"></param>
    ''' <param name="nActiveCompression"></param>
    ''' <param name="sSetupData"></param>
    ''' <param name="anColors"></param>
    ''' <param name="abCurrentTimeframe"></param>
    ''' <returns>The number of columns to advance in vStartCol</returns>
    ''' <remarks></remarks>
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer,
                            ByVal sSetupData As String,
                             ByRef anColors() As Integer,
                             ByRef abCurrentTimeframe() As Boolean) As Integer

    ''' <summary>
    ''' Extracts a specific info for Easy Setups from the sSetupData passed to obtain the tooltip info
    ''' </summary>
    ''' <param name="nActivePeriodicity"></param>
    ''' <param name="nActiveCompression"></param>
    ''' <param name="sSetupData"></param>
    ''' <param name="nSubColIndex"></param>
    ''' <returns>The tooltip string</returns>
    ''' <remarks></remarks>
    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer,
                            ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String
#End Region


End Interface
