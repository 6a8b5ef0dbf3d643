' Base for pattern detectors that scan price data, report matches as TypePatternData or
' TypePatternResult values, and plot them. Subclasses implement the search, plotting, measurement
' and code-lookup members. They call InitializeSystemMeasurements and
' InitializeDefaultStrengthSettings to fill the per-measurement names and defaults that the
' indexed properties and GetMeasurementIndex read. TypePatternResult writes itself field by field
' to a BinaryWriter and reads back in the same order; InitializeBinaryWrite must first replace any
' null strings and null blob. MakePatternKey builds keys, and the default PatternDescription
' property turns them back into text.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices


Public MustInherit Class CPatternBase
    Inherits CPlottableBase

    ''' <summary>
    ''' Count of valid measurement names. GetMeasurementIndex loops over this count rather than over
    ''' the array's length.
    ''' </summary>
    Private mnNumMeasurements As Integer
    Private masSystemMeasurements() As String
    ''' <summary>
    ''' Both default arrays are the arrays the subclass passed in, kept by reference, and are read
    ''' by index through MinHitsDefault and MinProfitDefault.
    ''' </summary>
    Private manMinHitsDefault() As Integer
    Private mafMinProfitDefault() As Single
    Private mbCPRM3 As Boolean

    <Guid("8C370C69-CFE9-4F4B-B7DB-5FB095391F5B")> _
 Public Enum enuPatternType As Integer
        enuPatternForming = 0
        enuPatternFormed = 1
        enuPatternExpired = 3
    End Enum
    <Guid("D88B64A9-8379-4809-AB16-DFE7DF45D23A")> _
    Public Enum enuSignalSign As Integer
        enuNone = 0
        enuLong = 1
        ''' <summary>
        ''' Defined as the negation of enuLong, so enuShort is -1 and negating a sign flips the
        ''' direction.
        ''' </summary>
        enuShort = CInt(-enuLong)
    End Enum

    <Guid("029DC595-AD84-4668-933C-9F0B520356E9")> _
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

        Public Sub New(ByVal nStartRec As Integer, ByVal dStartDate As Date, ByVal nEndRec As Integer, ByVal dEndDate As Date, _
                       ByVal nTerm As enuTerm, ByVal nDirection As enuSignalSign, _
                       ByVal sPatternCode As String, ByVal sSlopeCode As String, ByVal sTimeCode As String, _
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
        ''' Record numbers, dates, term, direction and type must match exactly. The three code
        ''' strings use StrComp text comparison, so codes that differ only in letter case, such as
        ''' "ab" and "AB", count as equal. And evaluates every operand, so all fields are compared
        ''' even after a mismatch.
        ''' </summary>
        Overrides Function Equals(ByVal tObj As Object) As Boolean
            Dim tTest As TypePatternData
            If TypeOf tObj Is TypePatternData Then
                tTest = CType(tObj, TypePatternData)
                Return Me.nStartRec = tTest.nStartRec And dStartDate = tTest.dStartDate And Me.nEndRec = tTest.nEndRec And Me.dEndDate = tTest.dEndDate _
                     And Me.nTerm = tTest.nTerm And nDirection = tTest.nDirection And Me.nType = tTest.nType _
                     And StrComp(sPatternCode, tTest.sPatternCode, CompareMethod.Text) = 0 _
                     And StrComp(sSlopeCode, tTest.sSlopeCode, CompareMethod.Text) = 0 _
                     And StrComp(sTimeCode, tTest.sTimeCode, CompareMethod.Text) = 0
            Else : Return False
            End If
        End Function
    End Structure

    <Guid("9BBD038C-7D41-401D-A9F2-E7D0D544F356")> _
    Public Structure TypePatternResult
        Implements IComparable
        Public sPatternName As String
        Public sPatternKey As String
        Public sDescription As String
        Public nStrength As enuPatternPower
        Public nDirection As enuSignalSign
        Public nType As enuPatternType
        Public dStartDate As Date
        Public dFormDate As Date
        Public dEndDate As Date
        Public bCPRM3 As Boolean
        Public nTerm As enuTerm
        Public fProfit As Double
        Public nBarsInTrade As Integer
        Public fAPR As Double
        Public fWDD As Double
        ''' <summary>
        ''' The constructor stores the caller's array itself. ToBinary writes it with a 4-byte
        ''' length prefix ahead of the bytes.
        ''' </summary>
        Public anBlobData() As Byte

        Public afMeasurements() As Single

        Public Sub New(ByVal sPatternName As String, ByVal sPatternKey As String, ByVal nType As enuPatternType, ByVal nStrength As enuPatternPower, _
                ByVal dStartDate As Date, ByVal dFormDate As Date, ByVal dEndDate As Date, ByVal nDirection As enuSignalSign, ByVal sDescription As String, ByVal anBlobData() As Byte, _
                ByVal nBarsInTrade As Integer, ByVal bCPRM3 As Boolean, ByVal nTerm As enuTerm, ByVal fProfit As Double, ByVal fAPR As Double, ByVal fWDD As Double)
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
            Me.nTerm = nTerm
            Me.fProfit = fProfit
            Me.nBarsInTrade = nBarsInTrade
            Me.fAPR = fAPR
            Me.fWDD = fWDD
        End Sub
        ''' <summary>
        ''' Must run before ToBinary, Size or CompareTo on a result whose strings or blob may be
        ''' Nothing, because those members dereference them and would throw NullReferenceException.
        ''' ReDim to -1 gives an empty array.
        ''' </summary>
        Public Sub InitializeBinaryWrite()
            If sPatternName Is Nothing Then sPatternName = ""
            If sPatternKey Is Nothing Then sPatternKey = ""
            If sDescription Is Nothing Then sDescription = ""
            If anBlobData Is Nothing Then ReDim anBlobData(-1)
        End Sub
        ''' <summary>
        ''' The field order here must stay identical to FromBinary, since the stream carries no
        ''' field tags. Dates are stored as OLE Automation doubles and the enums as 16-bit integers.
        ''' </summary>
        Public Sub ToBinary(ByVal oBin As IO.BinaryWriter)
            StringToBinary(sPatternName, oBin)
            StringToBinary(sPatternKey, oBin)
            StringToBinary(sDescription, oBin)
            oBin.Write(CShort(nType))
            oBin.Write(CShort(nStrength))
            oBin.Write(CShort(nDirection))
            oBin.Write(dStartDate.ToOADate)
            oBin.Write(dFormDate.ToOADate)
            oBin.Write(dEndDate.ToOADate)
            oBin.Write(bCPRM3)
            oBin.Write(CShort(nTerm))
            oBin.Write(fProfit)
            oBin.Write(nBarsInTrade)
            oBin.Write(fAPR)
            oBin.Write(fWDD)
            ByteArrayToBinary(anBlobData, oBin)
        End Sub
        ''' <summary>
        ''' Reads exactly the sequence ToBinary writes. A stream written in another order or with
        ''' another character encoding misaligns every later field.
        ''' </summary>
        Public Sub FromBinary(ByVal oBin As IO.BinaryReader)
            sPatternName = StringFromBinary(oBin)
            sPatternKey = StringFromBinary(oBin)
            sDescription = StringFromBinary(oBin)
            nType = CType(oBin.ReadInt16, enuPatternType)
            nStrength = CType(oBin.ReadInt16, enuPatternPower)
            nDirection = CType(oBin.ReadInt16, enuSignalSign)
            dStartDate = Date.FromOADate(oBin.ReadDouble)
            dFormDate = Date.FromOADate(oBin.ReadDouble)
            dEndDate = Date.FromOADate(oBin.ReadDouble)
            bCPRM3 = oBin.ReadBoolean
            nTerm = CType(oBin.ReadInt16, enuTerm)
            fProfit = oBin.ReadDouble
            nBarsInTrade = oBin.ReadInt32
            fAPR = oBin.ReadDouble
            fWDD = oBin.ReadDouble
            anBlobData = ByteArrayFromBinary(oBin)
        End Sub
        ''' <summary>
        ''' Counts one byte per string character and uses VB Len sizes. For empty strings and an
        ''' empty blob it returns 68.
        ''' </summary>
        Public Function Size() As Integer
            Dim nHeaders As Integer = 3
            ' Worked example: for name "AB", key "K", an empty description and a 5-byte blob, the
            ' total is 68 + 2 + 1 + 0 + 5 = 76.
            Dim nTotal As Integer = (nHeaders * Len(CByte(0))) + sPatternName.Length + sPatternKey.Length + sDescription.Length
            nTotal += Len(CShort(0))
            nTotal += Len(CShort(0))
            nTotal += Len(CShort(0))
            nTotal += Len(CDbl(0))
            nTotal += Len(CDbl(0))
            nTotal += Len(CDbl(0))
            nTotal += Len(CInt(0))
            nTotal += Len(CByte(0))
            nTotal += Len(CShort(0))
            nTotal += Len(CDbl(0))
            nTotal += Len(CInt(0))
            nTotal += Len(CDbl(0))
            nTotal += Len(CDbl(0))
            ' Only the blob's bytes are added here. Every fixed-width field is its own term above,
            ' so adding a field to ToBinary needs a matching term.
            nTotal += anBlobData.Length
            Return nTotal
        End Function
        Private Sub ByteArrayToBinary(ByVal anBytes() As Byte, ByVal oBin As IO.BinaryWriter)
            oBin.Write(anBytes.Length)
            oBin.Write(anBytes)
        End Sub
        Private Function ByteArrayFromBinary(ByVal oBin As IO.BinaryReader) As Byte()
            Dim nLength As Integer = oBin.ReadInt32
            ' ReadBytes returns a shorter array, rather than failing, when the stream ends before
            ' nLength bytes.
            Return oBin.ReadBytes(nLength)
        End Function
        Private Sub StringToBinary(ByVal sString As String, ByVal oBin As IO.BinaryWriter)
            ' The length prefix is a single byte, and CByte throws OverflowException for lengths
            ' above 255, so longer strings cannot be written. The prefix counts characters, and
            ' StringFromBinary decodes that many characters with the reader's encoding.
            oBin.Write(CByte(sString.Length))
            oBin.Write(sString.ToCharArray)
        End Sub
        Private Function StringFromBinary(ByVal oBin As IO.BinaryReader) As String
            Dim nLength As Byte = oBin.ReadByte
            Return New String(oBin.ReadChars(nLength))
        End Function

        ''' <summary>
        ''' Orders results field by field and returns at the first difference: name, key,
        ''' description, type, strength, direction, start and form dates, then bCPRM3 before the end
        ''' date, then term, profit, bars, APR and WDD. The strings use String.CompareTo, which is
        ''' culture-sensitive and case-aware, unlike the text comparison in TypePatternData.Equals.
        ''' For an argument that is not a TypePatternResult, the function falls through and returns
        ''' 0.
        ''' </summary>
        Public Function CompareTo(ByVal oCompareTo As Object) As Integer Implements System.IComparable.CompareTo
            If TypeOf oCompareTo Is TypePatternResult Then
                Dim nCompare As Integer
                Dim tCompareTo As TypePatternResult = CType(oCompareTo, TypePatternResult)
                nCompare = sPatternName.CompareTo(tCompareTo.sPatternName)
                If nCompare <> 0 Then Return nCompare
                nCompare = sPatternKey.CompareTo(tCompareTo.sPatternKey)
                If nCompare <> 0 Then Return nCompare

                nCompare = sDescription.CompareTo(tCompareTo.sDescription)
                If nCompare <> 0 Then Return nCompare
                nCompare = nType.CompareTo(tCompareTo.nType)
                If nCompare <> 0 Then Return nCompare
                nCompare = nStrength.CompareTo(tCompareTo.nStrength)
                If nCompare <> 0 Then Return nCompare
                nCompare = nDirection.CompareTo(tCompareTo.nDirection)
                If nCompare <> 0 Then Return nCompare
                nCompare = dStartDate.CompareTo(tCompareTo.dStartDate)
                If nCompare <> 0 Then Return nCompare
                nCompare = dFormDate.CompareTo(tCompareTo.dFormDate)
                If nCompare <> 0 Then Return nCompare
                nCompare = bCPRM3.CompareTo(tCompareTo.bCPRM3)
                If nCompare <> 0 Then Return nCompare
                nCompare = dEndDate.CompareTo(tCompareTo.dEndDate)
                If nCompare <> 0 Then Return nCompare
                nCompare = nTerm.CompareTo(tCompareTo.nTerm)
                If nCompare <> 0 Then Return nCompare
                nCompare = fProfit.CompareTo(tCompareTo.fProfit)
                If nCompare <> 0 Then Return nCompare
                nCompare = nBarsInTrade.CompareTo(tCompareTo.nBarsInTrade)
                If nCompare <> 0 Then Return nCompare
                nCompare = fAPR.CompareTo(tCompareTo.fAPR)
                If nCompare <> 0 Then Return nCompare
                nCompare = fWDD.CompareTo(tCompareTo.fWDD)
                Return nCompare
            End If

        End Function
    End Structure


    Public MustOverride Function FindAllPatterns(ByVal oDP As CNSDPBase, _
        ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
    Public MustOverride Function FindPatterns( _
                    ByVal oDP As CNSDPBase, _
                    ByVal oIndicatorLib As CIndicatorLibBase, _
                    ByVal atResults() As TypePatternResult, _
                    ByVal nStartRec As Integer, _
                    ByVal nEndRec As Integer) As TypePatternResult()
    Public MustOverride Sub PlotAllPatterns(ByVal oDP As CNSDPBase, _
                ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

    Public MustOverride Sub PlotSpecificPattern(ByVal oDP As CNSDPBase,
        ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase,
        ByVal tResult As TypePatternResult, ByVal nStartRec As Integer,
        ByVal nEndRec As Integer)

    Public MustOverride Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
    Public MustOverride Function PatternDescriptionFromCode(ByVal sCode As String) As String
    Public MustOverride Function GetAllPatternCodes() As String()
    Public MustOverride Function GetPatternCodeFromKey(ByVal sKey As String) As String
    Public MustOverride ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
    ''' <summary>
    ''' Turns a key into a description in two steps through subclass overrides:
    ''' GetPatternCodeFromKey, then PatternDescriptionFromCode. As the default property, it is
    ''' reached as obj(sKey).
    ''' </summary>
    Default Public Overridable ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            Return PatternDescriptionFromCode(GetPatternCodeFromKey(sKey))
        End Get
    End Property
    Public Sub New()
        MyBase.New()
        ' Sets the inherited flag to True for every pattern class before any subclass constructor
        ' body runs.
        mbSignalsBased = True
    End Sub

    ''' <summary>
    ''' GetMeasurementIndex indexes the names up to nNumber - 1, so a count larger than the array's
    ''' length makes it throw IndexOutOfRangeException when the name is not found earlier.
    ''' </summary>
    Protected Sub InitializeSystemMeasurements(ByVal nNumber As Integer, ByVal asMeasurementNames() As String)
        mnNumMeasurements = nNumber
        masSystemMeasurements = asMeasurementNames
    End Sub
    Protected Sub InitializeDefaultStrengthSettings(ByVal anMinHits() As Integer, ByVal afMinProfit() As Single)
        manMinHitsDefault = anMinHits
        mafMinProfitDefault = afMinProfit
    End Sub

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
            ' Indexes the array directly. It throws NullReferenceException before
            ' InitializeSystemMeasurements has run, and IndexOutOfRangeException for an index
            ' outside the array.
            Return masSystemMeasurements(nIndex)
        End Get
    End Property

    Public ReadOnly Property MinHitsDefault(ByVal nIndex As Integer) As Integer
        Get
            Return manMinHitsDefault(nIndex)
        End Get
    End Property

    Public ReadOnly Property MinProfitDefault(ByVal nIndex As Integer) As Single
        Get
            Return mafMinProfitDefault(nIndex)
        End Get
    End Property
    ''' <summary>
    ''' Protected, so subclasses can read or set the value directly without going through
    ''' NumBarsToRun.
    ''' </summary>
    Protected mnNumBarsToRun As Integer
    Public Property NumBarsToRun() As Integer
        Get
            Return mnNumBarsToRun
        End Get
        Set(ByVal Value As Integer)
            mnNumBarsToRun = Value
        End Set
    End Property


    Public Property CPRM3() As Boolean
        Get
            Return mbCPRM3
        End Get
        Set(ByVal Value As Boolean)
            mbCPRM3 = Value
        End Set
    End Property
    Public Overridable ReadOnly Property UniqueID() As String
        Get
            ' Type.Name leaves out the namespace, so two subclasses with the same class name in
            ' different namespaces get the same ID.
            Return Me.GetType.Name
        End Get
    End Property

    Protected Function MakePatternKey(ByVal nTerm As enuTerm, ByVal sPatternCode As String, ByVal sSlopeCode As String, ByVal sTimeCode As String) As String
        ' Joins the term letter and the three codes with hyphens; for example, enuTermLong with
        ' codes "P", "S" and "T" gives the key "L-P-S-T".
        Return TermToString(nTerm) & "-" & sPatternCode & "-" & sSlopeCode & "-" & sTimeCode
    End Function
    Protected Function TermToString(ByVal nTerm As enuTerm) As String
        Select Case nTerm
            Case enuTerm.enuTermLong
                Return "L"
            Case enuTerm.enuTermMedium
                Return "M"
            Case enuTerm.enuTermShort
                Return "S"
            Case Else
                ' Any other term value n gives "Unknown term(n)", so a key is still built rather
                ' than an error raised.
                Return "Unknown term(" & CStr(CInt(nTerm)) & ")"
        End Select
    End Function

    ''' <summary>
    ''' Returns the index of the first name equal to sMeasurementName, or -1 when none matches. That
    ''' includes the case where no measurements were initialized, since the loop then runs zero
    ''' times.
    ''' </summary>
    Public Function GetMeasurementIndex(ByVal sMeasurementName As String) As Integer
        Dim nCount As Integer
        For nCount = 0 To mnNumMeasurements - 1
            If masSystemMeasurements(nCount) = sMeasurementName Then
                Return nCount
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' NotOverridable ties every pattern class to the patterns plot type.
    ''' </summary>
    Public NotOverridable Overrides ReadOnly Property PlotType() As SyveVan.enuPlotType
        Get
            Return enuPlotType.enuPlotTypePatterns
        End Get
    End Property
End Class
