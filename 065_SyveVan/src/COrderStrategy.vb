' Carries one trade's strategy record (direction, entry, exit and fulcrum record numbers, prices,
' dates, exchange rates, profit figures and pair prices) as public fields with COM marshalling
' hints. ToBinary and FromBinary stream the scalar fields in one fixed order, with the source
' string in the class's own byte-length-prefixed format; the mask fields, stop arrays and
' trade-plan array are not part of the stream.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The fixed GUID and the BStr/VariantBool marshalling attributes set how the class and its string
''' and boolean fields appear to COM.
''' </summary>
<Guid("F9DABBE6-107F-4104-8A5C-C449CBFC1C9C")> _
Public Class COrderStrategy
    <MarshalAs(UnmanagedType.BStr)> Public sSource As String
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanical As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bLong As Boolean
    ''' <summary>
    ''' Written and read as a 16-bit value, matching the Short type.
    ''' </summary>
    Public nADV As Short

    'Entry Signal x
    Public nSigEntryRec As Integer
    Public nSigEntryMask As Integer

    'Entry x
    Public nEntryRec As Integer
    Public nEntryMask As Integer
    Public nEntryExecution As Integer
    Public fEntryValue As Single
    Public dEntryDate As Date
    Public fEntryExchangeRate As Single

    'Exit Signal x
    Public nSigExitRec As Integer
    Public nSigExitMask As Integer

    'Exit
    Public nExitRec As Integer
    Public nExitMask As Integer
    Public nExitExecution As Integer
    Public fExitValue As Single
    Public dExitDate As Date
    Public fExitExchangeRate As Single


    'Fulcrum
    Public nFulcrumRec As Integer
    Public nFulcrumDirection As Integer
    Public nFulcrumEndRec As Integer

    'Calculated Values
    Public fProfitPctGross As Single
    Public fProfitPctNet As Single
    Public fAPR As Single
    Public fMargin As Single


    'Stops
    Public asStops() As String
    Public afStopLevels() As Single
    Public abStopActive() As Boolean

    'Trade Plan --- from here on these variables are stored in the CTradePlan Table
    Public aoOrderTradePlan() As COrderTradePlan

    'Pairs Data
    Public fEntryPairPrice1 As Single
    Public fEntryPairPrice2 As Single
    Public fExitPairPrice1 As Single
    Public fExitPairPrice2 As Single

#Region " Serialization"
    ''' <summary>
    ''' Field order here is the stream format: FromBinary reads the same sequence, so an added field
    ''' must go in the same place in both methods. Dates are stored as OLE Automation doubles.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As IO.BinaryWriter)
        StringToBinary(sSource, oBin)

        oBin.Write(bMechanical)
        oBin.Write(bLong)
        oBin.Write(nADV)

        oBin.Write(nSigEntryRec)

        oBin.Write(nEntryRec)
        oBin.Write(nEntryExecution)
        oBin.Write(fEntryValue)
        oBin.Write(dEntryDate.ToOADate())
        oBin.Write(fEntryExchangeRate)

        oBin.Write(nSigExitRec)

        oBin.Write(nExitRec)
        oBin.Write(nExitExecution)
        oBin.Write(fExitValue)
        oBin.Write(dExitDate.ToOADate())
        oBin.Write(fExitExchangeRate)

        oBin.Write(nFulcrumRec)
        oBin.Write(nFulcrumDirection)
        oBin.Write(nFulcrumEndRec)

        oBin.Write(fProfitPctGross)
        oBin.Write(fProfitPctNet)
        oBin.Write(fAPR)
        oBin.Write(fMargin)


        'Add Pairs Prices
        oBin.Write(fEntryPairPrice1)
        oBin.Write(fEntryPairPrice2)

        oBin.Write(fExitPairPrice1)
        oBin.Write(fExitPairPrice2)

    End Sub
    ''' <summary>
    ''' Consumes exactly what ToBinary produced; a stream with a different order or without the
    ''' trailing pair prices shifts every later value or ends early and throws EndOfStreamException.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As IO.BinaryReader)
        sSource = StringFromBinary(oBin)

        bMechanical = oBin.ReadBoolean()
        bLong = oBin.ReadBoolean()
        nADV = oBin.ReadInt16()

        nSigEntryRec = oBin.ReadInt32()

        nEntryRec = oBin.ReadInt32()
        nEntryExecution = oBin.ReadInt32()
        fEntryValue = oBin.ReadSingle()
        dEntryDate = Date.FromOADate(oBin.ReadDouble())
        fEntryExchangeRate = oBin.ReadSingle()

        nSigExitRec = oBin.ReadInt32()

        nExitRec = oBin.ReadInt32()
        nExitExecution = oBin.ReadInt32()
        fExitValue = oBin.ReadSingle()
        dExitDate = Date.FromOADate(oBin.ReadDouble())
        fExitExchangeRate = oBin.ReadSingle()

        nFulcrumRec = oBin.ReadInt32()
        nFulcrumDirection = oBin.ReadInt32()
        nFulcrumEndRec = oBin.ReadInt32()

        fProfitPctGross = oBin.ReadSingle()
        fProfitPctNet = oBin.ReadSingle()
        fAPR = oBin.ReadSingle()
        fMargin = oBin.ReadSingle()

        'Add Pairs Prices
        fEntryPairPrice1 = oBin.ReadSingle()
        fEntryPairPrice2 = oBin.ReadSingle()

        fExitPairPrice1 = oBin.ReadSingle()
        fExitPairPrice2 = oBin.ReadSingle()

    End Sub

    ''' <summary>
    ''' Writes the character count as a single byte followed by the characters in the writer's
    ''' encoding, e.g. "AB" becomes the byte 2 then A and B. CByte throws OverflowException for
    ''' strings longer than 255 characters, and a Nothing string throws on Length.
    ''' </summary>
    Public Shared Sub StringToBinary(ByVal sString As String, ByVal oBin As IO.BinaryWriter)
        oBin.Write(CByte(sString.Length()))
        oBin.Write(sString.ToCharArray)
    End Sub
    ''' <summary>
    ''' Reads the one-byte count and then that many characters, so it matches StringToBinary output,
    ''' not BinaryWriter.Write(String).
    ''' </summary>
    Public Shared Function StringFromBinary(ByVal oBin As IO.BinaryReader) As String
        Dim nLen As Byte = oBin.ReadByte
        Return New String(oBin.ReadChars(nLen))
    End Function
#End Region

End Class
