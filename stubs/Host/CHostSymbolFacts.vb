''' <summary>
''' What the host's symbol database says of a symbol that its bars do not: NAME.symbol.txt beside the
''' bars file NAME.csv holds Name=Value lines, Type= the symbol type (Stock, Future, Commodity, Index,
''' Forex... as enuSymbolType names them after "enuSymbolType"), Margin= the margin of one contract
''' and PriceFactor= the money one point of price is worth. Without the file a symbol is a stock
''' traded in whole shares at its price, with no margin.
''' </summary>
Public Class CHostSymbolFacts

    Public ReadOnly SymbolType As enuSymbolType
    Public ReadOnly PriceFactor As Double
    ''' <summary>Set only where the file gives it.</summary>
    Public ReadOnly Margin As Double?

    Private Sub New(ByVal nType As enuSymbolType, ByVal dMargin As Double?, ByVal dPriceFactor As Double)
        SymbolType = nType
        Margin = dMargin
        PriceFactor = dPriceFactor
    End Sub

    Public Shared Function FromFile(ByVal sPath As String) As CHostSymbolFacts
        Dim nType As enuSymbolType = enuSymbolType.enuSymbolTypeStock
        Dim dMargin As Double? = Nothing
        Dim dPriceFactor As Double = 1
        For Each sLine As String In File.ReadAllLines(sPath).Where(Function(s) s.Trim() <> "")
            Dim nEquals As Integer = sLine.IndexOf("="c)
            Dim sName As String = If(nEquals > 0, sLine.Substring(0, nEquals).Trim().ToLowerInvariant(), "")
            Dim sValue As String = If(nEquals > 0, sLine.Substring(nEquals + 1).Trim(), "")
            Dim dValue As Double
            Dim bNumber As Boolean = Double.TryParse(sValue, NumberStyles.Float, CultureInfo.InvariantCulture, dValue)
            If sName = "type" AndAlso [Enum].TryParse("enuSymbolType" & sValue, True, nType) AndAlso [Enum].IsDefined(GetType(enuSymbolType), nType) Then Continue For
            If sName = "margin" AndAlso bNumber Then
                dMargin = dValue
                Continue For
            End If
            If sName = "pricefactor" AndAlso bNumber Then
                dPriceFactor = dValue
                Continue For
            End If
            Throw New HostException(sPath & ": expected Type=, Margin= or PriceFactor=, not '" & sLine & "'")
        Next
        Return New CHostSymbolFacts(nType, dMargin, dPriceFactor)
    End Function

    ''' <summary>A stock's facts, for bars with no file.</summary>
    Public Shared ReadOnly Property Stock As New CHostSymbolFacts(enuSymbolType.enuSymbolTypeStock, Nothing, 1)

End Class
