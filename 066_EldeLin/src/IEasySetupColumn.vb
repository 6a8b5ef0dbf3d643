Imports System.Runtime.InteropServices

''' <summary>
''' Defines the interface for a column in an easy setup.
''' </summary>
''' <remarks></remarks>
<Guid("BD3D9851-5FE5-45FA-90CE-1B30CEF6BBFF")> _
Public Interface IEasySetupColumn

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the ordinal of this column.
    ''' </summary>
    Property Ordinal() As Integer

    ''' <summary>
    ''' Gets or sets the Timeframe of this column.
    ''' </summary>
    Property Timeframe() As Integer
#End Region

#Region "Methods"
    ''' <summary>
    ''' Gets the color of this column.
    ''' </summary>
    ''' <param name="oDP">DataPath to check.</param>
    ''' <param name="nRec">Record to check.</param>
    ''' <param name="nRuleTriggered">Rule that triggered the color.</param>
    ''' <returns>True if the color was found, false otherwise.</returns>
    ''' <remarks></remarks>
    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean
#End Region
End Interface
