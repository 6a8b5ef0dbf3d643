Option Explicit On 
Option Strict On

#Region "  Standard information"
'System: Nightshift Utilities Library
'Module: INSMeasure.vb
'Summary: Interface to Measure object for System use.
#End Region

Imports System.Runtime.InteropServices

''' <summary>
''' Interface to define objects that measure indicator effectiveness and other properties.
''' </summary>
''' <remarks></remarks>
<Guid("294917A0-C0B4-40CA-9D87-5ACD760F1ACB")> _
Public Interface INSMeasure

    ''' <summary>
    ''' Returns a name of the measure object.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Returns a long version of the name.  If possible it should be designed to fit into 80 spaces.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property DisplayName() As String
    ''' <summary>
    ''' Gets values of various parameters used in measure object by number. 
    ''' </summary>
    ''' <param name="nParameter"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Property Parameter(ByVal nParameter As Short) As Single
    ''' <summary>
    ''' Returns positive threshold for further evaluation
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property PositiveThreshold() As Single
    ''' <summary>
    ''' Returns negative threshold for further evaluation
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NegativeThreshold() As Single

    ''' <summary>
    ''' Calculates the measure on the data passed in. The data is the data for some measure which was qualified 
    ''' and optionally optimised by the host. The measure should return the answer in an array where
    ''' each element is of type TypeMeasurePoint. 
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="oIndicators"></param>
    ''' <param name="nEndRec"></param>
    ''' <param name="bCalculateMaxValue"></param>
    ''' <param name="dLastTradeDate"></param>
    ''' <param name="fValue"></param>
    ''' <param name="fMaxValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Transform(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal nEndRec As Integer, _
                        ByVal bCalculateMaxValue As Boolean, ByVal dLastTradeDate As Date, _
                        ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean
    ''' <summary>
    ''' Disposes of any objects created by the measure.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Dispose()
End Interface
