''' <summary>
''' The Commitments of Traders reports the host keeps for a commodity and hands out with its bars
''' (COTDPBase.COTCmdtyData): NAME.cot.csv beside the bars file NAME.csv holds one report a line,
''' Date,CommercialLong,CommercialShort,NonCommercialLong,NonCommercialShort,UnreportableLong,UnreportableShort
''' (a header line is allowed), dates ascending. The commodity is the bars' symbol.
''' </summary>
Public Class CHostCOTData
    Inherits CCOTCommodityDataBase

    Private ReadOnly msCommodity As String
    Private ReadOnly madDate() As Date
    ''' <summary>Per report: commercial long, short, non-commercial long, short, unreportable long, short.</summary>
    Private ReadOnly mafFigures()() As Single

    Private Sub New(ByVal sCommodity As String, ByVal adDate() As Date, ByVal afFigures()() As Single)
        msCommodity = sCommodity
        madDate = adDate
        mafFigures = afFigures
    End Sub

    Public Shared Function FromCsv(ByVal sPath As String, ByVal sCommodity As String) As CHostCOTData
        Dim adDate As New List(Of Date)
        Dim afFigures As New List(Of Single())
        Dim nLine As Integer = 0
        For Each sLine As String In File.ReadAllLines(sPath)
            nLine += 1
            If sLine.Trim() = "" Then Continue For
            Dim asField() As String = sLine.Split(","c)
            Dim dDate As Date
            If nLine = 1 AndAlso Not Date.TryParse(asField(0).Trim(), CultureInfo.InvariantCulture, DateTimeStyles.None, dDate) Then Continue For
            Dim afReport(5) As Single
            If asField.Length <> 7 OrElse Not Date.TryParse(asField(0).Trim(), CultureInfo.InvariantCulture, DateTimeStyles.None, dDate) OrElse
                Not Enumerable.Range(0, 6).All(Function(i) Single.TryParse(asField(i + 1).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, afReport(i))) Then
                Throw New HostException(sPath & " line " & nLine & ": expected Date,CommercialLong,CommercialShort,NonCommercialLong,NonCommercialShort,UnreportableLong,UnreportableShort")
            End If
            If adDate.Count > 0 AndAlso dDate <= adDate(adDate.Count - 1) Then Throw New HostException(sPath & " line " & nLine & ": dates must ascend")
            adDate.Add(dDate)
            afFigures.Add(afReport)
        Next
        Return New CHostCOTData(sCommodity, adDate.ToArray(), afFigures.ToArray())
    End Function

    Public Overrides ReadOnly Property Commodity() As String
        Get
            Return msCommodity
        End Get
    End Property
    Public Overrides ReadOnly Property Exchange() As String
        Get
            Return ""
        End Get
    End Property
    Public Overrides ReadOnly Property Description() As String
        Get
            Return msCommodity
        End Get
    End Property
    Public Overrides ReadOnly Property NumRecs() As Integer
        Get
            Return madDate.Length
        End Get
    End Property
    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            Return madDate(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property CommercialLong(ByVal nRec As Integer) As Single
        Get
            Return mafFigures(nRec)(0)
        End Get
    End Property
    Public Overrides ReadOnly Property CommercialShort(ByVal nRec As Integer) As Single
        Get
            Return mafFigures(nRec)(1)
        End Get
    End Property
    Public Overrides ReadOnly Property NonCommercialLong(ByVal nRec As Integer) As Single
        Get
            Return mafFigures(nRec)(2)
        End Get
    End Property
    Public Overrides ReadOnly Property NonCommercialShort(ByVal nRec As Integer) As Single
        Get
            Return mafFigures(nRec)(3)
        End Get
    End Property
    Public Overrides ReadOnly Property UnreportableLong(ByVal nRec As Integer) As Single
        Get
            Return mafFigures(nRec)(4)
        End Get
    End Property
    Public Overrides ReadOnly Property UnreportableShort(ByVal nRec As Integer) As Single
        Get
            Return mafFigures(nRec)(5)
        End Get
    End Property
End Class
