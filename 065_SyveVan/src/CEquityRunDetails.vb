' Holds the running and final figures of one equity simulation and writes them to, or reads them
' from, a binary stream. ToBinary and FromBinary must stay in lockstep, because the reader takes
' each value in exactly the order and type the writer emits. Adding, removing or reordering a
' field in one needs the same change in the other. Dates go out as OLE Automation doubles, and the
' date series and optimized parameters go out as counted blocks.
Option Strict On
Option Explicit On

Imports System

Imports System.Runtime.InteropServices


<Guid("CE332DDB-C3B1-4A11-8A5C-971FEAB1E356")> Public Class CEquityRunDetails

    Public dCurrentDate As Date
    Public dPreviousDate As Date
    Public dMargin As Double

    Public dCurrentCash As Double
    Public dCurrentInvested As Double
    Public dCurrentEquity As Double

    Public dCurrentBP As Double

    Public dEquityAtLastOrder As Double

    Public dABSInvested As Double ' Absolute val of holdings
    Public dAvgProfit As Double
    Public dAvgLoss As Double
    Public dMaximumLoss As Double

    Public dOptimalF As Double
    Public dPercentInvested As Double

    Public nNumOpenPositions As Integer

    Public nNumPositionsOpened As Integer
    Public nNumPositionsClosed As Integer
    Public nNumWinners As Integer
    Public nNumLosers As Integer


    Public nEquityIndex As Integer

    Public bConstraintsMet As Boolean

    Public tOptimizedParams As TypeSimulationParams
    Public nRunDetailIndex As Integer

    ''' <summary>
    ''' adSimDates, afEquity and afPercentInvested are parallel by index. ToBinary reads all three
    ''' up to the length of adSimDates, so the other two must be at least that long.
    ''' </summary>
    Public adSimDates() As Date
    Public afEquity() As Single
    Public afPercentInvested() As Single

    Public aoEntryDetails() As CEntryDetails


    ''' <summary>
    ''' The fixed part is 14 Doubles, 5 Int32 values and one Boolean byte, 133 bytes in all,
    ''' followed by the two Int32 counts. nEquityIndex, nRunDetailIndex and the contents of
    ''' aoEntryDetails are not written.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)

        Dim nIdx As Integer
        Dim nNumSimDates As Integer = 0
        Dim nNumEntries As Integer = 0

        oBin.Write(Me.dCurrentDate.ToOADate)
        oBin.Write(Me.dPreviousDate.ToOADate)
        oBin.Write(Me.dMargin)

        oBin.Write(Me.dCurrentCash)
        oBin.Write(Me.dCurrentInvested)
        oBin.Write(Me.dCurrentEquity)
        oBin.Write(Me.dCurrentBP)
        oBin.Write(Me.dEquityAtLastOrder)

        oBin.Write(Me.dABSInvested)
        oBin.Write(Me.dAvgProfit)
        oBin.Write(Me.dAvgLoss)
        oBin.Write(Me.dMaximumLoss)

        oBin.Write(Me.dOptimalF)
        oBin.Write(Me.dPercentInvested)

        oBin.Write(Me.nNumOpenPositions)

        oBin.Write(Me.nNumPositionsOpened)
        oBin.Write(Me.nNumPositionsClosed)
        oBin.Write(Me.nNumWinners)
        oBin.Write(Me.nNumLosers)

        oBin.Write(Me.bConstraintsMet)

        ' A Nothing or empty adSimDates both give a count of 0, so no per-date records follow.
        If Not Me.adSimDates Is Nothing Then
            If Me.adSimDates.Length > 0 Then
                nNumSimDates = Me.adSimDates.Length
            End If
        End If
        oBin.Write(nNumSimDates)

        If Not Me.aoEntryDetails Is Nothing Then
            If Me.aoEntryDetails.Length > 0 Then
                nNumEntries = Me.aoEntryDetails.Length
            End If
        End If
        ' The slot that FromBinary reads as the entry count is written as 0. No CEntryDetails
        ' records follow, and FromBinary rebuilds aoEntryDetails as a zero-length array.
        oBin.Write(0)

        ' Each date record is 16 bytes: an 8-byte OA date and two 4-byte Singles. Two dates add 32
        ' bytes.
        For nIdx = 0 To nNumSimDates - 1
            oBin.Write(Me.adSimDates(nIdx).ToOADate)

            oBin.Write(Me.afEquity(nIdx))
            oBin.Write(Me.afPercentInvested(nIdx))
        Next nIdx

        ' The loop runs to nNumParams, not to the array lengths, so asNames and afValues must hold
        ' at least that many items. Names are written as length-prefixed strings.
        oBin.Write(Me.tOptimizedParams.nNumParams)
        For nIdx = 0 To Me.tOptimizedParams.nNumParams - 1
            oBin.Write(Me.tOptimizedParams.asNames(nIdx))
            oBin.Write(Me.tOptimizedParams.afValues(nIdx))
        Next nIdx

    End Sub


    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)

        Dim nNumSimDates As Integer
        Dim lNumEntries As Integer
        Dim nLoop As Integer

        Me.dCurrentDate = Date.FromOADate(oBin.ReadDouble)
        Me.dPreviousDate = Date.FromOADate(oBin.ReadDouble)
        Me.dMargin = oBin.ReadDouble

        Me.dCurrentCash = oBin.ReadDouble
        Me.dCurrentInvested = oBin.ReadDouble
        Me.dCurrentEquity = oBin.ReadDouble
        Me.dCurrentBP = oBin.ReadDouble
        Me.dEquityAtLastOrder = oBin.ReadDouble

        Me.dABSInvested = oBin.ReadDouble
        Me.dAvgProfit = oBin.ReadDouble
        Me.dAvgLoss = oBin.ReadDouble
        Me.dMaximumLoss = oBin.ReadDouble

        Me.dOptimalF = oBin.ReadDouble
        Me.dPercentInvested = oBin.ReadDouble

        Me.nNumOpenPositions = oBin.ReadInt32

        Me.nNumPositionsOpened = oBin.ReadInt32
        Me.nNumPositionsClosed = oBin.ReadInt32
        Me.nNumWinners = oBin.ReadInt32
        Me.nNumLosers = oBin.ReadInt32

        Me.bConstraintsMet = oBin.ReadBoolean

        nNumSimDates = oBin.ReadInt32
        lNumEntries = oBin.ReadInt32

        ' A count of 0 makes these zero-length arrays, since ReDim to an upper bound of -1 leaves
        ' no elements.
        ReDim Me.adSimDates(nNumSimDates - 1)
        ReDim Me.afEquity(nNumSimDates - 1)
        ReDim Me.afPercentInvested(nNumSimDates - 1)

        For nLoop = 0 To nNumSimDates - 1
            Me.adSimDates(nLoop) = Date.FromOADate(oBin.ReadDouble)

            Me.afEquity(nLoop) = oBin.ReadSingle
            Me.afPercentInvested(nLoop) = oBin.ReadSingle
        Next nLoop

        ReDim Me.aoEntryDetails(lNumEntries - 1)
        For nLoop = 0 To lNumEntries - 1
            Me.aoEntryDetails(nLoop) = New CEntryDetails
            Me.aoEntryDetails(nLoop).FromBinary(oBin)
        Next nLoop

        Me.tOptimizedParams.nNumParams = oBin.ReadInt32
        ' On a count of 0, asNames and afValues keep whatever they held before the call.
        If Me.tOptimizedParams.nNumParams > 0 Then
            ReDim Me.tOptimizedParams.asNames(Me.tOptimizedParams.nNumParams - 1)
            ReDim Me.tOptimizedParams.afValues(Me.tOptimizedParams.nNumParams - 1)

            For nLoop = 0 To Me.tOptimizedParams.nNumParams - 1
                Me.tOptimizedParams.asNames(nLoop) = oBin.ReadString
                Me.tOptimizedParams.afValues(nLoop) = oBin.ReadSingle
            Next nLoop
        End If

    End Sub
End Class
