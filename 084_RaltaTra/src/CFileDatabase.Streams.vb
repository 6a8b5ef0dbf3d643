' Reads and writes the binary quotes, corrections, splits and history files, merges new records
' into loaded symbol lists, and builds the "|"-separated text lines of the data files. Each Load*
' method reads a fixed header through its FromBinary and refuses versions newer than the one this
' code writes. It then reads the header's count of records and keys them by symbol in a
' SortedList. The matching Save* method truncates the stream and writes the header and the list
' back in key order. The Update* methods change a loaded list in place between a Load and a Save,
' and return whether it changed. History files hold a header followed by fixed-size bars, and
' SaveHistory appends only the bars dated after the file's last one.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports EldeLin

' The stream side of the quotes, corrections and splits files (their headers are in modNSTAQData, their records in
' autoDataTypes and CSymbolSplit), the merges the Update* methods make, and the text records of the data files.
Partial Public Class CFileDatabase

#Region "Quotes stream"
    ''' <summary>Reads a quotes file: its header, then one CSymbolQuote a symbol, keyed by symbol.</summary>
    Public Function LoadQuotes(ByVal oStream As Stream, ByVal sFileName As String, ByVal sCountry As String, ByVal nType As enuSymbolType, _
                               ByRef bTimeStamps As Boolean, ByRef listQuotes As SortedList) As Boolean
        ' The ASCII encoding sets how the header and record FromBinary methods decode any strings.
        ' The reader is never closed here, so the stream stays open for the caller.
        Dim oReader As New BinaryReader(oStream, System.Text.Encoding.ASCII)
        Dim tHead As TypeQuotesHeader

        tHead.FromBinary(oReader)
        ' Older versions pass and are read by the same code. The "Possible corrupted file" text is
        ' what IsDecodingException matches on, so rewording this message changes how the error is
        ' classed.
        If tHead.nVersion > QUOTES_FILE_VERSION Then Throw New ApplicationException(sFileName & ": Invalid file version (" & tHead.nVersion & "). Possible corrupted file.")
        bTimeStamps = tHead.bTimeStamps
        ' The capacity is at least 1, so a zero or negative count still builds a valid list. For
        ' example, Math.Max(-5, 1) gives 1. With a count of 0 the loop runs no times and the list
        ' comes back empty.
        listQuotes = New SortedList(Math.Max(tHead.nNumQuotes, 1))
        For nIndex As Integer = 0 To tHead.nNumQuotes - 1
            Dim oQuote As New CSymbolQuote
            oQuote.FromBinary(oReader, tHead.nPriceType, tHead.bTimeStamps)
            ' Country and type come from the caller, not from the file, so every record takes the
            ' place it was loaded for.
            oQuote.tSymbol.sCountry = sCountry
            oQuote.tSymbol.nType = nType
            ' Indexer assignment, not Add: a symbol that appears twice keeps the later record
            ' instead of throwing.
            listQuotes(oQuote.tSymbol.sSymbol) = oQuote
        Next
        Return True
    End Function

    ''' <summary>Writes a quotes file from its start (a file stream is cut to what is written).</summary>
    Public Sub SaveQuotes(ByVal oStream As Stream, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean, ByVal listQuotes As SortedList)
        Dim oWriter As New BinaryWriter(oStream, System.Text.Encoding.ASCII)
        Dim tHead As TypeQuotesHeader

        ' Truncating first stops a shorter list from leaving old records after the new ones, and
        ' it puts the position at the start. The stream must be seekable and writable.
        oStream.SetLength(0)
        tHead.nVersion = QUOTES_FILE_VERSION
        tHead.nPriceType = nPriceType
        ' The header count is the list's count, and the loop writes every value, so a later
        ' LoadQuotes reads exactly that many records.
        tHead.nNumQuotes = listQuotes.Count
        tHead.bTimeStamps = bTimeStamps
        tHead.ToBinary(oWriter)
        ' SortedList yields values in key order, so the file comes out sorted by symbol.
        For Each oQuote As CSymbolQuote In listQuotes.Values
            oQuote.ToBinary(oWriter, nPriceType, bTimeStamps)
        Next
        ' Flush pushes the buffered bytes to the stream. The writer is left open, so the stream
        ' stays usable.
        oWriter.Flush()
    End Sub

    ''' <summary>Puts the new quotes into the file's list, each replacing the symbol's old one.</summary>
    Public Sub UpdateQuotes(ByVal newQuotes As SortedList, ByVal listQuotes As SortedList, ByVal bTimeStamps As Boolean)
        For Each oQuote As CSymbolQuote In newQuotes.Values
            ' A whole CSymbolQuote replaces the old one for the symbol, and symbols not in
            ' newQuotes keep their entries.
            listQuotes(oQuote.tSymbol.sSymbol) = oQuote
        Next
    End Sub
#End Region

#Region "Corrections stream"
    ''' <summary>
    ''' Reads a corrections file the way LoadQuotes reads quotes: header, version check, then
    ''' nNumCorrections CSymbolCorrection records, keyed by symbol and given the caller's country
    ''' and type.
    ''' </summary>
    Public Function LoadCorrections(ByVal oStream As Stream, ByVal sFileName As String, ByVal sCountry As String, ByVal nType As enuSymbolType, _
                                    ByRef bTimeStamps As Boolean, ByRef listCorrections As SortedList) As Boolean
        Dim oReader As New BinaryReader(oStream, System.Text.Encoding.ASCII)
        Dim tHead As TypeCorrectionsHeader

        tHead.FromBinary(oReader)
        If tHead.nVersion > CORR_FILE_VERSION Then Throw New ApplicationException(sFileName & ": Invalid file version (" & tHead.nVersion & "). Possible corrupted file.")
        bTimeStamps = tHead.bTimeStamps
        listCorrections = New SortedList(Math.Max(tHead.nNumCorrections, 1))
        For nIndex As Integer = 0 To tHead.nNumCorrections - 1
            Dim oCorrection As New CSymbolCorrection
            oCorrection.FromBinary(oReader, tHead.nPriceType, tHead.bTimeStamps)
            oCorrection.tSymbol.sCountry = sCountry
            oCorrection.tSymbol.nType = nType
            listCorrections(oCorrection.tSymbol.sSymbol) = oCorrection
        Next
        Return True
    End Function

    ''' <summary>
    ''' Truncates the stream and writes the header, then every correction in symbol order, as
    ''' SaveQuotes does.
    ''' </summary>
    Public Sub SaveCorrections(ByVal oStream As Stream, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean, ByVal listCorrections As SortedList)
        Dim oWriter As New BinaryWriter(oStream, System.Text.Encoding.ASCII)
        Dim tHead As TypeCorrectionsHeader

        oStream.SetLength(0)
        tHead.nVersion = CORR_FILE_VERSION
        tHead.nPriceType = nPriceType
        tHead.nNumCorrections = listCorrections.Count
        tHead.bTimeStamps = bTimeStamps
        tHead.ToBinary(oWriter)
        For Each oCorrection As CSymbolCorrection In listCorrections.Values
            oCorrection.ToBinary(oWriter, nPriceType, bTimeStamps)
        Next
        oWriter.Flush()
    End Sub

    ''' <summary>
    ''' Merges (or, with bRemove, takes out) the new corrections into the file's list; entries with no posted date get
    ''' dPosted. True when the list changed.
    ''' </summary>
    Public Function UpdateCorrections(ByVal newCorrections As SortedList, ByVal listCorrections As SortedList, ByVal bRemove As Boolean, ByVal dPosted As Date) As Boolean
        Dim bChanged As Boolean
        For Each oNew As CSymbolCorrection In newCorrections.Values
            For nIndex As Integer = 0 To oNew.nNumCorrections - 1
                ' Dates on or before 1/1/1900 count as unset, and an unset Date is 1/1/0001. These
                ' are stamped with dPosted before the merge, which changes the objects in
                ' newCorrections themselves.
                If oNew.atCorrections(nIndex).dDatePosted <= #1/1/1900# Then oNew.atCorrections(nIndex).dDatePosted = dPosted
            Next
            ' The SortedList indexer gives Nothing for an absent symbol, and that picks the branch
            ' below.
            Dim oOld As CSymbolCorrection = CType(listCorrections(oNew.tSymbol.sSymbol), CSymbolCorrection)
            If bRemove Then
                ' In remove mode a symbol that is not in the file is skipped. The key stays in the
                ' list whatever Remove does to its entries.
                If oOld IsNot Nothing AndAlso oOld.Remove(oNew.atCorrections, oNew.nNumCorrections) Then bChanged = True
            ElseIf oOld Is Nothing Then
                ' A new symbol stores the oNew object itself, so newCorrections and the file's
                ' list share it from then on.
                listCorrections(oNew.tSymbol.sSymbol) = oNew
                bChanged = True
            ElseIf oOld.Add(oNew.atCorrections, oNew.nNumCorrections) Then
                bChanged = True
            End If
        Next
        Return bChanged
    End Function
