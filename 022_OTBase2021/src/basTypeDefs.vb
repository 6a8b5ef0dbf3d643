' Defines value structures for price bars, single quotes, strategy statistics and strategy-finder
' settings. Each structure either writes itself to a BinaryWriter and reads back from a
' BinaryReader in a fixed field order, or orders itself against another instance by comparing
' fields in a fixed priority. A bar record is the bar's date as an OLE Automation double, followed
' by the quote's six Singles, so reading and writing must walk the same order. Every public method
' wraps its body in a Try whose filter calls FilterNativeException. When that filter returns True,
' LogError records the failure and the method falls out, so functions return their type's default
' (0 for comparisons, Nothing for strings); otherwise the exception propagates.
Option Strict On

Imports System.IO

''' <summary>
''' TYPEDEFS FOR 2021 OPTIONS STRUCTURES
''' </summary>
<System.Runtime.InteropServices.Guid("3057B23F-5742-4B64-98DB-1E496894FF9F")> _
Public Structure TypeBarInfo
    Implements IComparable
    ''' <summary>
    ''' Dim inside a Structure declares a public field. On disk this is an OLE Automation double;
    ''' the two-argument CompareTo looks at it only to the whole second.
    ''' </summary>
    Dim dDate As DateTime
    ''' <summary>
    ''' Serialized right after the date, so a bar record is the 8-byte date followed by the 24-byte
    ''' quote.
    ''' </summary>
    Dim tQuote As TypeQuoteInfo

    ''' <summary>
    ''' Consumes exactly the 32 bytes ToBinary writes, in the same order. If the stream ends early,
    ''' a Read call throws EndOfStreamException into the catch filter, and any field already read
    ''' keeps its new value.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader)
        Const sPROC_NAME As String = "TypeBarInfo.FromBinary"
        Dim sErr As String = String.Empty
        Try
            ' FromOADate returns a DateTime with Kind Unspecified and about millisecond precision,
            ' so finer ticks and the original Kind do not survive a round trip.
            dDate = DateTime.FromOADate(oBin.ReadDouble)
            tQuote.FromBinary(oBin)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try
    End Sub
    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        Const sPROC_NAME As String = "TypeBarInfo.ToBinary"
        Dim sErr As String = String.Empty
        Try
            ' A default DateTime (zero ticks) is written as 0.0, which FromBinary reads back as
            ' the OLE Automation epoch rather than as DateTime.MinValue.
            oBin.Write(dDate.ToOADate)
            tQuote.ToBinary(oBin)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the record length, 8 + 24 = 32 bytes, which must match what ToBinary writes. When
    ''' records sit back to back, record n starts at byte n * 32.
    ''' </summary>
    Public Shared Function Size() As Integer
        Const sPROC_NAME As String = "TypeBarInfo.Size"
        Dim sErr As String = String.Empty
        Try
            Dim sigDate As Double
            ' Len of a Double variable is its storage size, 8.
            Size = Len(sigDate) + TypeQuoteInfo.Size

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try
    End Function


    ''' <summary>
    ''' Yields the date in the current culture's default format, a comma, then the quote text; after
    ''' a logged failure it returns Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Const sPROC_NAME As String = "TypeBarInfo.ToString"
        Dim sErr As String = String.Empty
        Try
            Return String.Format("{0},{1}", dDate, tQuote.ToString)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try
    End Function

    ''' <summary>
    ''' Orders bars by date to the second first. Example: 09:30:00.400 and 09:30:00.900 tie, and
    ''' with bQuotes False the result is 0 without the quotes being read.
    ''' </summary>
    Public Function CompareTo(ByVal tBar As TypeBarInfo, ByVal bQuotes As Boolean) As Integer
        Const sPROC_NAME As String = "TypeBarInfo.CompareTo"
        Dim sErr As String = String.Empty
        Try

            Dim nRet As Integer
            nRet = CompareDates(dDate, tBar.dDate)
            If nRet <> 0 Then Return nRet

            ' When bQuotes is set, dates equal to the second fall through to an exact comparison
            ' of all six quote fields.
            If Not bQuotes Then Return 0
            ' With a single argument this call binds to the CompareTo(Object) overload, boxing the
            ' quote, not to the rounding overload that takes decimals and shares.
            Return tQuote.CompareTo(tBar.tQuote)


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try
    End Function

    ''' <summary>
    ''' Compares full tick precision and ignores quotes, so two bars that tie under the two-argument
    ''' overload can differ here. A bare DateTime is also accepted as the other operand, so a date
    ''' alone can serve as a comparison key. Any other type fails DirectCast with
    ''' InvalidCastException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Const sPROC_NAME As String = "TypeBarInfo.CompareTo(object)"
        Dim sErr As String = String.Empty
        Try

            If TypeOf obj Is TypeBarInfo Then
                Return dDate.CompareTo(DirectCast(obj, TypeBarInfo).dDate)
            Else
                Return dDate.CompareTo(DirectCast(obj, DateTime))
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds both dates from year through second, which drops fractional seconds and Kind before
    ''' comparing. It reads no instance state.
    ''' </summary>
    Private Function CompareDates(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
        dDate1 = New DateTime(dDate1.Year, dDate1.Month, dDate1.Day, dDate1.Hour, dDate1.Minute, dDate1.Second)
        dDate2 = New DateTime(dDate2.Year, dDate2.Month, dDate2.Day, dDate2.Hour, dDate2.Minute, dDate2.Second)
        Return dDate1.CompareTo(dDate2)

    End Function
End Structure


<System.Runtime.InteropServices.Guid("9792C3A5-E16A-4407-AAC7-ECAC2362E730")> _
Public Structure TypeQuoteInfo
    Implements IComparable

    ''' <summary>
    ''' Six Singles. Their declaration order is not the order they take on disk; see FromBinary.
    ''' </summary>
    Dim fOpen As Single
    Dim fHigh As Single
    Dim fLow As Single
    Dim fClose As Single
    Dim fVolume As Single
    Dim fOpenInt As Single

    ''' <summary>
    ''' The parameters share the fields' names, so Me. is what targets the fields.
    ''' </summary>
    Public Sub SetQuote(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        Const sPROC_NAME As String = "TypeQuoteInfo.SetQuote"
        Dim sError As String = String.Empty

        Try
            Me.fOpen = fOpen
            Me.fHigh = fHigh
            Me.fLow = fLow
            Me.fClose = fClose
            Me.fVolume = fVolume
            Me.fOpenInt = fOpenInt

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Open interest is not checked. A quote with zero prices and volume but open interest 500
    ''' still counts as null. And does not short-circuit, so all five tests run.
    ''' </summary>
    Public Function IsNullQuote() As Boolean
        Const sPROC_NAME As String = "TypeQuoteInfo.IsNullQuote"
        Dim sError As String = String.Empty

        Try
            Return fOpen = 0 And fHigh = 0 And fLow = 0 And fClose = 0 And fVolume = 0
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads Close, Open, High, Low, Volume, OpenInt, the same order ToBinary writes and not the
    ''' declaration order. Changing either method alone would misread every stored record.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader)
        Const sPROC_NAME As String = "TypeQuoteInfo.FromBinary"
        Dim sErr As String = String.Empty
        Try
            fClose = oBin.ReadSingle()
            fOpen = oBin.ReadSingle()
            fHigh = oBin.ReadSingle()
            fLow = oBin.ReadSingle()
            fVolume = oBin.ReadSingle()
            fOpenInt = oBin.ReadSingle()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes six 4-byte Singles, 24 bytes, starting with Close.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        Const sPROC_NAME As String = "TypeQuoteInfo.ToBinary"

        Dim sErr As String = String.Empty
        Try
            oBin.Write(fClose)
            oBin.Write(fOpen)
            oBin.Write(fHigh)
            oBin.Write(fLow)
            oBin.Write(fVolume)
            oBin.Write(fOpenInt)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try
    End Sub

    ''' <summary>
    ''' nNumFields must equal the number of values ToBinary writes. Len of a Single is 4, giving 24.
    ''' </summary>
    Public Shared Function Size() As Integer
        Const sPROC_NAME As String = "TypeQuoteInfo.Size"
        Dim sErr As String = String.Empty
        Try
            Const nNumFields As Integer = 6
            Dim fTest As Single
            Size = nNumFields * Len(fTest)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try
    End Function

    ''' <summary>
    ''' Tolerant ordering. Each price widens to Double and is rounded to nDecimals places with
    ''' Math.Round's default round-half-to-even. Volume is compared in whole units of nShares, and
    ''' open interest is compared exactly. nDecimals outside 0 to 15 makes Math.Round throw
    ''' ArgumentOutOfRangeException. Example: opens 101.237 and 101.241 with nDecimals 2 both round
    ''' to 101.24 and tie.
    ''' </summary>
    Public Function CompareTo(ByVal tQuote As TypeQuoteInfo, ByVal nDecimals As Integer, ByVal nShares As Integer) As Integer
        Const sPROC_NAME As String = "TypeQuoteInfo.CompareTo"
        Dim sErr As String = String.Empty
        Try

            Dim nRet As Integer
            nRet = CDbl(Math.Round(fOpen, nDecimals)).CompareTo(Math.Round(tQuote.fOpen, nDecimals))
            If nRet <> 0 Then Return nRet
            nRet = CDbl(Math.Round(fHigh, nDecimals)).CompareTo(Math.Round(tQuote.fHigh, nDecimals))
            If nRet <> 0 Then Return nRet
            nRet = CDbl(Math.Round(fLow, nDecimals)).CompareTo(Math.Round(tQuote.fLow, nDecimals))
            If nRet <> 0 Then Return nRet
            nRet = CDbl(Math.Round(fClose, nDecimals)).CompareTo(Math.Round(tQuote.fClose, nDecimals))
            If nRet <> 0 Then Return nRet
            ' Example with nShares 100: volumes 1250 and 1340 give 12.5 and 13.4, which round to
            ' 12 and 13, so the first sorts lower. An nShares of 0 makes the Single quotient
            ' infinite or NaN, which CLng cannot convert.
            nRet = CLng(Math.Round(fVolume / nShares)).CompareTo(CLng((Math.Round(tQuote.fVolume / nShares))))
            If nRet <> 0 Then Return nRet
            ' No rounding here, so any difference in open interest decides the order.
            nRet = fOpenInt.CompareTo(tQuote.fOpenInt)
            If nRet <> 0 Then Return nRet

            Return 0

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try
    End Function

    ''' <summary>
    ''' Exact ordering by Open, High, Low, Close, Volume, then OpenInt; the first difference
    ''' decides. Single.CompareTo places NaN below every number and equal to another NaN. A
    ''' non-TypeQuoteInfo argument fails DirectCast with InvalidCastException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Const sPROC_NAME As String = "TypeQuoteInfo.CompareTo(object)"
        Dim sErr As String = String.Empty
        Try
            Dim nRet As Integer
            Dim tQuote As TypeQuoteInfo = DirectCast(obj, TypeQuoteInfo)
            nRet = fOpen.CompareTo(tQuote.fOpen)
            If nRet <> 0 Then Return nRet
            nRet = fHigh.CompareTo(tQuote.fHigh)
            If nRet <> 0 Then Return nRet
            nRet = fLow.CompareTo(tQuote.fLow)
            If nRet <> 0 Then Return nRet
            nRet = fClose.CompareTo(tQuote.fClose)
            If nRet <> 0 Then Return nRet
            nRet = fVolume.CompareTo(tQuote.fVolume)
            If nRet <> 0 Then Return nRet
            nRet = fOpenInt.CompareTo(tQuote.fOpenInt)
            If nRet <> 0 Then Return nRet

            Return 0

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)

        End Try
    End Function

    Public Overrides Function ToString() As String
        Const sPROC_NAME As String = "TypeQuoteInfo.ToString"
        Dim sErr As String = String.Empty
        Try

            ' Example output: "O=1.5,H=2,L=1,C=1.75,V=1000, OI=0", with each value in general
            ' format under the current culture.
            Return String.Format("O={0},H={1},L={2},C={3},V={4}, OI={5}", Format(fOpen, "G"), Format(fHigh, "G"), Format(fLow, "G"), Format(fClose, "G"), Format(fVolume, "G"), Format(fOpenInt, "G"))


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try
    End Function

