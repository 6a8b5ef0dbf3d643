''' <summary>
''' A price bar holding a date and a quote, stored in binary as the date's OLE Automation double
''' followed by the quote's own bytes, with Size giving that fixed record length. IComparable orders
''' bars by exact date, while the two-argument CompareTo compares to the second and, when asked,
''' breaks ties on the quotes.
''' </summary>
<System.Runtime.InteropServices.Guid("DC6C2AF9-101F-4F8A-AC5C-6BD194047FAA")> Public Structure TypeBarInfo
    Implements IComparable

    #Region "Member Variables"

    Public dDate As Date
    Public tQuote As TypeQuoteInfo

    #End Region

    #Region "Public Methods"

    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)


        ' Fields are read in the same order ToBinary writes them, so the two methods must change
        ' together.
        dDate = Date.FromOADate(oBin.ReadDouble())
        tQuote.FromBinary(oBin)

    End Sub

    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)

        oBin.Write(dDate.ToOADate())
        tQuote.ToBinary(oBin)

    End Sub

    Public Shared Function Size() As Integer
        Dim dDate As Double

        ' Len of a Double local is 8, so a record occupies 8 bytes plus TypeQuoteInfo.Size().
        Size = Len(dDate) + TypeQuoteInfo.Size()

    End Function

    Public Overrides Function ToString() As String
        Return String.Format("{0},{1}", dDate, tQuote.ToString)
    End Function

    ''' <summary>
    ''' Dates are compared to the second, and when bQuotes is set equal dates fall back to
    ''' comparing quotes.
    ''' </summary>
    Public Function CompareTo(ByVal tBar As TypeBarInfo, ByVal bQuotes As Boolean) As Integer

        Dim nResult As Integer = CompareDates(dDate, tBar.dDate)

        If nResult <> 0 Then Return nResult
        If Not bQuotes Then Return 0
        Return tQuote.CompareTo(tBar.tQuote)

    End Function

    ''' <summary>
    ''' Accepts either another bar or a bare Date, so a sorted bar array can be searched by date
    ''' alone; unlike the two-argument overload, it compares full-precision dates.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf (obj) Is TypeBarInfo Then
            Return dDate.CompareTo(CType(obj, TypeBarInfo).dDate)
        Else
            Debug.Assert(TypeOf (obj) Is Date)
            Return dDate.CompareTo(CType(obj, Date))
        End If
    End Function

    ''' <summary>
    ''' Rebuilds each date from its components down to the second, dropping milliseconds, so
    ''' 10:00:00.200 and 10:00:00.900 compare equal.
    ''' </summary>
    Private Function CompareDates(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer

        ' Dates may have different down to the millisecond - these should be ignored

        dDate1 = New Date(dDate1.Year, dDate1.Month, dDate1.Day, dDate1.Hour, dDate1.Minute, dDate1.Second)
        dDate2 = New Date(dDate2.Year, dDate2.Month, dDate2.Day, dDate2.Hour, dDate2.Minute, dDate2.Second)

        Return dDate1.CompareTo(dDate2)

    End Function

    #End Region

End Structure
