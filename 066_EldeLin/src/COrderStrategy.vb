' Holds one strategy trade: entry and exit signal records and execution records with their dates
' and masks, prices, profit and margin figures, stop data, and the COrderTradePlan orders that
' carry the trade out. ToBinary and the two-argument FromBinary share one fixed field sequence and
' must change together; the trade plans follow it as a count and then each plan's own record. The
' four-argument FromBinary reads that record and then uses ConvertDateIndex to map its record
' indexes from the date table the file was written against to the current one. It returns False
' when a needed date is missing. Shared helpers write and read the source string with a one-byte
' length.
Imports System.Runtime.InteropServices
''' <summary>
''' The fixed Guid and the BStr and VariantBool marshaling attributes give the class a stable
''' identity and field layout for COM interop.
''' </summary>
<Guid("BB0D5232-9C75-4046-B894-8AF78892BDFB")> _
Public Class COrderStrategy
    Implements IOrderStrategy

    <MarshalAs(UnmanagedType.BStr)> Public sSource As String
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanical As Boolean
    ''' <summary>
    ''' ToBinary does not write bReversal, so FromBinary leaves it at whatever value it already had.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bReversal As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bLong As Boolean

    ''' <summary>
    ''' Serialized as two bytes, so ToBinary and FromBinary must both keep using Int16 for it.
    ''' </summary>
    Public nADV As Int16

    ''' <summary>
    ''' The ...Rec fields are indexes into a table of bar dates. The four-argument FromBinary
    ''' translates them to the current table and resets the matching ...Date fields from the result.
    ''' </summary>
    Public nSigEntryRec As Integer
    Public dSigEntryDate As DateTime
    Public nSigEntryMask As Integer

    Public nEntryRec As Integer
    Public nEntryMask As Integer
    Public nEntryExecution As Integer
    Public fEntryValue As Single
    Public dEntryDate As DateTime
    Public fEntryExchangeRate As Single
    Public fEntrySignalRank As Single

    Public nSigExitRec As Integer
    Public dSigExitDate As DateTime
    Public nSigExitMask As Integer

    Public nExitRec As Integer
    Public nExitMask As Integer
    Public nExitExecution As Integer
    Public fExitValue As Single
    Public dExitDate As DateTime
    Public fExitExchangeRate As Single

    ''' <summary>
    ''' A fulcrum index of 0 or less counts as unset. The four-argument FromBinary remaps the start
    ''' index only when it is positive, and the end index only when both are positive.
    ''' </summary>
    Public nFulcrumRec As Integer
    Public nFulcrumDirection As Integer
    Public nFulcrumEndRec As Integer

    Public fProfitPctGross As Single
    Public fProfitPctNet As Single
    Public fAPR As Single
    Public fMargin As Single

    ''' <summary>
    ''' The stop arrays, dStopPrice and dLimitPrice are not part of the binary record, and
    ''' FromBinary leaves them untouched.
    ''' </summary>
    Public asStops() As String
    Public afStopLevels() As Single
    Public abStopActive() As Boolean
    Public dStopPrice As Double
    Public dLimitPrice As Double

    Public fHighestHigh As Single
    Public fLowestLow As Single

    Public fEntryPairPrice1 As Single
    Public fEntryPairPrice2 As Single
    Public fExitPairPrice1 As Single
    Public fExitPairPrice2 As Single
    ''' <summary>
    ''' Serialized as an Int32 count followed by each plan. A Nothing array is written with count 0
    ''' and comes back as an empty array, not Nothing.
    ''' </summary>
    Public aoOrderTradePlan() As COrderTradePlan

    '*******************************************************************************
    'Write this object to a binary stream.
    'Components of the COrderStrategy object are written in the order in which they
    'appear in the class.
    'This must be maintained when data is read back in with the fromBinary method.
    '*******************************************************************************
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter, ByVal oConditionsMgr As CConditionManager)
        ' Uses the one-byte length of StringToBinary instead of BinaryWriter's own string prefix,
        ' so it must be read back with StringFromBinary. A source longer than 255 characters makes
        ' CByte overflow.
        StringToBinary(sSource, oBin)
        oBin.Write(bMechanical)
        oBin.Write(bLong)

        oBin.Write(nADV)
        oBin.Write(nSigEntryRec)
        ' Dates are converted to UTC before becoming OLE Automation doubles, and FromBinary turns
        ' them back to local time, so the instant survives a change of time zone. For example,
        ' 10:00 written at UTC+2 is stored as 08:00 and read at UTC-5 as 03:00.
        oBin.Write(dSigEntryDate.ToUniversalTime.ToOADate)
        oBin.Write(nSigEntryMask)

        oBin.Write(nEntryRec)
        oBin.Write(nEntryMask)
        oBin.Write(nEntryExecution)
        oBin.Write(fEntryValue)
        oBin.Write(dEntryDate.ToUniversalTime.ToOADate)
        oBin.Write(fEntryExchangeRate)
        oBin.Write(fEntrySignalRank)

        oBin.Write(nSigExitRec)
        oBin.Write(dSigExitDate.ToUniversalTime.ToOADate)
        oBin.Write(nSigExitMask)

        oBin.Write(nExitRec)
        oBin.Write(nExitMask)
        oBin.Write(nExitExecution)
        oBin.Write(fExitValue)
        oBin.Write(dExitDate.ToUniversalTime.ToOADate)
        oBin.Write(fExitExchangeRate)

        oBin.Write(nFulcrumRec)
        oBin.Write(nFulcrumDirection)
        oBin.Write(nFulcrumEndRec)

        oBin.Write(fProfitPctGross)
        oBin.Write(fProfitPctNet)
        oBin.Write(fAPR)
        oBin.Write(fMargin)

        oBin.Write(fHighestHigh)
        oBin.Write(fLowestLow)

        oBin.Write(fEntryPairPrice1)
        oBin.Write(fEntryPairPrice2)
        oBin.Write(fExitPairPrice1)
        oBin.Write(fExitPairPrice2)

        If aoOrderTradePlan Is Nothing Then
            oBin.Write(0)
        Else
            oBin.Write(aoOrderTradePlan.Length)
            For nRec As Integer = 0 To aoOrderTradePlan.Length - 1
                ' Each plan writes a variable-length record right after the count, so plans can
                ' only be read back in sequence.
                aoOrderTradePlan(nRec).ToBinary(oBin, oConditionsMgr)
            Next
        End If
    End Sub
    '*******************************************************************************
    'READ this object in from a binary stream.
    'Components of the COrderStrategy object are read in the order in which they
    'appear in the class.
    'This must be maintained when data is read back in with the fromBinary method.
    '*******************************************************************************
    'the toBinary command applies the StringToBinary command to sSource field
    'and nADV field is changed from long to short in the binary data file (file size reduction)
    Public Overloads Sub FromBinary(ByVal oBin As System.IO.BinaryReader, ByVal oConditionsMgr As CConditionManager)
        Dim nCount As Integer

        ' Each read mirrors the matching write in ToBinary. bReversal is skipped because it is
        ' never written.
        sSource = StringFromBinary(oBin)
        bMechanical = oBin.ReadBoolean
        bLong = oBin.ReadBoolean
        nADV = oBin.ReadInt16
        nSigEntryRec = oBin.ReadInt32
        dSigEntryDate = DateTime.FromOADate(oBin.ReadDouble).ToLocalTime
        nSigEntryMask = oBin.ReadInt32

        nEntryRec = oBin.ReadInt32
        nEntryMask = oBin.ReadInt32
        nEntryExecution = oBin.ReadInt32
        fEntryValue = oBin.ReadSingle
        dEntryDate = DateTime.FromOADate(oBin.ReadDouble).ToLocalTime
        fEntryExchangeRate = oBin.ReadSingle
        fEntrySignalRank = oBin.ReadSingle

        nSigExitRec = oBin.ReadInt32
        dSigExitDate = DateTime.FromOADate(oBin.ReadDouble).ToLocalTime
        nSigExitMask = oBin.ReadInt32

        nExitRec = oBin.ReadInt32
        nExitMask = oBin.ReadInt32
        nExitExecution = oBin.ReadInt32
        fExitValue = oBin.ReadSingle
        dExitDate = DateTime.FromOADate(oBin.ReadDouble).ToLocalTime
        fExitExchangeRate = oBin.ReadSingle

        nFulcrumRec = oBin.ReadInt32
        nFulcrumDirection = oBin.ReadInt32
        nFulcrumEndRec = oBin.ReadInt32

        fProfitPctGross = oBin.ReadSingle
        fProfitPctNet = oBin.ReadSingle
        fAPR = oBin.ReadSingle

        fMargin = oBin.ReadSingle

        fHighestHigh = oBin.ReadSingle
        fLowestLow = oBin.ReadSingle

        fEntryPairPrice1 = oBin.ReadSingle
        fEntryPairPrice2 = oBin.ReadSingle
        fExitPairPrice1 = oBin.ReadSingle
        fExitPairPrice2 = oBin.ReadSingle


        nCount = oBin.ReadInt32
        ' With nCount 0 this ReDim creates a zero-length array, so aoOrderTradePlan is never
        ' Nothing after a read.
        ReDim aoOrderTradePlan(nCount - 1)
        For nRec As Integer = 0 To nCount - 1
            aoOrderTradePlan(nRec) = New COrderTradePlan
            aoOrderTradePlan(nRec).FromBinary(oBin, oConditionsMgr)
        Next

    End Sub

    '*******************************************************************************
    'READ this object in from a binary stream.
    'Correct the dates (record numbers) on read
    'Components of the COrderStrategy object are read in the order in which they
    'appear in the class.
    'This must be maintained when data is read back in with the fromBinary method.
    '*******************************************************************************

    Public Overloads Function FromBinary(ByVal oBin As System.IO.BinaryReader, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date, ByVal oConditionsMgr As CConditionManager) As Boolean
        ' The whole record, plans included, is consumed before any check. So even when this
        ' returns False, the reader sits at the start of the next record.
        FromBinary(oBin, oConditionsMgr)
        'FIX TABLE INDEXES
        nSigEntryRec = ConvertDateIndex(nSigEntryRec, adOriginalDates, adActualDates)
        If nSigEntryRec < 0 Then
            Return False
        End If
        dSigEntryDate = adActualDates(nSigEntryRec)

        nEntryRec = ConvertDateIndex(nEntryRec, adOriginalDates, adActualDates)
        If nEntryRec < 0 Then
            Return False
        End If
        dEntryDate = adActualDates(nEntryRec)
        nSigExitRec = ConvertDateIndex(nSigExitRec, adOriginalDates, adActualDates)
        If nSigExitRec < 0 Then
            Return False
        End If
        dSigExitDate = adActualDates(nSigExitRec)
        nExitRec = ConvertDateIndex(nExitRec, adOriginalDates, adActualDates)
        If nExitRec < 0 Then
            Return False
        End If
        dExitDate = adActualDates(nExitRec)

        ' Only indexes are remapped for the fulcrum, since it has no date fields to refresh.
        If nFulcrumRec > 0 Then
            nFulcrumRec = ConvertDateIndex(nFulcrumRec, adOriginalDates, adActualDates)
            If nFulcrumRec < 0 Then
                Return False
            End If
            If nFulcrumEndRec > 0 Then
                nFulcrumEndRec = ConvertDateIndex(nFulcrumEndRec, adOriginalDates, adActualDates)
                If nFulcrumEndRec < 0 Then
                    Return False
                End If
            End If
        End If
        ' Trade plan dates are not remapped; each must appear exactly, time included, in
        ' adActualDates. BinarySearch needs that array sorted ascending.
        If aoOrderTradePlan IsNot Nothing Then
            For nRec As Integer = 0 To aoOrderTradePlan.Length - 1
                If Array.BinarySearch(adActualDates, aoOrderTradePlan(nRec).dDate) < 0 Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes one length byte followed by the characters in the writer's encoding. StringFromBinary
    ''' reads that many characters back, so both sides need the same encoding. A length above 255
    ''' makes CByte throw an OverflowException.
    ''' </summary>
    Public Shared Sub StringToBinary(ByVal sString As String, ByVal oBin As System.IO.BinaryWriter)
        oBin.Write(CByte(sString.Length))
        oBin.Write(sString.ToCharArray)
    End Sub
    ''' <summary>
    ''' Reads the length byte and then exactly that many characters; a length of 0 yields an empty
    ''' string.
    ''' </summary>
    Public Shared Function StringFromBinary(ByVal oBin As System.IO.BinaryReader) As String
        Dim nCount As Byte
        nCount = oBin.ReadByte
        Return New String(oBin.ReadChars(nCount))
    End Function


    ''' <summary>
    ''' Maps an index in adSourceDates to the index of the same date in adDestinationDates. It
    ''' returns -1 when the index is out of range or the date is absent. adDestinationDates must be
    ''' sorted ascending, and if it holds duplicate dates BinarySearch may return any one of them.
    ''' </summary>
    Public Shared Function ConvertDateIndex(ByVal nIndex As Integer, ByVal adSourceDates() As DateTime, ByVal adDestinationDates() As DateTime) As Integer
        Dim nResult As Integer
        'do some sanity checks ...
        If nIndex < 0 OrElse nIndex >= adSourceDates.Length Then
            Return -1
        End If
        ' When the date is missing, BinarySearch returns the bitwise complement of the insertion
        ' point, so any negative result means there was no exact match.
        nResult = Array.BinarySearch(adDestinationDates, adSourceDates(nIndex))
        If nResult < 0 Then
            'bad data file, or signal on new date (run the data file)
            Return -1
        ElseIf nResult < 0 Or nResult >= adDestinationDates.Length Then
            'cannot happen unless data file is corrupted or 
            '           disconnected backup is depleated
            Return -1
        Else
            Return nResult
        End If
    End Function


    Public Property IsLong() As Boolean Implements IOrderStrategy.IsLong
        Get
            Return bLong
        End Get
        Set(ByVal Value As Boolean)
            bLong = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting a date here leaves the matching record index unchanged, and the four-argument
    ''' FromBinary recomputes these dates from the indexes.
    ''' </summary>
    Public Property SigEntryDate() As DateTime Implements IOrderStrategy.SigEntryDate
        Get
            Return dSigEntryDate
        End Get
        Set(ByVal Value As DateTime)
            dSigEntryDate = Value
        End Set
    End Property

    Public Property SigEntryMask() As Integer Implements IOrderStrategy.SigEntryMask
        Get
            Return nSigEntryMask
        End Get
        Set(ByVal Value As Integer)
            nSigEntryMask = Value
        End Set
    End Property

    Public Property EntryDate() As DateTime Implements IOrderStrategy.EntryDate
        Get
            Return dEntryDate
        End Get
        Set(ByVal Value As DateTime)
            dEntryDate = Value
        End Set
    End Property

    Public Property EntryMask() As Integer Implements IOrderStrategy.EntryMask
        Get
            Return nEntryMask
        End Get
        Set(ByVal Value As Integer)
            nEntryMask = Value
        End Set
    End Property


    Public Property SigExitDate() As DateTime Implements IOrderStrategy.SigExitDate
        Get
            Return dSigExitDate
        End Get
        Set(ByVal Value As DateTime)
            dSigExitDate = Value
        End Set
    End Property


    Public Property SigExitMask() As Integer Implements IOrderStrategy.SigExitMask
        Get
            Return nSigExitMask
        End Get
        Set(ByVal Value As Integer)
            nSigExitMask = Value
        End Set
    End Property


    Public Property ExitDate() As DateTime Implements IOrderStrategy.ExitDate
        Get
            Return dExitDate
        End Get
        Set(ByVal Value As DateTime)
            dExitDate = Value
        End Set
    End Property


    Public Property ExitMask() As Integer Implements IOrderStrategy.ExitMask
        Get
            Return nExitMask
        End Get
        Set(ByVal Value As Integer)
            nExitMask = Value
        End Set
    End Property
End Class