End Structure

<System.Runtime.InteropServices.Guid("1FDCFA29-958F-4535-ACE9-D61308B8F701")> _
Public Structure TSTATS
    ''' <summary>
    ''' A flat set of statistics fields. Only the subset handled by ToBinaryBTOnly and
    ''' FromBinaryBTOnly is serialized in this structure.
    ''' </summary>
    Dim sig As Integer
    Dim sigOP As Integer
    Dim sigUnMasked As Integer
    Dim adv As Short
    ''' <summary>
    ''' The MarshalAs attribute makes this string travel as a BSTR when the structure is marshalled
    ''' to unmanaged code.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sStrategy As String
    Dim fATR As Single
    Dim nAdvCutoff As Short
    Dim StatsRec As Int32
    Dim dBTBeginDate As Date
    Dim dBTEndDate As Date
    Dim BTBegin As Int32
    Dim BTLength As Int32
    Dim FTBegin As Int32
    Dim FTLength As Int32

    Dim bthr As Int32
    Dim btsr As Single
    Dim btapr As Single
    Dim btnp As Single

    Dim fBTAvgPerTrade As Single

    Dim btnl As Int32
    Dim btns As Int32
    Dim btnt As Int32

    Dim btpl As Int32
    Dim btps As Int32
    Dim btpt As Int32

    Dim btzs As Single
    Dim bttdays As Int32

    Dim fthr As Int32
    Dim ftsr As Single
    Dim ftapr As Single
    Dim ftnp As Single

    Dim fFTAvgPerTrade As Single

    Dim ftnl As Int32
    Dim ftns As Int32
    Dim ftnt As Int32

    Dim ftpl As Int32
    Dim ftps As Int32
    Dim ftpt As Int32

    Dim ftzs As Single
    Dim fttdays As Int32

    Dim DaysInSig As Int32
    Dim SigType As Short
    Dim BarsPerYear As Int32
    Dim lGSig As Integer
    Dim fGSigCount As Single
    Dim Fulcrum As Short
    Dim DSSRank As Integer
    Dim dSignalDate As Date
    Dim bMechanical As Boolean

    ''' <summary>
    ''' Writes 14 four-byte values, 56 bytes in all: bthr as Int32, four Singles, then nine Int32s
    ''' ending with DSSRank. The strategy name, dates, the ft fields and the signal fields are not
    ''' written.
    ''' </summary>
    Public Sub ToBinaryBTOnly(ByVal oBin As BinaryWriter)
        Const sPROC_NAME As String = "TSTATS.ToBinaryBTOnly"
        Dim sErr As String = String.Empty

        Try
            oBin.Write(Me.bthr)
            oBin.Write(Me.btsr)
            oBin.Write(Me.btapr)
            oBin.Write(Me.btnp)
            oBin.Write(Me.fBTAvgPerTrade)

            oBin.Write(Me.btnl)
            oBin.Write(Me.btns)
            oBin.Write(Me.btnt)
            oBin.Write(Me.btpl)
            oBin.Write(Me.btps)
            oBin.Write(Me.btpt)
            oBin.Write(Me.bttdays)
            oBin.Write(Me.BarsPerYear)

            oBin.Write(Me.DSSRank)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)

        End Try
    End Sub

    ''' <summary>
    ''' Must mirror ToBinaryBTOnly's order and types exactly. Fields it does not read keep whatever
    ''' the structure already held, which is their defaults for a fresh instance.
    ''' </summary>
    Public Sub FromBinaryBTOnly(ByVal oBin As BinaryReader)
        Const sPROC_NAME As String = "TSTATS.FromBinaryBTOnly"
        Dim sErr As String = String.Empty
        Try
            bthr = oBin.ReadInt32
            btsr = oBin.ReadSingle
            btapr = oBin.ReadSingle
            btnp = oBin.ReadSingle
            fBTAvgPerTrade = oBin.ReadSingle

            btnl = oBin.ReadInt32
            btns = oBin.ReadInt32
            btnt = oBin.ReadInt32
            btpl = oBin.ReadInt32
            btps = oBin.ReadInt32
            btpt = oBin.ReadInt32
            bttdays = oBin.ReadInt32
            BarsPerYear = oBin.ReadInt32
            DSSRank = oBin.ReadInt32

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)

        End Try
    End Sub


