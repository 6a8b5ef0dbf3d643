Imports System.Runtime.InteropServices
''' <summary>
''' COM identity of the measure contract; changing it breaks COM clients bound to this GUID.
''' </summary>
<Guid("18C98457-CC4E-4811-A3AC-605025350813")> _
Public Interface INSMeasure
   '// A unique identifier for the technical analysis function is required, as well as a
   '// descriptive name.  This value is stored into the database via the SDK so matches
   '// the proprietary technical analysis indicators, the DisplayName property is used
   '// by Metastock to display this function to the user.

   ReadOnly Property Name() As String
   ReadOnly Property DisplayName() As String

   '// Indicate the number of industry standard parameters that the function uses.
   '// For example. An exponential moving average uses a parameter to determine the selected time
   '// period.  A MACD uses 2 parameters representing the selected longer, and shorter time periods.
   Default Property Parameter(ByVal nParameter As Short) As Single
   ReadOnly Property PositiveThreshold() As Single
   ReadOnly Property NegativeThreshold() As Single

   ''' <summary>
   ''' fValue and fMaxValue are ByRef outputs next to the Boolean result; fMaxValue is paired with
   ''' bCalculateMaxValue.
   ''' </summary>
   Function Transform(ByVal oDP As INSDP, ByVal oIndicators As PridaLio.INSIndicatorLib, ByVal nEndRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTradeDate As DateTime, ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean
   ''' <summary>
   ''' Declared directly rather than through IDisposable, so a Using block cannot be applied to an
   ''' INSMeasure reference.
   ''' </summary>
   Sub Dispose()
End Interface
