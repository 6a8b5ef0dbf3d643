Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' nRuleTriggered and nColorIndex are ByRef outputs. When GetColor returns False there is no color
''' for that record, so check the result before using them.
''' </summary>
<Guid("528606FF-5112-4C08-9620-1C9ABE11EAA2")> Public Interface IEasySetupColumn
	
	''' Number used to order the columns in desired sequence. Starts at 1. 
	Property Ordinal() As Integer
	
	''' A column can work within a timeframe, such as daily, skipping everything in between. 
	''' When filtered out this column goes to zero. Set to 0 for base periodicity. See Template_Easy_Setup.bas for more details
	Property Timeframe() As Integer

	''' Calculates the color from within the column based on an oDP object.
	''' <param>oDP is the DP for which to extract the color</param>
	''' <param>nRec is the record to extract info from</param>
	''' <param>nRuleTriggered Which rule was triggered.</param>
	''' <param>nColorIndex Color number replacing the actual color. See property InsideColorIndex.</param>
	''' <returns>false if the record is out-of-scope for the DP object or if no color is triggered.</returns>
    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean
    End Interface
