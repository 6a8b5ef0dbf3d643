''' <summary>
''' Base class for chart pattern finders. It defines two record types: TypePatternData, a raw
''' pattern span, and TypePatternResult, a scored result that can be sorted and can write itself to
''' a binary stream and read itself back. It declares the abstract members that each concrete finder
''' must supply. It also holds state shared by all finders: named system measurements, default
''' strength settings, the bar count to run and the CPRM3 flag. A derived class must call the two
''' protected Initialize methods before the indexed measurement and default accessors are used,
''' because those accessors read arrays that stay Nothing until then.
''' </summary>
Public MustInherit Class CPatternBase
  Inherits CPlottableBase

#Region " Public Interface "

  ' *****************************************************************************
  ' * PUBLIC API FUNCTIONS
  ' *
  <Runtime.InteropServices.Guid("93979D62-8908-43DE-B1F6-EDA385D2FE5D")> _
  Public Enum enuPatternType
    ''' <summary>
    ''' These values are written to streams as Int16 by TypePatternResult.ToBinary, so changing a
    ''' number breaks data that has already been saved.
    ''' </summary>
    enuPatternForming = 0
    enuPatternFormed = 1
    enuPatternExpired = 3
  End Enum

  <Runtime.InteropServices.Guid("338D191A-DD64-4270-A523-294D10A09FF8")> _
  Public Enum enuSignalSign
    enuNone = 0
    enuLong = 1
    enuShort = -1
  End Enum

  <Runtime.InteropServices.Guid("7256E16B-D00B-4075-B5E9-C6249A607E9C")> _
  Public Structure TypePatternData
    Public nStartRec As Integer
    Public dStartDate As Date
    Public nEndRec As Integer
    Public dEndDate As Date
    Public nTerm As enuTerm
    Public nDirection As enuSignalSign
    Public sPatternCode As String
    Public sSlopeCode As String
    Public sTimeCode As String
    Public nType As enuPatternType

    Public Sub New(ByVal nStartRec As Integer, _
            ByVal dStartDate As Date, _
            ByVal nEndRec As Integer, _
            ByVal dEndDate As Date, _
            ByVal nTerm As enuTerm, _
            ByVal nDirection As enuSignalSign, _
            ByVal sPatternCode As String, _
            ByVal sSlopeCode As String, _
            ByVal sTimeCode As String, _
            ByVal nType As enuPatternType)
      Me.nStartRec = nStartRec
      Me.dStartDate = dStartDate
      Me.nEndRec = nEndRec
      Me.dEndDate = dEndDate
      Me.nTerm = nTerm
      Me.nDirection = nDirection
      Me.sPatternCode = sPatternCode
      Me.sSlopeCode = sSlopeCode
      Me.sTimeCode = sTimeCode
      Me.nType = nType
    End Sub

    ''' <summary>
    ''' Every field takes part in the comparison. The three code strings are compared without regard
    ''' to case through StrComp with CompareMethod.Text, and StrComp treats Nothing the same as an
    ''' empty string.
    ''' </summary>
    Public Overrides Function Equals(ByVal tObj As Object) As Boolean
      Dim tComp As TypePatternData
      If TypeOf tObj Is TypePatternData Then
        tComp = CType(tObj, TypePatternData)
        ' VB And does not short-circuit, so every comparison runs even after an earlier one has
        ' failed.
        Equals = nStartRec = tComp.nStartRec And _
                dStartDate = tComp.dStartDate And _
                nEndRec = tComp.nEndRec And _
                dEndDate = tComp.dEndDate And _
                nTerm = tComp.nTerm And _
                nDirection = tComp.nDirection And _
                nType = tComp.nType And _
                StrComp(sPatternCode, tComp.sPatternCode, CompareMethod.Text) = 0 And _
                StrComp(sSlopeCode, tComp.sSlopeCode, CompareMethod.Text) = 0 And _
                StrComp(sTimeCode, tComp.sTimeCode, CompareMethod.Text) = 0
      Else
        ' Any object of another type, including Nothing, compares unequal. The assert only fires
        ' in debug builds.
        Debug.Assert(False, "Equals called with invalid type: " & If(tObj Is Nothing, "Nothing", tObj.GetType.ToString()))
        Equals = False
      End If
    End Function
  End Structure

  <Runtime.InteropServices.Guid("29602186-E385-479B-B606-638E20FDE591")> _
  Public Structure TypePatternResult
    Implements IComparable

    Public sPatternName As String    ' "Cup and Handle"
    Public sPatternKey As String     ' "LBPCBASE-SS-SR"
    Public sDescription As String    ' Detailed description of the pattern result.
    Public nStrength As enuPatternPower
    Public nDirection As enuSignalSign
    Public nType As enuPatternType   ' Forming, complete...
    Public dStartDate As Date
    Public dFormDate As Date
    Public dEndDate As Date
    Public bCPRM3 As Boolean
    ''' <summary>
    ''' The blob is written with an Int32 length prefix, so an empty array round-trips as a zero
    ''' length.
    ''' </summary>
    Public anBlobData As Byte()      ' Additional pattern specific serialized data
    ''' <summary>
    ''' afMeasurements is not set by the constructor, and it is not written, read or compared by any
    ''' method below.
    ''' </summary>
    Public afMeasurements As Single()      ' Various system measurements for the signal.

    Public Sub New(ByVal sPatternName As String, _
                   ByVal sPatternKey As String, _
                   ByVal nType As enuPatternType, _
                   ByVal nStrength As enuPatternPower, _
                   ByVal dStartDate As Date, _
                   ByVal dFormDate As Date, _
                   ByVal dEndDate As Date, _
                   ByVal nDirection As enuSignalSign, _
                   ByVal sDescription As String, _
                   ByVal anBlobData As Byte(), _
                   ByVal bCPRM3 As Boolean)
      Me.sPatternName = sPatternName
      Me.sPatternKey = sPatternKey
      Me.nType = nType
      Me.sDescription = sDescription
      Me.nStrength = nStrength
      Me.nDirection = nDirection
      Me.dStartDate = dStartDate
      Me.dFormDate = dFormDate
      Me.dEndDate = dEndDate
      Me.anBlobData = anBlobData
      Me.bCPRM3 = bCPRM3
    End Sub

    ''' <summary>
    ''' Call this before ToBinary, Size or CompareTo. Those methods read .Length or call CompareTo
    ''' on the three strings and the blob, which throws while any of them is Nothing. ReDim to -1
    ''' creates an empty array rather than leaving Nothing.
    ''' </summary>
    Public Sub InitializeBinaryWrite()
      If sPatternName Is Nothing Then sPatternName = ""
      If sPatternKey Is Nothing Then sPatternKey = ""
      If sDescription Is Nothing Then sDescription = ""
      If anBlobData Is Nothing Then ReDim Me.anBlobData(-1)
    End Sub

    ''' <summary>
    ''' The field order here must match FromBinary exactly. The stream carries no field tags, so
    ''' reordering or inserting a write shifts every later read.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As IO.BinaryWriter)
      StringToBinary(sPatternName, oBin)
      StringToBinary(sPatternKey, oBin)
      StringToBinary(sDescription, oBin)
      oBin.Write(CType(nType, Short))
      oBin.Write(CType(nStrength, Short))
      oBin.Write(CType(nDirection, Short))
      ' Dates are stored as OLE Automation doubles, so a round trip keeps whole milliseconds but
      ' not DateTime.Kind.
      oBin.Write(dStartDate.ToOADate)
      oBin.Write(dFormDate.ToOADate)
      oBin.Write(dEndDate.ToOADate)
      oBin.Write(bCPRM3)
      ByteArrayToBinary(anBlobData, oBin)
    End Sub

    Public Sub FromBinary(ByVal oBin As IO.BinaryReader)
      sPatternName = StringFromBinary(oBin)
      sPatternKey = StringFromBinary(oBin)
      sDescription = StringFromBinary(oBin)
      nType = CType(oBin.ReadInt16, enuPatternType)
      nStrength = CType(oBin.ReadInt16, enuPatternPower)
      nDirection = CType(oBin.ReadInt16, enuSignalSign)
      dStartDate = CDate(Date.FromOADate(oBin.ReadDouble))
      dFormDate = CDate(Date.FromOADate(oBin.ReadDouble))
      dEndDate = CDate(Date.FromOADate(oBin.ReadDouble))
      bCPRM3 = oBin.ReadBoolean()
      ' The CType is a no-op, because ByteArrayFromBinary already returns Byte().
      anBlobData = CType(ByteArrayFromBinary(oBin), Byte())
    End Sub

    ''' <summary>
    ''' Adds up the bytes ToBinary writes, counting one byte for each string character. Worked
    ''' example: name "Cup" with an empty key, description and blob gives 3 (length prefixes) + 3 +
    ''' 6 (shorts) + 24 (doubles) + 4 (blob prefix) + 1 (Boolean) = 41.
    ''' </summary>
    Public Function Size() As Integer
      Dim nSize As Integer
      Dim tByte As Byte
      Dim tShort As Short
      Dim tDouble As Double
      Dim tInteger As Integer

      nSize = 3 * Len(tByte) + _
               sPatternName.Length + _
               sPatternKey.Length + _
               sDescription.Length + _
               Len(tShort) + _
               Len(tShort) + _
               Len(tShort) + _
               Len(tDouble) + _
               Len(tDouble) + _
               Len(tDouble) + _
               Len(tInteger) + _
               Len(tByte) + _
               anBlobData.Length

      Return nSize
    End Function

    Private Sub ByteArrayToBinary(ByVal anBytes As Byte(), ByVal oBin As IO.BinaryWriter)

      ' The Int32 length prefix lets ByteArrayFromBinary know how many bytes to read back.
      oBin.Write(anBytes.Length)
      oBin.Write(anBytes)

    End Sub

    Private Function ByteArrayFromBinary(ByVal oBin As IO.BinaryReader) As Byte()
      Dim nLength As Integer
      nLength = oBin.ReadInt32
      ' ReadBytes returns fewer bytes than nLength if the stream ends first.
      Return oBin.ReadBytes(nLength)
    End Function

    Private Sub StringToBinary(ByVal sString As String, ByVal oBin As IO.BinaryWriter)
      ' The length prefix is a single byte, so a string's length must fit in 0 to 255.
      oBin.Write(CType(sString.Length, Byte))
      oBin.Write(sString.ToCharArray)
    End Sub

    Private Function StringFromBinary(ByVal oBin As IO.BinaryReader) As String
      Dim nLength As Byte
      nLength = oBin.ReadByte
      ' ReadChars reads nLength characters using the reader's encoding, which mirrors how the
      ' writer emitted the char array.
      Return New String(oBin.ReadChars(nLength))
    End Function

    ''' <summary>
    ''' Orders results by name, key, description, type, strength, direction, start date, form date,
    ''' CPRM3 and finally end date. Each step returns at the first difference. The blob and the
    ''' measurements are ignored, so two results that differ only in those compare as 0.
    ''' </summary>
    Public Function CompareTo(ByVal oCompareTo As Object) As Integer Implements IComparable.CompareTo
      Dim nCompare As Integer
      Dim pattCompare As TypePatternResult
      If TypeOf oCompareTo Is TypePatternResult Then
        pattCompare = CType(oCompareTo, TypePatternResult)
        ' String.CompareTo is culture-sensitive, unlike the case-insensitive StrComp used in
        ' TypePatternData.Equals.
        nCompare = sPatternName.CompareTo(pattCompare.sPatternName)
        If nCompare <> 0 Then
          Return nCompare
        End If
        nCompare = sPatternKey.CompareTo(pattCompare.sPatternKey)
        If nCompare <> 0 Then
          Return nCompare
        End If
        nCompare = sDescription.CompareTo(pattCompare.sDescription)
        If nCompare <> 0 Then
          Return nCompare
        End If
        nCompare = nType.CompareTo(pattCompare.nType)
        If nCompare <> 0 Then
          Return nCompare
        End If
        nCompare = nStrength.CompareTo(pattCompare.nStrength)
        If nCompare <> 0 Then
          Return nCompare
        End If
        nCompare = nDirection.CompareTo(pattCompare.nDirection)
        If nCompare <> 0 Then
          Return nCompare
        End If
        nCompare = dStartDate.CompareTo(pattCompare.dStartDate)
        If nCompare <> 0 Then
          Return nCompare
        End If
        nCompare = dFormDate.CompareTo(pattCompare.dFormDate)
        If nCompare <> 0 Then
          Return nCompare
        End If
        nCompare = bCPRM3.CompareTo(pattCompare.bCPRM3)
        If nCompare <> 0 Then
          Return nCompare
        End If
        nCompare = dEndDate.CompareTo(pattCompare.dEndDate)
        Return nCompare
      Else
        ' After the assert, the function falls through and returns the Integer default of 0, so a
        ' foreign object sorts as equal.
        Debug.Assert(False, "An object not of type CPatternBase.TypePatternResult trying to be compared in CPatternBase.TypePatternResult!")
      End If
    End Function
  End Structure

  ''' <summary>
  ''' Concrete finders implement these members. PatternDescription below chains
  ''' GetPatternCodeFromKey into PatternDescriptionFromCode, so a finder must keep the two
  ''' consistent.
  ''' </summary>
  Public MustOverride Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
  Public MustOverride Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atResults As TypePatternResult(), ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()
  Public MustOverride Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
  Public MustOverride Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
  Public MustOverride Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
  Public MustOverride Function PatternDescriptionFromCode(ByVal sCode As String) As String
  Public MustOverride Function GetAllPatternCodes() As String()
  Public MustOverride Function GetPatternCodeFromKey(ByVal sKey As String) As String
  Public MustOverride ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean

#End Region

#Region " Private Member Variables and Functions "
  ''' <summary>
  ''' This count bounds the search in GetMeasurementIndex independently of the name array's length,
  ''' so it must not exceed that length.
  ''' </summary>
  Private mnNumMeasurements As Integer
  Private masSystemMeasurements As String()
  Private manMinHitsDefault As Integer()
  Private mafMinProfitDefault As Single()
  Private mbCPRM3 As Boolean

#End Region

#Region " Protected Member Variables "
  Protected mnNumBarsToRun As Integer

#End Region

#Region " Public Interface "

  ' *****************************************************************************
  ' * CONSTRUCTOR and DESCTRUCTOR

  'Sub               : New
  'Summary           : Constructor
  Public Sub New()
    ' mbSignalsBased is inherited from CPlottableBase, and every pattern finder sets it to True.
    MyBase.new()
    mbSignalsBased = True
  End Sub

#End Region

#Region " Protected Interface "

  ''' <summary>
  ''' Stores the caller's array reference as is, not a copy, so later changes the caller makes to
  ''' the array show through MeasurementName.
  ''' </summary>
  Protected Sub InitializeSystemMeasurements(ByVal nNumber As Integer, ByVal asMeasurementNames As String())

    mnNumMeasurements = nNumber
    masSystemMeasurements = asMeasurementNames

  End Sub

  ''' <summary>
  ''' The two arrays are read by MinHitsDefault and MinProfitDefault using the same index. Their
  ''' lengths are not checked against each other or against the measurement count.
  ''' </summary>
  Protected Sub InitializeDefaultStrengthSettings(ByVal anMinHits As Integer(), ByVal afMinProfit As Single())

    manMinHitsDefault = anMinHits
    mafMinProfitDefault = afMinProfit

  End Sub

  ' *****************************************************************************
  ' * public api functions
  Default Public Overridable ReadOnly Property PatternDescription(ByVal sKey As String) As String
    Get
      ' Being the Default property lets callers write finder("key"). The key is first reduced to a
      ' pattern code, and the description is then looked up from that code.
      PatternDescription = PatternDescriptionFromCode(GetPatternCodeFromKey(sKey))
    End Get
  End Property

  Public Overridable ReadOnly Property SubPatternVisible(ByVal sCode As String) As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overridable ReadOnly Property UsesTerm() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overridable ReadOnly Property UsesPriorResults() As Boolean
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property NumMeasurements() As Integer
    Get
      Return mnNumMeasurements
    End Get
  End Property

  Public ReadOnly Property MeasurementName(ByVal nIndex As Integer) As String
    Get
      ' Throws if called before InitializeSystemMeasurements, or if nIndex is outside the array.
      MeasurementName = masSystemMeasurements(nIndex)
    End Get
  End Property

  Public ReadOnly Property MinHitsDefault(ByVal nIndex As Integer) As Integer
    Get
      ' Same precondition as MeasurementName, but for the array set by
      ' InitializeDefaultStrengthSettings.
      MinHitsDefault = manMinHitsDefault(nIndex)
    End Get
  End Property

  Public ReadOnly Property MinProfitDefault(ByVal nIndex As Integer) As Single
    Get
      MinProfitDefault = mafMinProfitDefault(nIndex)
    End Get
  End Property

  Public Property NumBarsToRun() As Integer
    Get
      NumBarsToRun = mnNumBarsToRun
    End Get
    Set(ByVal Value As Integer)
      ' Stored in the protected mnNumBarsToRun, so derived classes can read it directly without
      ' the property.
      mnNumBarsToRun = Value
    End Set
  End Property

  Public Property CPRM3() As Boolean
    Get
      ' This class-level flag is separate from TypePatternResult.bCPRM3. Nothing here copies one
      ' into the other.
      CPRM3 = mbCPRM3
    End Get
    Set(ByVal Value As Boolean)
      mbCPRM3 = Value
    End Set
  End Property

  Public Overridable ReadOnly Property UniqueID() As String
    Get
      ' Uses the runtime type name, so each derived class reports its own class name without
      ' overriding this property.
      UniqueID = Me.GetType().Name
    End Get
  End Property

  ' *****************************************************************************

  ' *****************************************************************************
  ' * FUNCTIONS INTENDED FOR USE FROM WITHIN DERIVED CLASSES
  '
  Protected Function MakePatternKey(ByVal nTerm As enuTerm, ByVal sPatternCode As String, ByVal sSlopeCode As String, ByVal sTimeCode As String) As String

    ' Joins the parts with hyphens. For example, enuLong with codes "X", "Y" and "Z" gives
    ' "L-X-Y-Z", and empty codes give "L---".
    MakePatternKey = TermToString(nTerm) & "-" & _
                     sPatternCode & "-" & _
                     sSlopeCode & "-" & _
                     sTimeCode

  End Function

  Protected Function TermToString(ByVal nTerm As enuTerm) As String

    Select Case nTerm
      Case enuTerm.enuLong
        TermToString = "L"
      Case enuTerm.enuMedium
        TermToString = "M"
      Case enuTerm.enuShort
        TermToString = "S"
      ' An unhandled term still yields text rather than throwing. For example, a term value of 7
      ' gives "Unknown term(7)".
      Case Else
        Debug.Assert(False, "Invalid system term given!")
        TermToString = "Unknown term(" & CStr(CInt(nTerm)) & ")"
    End Select

  End Function

  ' *****************************************************************************

  ' *****************************************************************************
  ' * private functions intended only for private use
  Public Function GetMeasurementIndex(ByVal sMeasurementName As String) As Integer
    Dim nIndex As Integer

    ' Returns the first name that matches. It returns -1 when no name matches or when the count is
    ' zero. The = operator follows the project's Option Compare setting for case.
    For nIndex = 0 To mnNumMeasurements - 1
      If masSystemMeasurements(nIndex) = sMeasurementName Then
        Return nIndex
      End If
    Next nIndex

    ' * Not found
    Return -1

  End Function

  ''' <summary>
  ''' NotOverridable fixes the plot type for every derived finder, so none of them can report a
  ''' different kind of plot.
  ''' </summary>
  Public NotOverridable Overrides ReadOnly Property PlotType() As enuPlotType
    Get
      Return enuPlotType.enuPlotTypePatterns
    End Get
  End Property

#End Region

End Class  'CPatternBase
