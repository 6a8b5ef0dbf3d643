Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Base class for all indicators that keep single arrays of data such as RSI, MACD, ADR, top count vote line, bottom count vote line, etc.
''' </summary>
<Guid("45071A43-F49F-4407-81CA-5EAB4DA15304")> Public Interface INSCalculations

    ''' <summary>
    '''   Name of the indicator, e.g "RSI". Use a string which fully describes the indicator such that another programmer can understand.
    ''' </summary>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Used to uniquely identify each indicator. Used to be name but two displayed indicators could not have the same UniqueID
    ''' </summary>
    ReadOnly Property UniqueID() As String

    ''' <summary>
    '''   Indicator term. Short term indicators take data and turn it into advice which only keeps effects few days old.
    '''  Medium term indicators keep effects few weeks, while long term indicators keep the effects for many months.
    ''' </summary>
    Property Term() As enuTerm

    ''' <summary>
    '''   Number of parameters for the indicator such as averaging periods.
    ''' </summary>
    ReadOnly Property NumParameters() As Short

    ''' <summary>
    ''' Indicator parameters by index, not by name.
    ''' </summary>
    ''' <value>
    ''' Parameter value based on index.
    ''' </value>
    ''' <remarks>
    ''' All parameters are of float type in which other data types can be represented.
    ''' Access parameters by index such that even if parameter name changes, the principle is kept.
    ''' </remarks>
    Property ParameterValue(ByVal nIndex As Integer) As Single

    ''' <summary>
    ''' Number of data arrays stored in Calculation. For example, RSI has only one array while ADR has two.
    ''' </summary>
    ReadOnly Property NumArrays() As Short

    ''' <summary>
    ''' ArrayName, ArrayNumRec and the typed data members all take the same Short array index, which
    ''' must lie within NumArrays. An index must name the same array in every one of these members,
    ''' or names, record counts and values stop lining up. Parameters travel as Single, which holds
    ''' every whole number up to 16,777,216 (2^24) exactly, so integer settings such as averaging
    ''' periods survive the round trip. A fractional value like 0.1 is stored only approximately.
    ''' Arrays passed ByRef to the SetArray members can be reassigned by the callee, so callers
    ''' should not rely on their earlier reference after the call.
    ''' </summary>
    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String

    ''' <summary>
    '''   Number of records in the data array. 
    ''' </summary>
    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer

    ''' <summary>
    ''' Array of data for index specified. 
    ''' </summary>
    ''' <remarks>
    ''' Must specify an array index specified in NumArrays.
    ''' </remarks>
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single

    ''' <remarks>
    ''' Must specify an array index specified in NumArrays.
    ''' </remarks>
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer

    ''' <remarks>
    ''' Must specify an array index specified in NumArrays.
    ''' </remarks>
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As System.DateTime

    ''' <summary>
    ''' Used to keep track when the array was last updated. Works similar to DataServer.DataUpdatedEx and DataServer.CalculationsUpdatedEx
    ''' </summary>
    ReadOnly Property UpdateOrder() As Integer

    ''' <summary>
    '''   Returns the array for specified index. 
    ''' </summary>
    ''' <remarks>
    ''' Must specify an array index specified in NumArrays.
    ''' </remarks>
    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()

    ''' <summary>
    '''   Returns the array for specified index. 
    ''' </summary>
    ''' <remarks>
    ''' Must specify an array index specified in NumArrays.
    ''' </remarks>
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()

    ''' <summary>
    '''   Returns the array for specified index. 
    ''' </summary>
    ''' <remarks>
    ''' Must specify an array index specified in NumArrays.
    ''' </remarks>
    Function ArrayDateData(ByVal nArrayIndex As Short) As System.DateTime()

    ''' <summary>
    ''' Trend line data based on record in array.
    ''' </summary>
    ''' <param name="lRec">Record in indicator array, for example, daily record from picking DataServer Period accessor.</param>
    ''' <value>Trendline at specified record.</value>
    ''' <returns>Trendline at specified record.</returns>
    ''' <remarks>If trendline object is not defined or not active, rBegValue, rEndValue and dBegDate, dEndDate fields are set to zero as well as the rBegValue value being higher than rEndvalue forcing pattern engine to ignore the trendline object.</remarks>
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine

    ''' <summary>
    ''' Returns the Trendline object equivalent to the one plotted on the chart. You can query for the Trendline.BegValue, EndValue, BegDate and EndDate properties.
    ''' </summary>
    ''' <remarks>This must match what is plotted on the chart. If you are trying to match a top indicator, you must return the top Trendline object. If you are trying to match a bottom indicator, you must return the bottom Trendline object.</remarks>
    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine

    ''' <summary>This function is used only by P&F indicators. It returns the P&F column, box and array information used to calculate Moving averages on P&F charts. Use the OpenAt box member as the data to typically calculate your indicator.</summary>
    ''' <param name="atColumns">P&F columns array.</param>
    ''' <param name="nNumColumns">Number of columns in the array.</param>
    ''' <param name="atBoxes">P&F boxes array.</param>
    ''' <param name="nNumBoxes">Number of boxes in the array.</param>
    ''' <param name="afData">Array of arrays used to store moving averages. Available only on calculated P&F charts.</param>
    ''' <remarks>
    ''' PNFColumn keeps information on the P&F reversal format (i.g. 1 X 3) while PNFBox.OpenAt member is the open value of each P&F box. The PNFColumn.Last member is the last box on the P&F chart.
    ''' Only the afData array of arrays is allocated. All other arrays, such as atBoxes and atColumns, through the CPNFBox and CPNFColumn classes.
    ''' <example>
    ''' The following example establishes pointers to the columns arrays and boxes arrays. The author suggests that the indicator not be calculated for the most current column as it will most likely change. Hence, we will calculate on absolutely all values but the last boxes on the most recent column. 
    ''' <code>
    ''' Dim oBox As CPNFBox
    ''' Dim oColumn As CPNFColumn
    ''' Dim nNumBoxOnCurColumn As Integer
    ''' </code>
    ''' </example>
    ''' </remarks>
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)

    ''' <summary>
    '''   Calculates indicator values for entire dataset. These methods are only called with all new daily data or for a reorganisation of data. Typically, you would need to run your calculations on the DP.UpdateOrder variable and the NumCalculations into Calculations property. Look for these two within the main Calculate method.
    ''' </summary>
    ''' <remarks>Please program so that the previous array you are updating is the full array (from 1 to UB). When all arrays have been updated based on the total record nUpdateOrder of DP, IOTDP will set those calculations' nUpdateOrder to IOTDP.UpdatedOrder.</remarks>
    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)

    ''' <summary>
    '''   Makes a perfect copy of the object.
    ''' </summary>
    Function Clone() As INSCalculations

    ''' <summary>
    '''   Give your data to an indicator and OTBase will associate it with a charting object of a specific period and compression.
    ''' </summary>
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)

    ''' <summary>
    '''   Give your data to an indicator and OTBase will associate it with a charting object of a specific period and compression.
    ''' </summary>
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)

    ''' <summary>
    '''   Give your data to an indicator and OTBase will associate it with a charting object of a specific period and compression.
    ''' </summary>
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As System.DateTime)

    ''' <summary>
    ''' TrendLine property setter
    ''' </summary>
    ''' <param name="lTrendLineRec">Record in trend indicator array, for example, the daily record from picking DataServer Period accessor.</param>
    ''' <param name="nData">Copies the Trendline object</param>
    ''' <remarks>This must match what is plotted on the chart. If you are trying to match a top indicator, you must return the top Trendline object. If you are trying to match a bottom indicator, you must return the bottom Trendline object.</remarks>
    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)

End Interface
