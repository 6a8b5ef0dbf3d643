' Defines the abstract base for pattern-finding systems, which derive from CPlottableBase and
' always report the patterns plot type. Nested types carry pattern data between layers.
' TypePatternData describes the span and codes of one found pattern. TypePatternResult is a result
' record that is written to and read from a binary stream in a fixed field order, and sorted field
' by field. Subclasses supply the finding, plotting, measurement and code-lookup methods, while
' the base keeps measurement names, default strength settings and a few flags; subclasses register
' these through the two protected Initialize methods before the matching accessors are read. Most
' members wrap their body in a Try whose Catch, guarded by FilterNativeException, logs through
' LogError and then returns the type's default value.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Subclasses must implement every MustOverride member below; PatternDescription relies on two of
''' them, and MeasurementName, MinHitsDefault and MinProfitDefault rely on the protected Initialize
''' calls having run.
''' </summary>
Public MustInherit Class CPatternBase
    Inherits CPlottableBase


#Region " Declares "
    ''' <summary>
    ''' Values are 0, 1 and 3, with no member for 2; FromBinary casts whatever Int16 it reads
    ''' without checking it against these names.
    ''' </summary>
    <Guid("D80DCB93-7E4E-4372-9469-8EAD86F810D3")> _
    Public Enum enuPatternType As Integer
        enuPatternForming = 0
        enuPatternFormed = 1
        enuPatternExpired = 3
    End Enum

    ''' <summary>
    ''' The numeric values carry the sign: Long is +1, Short is -1 and None is 0, and ToBinary
    ''' stores them as a signed Int16.
    ''' </summary>
    <Guid("5D29A3AE-7BBD-4156-B99A-4D61CA02CD9B")> _
    Public Enum enuSignalSign As Integer
        enuNone = 0
        enuLong = 1
        enuShort = -1
    End Enum

    ''' <summary>
    ''' Describes one found pattern: the first and last record indexes with their dates, the term,
    ''' direction, type and three text codes. FindAllPatterns returns an array of these; unlike
    ''' TypePatternResult it has no serialization.
    ''' </summary>
    <Guid("A844F59A-EEF5-469B-88A4-D8B029644694")> _
    Structure TypePatternData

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

        ''' <summary>
        ''' And rather than AndAlso means every field is always evaluated. The three codes
        ''' compare case-insensitively.
        ''' </summary>
        Public Overrides Function Equals(tObj As Object) As Boolean

            ' sProc starts empty and is handed to the exception filter; its contents are appended
            ' to the logged stack under the native-exception heading.
            Dim sProc As String = String.Empty

            Try

                ' A Nothing argument, or a value of any other type, fails this test and takes the
                ' Else branch.
                If TypeOf tObj Is TypePatternData Then

                    Dim tInst As TypePatternData = DirectCast(tObj, TypePatternData)

                    ' StrComp treats Nothing as an empty string, so a Nothing code equals an empty
                    ' code; Date equality compares the full date and time, so two patterns on the
                    ' same day at different times differ.
                    Return (nStartRec = tInst.nStartRec) And (dStartDate = tInst.dStartDate) And _
                           (nEndRec = tInst.nEndRec) And (dEndDate = tInst.dEndDate) And _
                           (nTerm = tInst.nTerm) And (nDirection = tInst.nDirection) And _
                           (nType = tInst.nType) And (StrComp(sPatternCode, tInst.sPatternCode, CompareMethod.Text) = 0) And _
                           (StrComp(sSlopeCode, tInst.sSlopeCode, CompareMethod.Text) = 0) And (StrComp(sTimeCode, tInst.sTimeCode, CompareMethod.Text) = 0)

                Else
                    Return False
                End If

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                ' When the filter accepts the exception, it is logged and the function ends
                ' without a Return, so the caller gets False.
                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)

            End Try

        End Function

    End Structure

    ''' <summary>
    ''' Result record for one pattern occurrence. The binary layout written by ToBinary and read by
    ''' FromBinary covers every field except afMeasurements, which Size and CompareTo also leave
    ''' out.
    ''' </summary>
    <Guid("819E911A-B161-44A2-80EB-3B4527F3777F")> _
    Structure TypePatternResult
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
        Public bCustom As Boolean
        Public nTerm As enuTerm
        Public fProfit As Double
        Public nBarsInTrade As Integer
        Public fAPR As Double
        Public fWDD As Double
        ''' <summary>
        ''' Opaque bytes stored after an Int32 length prefix; InitializeBinaryWrite turns Nothing
        ''' into a zero-length array so that the prefix can be written.
        ''' </summary>
        Public anBlobData() As Byte
        Public afMeasurements() As Single

        ''' <summary>
        ''' Call this before Size or ToBinary, because both read .Length on the three strings and
        ''' the blob, which fails on Nothing. Values that are already set are left as they are.
        ''' </summary>
        Public Sub InitializeBinaryWrite()

            Dim sProc As String = String.Empty

            Try

                If sPatternName Is Nothing Then sPatternName = ""
                If sPatternKey Is Nothing Then sPatternKey = ""
                If sDescription Is Nothing Then sDescription = ""
                ' ReDim with an upper bound of -1 creates a zero-length array, which serializes as
                ' a length prefix of 0 followed by no bytes.
                If anBlobData Is Nothing Then ReDim anBlobData(-1)

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)

            End Try

        End Sub

        ''' <summary>
        ''' The field order here defines the stream format and must match FromBinary exactly;
        ''' adding, removing or reordering a field changes the format on both sides. Strings take a
        ''' one-byte length prefix, enums go out as Int16 and dates as Double.
        ''' </summary>
        Public Sub ToBinary(oBin As System.IO.BinaryWriter)

            Dim sProc As String = String.Empty

            Try

                StringToBinary(sPatternName, oBin)
                StringToBinary(sPatternKey, oBin)
                StringToBinary(sDescription, oBin)
                ' Each enum is narrowed to Short, so nDirection's -1 is written as the two-byte
                ' value -1.
                oBin.Write(CShort(nType))
                oBin.Write(CShort(nStrength))
                oBin.Write(CShort(nDirection))
                ' ToOADate stores the date as a Double count of days from the OLE Automation base
                ' date; an unset Date writes 0 and reads back as that base date rather than as
                ' Date.MinValue.
                oBin.Write(dStartDate.ToOADate)
                oBin.Write(dFormDate.ToOADate)
                oBin.Write(dEndDate.ToOADate)
                ' BinaryWriter writes each Boolean as a single byte.
                oBin.Write(bCPRM3)
                oBin.Write(bCustom)
                oBin.Write(CShort(nTerm))
                oBin.Write(fProfit)
                oBin.Write(nBarsInTrade)
                oBin.Write(fAPR)
                oBin.Write(fWDD)
                ByteArrayToBinary(anBlobData, oBin)

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)

            End Try

        End Sub

        ''' <summary>
        ''' Reads the fields in the same order ToBinary writes them and overwrites every serialized
        ''' field of this instance; afMeasurements keeps whatever it held. If the stream ends early,
        ''' the fixed-size reads throw EndOfStreamException, which goes to the filtered Catch.
        ''' </summary>
        Public Sub FromBinary(oBin As System.IO.BinaryReader)

            Dim sProc As String = String.Empty

            Try

                sPatternName = StringFromBinary(oBin)
                sPatternKey = StringFromBinary(oBin)
                sDescription = StringFromBinary(oBin)
                ' CType accepts any Int16, so an unknown number becomes an unnamed enum value
                ' rather than an error.
                nType = CType(oBin.ReadInt16, enuPatternType)
                nStrength = CType(oBin.ReadInt16, enuPatternPower)
                nDirection = CType(oBin.ReadInt16, enuSignalSign)
                dStartDate = Date.FromOADate(oBin.ReadDouble)
                dFormDate = Date.FromOADate(oBin.ReadDouble)
                dEndDate = Date.FromOADate(oBin.ReadDouble)
                bCPRM3 = oBin.ReadBoolean
                bCustom = oBin.ReadBoolean
                nTerm = CType(oBin.ReadInt16, enuTerm)
                fProfit = oBin.ReadDouble
                nBarsInTrade = oBin.ReadInt32
                fAPR = oBin.ReadDouble
                fWDD = oBin.ReadDouble
                ' ReadBytes returns fewer bytes than the prefix asks for when the stream ends
                ' first, so a truncated blob comes back shorter rather than raising an error.
                anBlobData = ByteArrayFromBinary(oBin)

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)

            End Try

        End Sub

        ''' <summary>
        ''' This is the byte count as tallied here, not a measurement of the stream. It counts
        ''' one byte per string character and one per Boolean. For example, the
        ''' fixed part is 3 + 6 + 24 + 4 + 2 + 2 + 8 + 4 + 8 + 8 = 69. A 4-character name, a
        ''' 10-character key, an empty description and a 16-byte blob give 69 + 14 + 16 = 99.
        ''' </summary>
        Public Function Size() As Integer

            Dim sProc As String = String.Empty

            Try

                ' Len of a typed zero gives that type's storage size: 1 for Byte, 2 for Short, 4
                ' for Integer and 8 for Double. The three Bytes stand for the length prefixes that
                ' StringToBinary writes.
                Dim nSize As Integer = 3 * Len(CByte(0)) + sPatternName.Length + sPatternKey.Length + sDescription.Length
                nSize += Len(CShort(0)) '.nType
                nSize += Len(CShort(0)) '.nStrength
                nSize += Len(CShort(0)) '.nDirection
                nSize += Len(CDbl(0)) '.dStartDate
                nSize += Len(CDbl(0)) '.dFormDate
                nSize += Len(CDbl(0)) '.dEndDate
                nSize += Len(CInt(0)) 'length of blob data
                nSize += Len(CByte(0)) '.bCPRM3
                nSize += Len(CByte(0)) '.bCustom
                nSize += Len(CShort(0)) '.nTerm
                nSize += Len(CDbl(0)) '.fProfit
                nSize += Len(CInt(0)) '.nBarsInTrade
                nSize += Len(CDbl(0)) '.fAPR
                nSize += Len(CDbl(0)) '.fWDD
                ' Needs a non-Nothing blob, which InitializeBinaryWrite guarantees; a zero-length
                ' blob adds nothing beyond the Int32 count already tallied.
                nSize += anBlobData.Length

                Return nSize

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)

            End Try

        End Function

        ''' <summary>
        ''' The Int32 count comes first so ByteArrayFromBinary knows how many bytes follow; a
        ''' Nothing array fails on .Length before anything is written.
        ''' </summary>
        Private Sub ByteArrayToBinary(anBytes() As Byte, oBin As System.IO.BinaryWriter)

            oBin.Write(anBytes.Length)
            oBin.Write(anBytes)

        End Sub

        Private Function ByteArrayFromBinary(oBin As System.IO.BinaryReader) As Byte()

            Dim nLength As Integer = oBin.ReadInt32
            ' A count of 0 yields an empty array, not Nothing.
            Return oBin.ReadBytes(nLength)

        End Function

        ''' <summary>
        ''' The prefix counts characters, while Write(Char()) emits them in the writer's encoding,
        ''' so one character can take more than one byte. The writer and reader must use the same
        ''' encoding for StringFromBinary to decode the same characters.
        ''' </summary>
        Private Sub StringToBinary(sString As String, oBin As System.IO.BinaryWriter)

            ' One byte holds 0 to 255, so a string longer than 255 characters cannot be described
            ' by this prefix.
            oBin.Write(CByte(sString.Length))
            oBin.Write(sString.ToCharArray)

        End Sub

        Private Function StringFromBinary(oBin As System.IO.BinaryReader) As String

            Dim nLen As Byte = oBin.ReadByte
            ' ReadChars decodes nLen characters, not nLen bytes, and returns fewer if the stream
            ' ends first.
            Dim chars() As Char = oBin.ReadChars(CInt(nLen))
            Return New String(chars)

        End Function

        ''' <summary>
        ''' Orders results field by field, and the first non-zero comparison decides. An argument
        ''' that is Nothing or not a TypePatternResult skips the If block, so the function ends
        ''' returning 0, the same result as for equal records.
        ''' </summary>
        Function CompareTo(oCompareTo As Object) As Integer Implements System.IComparable.CompareTo

            Dim sProc As String = String.Empty

            Try

                If TypeOf oCompareTo Is TypePatternResult Then

                    Dim tResult As TypePatternResult = DirectCast(oCompareTo, TypePatternResult)

                    ' String.CompareTo is culture-sensitive and case-aware, unlike the
                    ' case-insensitive code comparison in TypePatternData.Equals; a Nothing
                    ' sPatternName on this instance throws NullReferenceException.
                    Dim nComp As Integer = sPatternName.CompareTo(tResult.sPatternName)
                    If nComp <> 0 Then Return nComp
                    nComp = sPatternKey.CompareTo(tResult.sPatternKey)
                    If nComp <> 0 Then Return nComp
                    nComp = sDescription.CompareTo(tResult.sDescription)
                    If nComp <> 0 Then Return nComp
                    nComp = nType.CompareTo(tResult.nType)
                    If nComp <> 0 Then Return nComp
                    nComp = nStrength.CompareTo(tResult.nStrength)
                    If nComp <> 0 Then Return nComp
                    ' Enums compare by their numeric value, so Short (-1) sorts before None (0),
                    ' which sorts before Long (1).
                    nComp = nDirection.CompareTo(tResult.nDirection)
                    If nComp <> 0 Then Return nComp
                    nComp = dStartDate.CompareTo(tResult.dStartDate)
                    If nComp <> 0 Then Return nComp
                    nComp = dFormDate.CompareTo(tResult.dFormDate)
                    If nComp <> 0 Then Return nComp
                    ' False sorts before True.
                    nComp = bCPRM3.CompareTo(tResult.bCPRM3)
                    If nComp <> 0 Then Return nComp
                    nComp = bCustom.CompareTo(tResult.bCustom)
                    If nComp <> 0 Then Return nComp
                    ' dEndDate is compared after the two flags rather than next to the other
                    ' dates. So if A has CPRM3 False and the later end date, and B has CPRM3 True
                    ' and the earlier one, with all earlier fields equal, A still sorts first.
                    nComp = dEndDate.CompareTo(tResult.dEndDate)
                    If nComp <> 0 Then Return nComp
                    nComp = nTerm.CompareTo(tResult.nTerm)
                    If nComp <> 0 Then Return nComp
                    nComp = fProfit.CompareTo(tResult.fProfit)
                    If nComp <> 0 Then Return nComp
                    nComp = nBarsInTrade.CompareTo(tResult.nBarsInTrade)
                    If nComp <> 0 Then Return nComp
                    nComp = fAPR.CompareTo(tResult.fAPR)
                    If nComp <> 0 Then Return nComp
                    nComp = fWDD.CompareTo(tResult.fWDD)
                    ' fWDD is the final tie-breaker; results that are equal in every compared
                    ' field return 0.
                    Return nComp

                End If

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)

            End Try

        End Function

    End Structure

#End Region

    'information about the measurements calculated by this system
    Private mnNumMeasurements As Integer
    ''' <summary>
    ''' Measurement names by position. MeasurementName and GetMeasurementIndex read this array by
    ''' index, and the search in GetMeasurementIndex is bounded by mnNumMeasurements, not by the
    ''' array length.
    ''' </summary>
    Private masSystemMeasurements() As String
    ''' <summary>
    ''' Defaults indexed by strength. MinHitsDefault and MinProfitDefault read this array and the
    ''' next one independently, with no check that the two have the same length.
    ''' </summary>
    Private manMinHitsDefault() As Integer
    Private mafMinProfitDefault() As Single
    Private mbCPRM3 As Boolean
    Private mbCustom As Boolean
    Private msCustomName As String
    Private mbSystemRun As Boolean  'flags that we are at the point in the system where it will run
    ''' <summary>
    ''' Protected so subclasses can set it directly; NumBarsToRun exposes the same field.
    ''' </summary>
    Protected mnNumBarsToRun As Integer

    ''' <summary>
    ''' FindAllPatterns returns raw TypePatternData spans, while FindPatterns takes an existing
    ''' result array and a record range and returns TypePatternResult records.
    ''' </summary>
    Public MustOverride Function FindAllPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase) As TypePatternData()
    Public MustOverride Function FindPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, atResults() As TypePatternResult, nStartRec As Integer, nEndRec As Integer) As TypePatternResult()
    Public MustOverride Sub PlotAllPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, oPlot As CSystemPlotBase)
    Public MustOverride Sub PlotSpecificPattern(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, oPlot As CSystemPlotBase, tResult As TypePatternResult, nStartRec As Integer, nEndRec As Integer)
    Public MustOverride Function CalculateSystemMeasurements(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, nIndex As Integer) As Single()
    ''' <summary>
    ''' PatternDescription feeds the output of GetPatternCodeFromKey into this method, so the two
    ''' must agree on the code format.
    ''' </summary>
    Public MustOverride Function PatternDescriptionFromCode(ByVal sCode As String) As String
    Public MustOverride Function GetAllPatternCodes() As String()
    Public MustOverride Function GetPatternCodeFromKey(ByVal sKey As String) As String

    Public MustOverride ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean

    ''' <summary>
    ''' Stores the count and the array as given; the array is kept by reference, so later changes by
    ''' the caller show through MeasurementName and GetMeasurementIndex. nNumber must not exceed the
    ''' array's length, since GetMeasurementIndex loops up to it.
    ''' </summary>
    Protected Sub InitializeSystemMeasurements(nNumber As Integer, asMeasurementNames() As String)

        mnNumMeasurements = nNumber
        masSystemMeasurements = asMeasurementNames

    End Sub
    ''' <summary>
    ''' Both arrays are kept by reference, with no copy. Until this runs both fields are Nothing,
    ''' and MinHitsDefault and MinProfitDefault throw NullReferenceException inside their Try.
    ''' </summary>
    Protected Sub InitializeDefaultStrengthSettings(anMinHits() As Integer, afMinProfit() As Single)

        manMinHitsDefault = anMinHits
        mafMinProfitDefault = afMinProfit

    End Sub

    '-----------------------------------------------
    'Name:              PatternDescription
    'Action:            Returns the Description for
    '                   the pattern code of this key
    'Parameters:        sKey as string
    'Returns:           Getter:Description
    'Modified:          10/23/02
    '-----------------------------------------------
    Default Public Overridable ReadOnly Property PatternDescription(ByVal sKey As String) As String

        Get
            Dim sProc As String = String.Empty

            Try

                ' Two subclass lookups run in sequence: the key becomes a pattern code, and the
                ' code becomes its text. Because this is the Default property, it can be reached
                ' as oPattern(sKey).
                Return PatternDescriptionFromCode(GetPatternCodeFromKey(sKey))

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                ' Exit Property leaves the getter with its default value, Nothing.
                Exit Property

            End Try

        End Get

    End Property

    ''' <summary>
    ''' Returns True for every code; it is Overridable so a subclass can return False for some
    ''' codes.
    ''' </summary>
    Public Overridable ReadOnly Property SubPatternVisible(ByVal sCode As String) As Boolean
        Get
            Dim sProc As String = String.Empty

            Try

                Return True

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
    End Property

    ''' <summary>
    ''' The getter is wrapped in a Try but the setter assigns directly; this class only stores and
    ''' returns the flag.
    ''' </summary>
    Public Overridable Property SystemRun() As Boolean
        Get
            Dim sProc As String = String.Empty

            Try

                Return mbSystemRun

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try

        End Get
        Set(ByVal Value As Boolean)

            mbSystemRun = Value

        End Set
    End Property

    '-----------------------------------------------
    'Name:              UsesTerm
    'Action:            Returns whether this system
    '                   depends on term weighting
    '                   or not.  Always returns
    '                   true for generic CPatternBase
    'Parameters:        None
    'Returns:           Boolean
    'Modified:          5/21/03
    '-----------------------------------------------
    Public Overridable ReadOnly Property UsesTerm() As Boolean
        Get
            Dim sProc As String = String.Empty

            Try

                Return True

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
    End Property

    '-----------------------------------------------
    'Name:              UsesPriorResults
    'Action:            Returns whether this system
    '                   depends on portfolio selection
    '                   or not.  Always returns
    '                   false for generic CPatternBase
    'Parameters:        None
    'Returns:           Boolean
    'Modified:          5/21/03
    '-----------------------------------------------
    Public Overridable ReadOnly Property UsesPriorResults() As Boolean
        Get
            Dim sProc As String = String.Empty

            Try

                Return False

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
    End Property

    '-----------------------------------------------
    'Name:              NumMeasurements
    'Action:            Returns the # of measurements
    'Parameters:        None
    'Returns:           Integer
    'Modified:          6/16/03
    '-----------------------------------------------
    Public ReadOnly Property NumMeasurements() As Integer
        Get
            Dim sProc As String = String.Empty

            Try

                Return mnNumMeasurements

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
    End Property

    '-----------------------------------------------
    'Name:              MeasurementName
    'Action:            Returns the name of the
    '                   specified measurement
    'Parameters:        Index of the measurement
    'Returns:           String
    'Modified:          6/16/03
    '-----------------------------------------------
    Public ReadOnly Property MeasurementName(ByVal nIndex As Integer) As String
        Get
            Dim sProc As String = String.Empty

            Try

                ' An index outside the array, or an array never initialized, throws inside the
                ' Try; if the filter takes the exception, the getter returns Nothing.
                Return masSystemMeasurements(nIndex)

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
    End Property

    '-----------------------------------------------
    'Name:              MinHitsDefault
    'Action:            Returns the default value
    '                   for minhits for this pattern
    'Parameters:        Index of the strength
    'Returns:           Integer
    'Modified:          5/21/03
    '-----------------------------------------------
    Public ReadOnly Property MinHitsDefault(ByVal nIndex As Integer) As Integer
        Get
            Dim sProc As String = String.Empty

            Try

                ' Indexed the same way as MeasurementName; a logged failure returns 0.
                Return manMinHitsDefault(nIndex)

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
    End Property

    '-----------------------------------------------
    'Name:              MinProfitDefault
    'Action:            Returns the default value
    '                   for minprofit for this pattern
    'Parameters:        Index of the strength
    'Returns:           Single
    'Modified:          5/21/03
    '-----------------------------------------------
    Public ReadOnly Property MinProfitDefault(ByVal nIndex As Integer) As Single
        Get
            Dim sProc As String = String.Empty

            Try

                ' A logged failure returns 0.0.
                Return mafMinProfitDefault(nIndex)

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
    End Property


    '-----------------------------------------------
    'Name:              NumBarsToRun
    'Action:            Sets/Returns # of bars needed 
    '                   to avoid nlevel exceptions in
    '                   user's code
    'Parameters:        None
    'Returns:           Integer
    'Modified:          10/30/03
    '-----------------------------------------------
    Public Property NumBarsToRun() As Integer
        Get
            Dim sProc As String = String.Empty

            Try

                Return mnNumBarsToRun

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumBarsToRun = Value
        End Set
    End Property

    ''' <summary>
    ''' Instance-level flag; TypePatternResult carries its own bCPRM3, and nothing in this class
    ''' copies this value into it.
    ''' </summary>
    Public Property CPRM3() As Boolean
        Get
            Dim sProc As String = String.Empty

            Try

                Return mbCPRM3

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbCPRM3 = Value
        End Set
    End Property

    Public Property Custom() As Boolean
        Get
            Dim sProc As String = String.Empty

            Try

                Return mbCustom

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbCustom = Value
        End Set
    End Property

    Public Property CustomName() As String
        Get
            Dim sProc As String = String.Empty

            Try

                Return msCustomName

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
        Set(ByVal Value As String)
            msCustomName = Value
        End Set
    End Property

    ''' <summary>
    ''' Type.Name gives the runtime class name without its namespace, so each subclass gets its own
    ''' ID without overriding, unless two classes share a name in different namespaces.
    ''' </summary>
    Public Overridable ReadOnly Property UniqueID() As String
        Get
            Dim sProc As String = String.Empty

            Try

                Return Me.GetType.Name

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
    End Property

    '-----------------------------------------------
    'Name:              MakePatternKey()
    'Action:            converts our easy-to-read fields into a single field than can be used as a Key in a
    '                   structure that needs to be translated later
    '                   throught the GetPatternCode global function
    'Parameters:        
    '                   nTerm - Term.  May have to translate to string term
    '                   sCode - Pattern Code
    '                   sSlopeCode - Slope Code
    '                   sTimeCode - Time Code
    'Returns:           String
    'Modified:          11/8/02
    '-----------------------------------------------
    Protected Function MakePatternKey(ByVal nTerm As enuTerm, ByVal sPatternCode As String, ByVal sSlopeCode As String, ByVal sTimeCode As String) As String
        ' Joins the term letter and the three codes with hyphens; for enuTermLong with codes "A",
        ' "B" and "C" the key is "L-A-B-C". Codes must be free of hyphens for the key to split
        ' back into its parts.
        Return TermToString(nTerm) & "-" & sPatternCode & "-" & sSlopeCode & "-" & sTimeCode
    End Function


    '-----------------------------------------------
    'Name:              TermToString
    'Action:            converts integer ie enuTerm
    '                   representation to its string
    '                   counterpart
    'Parameters:        nTerm as integer
    'Returns:           String
    'Modified:          6/14/03
    '-----------------------------------------------
    Protected Function TermToString(ByVal nTerm As enuTerm) As String

        ' Long, medium and short map to one letter each, and MakePatternKey puts that letter at
        ' the front of every key.
        Select Case nTerm

            Case enuTerm.enuTermLong
                Return "L"

            Case enuTerm.enuTermMedium
                Return "M"

            Case enuTerm.enuTermShort
                Return "S"

            ' Any other value yields text containing its number; a value of 7 gives "Unknown
            ' term(7)", so the key stays readable instead of failing.
            Case Else
                Return "Unknown term(" & CStr(CInt(nTerm)) & ")"

        End Select

    End Function

    '-----------------------------------------------
    'Name:              GetMeasurementIndex
    'Action:            Returns the 0 based index
    '                   into masSystemMeasurments
    '                   of the requested measurement
    'Parameters:        sMeasurementName as string
    'Returns:           integer
    '-----------------------------------------------
    Public Function GetMeasurementIndex(ByVal sMeasurementName As String) As Integer
        Dim n As Integer
        Dim sProc As String = String.Empty

        Try

            ' Bounded by the registered count, so with mnNumMeasurements = 0 the loop does not run
            ' and -1 comes back.
            For n = 0 To mnNumMeasurements - 1
                ' VB's = operator follows the Option Compare setting for case sensitivity; when
                ' names are duplicated, the first index wins.
                If masSystemMeasurements(n) = sMeasurementName Then
                    Return n
                End If
            Next n

            'if it got to here we couldn't find it
            '-1 is an invalid index, which signifies no match
            Return -1

        Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

            LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)

        End Try

    End Function

    '-----------------------------------------------
    'Name:              PlotType
    'Action:            Returns the plot type for
    '                   this plottable
    'Parameters:        None
    'Returns:           Integer
    'Modified:          11/3/02
    '-----------------------------------------------
    Public NotOverridable Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Dim sProc As String = String.Empty

            Try

                ' NotOverridable, so every pattern system reports the patterns plot type and no
                ' subclass can change it.
                Return enuPlotType.enuPlotTypePatterns

            Catch Except As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)

                LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, False)
                Exit Property

            End Try
        End Get
    End Property


End Class