End Structure

<System.Runtime.InteropServices.Guid("E564F3E9-623F-4B7D-9D5F-9AA8FFF07DF7")> _
Public Structure TypeHotStrategyFinderSettings
    ''' <summary>
    ''' Values start at 1, so the 0 held by a new, unset structure matches no named member.
    ''' </summary>
    Public Enum enuRankingMethod
        enuMeanMinusStdDev = 1
        enuNumericalSort = 2
        enuMean = 3
        enuMedian = 4
        enuSum = 5
    End Enum

    Dim nTestPeriod As enuSimulationPeriod
    Dim nTradeType As enuTradeTypes
    Dim nList As enuListRunOptions
    Dim nNumBins As Integer
    Dim nPeriodicity As enuPeriodicity
    Dim nCompression As Short
    ''' <summary>
    ''' May be Nothing; both comparison methods that look at it handle that case explicitly.
    ''' </summary>
    Dim sRankBy As String
    Dim nRankingMethod As TypeHotStrategyFinderSettings.enuRankingMethod
    Dim nPlotTop As Integer

    Dim nStrategyExitType As enuStrategyExitType
    Dim nStrategyOptimizationType As enuStrategyOptimizationType

    Dim nNumStrategiesToTest As Integer
    ''' <summary>
    ''' Only the first nNumStrategiesToTest entries are checked, so the array must hold at least
    ''' that many.
    ''' </summary>
    Dim asStrategiesToTest() As String

    ''' <summary>
    ''' Returns the first nonzero field comparison in this priority: test period, trade type, list,
    ''' bins, periodicity, compression, rank-by text, ranking method, plot top, exit type,
    ''' optimization type, strategy count, then the strategy names.
    ''' </summary>
    Public Function CompareTo(ByVal tSettings As TypeHotStrategyFinderSettings) As Integer
        Const sPROC_NAME As String = "TypeHotStrategyFinderSettings.tSettings()"
        Dim sErr As String = String.Empty
        Try


            Dim nRet As Integer, nLoop As Integer
            Dim sStrategiesToCompare1 As New Specialized.StringCollection
            Dim sStrategiesToCompare2 As New Specialized.StringCollection

            ' Enum CompareTo orders by the underlying numeric values.
            nRet = CInt(nTestPeriod.CompareTo(tSettings.nTestPeriod))
            If nRet <> 0 Then Return nRet

            nRet = CInt(nTradeType.CompareTo(tSettings.nTradeType))
            If nRet <> 0 Then Return nRet

            nRet = CInt(nList.CompareTo(tSettings.nList))
            If nRet <> 0 Then Return nRet

            nRet = nNumBins.CompareTo(tSettings.nNumBins)
            If nRet <> 0 Then Return nRet

            nRet = CInt(nPeriodicity.CompareTo(tSettings.nPeriodicity))
            If nRet <> 0 Then Return nRet

            nRet = nCompression.CompareTo(tSettings.nCompression)
            If nRet <> 0 Then Return nRet

            Select Case True
                ' When both are set, String.CompareTo uses the current culture. Both Nothing
                ' counts as equal. A Nothing side sorts before a side that is set.
                Case sRankBy IsNot Nothing And tSettings.sRankBy IsNot Nothing
                    nRet = sRankBy.CompareTo(tSettings.sRankBy)
                Case sRankBy Is Nothing And tSettings.sRankBy Is Nothing
                    nRet = 0
                Case sRankBy Is Nothing And tSettings.sRankBy IsNot Nothing
                    nRet = -1
                Case sRankBy IsNot Nothing And tSettings.sRankBy Is Nothing
                    nRet = 1
            End Select
            If nRet <> 0 Then Return nRet

            nRet = CInt(nRankingMethod.CompareTo(tSettings.nRankingMethod))
            If nRet <> 0 Then Return nRet

            nRet = nPlotTop.CompareTo(tSettings.nPlotTop)
            If nRet <> 0 Then Return nRet

            nRet = CInt(nStrategyExitType.CompareTo(tSettings.nStrategyExitType))
            If nRet <> 0 Then Return nRet

            nRet = CInt(nStrategyOptimizationType.CompareTo(tSettings.nStrategyOptimizationType))
            If nRet <> 0 Then Return nRet

            nRet = CInt(nNumStrategiesToTest.CompareTo(tSettings.nNumStrategiesToTest))
            If nRet <> 0 Then Return nRet

            ' The names are compared as a set, one way only. {A,B} against {B,A} gives 0, {A,A}
            ' against {A,B} gives 0, but {A,B} against {A,A} gives -1. This phase never returns 1.
            If nNumStrategiesToTest > 0 Then
                ' AddRange with a Nothing array throws ArgumentNullException, and an array shorter
                ' than the count makes the indexer below throw ArgumentOutOfRangeException.
                sStrategiesToCompare1.AddRange(Me.asStrategiesToTest)
                sStrategiesToCompare2.AddRange(tSettings.asStrategiesToTest)
                For nLoop = 0 To nNumStrategiesToTest - 1
                    ' StringCollection.Contains matches strings by equality, so "Alpha" and
                    ' "alpha" differ.
                    If Not sStrategiesToCompare2.Contains(sStrategiesToCompare1(nLoop)) Then
                        Return -1
                    End If
                Next
            End If
            ' Every earlier comparison was 0 to get here, so this returns 0.
            Return nRet

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)

        End Try
    End Function

    ''' <summary>
    ''' Same as CompareTo but skips test period, trade type, rank-by text, ranking method and plot
    ''' top. Two settings that differ only in those fields compare as 0.
    ''' </summary>
    Public Function CompareToExceptRanking(ByVal tSettings As TypeHotStrategyFinderSettings) As Integer
        Const sPROC_NAME As String = "TypeHotStrategyFinderSettings.tSettings()"
        Dim sErr As String = String.Empty
        Try

            Dim nRet As Integer, nLoop As Integer
            Dim sStrategiesToCompare1 As New Specialized.StringCollection
            Dim sStrategiesToCompare2 As New Specialized.StringCollection

            nRet = CInt(nList.CompareTo(tSettings.nList))
            If nRet <> 0 Then Return nRet

            nRet = nNumBins.CompareTo(tSettings.nNumBins)
            If nRet <> 0 Then Return nRet

            nRet = CInt(nPeriodicity.CompareTo(tSettings.nPeriodicity))
            If nRet <> 0 Then Return nRet

            nRet = nCompression.CompareTo(tSettings.nCompression)
            If nRet <> 0 Then Return nRet

            nRet = CInt(nStrategyExitType.CompareTo(tSettings.nStrategyExitType))
            If nRet <> 0 Then Return nRet

            nRet = CInt(nStrategyOptimizationType.CompareTo(tSettings.nStrategyOptimizationType))
            If nRet <> 0 Then Return nRet

            nRet = CInt(nNumStrategiesToTest.CompareTo(tSettings.nNumStrategiesToTest))
            If nRet <> 0 Then Return nRet

            ' Same one-way set check as in CompareTo, with the same requirements on both arrays.
            If nNumStrategiesToTest > 0 Then
                sStrategiesToCompare1.AddRange(Me.asStrategiesToTest)
                sStrategiesToCompare2.AddRange(tSettings.asStrategiesToTest)
                For nLoop = 0 To nNumStrategiesToTest - 1
                    If Not sStrategiesToCompare2.Contains(sStrategiesToCompare1(nLoop)) Then
                        Return -1
                    End If
                Next
            End If
            Return nRet

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)

        End Try
    End Function

End Structure


<System.Runtime.InteropServices.Guid("79B4ED25-06D0-4B48-93D9-41E5355EA600")> _
Public Structure TypeHotStrategyFinderStats
    ''' <summary>
    ''' Nine fields, written to disk in declaration order.
    ''' </summary>
    Dim fPPTNT As Single
    Dim nNT As Integer
    Dim nNL As Integer
    Dim nNS As Integer
    Dim fHR As Single
    Dim fAPR As Single
    Dim fPPT As Single
    Dim fPPercent As Single
    Dim fSortVal As Single

    ''' <summary>
    ''' Writes nine 4-byte values, 36 bytes: one Single, three Int32s, then five Singles.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        Const sPROC_NAME As String = "TypeHotStrategyFinderStats.ToBinary"
        Dim sErr As String = String.Empty
        Try
            oBin.Write(fPPTNT)
            oBin.Write(nNT)
            oBin.Write(nNL)
            oBin.Write(nNS)
            oBin.Write(fHR)
            oBin.Write(fAPR)
            oBin.Write(fPPT)
            oBin.Write(fPPercent)
            oBin.Write(fSortVal)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)

        End Try
    End Sub

    ''' <summary>
    ''' Must stay in step with ToBinary's order and types. Reading a Single where an Int32 was
    ''' written would silently reinterpret its bytes.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader)
        Const sPROC_NAME As String = "TypeHotStrategyFinderStats.FromBinary"
        Dim sErr As String = String.Empty
        Try
            fPPTNT = oBin.ReadSingle
            nNT = oBin.ReadInt32
            nNL = oBin.ReadInt32
            nNS = oBin.ReadInt32
            fHR = oBin.ReadSingle
            fAPR = oBin.ReadSingle
            fPPT = oBin.ReadSingle
            fPPercent = oBin.ReadSingle
            fSortVal = oBin.ReadSingle

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)

        End Try
    End Sub

End Structure
