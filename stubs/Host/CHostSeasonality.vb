''' <summary>
''' The seasonal curve the host keeps for a symbol and hands out with its bars (COTDPBase.SeasonalityData):
''' NAME.seasonality.csv beside the bars file NAME.csv holds the curve's points, one value a line, from the
''' first day of the year to the last (a first line that is no number is a header). The commodity is the
''' bars' symbol.
''' </summary>
Public Class CHostSeasonality
    Inherits CSeasonalityBase

    Private ReadOnly mafData() As Single
    Private ReadOnly msCommodity As String

    Private Sub New(ByVal afData() As Single, ByVal sCommodity As String)
        mafData = afData
        msCommodity = sCommodity
    End Sub

    Public Shared Function FromCsv(ByVal sPath As String, ByVal sCommodity As String) As CHostSeasonality
        Dim afData As New List(Of Single)
        Dim nLine As Integer = 0
        For Each sLine As String In File.ReadAllLines(sPath)
            nLine += 1
            Dim fValue As Single
            If sLine.Trim() = "" Then Continue For
            If Not Single.TryParse(sLine.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, fValue) Then
                If nLine = 1 Then Continue For
                Throw New HostException(sPath & " line " & nLine & ": expected one value of the seasonal curve")
            End If
            afData.Add(fValue)
        Next
        Return New CHostSeasonality(afData.ToArray(), sCommodity)
    End Function

    Public Overrides ReadOnly Property Data() As Single()
        Get
            Return mafData
        End Get
    End Property
    Public Overrides ReadOnly Property NumRecs() As Integer
        Get
            Return mafData.Length
        End Get
    End Property
    Public Overrides ReadOnly Property Commodity() As String
        Get
            Return msCommodity
        End Get
    End Property
End Class
