''' <summary>
''' Describes how a plottable script registers its metadata: a description, a short name, numbered
''' parameters, line names and a parameter count. Param is overloaded for Double, Single and Integer
''' values in three shapes: a fixed value alone, a fixed value with display bounds, and that plus an
''' optimize flag with a minimum, maximum and increment.
''' </summary>
Public Interface IVBAPlottable
	Sub Description(ByVal sDescription As String)
	Sub ShortName(ByVal sShortName As String)
	Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double)
	Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single)
	Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer)
	Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double)
	Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single)
	Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer)
	Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double, ByVal bOptimize As Boolean, ByVal dblMin As Double, ByVal dblMax As Double, ByVal dblInc As Double)
	Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fInc As Single)
	Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer, ByVal bOptimize As Boolean, ByVal nMin As Integer, ByVal nMax As Integer, ByVal nInc As Integer)
	''' <summary>
	''' nNumLines is passed separately from the ParamArray of names, so the count and the number of
	''' names supplied can differ.
	''' </summary>
	Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String)
	Sub SetNumParameters(ByVal nNumParameters As Integer)
End Interface