#End Region

#Region "Splits stream"
    ''' <summary>
    ''' Reads a splits file the way LoadQuotes does. Its header has no price type, so
    ''' CSymbolSplit.FromBinary gets only the time-stamp flag.
    ''' </summary>
    Public Function LoadSplits(ByVal oStream As Stream, ByVal sFileName As String, ByVal sCountry As String, ByVal nType As enuSymbolType, _
                               ByRef bTimeStamps As Boolean, ByRef listSplits As SortedList) As Boolean
        Dim oReader As New BinaryReader(oStream, System.Text.Encoding.ASCII)
        Dim tHead As TypeSplitsHeader

        tHead.FromBinary(oReader)
        If tHead.nVersion > SPLITS_FILE_VERSION Then Throw New ApplicationException(sFileName & ": Invalid file version (" & tHead.nVersion & "). Possible corrupted file.")
        bTimeStamps = tHead.bTimeStamps
        listSplits = New SortedList(Math.Max(tHead.nNumSplits, 1))
        For nIndex As Integer = 0 To tHead.nNumSplits - 1
            Dim oSplit As New CSymbolSplit
            oSplit.FromBinary(oReader, tHead.bTimeStamps)
            oSplit.tSymbol.sCountry = sCountry
            oSplit.tSymbol.nType = nType
            listSplits(oSplit.tSymbol.sSymbol) = oSplit
        Next
        Return True
    End Function

    ''' <summary>
    ''' Truncates the stream and writes the header, then every split in symbol order. No price type
    ''' is written.
    ''' </summary>
    Public Sub SaveSplits(ByVal oStream As Stream, ByVal bTimeStamps As Boolean, ByVal listSplits As SortedList)
        Dim oWriter As New BinaryWriter(oStream, System.Text.Encoding.ASCII)
        Dim tHead As TypeSplitsHeader

        oStream.SetLength(0)
        tHead.nVersion = SPLITS_FILE_VERSION
        tHead.nNumSplits = listSplits.Count
        tHead.bTimeStamps = bTimeStamps
        tHead.ToBinary(oWriter)
        For Each oSplit As CSymbolSplit In listSplits.Values
            oSplit.ToBinary(oWriter, bTimeStamps)
        Next
        oWriter.Flush()
    End Sub

    ''' <summary>As UpdateCorrections, for splits.</summary>
    Public Function UpdateSplits(ByVal newSplits As SortedList, ByVal listSplits As SortedList, ByVal bRemove As Boolean, ByVal dPosted As Date) As Boolean
        Dim bChanged As Boolean
        For Each oNew As CSymbolSplit In newSplits.Values
            For nIndex As Integer = 0 To oNew.nNumSplits - 1
                ' Same stamping as in UpdateCorrections: split dates on or before 1/1/1900 take
                ' dPosted before the merge.
                If oNew.atSplits(nIndex).dDatePosted <= #1/1/1900# Then oNew.atSplits(nIndex).dDatePosted = dPosted
            Next
            Dim oOld As CSymbolSplit = CType(listSplits(oNew.tSymbol.sSymbol), CSymbolSplit)
            If bRemove Then
                If oOld IsNot Nothing AndAlso oOld.Remove(oNew.atSplits, oNew.nNumSplits) Then bChanged = True
            ElseIf oOld Is Nothing Then
                listSplits(oNew.tSymbol.sSymbol) = oNew
                bChanged = True
            ElseIf oOld.Add(oNew.atSplits, oNew.nNumSplits) Then
                bChanged = True
            End If
        Next
        Return bChanged
    End Function
#End Region

#Region "Data records"
    ''' <summary>Appends one field of a data record and its "|" separator; dates in the US form, Null as empty.</summary>
    Public Shared Sub SaveFundamentalsInfoField(ByVal oValue As Object, ByRef sData As String)
        ' Nothing and DBNull both give an empty field, and every field, including the last, ends
        ' with "|". For example, 5, Null and 2.5 give "5||2.5|".
        If oValue Is Nothing OrElse IsDBNull(oValue) Then
            sData &= "|"
        ElseIf TypeOf oValue Is Date Then
            ' Only month, day and year go out, so a time part is dropped.
            sData &= ServerDateFormatToUS(CDate(oValue)) & "|"
        Else
            ' Invariant culture keeps "." as the decimal separator whatever the machine's locale,
            ' so 2.5 stays "2.5" and never becomes "2,5".
            sData &= Convert.ToString(oValue, CultureInfo.InvariantCulture) & "|"
        End If
    End Sub

    ''' <summary>A date as the data servers write it: month/day/year.</summary>
    Public Shared Function ServerDateFormatToUS(ByVal dDate As Date) As String
        ' With invariant culture the "/" stays a literal slash. Under a culture's own date
        ' separator it could become "." or "-". Month and day are always two digits and the year
        ' four.
        Return dDate.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Writes a record of a full data set, one a line.</summary>
    Private Shared Sub SaveDataRecord(ByVal oWriter As StreamWriter, ByVal sData As String)
        ' WriteLine ends each record with the writer's NewLine, so records are separated by line
        ' breaks.
        oWriter.WriteLine(sData)
    End Sub

    ''' <summary>Writes a record of changed columns, one a line.</summary>
    Private Shared Sub UpdateDataRecord(ByVal oWriter As StreamWriter, ByVal sData As String)
        oWriter.WriteLine(sData)
    End Sub
    ''' <summary>Writes a fundamentals record, one a line.</summary>
    Public Shared Sub SaveFundamentalsRecord(ByVal oWriter As StreamWriter, ByVal sData As String)
        oWriter.WriteLine(sData)
    End Sub

    ''' <summary>
    ''' Writes the header line of a data file: each column up to the last client field as "name:type", "|" between
    ''' them (types as the update files give them: S string, D date, B boolean, I integer, F single, N double).
    ''' </summary>
    Public Shared Sub SaveHeaderData(ByVal oWriter As StreamWriter, ByVal nLastClientColPos As Integer, ByVal oColumns As DataColumnCollection)
        Dim asFields As New List(Of String)
        ' The bound is clipped to the last column index. With 10 columns and nLastClientColPos 3,
        ' columns 0 to 3 give four fields, and 20 gives all 10. A negative value gives an empty
        ' line.
        For nIndex As Integer = 0 To Math.Min(nLastClientColPos, oColumns.Count - 1)
            Dim oType As Type = oColumns(nIndex).DataType
            ' Any type not matched below, such as String or Guid, is written as S.
            Dim sType As String = "S"
            If oType Is GetType(Date) Then
                sType = "D"
            ElseIf oType Is GetType(Boolean) Then
                sType = "B"
            ElseIf oType Is GetType(Integer) OrElse oType Is GetType(Short) OrElse oType Is GetType(Byte) OrElse oType Is GetType(Long) Then
                sType = "I"
            ElseIf oType Is GetType(Single) Then
                sType = "F"
            ElseIf oType Is GetType(Double) OrElse oType Is GetType(Decimal) Then
                sType = "N"
            End If
            asFields.Add(oColumns(nIndex).ColumnName & ":" & sType)
        Next
        ' Join puts "|" only between fields, unlike SaveFundamentalsInfoField, which ends each
        ' field with one.
        oWriter.WriteLine(String.Join("|", asFields.ToArray()))
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>True when the exception (or one it wraps) comes from reading a file whose bytes do not decode.</summary>
    Private Shared Function IsDecodingException(ByVal e As Exception) As Boolean
        ' Walks the InnerException chain, so a decoding error wrapped by another exception still
        ' counts. The loop ends at Nothing.
        Do While e IsNot Nothing
            If TypeOf e Is EndOfStreamException OrElse TypeOf e Is FormatException OrElse TypeOf e Is OverflowException _
               OrElse TypeOf e Is ArgumentOutOfRangeException OrElse TypeOf e Is InvalidCastException _
               OrElse (TypeOf e Is ApplicationException AndAlso e.Message.Contains("Possible corrupted file")) Then Return True
            e = e.InnerException
        Loop
        Return False
    End Function

    ''' <summary>The date the country's database is complete to.</summary>
    Public Function CountryDate(ByVal sCountry As String, ByVal nType As enuSymbolType) As Date
        Return LastCompleteDate(sCountry, nType)
    End Function

    Public Function IsDatabaseInstalled(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Return IsDatabaseInstalled(sCountry, nSymbolType, False)
    End Function

    ''' <summary>Writes a corporate actions record: the row's fields, leaving out the columns named in sExceptColumns (comma list).</summary>
    Private Shared Sub SaveCorporateActionsRecord(ByVal oWriter As StreamWriter, ByVal oRow As DataRow, ByVal sExceptColumns As String)
        ' If() turns Nothing into "", which splits into one empty name, so no column is skipped
        ' unless one is named "". Names must match exactly: "Id, Date" excludes "Id" and " Date",
        ' but not "Date".
        Dim asExcept() As String = If(sExceptColumns, "").Split(","c)
        Dim sData As String = String.Empty
        For Each oColumn As DataColumn In oRow.Table.Columns
            ' The kept columns are written in table order.
            If Array.IndexOf(asExcept, oColumn.ColumnName) >= 0 Then Continue For
            SaveFundamentalsInfoField(oRow(oColumn), sData)
        Next
        oWriter.WriteLine(sData)
    End Sub
#End Region

#Region "History stream"
    ''' <summary>Reads a history file: its header (TypeHistHeader), then its bars, oldest first.</summary>
    Public Function LoadHistory(ByVal oStream As Stream, ByVal tSymbol As TypeSymbol, ByVal sFileName As String, _
                                ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim oReader As New BinaryReader(oStream, System.Text.Encoding.ASCII)
        Dim tHeader As TypeHistHeader

        ' Reset first, so that when a read fails, the caller gets an empty array and zero bars
        ' unless the loop below had already read some.
        nNumBars = 0
        atBars = New TypeBar() {}
        Try
            ' Reading always starts at byte 0, whatever the stream's position was.
            oStream.Seek(0, SeekOrigin.Begin)
            tHeader.FromBinary(oReader)
            If tHeader.nVersion > HIST_FILE_VERSION Then Throw New ApplicationException(sFileName & ": Invalid file version (" & tHeader.nVersion & "). Possible corrupted file.")
            ' Bars begin at the header's nSize, not where FromBinary stopped, so any header bytes
            ' beyond what it read are skipped.
            oStream.Seek(tHeader.nSize, SeekOrigin.Begin)
            ' Integer division drops a trailing partial bar. For example, a length of 1000, an
            ' nSize of 40 and 32-byte bars give 960 \ 32 = 30 bars.
            LoadHistory(oReader, CInt((oStream.Length - tHeader.nSize) \ TypeBar.Size(tHeader.nPriceType)), tHeader.nPriceType, atBars, nNumBars)
        Catch oException As Exception
            ' Every exception from the reads, the version check included, is passed to
            ' HandleDecodingException with the symbol's country and type and the file name.
            HandleDecodingException("LoadHistory", oException, tSymbol.sCountry, tSymbol.nType, sFileName, enuFileType.enuHistory)
        End Try
        ' A file holding only a header returns False.
        Return nNumBars > 0
    End Function

    ''' <summary>Reads nBars bars of the price type from the reader's position.</summary>
    Private Sub LoadHistory(ByVal oReader As BinaryReader, ByVal nBars As Integer, ByVal nPriceType As enuPriceType, _
                            ByRef atBars() As TypeBar, ByRef nNumBars As Integer)
        ' An upper bound of -1 gives an empty array when nBars is 0 or less.
        ReDim atBars(Math.Max(nBars, 0) - 1)
        ' The ByRef nNumBars is the loop counter. If a read throws, it holds the count of bars
        ' already read, so the outer LoadHistory returns True when that count is above zero.
        For nNumBars = 0 To nBars - 1
            atBars(nNumBars).FromBinary(oReader, nPriceType)
        Next
        ' Max keeps a negative nBars from being reported as a count.
        nNumBars = Math.Max(nBars, 0)
    End Sub

    ''' <summary>
    ''' Writes the bars into an open history file: a new file gets its header and all bars, a file that has bars gets
    ''' the bars dated after its last one. tHistoryInfo gets the file's first and last dates, last bar and count.
    ''' </summary>
    Private Sub SaveHistory(ByVal oFile As FileStream, ByVal tSymbol As TypeSymbol, ByVal sHistFile As String, _
                            ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByRef tHistoryInfo As TypeHistoryInfo)
        Dim tHeader As TypeHistHeader
        Dim oWriter As New BinaryWriter(oFile, System.Text.Encoding.ASCII)
        Dim nFirst As Integer = 0
        Dim nFileBars As Integer = 0
        Dim tPrevBar As TypeBar
        Dim bHasPrev As Boolean

        tHistoryInfo.tSymbol = tSymbol
        ' atBars(0) is read unconditionally, so at least one bar must be passed. The start date
        ' becomes the file's first bar when the file already has bars.
        tHistoryInfo.dStartDate = atBars(0).dDate
        If oFile.CanRead AndAlso oFile.Length > 0 Then
            Dim oReader As New BinaryReader(oFile, System.Text.Encoding.ASCII)
            oFile.Seek(0, SeekOrigin.Begin)
            tHeader.FromBinary(oReader)
            If tHeader.nVersion > HIST_FILE_VERSION Then Throw New ApplicationException(sHistFile & ": Invalid file version (" & tHeader.nVersion & "). Possible corrupted file.")
            ' Bars are counted from the file size as in LoadHistory, so a trailing partial bar is
            ' not counted.
            nFileBars = CInt((oFile.Length - tHeader.nSize) \ TypeBar.Size(tHeader.nPriceType))
            If nFileBars > 0 Then
                Dim tFirst As TypeBar
                oFile.Seek(tHeader.nSize, SeekOrigin.Begin)
                tFirst.FromBinary(oReader, tHeader.nPriceType)
                tHistoryInfo.dStartDate = tFirst.dDate
                ' Seeks to the last whole bar at nSize + (n - 1) * bar size. CLng keeps that
                ' product in Long arithmetic.
                oFile.Seek(tHeader.nSize + CLng(nFileBars - 1) * TypeBar.Size(tHeader.nPriceType), SeekOrigin.Begin)
                tPrevBar.FromBinary(oReader, tHeader.nPriceType)
                bHasPrev = True
                ' Skips new bars dated on or before the file's last bar, which relies on atBars
                ' being in date order. For example, if two bars fall on or before that date and
                ' three after it, nFirst is 2 and three bars are appended.
                Do While nFirst < nNumBars AndAlso atBars(nFirst).dDate <= tPrevBar.dDate
                    nFirst += 1
                Loop
            End If
            oFile.Seek(tHeader.nSize + CLng(nFileBars) * TypeBar.Size(tHeader.nPriceType), SeekOrigin.Begin)
            ' Cutting the file at the end of the last whole bar drops any partial bar, so the
            ' appended bars stay aligned.
            oFile.SetLength(oFile.Position)
        Else
            tHeader.nVersion = HIST_FILE_VERSION
            ' A new file's price type comes from the symbol type. An existing file keeps the one
            ' in its header, and the bars below are written in that format.
            tHeader.nPriceType = SymbolTypeToPriceType(tSymbol.nType)
            tHeader.tSymbol = tSymbol
            ' The header is written at the current position, which is the start for an empty file.
            tHeader.ToBinary(oWriter)
        End If

        For nIndex As Integer = nFirst To nNumBars - 1
            atBars(nIndex).ToBinary(oWriter, tHeader.nPriceType)
        Next
        oWriter.Flush()

        ' The count is the existing bars plus the appended ones. For example, 30 in the file, 5
        ' given and nFirst 2 give 33.
        tHistoryInfo.nNumBars = nFileBars + nNumBars - nFirst
        If nNumBars > nFirst Then
            tHistoryInfo.dEndDate = atBars(nNumBars - 1).dDate
            tHistoryInfo.tLastBar = atBars(nNumBars - 1).tQuote
            ' With two or more bars appended, the previous close comes from the second-to-last
            ' given bar. With one, it comes from the file's last bar, and it is left unset when
            ' the file was new.
            If nNumBars - nFirst > 1 Then
                tHistoryInfo.fPrevClose = atBars(nNumBars - 2).tQuote.fClose
            ElseIf bHasPrev Then
                tHistoryInfo.fPrevClose = tPrevBar.tQuote.fClose
            End If
        ElseIf bHasPrev Then
            tHistoryInfo.dEndDate = tPrevBar.dDate
            tHistoryInfo.tLastBar = tPrevBar.tQuote
        End If
    End Sub
#End Region

End Class
