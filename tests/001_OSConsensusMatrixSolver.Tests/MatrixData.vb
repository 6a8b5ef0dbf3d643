' Builds a throwaway strategy database for each test. The constructor reserves a uniquely named
' empty file in the temp folder. Connect opens a Jet OLEDB connection on that file. AddSamples
' fills a Consensus block's long or short sample table, and NewMatrix returns a CMatrix pointed at
' the same file. Dispose deletes the file, so every connection must be closed before the Using
' block ends.
Imports OSUtility

''' <summary>
''' A strategy database file with a Consensus block's collected samples, laid out as 098's
''' CBlockConsensus collects them (_Data-L/-S: Rec, Symbol, Date, TargetDate, Target, Input1..N,
''' Condition1..N, Use).
''' </summary>
Friend Class MatrixData
    Implements IDisposable

    Public Const BLOCK_ID As String = "Consensus"
    Public ReadOnly Path As String

    Public Sub New()
        ' Guid format "N" gives 32 hex digits with no hyphens, so each instance gets its own file
        ' and tests never share a database.
        Path = IO.Path.Combine(IO.Path.GetTempPath(), "cm" & Guid.NewGuid().ToString("N") & ".ots")
        ' The file is created with zero length, so the path exists before the first Connect and
        ' Dispose always has a file to delete.
        IO.File.WriteAllBytes(Path, New Byte() {})
    End Sub

    ''' <summary>
    ''' Each call opens a new connection that the caller owns and must Close.
    ''' </summary>
    Public Function Connect() As CADOConnection
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & Path)
        oConn.Open()
        Return oConn
    End Function

    ''' <summary>Adds samples: one row per target with its inputs; every condition holds.</summary>
    Public Sub AddSamples(ByVal bLong As Boolean, ByVal sSymbol As String, ByVal afTarget() As Single, ByVal aafInputs()() As Single)
        ' The name is "Consensus_Data-L" for the long side and "Consensus_Data-S" for the short
        ' side; IIf returns Object, so CStr turns it back into a String.
        Dim sTable As String = BLOCK_ID & CStr(IIf(bLong, "_Data-L", "_Data-S"))
        ' The input count comes from the first row, so every row must have the same length, and an
        ' empty aafInputs throws here.
        Dim nInputs As Integer = aafInputs(0).Length
        Dim oConn As CADOConnection = Connect()
        Dim sSQL As String
        Dim n, nRec As Integer

        ' The table is created only by the first call for a side and its columns are fixed then,
        ' so later calls must pass the same number of inputs.
        If Not oConn.TableExists(sTable) Then
            sSQL = "CREATE TABLE [" & sTable & "] ([Rec] INT NOT NULL, [Symbol] TEXT(255) NOT NULL, [Date] DATE NOT NULL, [TargetDate] DATE NOT NULL, [Target] FLOAT NOT NULL, "
            For n = 1 To nInputs
                sSQL &= "[Input" & n & "] FLOAT NOT NULL, "
            Next
            For n = 1 To nInputs
                sSQL &= "[Condition" & n & "] BIT NOT NULL, "
            Next
            oConn.ExecuteNonQuery(sSQL & "[Use] BIT NOT NULL, Primary Key ([Rec]))")
        End If
        Dim sSelect As String = "SELECT * FROM [" & sTable & "]"
        Dim dtData As DataTable = oConn.GetDataTable(sSelect, sTable)
        ' Rec carries on from the existing row count: two calls of 100 rows give Rec 1 to 100,
        ' then 101 to 200.
        nRec = dtData.Rows.Count
        For n = 0 To afTarget.Length - 1
            Dim oRow As DataRow = dtData.NewRow()
            oRow("Rec") = nRec + n + 1
            oRow("Symbol") = sSymbol
            oRow("Date") = #1/1/2020#.AddDays(n)
            ' TargetDate is always five days after the row's Date, and Date moves on one day per
            ' row.
            oRow("TargetDate") = #1/1/2020#.AddDays(n + 5)
            oRow("Target") = afTarget(n)
            For nInput As Integer = 0 To nInputs - 1
                oRow("Input" & (nInput + 1)) = aafInputs(n)(nInput)
                oRow("Condition" & (nInput + 1)) = True
            Next
            oRow("Use") = False
            dtData.Rows.Add(oRow)
        Next
        ' Update writes the new rows back through the same SELECT they were read with.
        oConn.Update(dtData, sSelect)
        oConn.Close()
    End Sub

    ''' <summary>A matrix with the block's settings (098 LoadINISettings defaults) at this file.</summary>
    Public Function NewMatrix(ByVal nInputs As Short) As CMatrix
        Dim oMatrix As New CMatrix()
        oMatrix.Path = Path
        oMatrix.Inputs = nInputs
        oMatrix.NumBins = 10
        oMatrix.Global = True
        Return oMatrix
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(Path)
    End Sub

End Class
