''' <summary>Settings of one sub-pattern of a pattern criteria rule (CPatternSettings.colSubPatterns, keyed by its code).</summary>
Public Class CSubPatternSettings
    Implements ICloneable, IComparable

    Public Id As Short
    Public Name As String
    Public PatternCode As String
    Public Enabled As Boolean = True
    Public DisplayInFL As Boolean = True
    Public PatternTerm As CPatternPlotManager.enuPatternTerm = CPatternPlotManager.enuPatternTerm.enuPatternTermSML

    Public Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return String.Compare(PatternCode, CType(obj, CSubPatternSettings).PatternCode, StringComparison.CurrentCultureIgnoreCase)
    End Function
End Class

''' <summary>The pattern the user picked on the chart: where it ends, its direction and price level.</summary>
<ComVisible(True), Guid(modGUIDs.CActivePatternClassID)> _
Public Class CActivePattern
    Public Pattern As Integer
    Public EndRec As Integer
    Public EndTBO As Integer
    Public Direction As enuPatternDirection
    Public PriceLevel As Single
    Public Selected As Boolean

    Friend Sub SetInformation(ByVal tInfo As CPatternPlotManager.TypeAssistantInfo, ByVal nEndRec As Integer, ByVal nPattern As Integer, ByVal bSelected As Boolean)
        Pattern = nPattern
        EndRec = nEndRec
        EndTBO = tInfo.nEndTBO
        Direction = tInfo.nDirection
        PriceLevel = tInfo.fPrice
        Selected = bSelected
    End Sub
End Class

''' <summary>A start list of a symbol list: id, name and profile, as stored with the list.</summary>
Public Class CStartListInfo
    Public ReadOnly Id As String
    Public ReadOnly Name As String
    Public ReadOnly Profile As String

    Public Sub New(ByVal sListID As String, ByVal sListName As String, ByVal sProfile As String)
        Id = sListID
        Name = sListName
        Profile = sProfile
    End Sub
End Class

''' <summary>One bar of a history info file (version 0): date and prices.</summary>
Public Structure TypeHistInfoBar
    Public dDate As Date
    Public fOpen As Single
    Public fHigh As Single
    Public fLow As Single
    Public fClose As Single
    Public fVolume As Single
    Public fOpenInt As Single

    Public Sub FromBinary(ByVal oBin As BinaryReader)
        dDate = Date.FromOADate(oBin.ReadDouble())
        fOpen = oBin.ReadSingle()
        fHigh = oBin.ReadSingle()
        fLow = oBin.ReadSingle()
        fClose = oBin.ReadSingle()
        fVolume = oBin.ReadSingle()
        fOpenInt = oBin.ReadSingle()
    End Sub

    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        oBin.Write(dDate.ToOADate())
        oBin.Write(fOpen)
        oBin.Write(fHigh)
        oBin.Write(fLow)
        oBin.Write(fClose)
        oBin.Write(fVolume)
        oBin.Write(fOpenInt)
    End Sub

    Public Function Size() As Integer
        Return 8 + 6 * 4
    End Function
End Structure
