Option Explicit On
Imports System.Drawing
Imports EldeLin
Imports OSIndicators
Imports System.IO
Imports System.Math
Imports System.Diagnostics


''' <summary>
''' Namespace holding type definitions for TLBSystems
''' </summary>
#Region "Charts"

''' <summary>
''' Class for holding data for multiple sets of similar lines.
''' Lines are defined by an array of points and are assumed to represent a range of
''' records between nStartRec and nStopRec.  Only the Y values are limited to pafRange.
''' They can be one- or two-dimensional and are assumed to have same number of lines as pafRange and to have the same
''' style.  For all lines the style is the same.
''' </summary>
''' 
Public Class CMultiLines

    'Fields
    Const nALLOCATIONSIZE As Integer = 16 'Allocation size expansions

    ''' <summary>
    ''' Lines are held in parallel arrays indexed by line number. Only the first mnNumLines
    ''' entries are in use; the rest exist because capacity grows in blocks of nALLOCATIONSIZE.
    ''' Strings use a second set of parallel arrays, counted by mnNumStrings.
    ''' </summary>
    Private manX()() As Integer             'RecNum offset array contains array of record offsets to X for each line
    Private mafY()() As Single              'Value array contains array of Y values to be plotted for each line
    Private manBox() As Integer             'Which box of the two is the line associated with
    Private manNumPoints() As Integer       'Number of records for the line
    Private manStyleIndex() As Short        'style index

    Private mnNumLines As Integer 'Number of lines stored

    'String variables
    Private manXStr() As Integer        'RecNum offset array contains array of record offsets to X for each string
    Private mafYStr() As Single         'Value array contains array of Y values for each String
    Private masStr() As String          'Text Strings
    Private manFontIndex() As Integer   'font size
    Private mnNumStrings As Integer     'Num values stored

    'Methods
    Public Function Dispose() As CMultiLines
        manX = Nothing
        mafY = Nothing
        manBox = Nothing
        manNumPoints = Nothing
        manStyleIndex = Nothing
        ' Returns Nothing so a caller can clear its own reference in the same statement.
        Return Nothing
    End Function
    Public ReadOnly Property NumLines() As Integer
        Get
            Return mnNumLines
        End Get
    End Property
    Public ReadOnly Property NumStrings() As Integer
        Get
            Return mnNumStrings
        End Get
    End Property


#Region "Populating Multi Line with Data"
    ''' <summary>
    ''' Adds a new line based on 2 points points to the object (called by SetMTLineData, needed to load data
    ''' from system).  Not loads values by NSDP record into arrays for one Enhanced Line.
    ''' </summary>
    ''' <param name="nX1">Array containing record numbers for X values.</param>
    ''' <param name="fY1">Array containing the Y values for line.</param>
    ''' <param name="nBox">Box number to which line is associated.</param>
    ''' <param name="oDP">Data Provider containing data</param>
    ''' <returns>The line number.</returns>
    Public Function AddNewLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, _
                               ByVal nStyleIndex As Integer, _
                               ByVal nBox As EldeLin.enuBoxStyle, ByVal oDP As CNSDPBase) As Integer
        'replaces SetMTLinedata Function

        'test range
        If Min(nX1, nX2) >= 0 And Max(nX1, nX2) < oDP.NumRec Then
            'within range
        Else
            ' Both X values must be record numbers from 0 to oDP.NumRec - 1. Otherwise nothing
            ' is stored and -1 is returned.
            Debug.Assert(False, "Line Index is out of range")
            Return -1
        End If

        'New line
        Dim nsize As Integer, anNewX() As Integer, afNewY() As Single
        If mnNumLines = 0 Then
            nsize = nALLOCATIONSIZE

            'Allocate memory for the values
            ReDim manX(nsize - 1)                   'Stores X Array (2)
            ReDim mafY(nsize - 1)                   'Values of Y Array (2)
            ReDim manBox(nsize - 1)
            ReDim manNumPoints(nsize - 1)
            ReDim manStyleIndex(nsize - 1)
        Else
            'check existing size before reallocating
            nsize = manNumPoints.Length
            ' Capacity is read from manNumPoints, so the five line arrays must always keep the
            ' same length. Example: adding the 17th line grows all five from 16 to 32 entries.
            If mnNumLines + 1 > nsize Then
                nsize = nsize + nALLOCATIONSIZE

                'Allocate memory for the values
                ReDim Preserve manX(nsize - 1)
                ReDim Preserve mafY(nsize - 1)
                ReDim Preserve manBox(nsize - 1)
                ReDim Preserve manNumPoints(nsize - 1)
                ReDim Preserve manStyleIndex(nsize - 1)
            End If
        End If

        'store data
        ReDim anNewX(1)                       'Stores X Array (2)
        ' Each two-point line gets new arrays of length 2, so later appends to this line never
        ' affect another line.
        manX(mnNumLines) = anNewX
        ReDim afNewY(1)                       'Values of Y Array (2)
        mafY(mnNumLines) = afNewY
        manX(mnNumLines)(0) = nX1
        mafY(mnNumLines)(0) = fY1
        manX(mnNumLines)(1) = nX2
        mafY(mnNumLines)(1) = fY2
        manNumPoints(mnNumLines) = 2
        manBox(mnNumLines) = CInt(nBox)
        ' CShort throws OverflowException for a style index outside the Short range, and in
        ' that case the line count is not advanced.
        manStyleIndex(mnNumLines) = CShort(nStyleIndex)
        mnNumLines = mnNumLines + 1

        'return
        Return mnNumLines - 1
    End Function

    Public Function AddNewLine(ByVal anX() As Integer, ByVal afY() As Single, ByVal nNumPoints As Integer, _
    ByVal nStyleIndex As Integer, _
    ByVal nBox As EldeLin.enuBoxStyle) As Integer
        'replaces SetMTLinedata Function

        'Declare Vars
        Dim nsize As Integer

        'If any are Nothing or ean
        If nNumPoints = 0 Then Return -1
        ' An empty line, a Nothing array, or a point count that differs from either array's
        ' length returns -1 and stores nothing.
        If (anX Is Nothing) Or (afY Is Nothing) Then Return -1

        'log both arrays to be same size
        If (Not (UBound(anX) = nNumPoints - 1)) Or (Not (UBound(afY) = nNumPoints - 1)) Then Return -1

        'New line
        If mnNumLines = 0 Then
            nsize = nALLOCATIONSIZE

            'Allocate memory for the values
            ReDim manX(nsize - 1)                   'Stores X Array (2)
            ReDim mafY(nsize - 1)                   'Values of Y Array (2)
            ReDim manBox(nsize - 1)
            ReDim manNumPoints(nsize - 1)
            ReDim manStyleIndex(nsize - 1)
        Else
            'check existing size before reallocating
            nsize = manNumPoints.Length
            If mnNumLines + 1 > nsize Then
                nsize = nsize + nALLOCATIONSIZE

                'Allocate memory for the values
                ReDim Preserve manX(nsize - 1)
                ReDim Preserve mafY(nsize - 1)
                ReDim Preserve manBox(nsize - 1)
                ReDim Preserve manNumPoints(nsize - 1)
                ReDim Preserve manStyleIndex(nsize - 1)
            End If
        End If

        'store data
        manX(mnNumLines) = CType(anX.Clone, Integer())
        mafY(mnNumLines) = CType(afY.Clone, Single())
        manNumPoints(mnNumLines) = nNumPoints
        manBox(mnNumLines) = CInt(nBox)
        manStyleIndex(mnNumLines) = CShort(nStyleIndex)
        mnNumLines = mnNumLines + 1

        'return
        Return mnNumLines - 1
    End Function
    ''' <summary>
    ''' Appends a line based on a point to the object (called by SetMTLinedataPP, needed to
    ''' load data from system).  Not loads values by NSDP record into arrays for one Enhanced Line.
    ''' </summary>
    ''' <param name="nHandle">Line number.</param>
    ''' <param name="nX">Array containing X values.</param>
    ''' <param name="afY">Array containing the Y values for line.</param>
    ''' <returns>The line number.</returns>
    Public Function AppendToLine(ByVal nHandle As Integer, ByVal nX As Integer, ByVal afY As Single) As Integer
        'replaces SetMTLinedata Function

        'populating one line at a time

        'If any are Nothing or ean
        If (nHandle < 0) Or (nHandle >= mnNumLines) Then Return -1

        'append data
        ReDim Preserve manX(nHandle)(manNumPoints(nHandle))
        ReDim Preserve mafY(nHandle)(manNumPoints(nHandle))
        ' The new point goes at index manNumPoints, after both arrays have been grown by one
        ' above.
        manX(nHandle)(manNumPoints(nHandle)) = nX
        mafY(nHandle)(manNumPoints(nHandle)) = afY
        manNumPoints(nHandle) += 1

        'return
        Return nHandle
    End Function

    ''' <summary>
    ''' Appends a line based on a point to the object (called by SetMTLinedataPP, needed to
    ''' load data from system).  Not loads values by NSDP record into arrays for one Enhanced Line.
    ''' </summary>
    ''' <param name="nHandle">Line number.</param>
    ''' <param name="anX">Array containing X values.</param>
    ''' <param name="afY">Array containing the Y values for line.</param>
    ''' <returns>The line number.</returns>
    ''' 
    Public Function AppendToLine(ByVal nHandle As Integer, ByVal anX() As Integer, ByVal afY() As Single) As Integer
        'replaces SetMTLinedata Function

        'populating one line at a time
        'Declare Vars
        Dim n As Integer
        'If any are Nothing or ean
        If (nHandle < 0) Or (nHandle >= mnNumLines) Then Return -1

        'If any are Nothing or zero length
        If (anX Is Nothing) Or (afY Is Nothing) Then Return -1

        'log both arrays to be same size
        If (Not (UBound(anX) = UBound(afY))) Then Return -1

        'append data
        ReDim Preserve manX(nHandle)(manNumPoints(nHandle) + UBound(anX))
        ' Empty arrays leave the line unchanged. Example: appending three points to a
        ' two-point line sets the upper bound to 2 + 2 = 4, giving five points.
        ReDim Preserve mafY(nHandle)(manNumPoints(nHandle) + UBound(afY))
        For n = 0 To UBound(anX)
            manX(nHandle)(manNumPoints(nHandle) + n) = anX(n)
            mafY(nHandle)(manNumPoints(nHandle) + n) = afY(n)
        Next n
        manNumPoints(nHandle) += UBound(anX) + 1

        'return
        Return nHandle
    End Function

#End Region


#Region "Get Information from an Object"
    ''' <summary>
    ''' Returns the arrays and pen color for a particular Multi Line (Enhanced Line).
    ''' </summary>
    ''' <param name="nHandle">Handle to function for line to retrieve.</param>
    ''' <param name="anX">Returned array containing X values.</param>
    ''' <param name="afY">Returned array containing the Y values for line.</param>
    ''' <param name="nStyleIndex">Returned structure containing the style options (color, thickness, style).</param>
    ''' <returns>The function handle.</returns>
    Public Function GetLine(ByVal nHandle As Integer, ByRef anX() As Integer, ByRef afY() As Single, _
        ByRef nNumPoints As Integer, ByRef nStyleIndex As Integer, _
        ByRef nBox As enuBoxStyle) As Integer
        'replaces Function GetLinedata


        'If any are Nothing or ean
        If (nHandle < 0) Or (mnNumLines <= 0) Or (mnNumLines <= nHandle) Then Return -1

        'retrieve data
        anX = CType(manX(nHandle).Clone, Integer())
        ' Copies are returned, so callers may change them freely. A handle at or past NumLines
        ' returns -1 and leaves the ByRef arguments as they were.
        afY = CType(mafY(nHandle).Clone, Single())
        nNumPoints = manNumPoints(nHandle)
        nStyleIndex = manStyleIndex(nHandle)
        nBox = CType(manBox(nHandle), enuBoxStyle)

        'return
        Return nHandle
    End Function
    Public Function AddString(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nFontIndex As Integer, _
                              ByVal sString As String) As Integer
        'replaces SetMTStrdata

        'resize
        Dim nsize As Integer
        If mnNumStrings = 0 Then
            nsize = nALLOCATIONSIZE

            'Allocate memory for the values
            ReDim manXStr(nsize - 1)                   'Stores X Array (2)
            ReDim mafYStr(nsize - 1)                   'Values of Y Array (2)
            ReDim masStr(nsize - 1)
            ReDim manFontIndex(nsize - 1)
        Else
            'check existing size before reallocating
            nsize = masStr.Length
            ' Capacity is read from masStr. The four string arrays grow together in blocks of
            ' 16.
            If mnNumStrings + 1 > nsize Then
                nsize = nsize + nALLOCATIONSIZE

                'Allocate memory for the values
                ReDim Preserve manXStr(nsize - 1)
                ReDim Preserve mafYStr(nsize - 1)
                ReDim Preserve masStr(nsize - 1)
                ReDim Preserve manFontIndex(nsize - 1)
            End If
        End If

        'Store
        manXStr(mnNumStrings) = nX1
        mafYStr(mnNumStrings) = fY1
        masStr(mnNumStrings) = sString
        ' The font index is kept as Integer, but both export methods save it with CShort,
        ' which throws OverflowException for values outside the Short range.
        manFontIndex(mnNumStrings) = nFontIndex
        mnNumStrings = mnNumStrings + 1

        'return
        Return mnNumStrings - 1
    End Function
    Public Function GetString(ByVal nHandle As Integer, ByRef anX As Integer, ByRef afY As Single, _
                              ByRef nFontIndex As Integer, ByRef sString As String) As Integer
        'replaces GetMTStrdata

        'If any are Nothing or ean
        If (mnNumStrings <= 0) Or (mnNumStrings <= nHandle) Then Return -1

        'retrieve data
        anX = manXStr(nHandle)
        afY = mafYStr(nHandle)
        nFontIndex = manFontIndex(nHandle)
        sString = masStr(nHandle)

        'return
        Return nHandle
    End Function
#End Region


#Region "Populating Multi Line with Existing Lines"
    Public Sub LoadAllLines(ByVal anX()() As Integer, ByVal afY()() As Single, _
                            ByVal anBox() As Integer, ByVal anNumPoints() As Integer, _
                            ByVal anStyleIndex() As Short, ByVal nNumLines As Integer)

        ' Array sizes come from anX, while nNumLines sets how many entries are in use, so anX
        ' may carry spare capacity. Every element of anX and afY up to that bound must be an
        ' array, because Clone is called on each. String data is not changed.
        Dim nsize As Integer = UBound(anX)
        Dim n As Integer
        ReDim manX(nsize)
        ReDim mafY(nsize)
        For n = 0 To nsize
            manX(n) = CType(anX(n).Clone, Integer())
            mafY(n) = CType(afY(n).Clone, Single())
        Next n
        manBox = CType(anBox.Clone, Integer())
        manNumPoints = CType(anNumPoints.Clone, Integer())
        manStyleIndex = CType(anStyleIndex.Clone, Short())
        mnNumLines = nNumLines

    End Sub

#End Region

#Region "Import and Export"
    ''' <summary>
    ''' Appends to whatever oDYObj already holds and returns that same array. Layout: the line
    ''' count as Short. Then for each line: its dates, its Y values as Single, and its style
    ''' index as Short. Then the string count as Short, and four slots per string: date, Y, font
    ''' index as Short, text. Example: one two-point line and one string on an empty array give
    ''' 1 + 5 + 1 + 4 = 11 slots.
    ''' </summary>
    Public Function ExportDYObj(ByRef oDYObj() As Object, ByVal oDP As CNSDPBase) As Object()
        'Saved according to type of data stored

        'find size and ReDim
        Dim nStartSize As Integer
        Dim nNumP As Integer, nn As Integer, nLineSize As Integer
        If oDYObj Is Nothing Then
            nStartSize = 0
        Else
            nStartSize = oDYObj.Length
        End If

        'Size set for number of lines(1) + Line data
        ReDim Preserve oDYObj(nStartSize)
        oDYObj(nStartSize) = CShort(mnNumLines)
        nStartSize += 1

        'do for each line
        For n As Integer = 0 To mnNumLines - 1
            ' The point count comes from the stored array length. For lines added through
            ' AddNewLine, AppendToLine and the import methods, this equals manNumPoints.
            nNumP = manX(n).Length
            nLineSize = 2 * nNumP + 1

            'Size set for line data: X (date) + Y + style index
            ReDim Preserve oDYObj(nStartSize + nLineSize - 1)

            'Do for X and Y
            For nn = 0 To UBound(manX(n))
                ' X is saved as the bar date rather than the record number. On import the date
                ' is turned back into a record through FindRecordByDate.
                oDYObj(nStartSize + nn) = oDP.Date(manX(n)(nn))
                oDYObj(nStartSize + nn + nNumP) = mafY(n)(nn)
            Next nn
            'Style Index
            oDYObj(nStartSize + nLineSize - 1) = manStyleIndex(n)

            'increment start
            nStartSize = nStartSize + nLineSize
        Next n

        'Resize for String Data
        ReDim Preserve oDYObj(nStartSize + 4 * mnNumStrings)
        oDYObj(nStartSize) = CShort(mnNumStrings)
        nStartSize += 1

        'Do for Strings
        For nn = 0 To mnNumStrings - 1
            oDYObj(nStartSize) = oDP.Date(manXStr(nn))
            oDYObj(nStartSize + 1) = mafYStr(nn)
            oDYObj(nStartSize + 2) = CShort(manFontIndex(nn))
            oDYObj(nStartSize + 3) = masStr(nn)
            'increment start
            nStartSize = nStartSize + 4
        Next nn
        Return oDYObj
    End Function

    ''' <summary>
    ''' Reads the layout written by ExportDYObj, starting at index nStart, and replaces all
    ''' lines and strings held.
    ''' </summary>
    Public Function ImportDYObj(ByVal oDYObj() As Object, ByVal nStart As Integer, _
                                ByVal oDP As CNSDPBase) As Integer
        'Import according to type of data stored
        'Returns location of last value + 1
        'Returns < 0 if error

        'Declare Variables
        Dim bError As Boolean

        Dim nNumLines As Integer
        Dim nNumStrings As Integer

        Dim nNumP As Integer, nl As Integer
        Dim n As Integer, nSt As Integer

        nSt = nStart
        'saved: num lines(short), x or y for each line(date or single), style index(short), 
        'num chars in string(short), string, plus color and font ref
        If oDYObj Is Nothing OrElse oDYObj.Length < 1 Then
            bError = True
        Else

            'read information into separate arrays
            nNumLines = CInt(oDYObj(nSt))
            n = nNumLines - 1
            nSt += 1

            'Initialize arrays
            ReDim manX(n), mafY(n), manNumPoints(n), manStyleIndex(n), manBox(n)

            'Do for each line
            For nn As Integer = 0 To n
                'Read data for one line
                'X (date) + Y + style index
                nNumP = 0
                ' The saved layout holds no point count per line, so it is found by counting
                ' consecutive DateTime entries. The run ends at the first Y value, which is a
                ' Single. Example: a two-point line takes five slots: Date, Date, Y, Y, style
                ' index.
                Do Until (nSt + nNumP) >= oDYObj.Length OrElse oDYObj(nSt + nNumP).GetType IsNot GetType(DateTime)
                    nNumP += 1
                Loop
                nl = nNumP - 1

                ' Besides the dates, Y values and style index, one more slot after the line
                ' must exist, because a string count always follows the last line. For nSt = 1
                ' and two points, the array needs more than 6 slots.
                If nNumP = 0 OrElse oDYObj.Length <= nSt + 2 * nNumP + 1 Then
                    bError = True
                Else
                    'check that correct type of object there
                    For nt As Integer = 0 To nl
                        ' Types are compared exactly, so a Y value boxed as Double or a style
                        ' index boxed as Integer fails the import, even though either would
                        ' convert.
                        If Not oDYObj(nSt + nt + nNumP).GetType Is GetType(Single) Then bError = True
                    Next nt
                    If Not oDYObj(nSt).GetType Is GetType(DateTime) Then bError = True
                    If Not oDYObj(nSt + 2 * nNumP).GetType Is GetType(Short) Then bError = True
                End If

                If Not bError Then

                    'store data
                    'resize
                    ReDim Preserve manX(nn)(nl)
                    ReDim Preserve mafY(nn)(nl)

                    'Do for X and Y
                    For nt As Integer = 0 To nl
                        ' A result of -1 fails the whole import. The rest of this line is
                        ' still read, and the next pass of the outer loop exits.
                        manX(nn)(nt) = oDP.FindRecordByDate(CDate(oDYObj(nSt + nt)))
                        mafY(nn)(nt) = CSng(oDYObj(nSt + (nt) + nNumP))
                        If manX(nn)(nt) = -1 Then
                            bError = True
                        End If
                    Next nt
                    manNumPoints(nn) = nNumP
                    manStyleIndex(nn) = CShort(oDYObj(nSt + 2 * nNumP))
                    'increment start 
                    nSt = nSt + 2 * nNumP + 1
                Else
                    Exit For
                End If
            Next nn


            'read Strings
            If Not bError AndAlso oDYObj.Length > nSt Then
                nNumStrings = CInt(oDYObj(nSt))
                n = nNumStrings - 1
                nSt += 1

                'Initialize Arrays
                ReDim manXStr(n), mafYStr(n), manFontIndex(n), masStr(n)
                For nn As Integer = 0 To n
                    If oDYObj.Length < nSt + 4 Then
                        bError = True
                    Else
                        If Not oDYObj(nSt).GetType Is GetType(DateTime) Then bError = True
                        If Not oDYObj(nSt + 1).GetType Is GetType(Single) Then bError = True
                        If Not oDYObj(nSt + 2).GetType Is GetType(Short) Then bError = True
                        If Not oDYObj(nSt + 3).GetType Is GetType(String) Then bError = True
                    End If

                    If Not bError Then
                        'Store data
                        manXStr(nn) = oDP.FindRecordByDate(CDate(oDYObj(nSt)))
                        mafYStr(nn) = CSng(oDYObj(nSt + 1))
                        manFontIndex(nn) = CShort(oDYObj(nSt + 2))
                        masStr(nn) = CStr(oDYObj(nSt + 3))
                        If manXStr(nn) = -1 Then
                            bError = True
                            Exit For
                        End If
                        'increment start
                        nSt = nSt + 4
                    Else
                        Exit For
                    End If
                Next nn
            Else
                bError = True
            End If
        End If
        ' Any failure discards everything held, including data stored before the call, and
        ' returns -1. On success the result is the index just past the last slot read, so the
        ' caller can go on reading other objects from the same array.
        If bError Then
            mnNumLines = 0
            manX = Nothing
            mafY = Nothing
            manBox = Nothing
            manNumPoints = Nothing
            manStyleIndex = Nothing
            mnNumStrings = 0
            manXStr = Nothing
            mafYStr = Nothing
            manFontIndex = Nothing
            masStr = Nothing

            Return -1
        Else
            mnNumLines = nNumLines
            mnNumStrings = nNumStrings
            Return nSt
        End If
    End Function

    ''' <summary>
    ''' Binary layout: the negated line count as Int16. Then for each line: an Int16 point
    ''' count, the dates as OLE Automation Doubles, the Y values as Singles, and an Int16 style
    ''' index. Then an Int16 string count, and for each string: a Double date, a Single Y, an
    ''' Int16 font index, an Int16 length, and the text as written by BinaryWriter.Write(String)
    ''' with its own length prefix. Example: a two-point line takes 2 + 16 + 8 + 2 = 28 bytes.
    ''' </summary>
    Public Function EncodeDY(ByRef oDYObj() As Byte, ByVal oDP As CNSDPBase) As Byte()
        'Saved according to type of data stored
        'version is not clear from stream

        Dim ms As New MemoryStream(1024), writer As New BinaryWriter(ms)
        Dim n As Integer 'count
        Dim nNumP As Integer 'num points
        Dim nSize As Integer 'number of apparent values exported (for checking purposes)
        Dim nC As Integer 'current line size

        nSize = 0
        Try
            'Size set for number of lines(1) + Line data
            writer.Write(CShort(0 - mnNumLines))
            nSize += 1

            'do for each line
            For n = 0 To mnNumLines - 1
                nNumP = manX(n).Length
                nC = 2 * nNumP + 1

                'Size set for line data: X (date) + Y + style index
                writer.Write(CShort(manNumPoints(n)))

                'Do for X and Y
                For m As Integer = 0 To UBound(manX(n))
                    writer.Write(oDP.Date(manX(n)(m)).ToOADate)
                Next m
                For m As Integer = 0 To UBound(manX(n))
                    writer.Write(CSng(mafY(n)(m)))
                Next m
                'Style Index
                writer.Write(manStyleIndex(n))

                'increment start
                nSize = nSize + nC
            Next n

            writer.Write(CShort(mnNumStrings))
            nSize += 1

            'Do for Strings
            For m As Integer = 0 To mnNumStrings - 1
                writer.Write(oDP.Date(manXStr(m)).ToOADate)
                writer.Write(CSng(mafYStr(m)))
                writer.Write(CShort(manFontIndex(m)))
                writer.Write(CShort(masStr(m).Length))
                writer.Write(masStr(m))
                'increment start
                nSize += 4
            Next m
            oDYObj = ms.ToArray()
            Return oDYObj
        Catch ex As Exception
            Throw ex
        Finally
            writer.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reading always starts at byte 0 of oDYObj. nStart only offsets the returned value, which
    ''' counts slots as in the object-array layout, not bytes. Example: nStart 0 with one
    ''' two-point line and no strings returns 1 + 5 + 1 = 7.
    ''' </summary>
    Public Function DecodeDYObj(ByVal oDYObj() As Byte, ByVal nStart As Integer, _
                                ByVal oDP As CNSDPBase) As Integer

        'oDYObj is parent Dy object
        'nStart is starting point for this analysis
        'nSt is the next value - return value

        Dim bError As Boolean
        Dim nNumLines As Integer
        Dim nNumStrings As Integer
        Dim nNumP As Integer, nl As Integer

        Dim n As Integer
        Dim nSt As Integer = nStart

        Dim ms As New MemoryStream(If(oDYObj, New Byte() {})), reader As New BinaryReader(ms)

        Try
            'Size set for number of lines(1) + Line data
            If oDYObj Is Nothing OrElse oDYObj.Length < 1 Then
                bError = True
            Else
                nNumLines = CShort(0 - reader.ReadInt16)
                ' This early return leaves the existing contents untouched. The later failures
                ' clear everything.
                If nNumLines < 0 Then Return -1
                n = nNumLines - 1
                nSt += 1

                'Initialize arrays
                ReDim manX(n), mafY(n), manNumPoints(n), manStyleIndex(n), manBox(n)

                'Do for each line
                For nn As Integer = 0 To n
                    'Read data for one line
                    'X (date) + Y + style index
                    nNumP = reader.ReadInt16
                    nl = nNumP - 1
                    If nNumP = 0 Then bError = True

                    If Not bError Then
                        'store data
                        'resize
                        ReDim Preserve manX(nn)(nl)
                        ReDim Preserve mafY(nn)(nl)

                        'Do for X and Y
                        For nt As Integer = 0 To nl
                            ' A date that maps to -1 fails the decode. The rest of this line
                            ' is still read before the loop exits.
                            manX(nn)(nt) = oDP.FindRecordByDate(DateTime.FromOADate(reader.ReadDouble))
                            If manX(nn)(nt) = -1 Then bError = True
                        Next nt
                        For nt As Integer = 0 To nl
                            mafY(nn)(nt) = CSng(reader.ReadSingle)
                        Next nt
                        manNumPoints(nn) = nNumP
                        manStyleIndex(nn) = CShort(reader.ReadInt16)
                        'increment start 
                        nSt = nSt + 2 * nNumP + 1
                    Else
                        Exit For
                    End If
                Next nn


                'read Strings
                If Not bError Then nNumStrings = CInt(reader.ReadInt16)
                n = nNumStrings - 1
                nSt += 1

                'Initialize Arrays
                ReDim manXStr(n), mafYStr(n), manFontIndex(n), masStr(n)
                For nn As Integer = 0 To n
                    If Not bError Then
                        'Store data
                        manXStr(nn) = oDP.FindRecordByDate(DateTime.FromOADate(reader.ReadDouble))
                        mafYStr(nn) = CSng(reader.ReadSingle)
                        manFontIndex(nn) = CInt(reader.ReadInt16)
                        ' This value is read only to move past the stored length. ReadString
                        ' uses its own prefix to read the text.
                        nNumP = CInt(reader.ReadInt16)
                        masStr(nn) = reader.ReadString()
                        If manXStr(nn) = -1 Then
                            bError = True
                            Exit For
                        End If
                        'increment start
                        nSt = nSt + 4
                    Else
                        Exit For
                    End If
                Next nn
            End If
            If bError Then
                mnNumLines = 0
                manX = Nothing
                mafY = Nothing
                manBox = Nothing
                manNumPoints = Nothing
                manStyleIndex = Nothing
                mnNumStrings = 0
                manXStr = Nothing
                mafYStr = Nothing
                manFontIndex = Nothing
                masStr = Nothing
                Return -1
            Else
                mnNumLines = nNumLines
                mnNumStrings = nNumStrings
            End If

        Catch ex As Exception
            ' A truncated stream raises EndOfStreamException from the reader, which reaches
            ' the caller. The reader is closed either way.
            Throw ex
        Finally
            reader.Close()
        End Try

        Return nSt
    End Function

#End Region

#Region "Plot - abstract base class"
    Public Sub PlotPriceMultiLine(ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, _
                                  ByVal anLineWidth() As Short, ByVal oPlot As CSystemPlotBase)
        PlotMultiLine(enuPCDChartZone.enuChartZonePricePlot, anLineColor, anLineStyle, anLineWidth, oPlot, Nothing, Nothing)

        Dim n As Integer
        'Strings
        For n = 0 To mnNumStrings - 1
            oPlot.PlotPriceText(manXStr(n), mafYStr(n), masStr(n))
        Next n
    End Sub
    Public Sub PlotPriceMultiLine(ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, _
                                  ByVal anLineWidth() As Short, _
                                  ByVal afWidth() As Single, ByVal afHeight() As Single, _
                                  ByVal alColor() As Object, ByVal aoFont() As Object, _
                                  ByVal atFormat() As enuTextFormat, ByVal oPlot As CSystemPlotBase)
        'full item to be plotted taking up remaining space

        PlotMultiLine(enuPCDChartZone.enuChartZonePricePlot, anLineColor, anLineStyle, anLineWidth, oPlot, Nothing, Nothing)

        Dim n As Integer, nType As Integer
        'Strings
        For n = 0 To mnNumStrings - 1
            ' The font index selects entries of afWidth, afHeight, alColor and atFormat, so
            ' each of those arrays must be longer than the largest font index in use.
            nType = manFontIndex(n)
            oPlot.PlotPriceText(manXStr(n), mafYStr(n), masStr(n), _
                    afWidth(nType), afHeight(nType), alColor(nType), _
                    Nothing, atFormat(nType))
        Next n
    End Sub
    Public Sub PlotFullMultiLine(ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, _
                               ByVal anLineWidth() As Short, _
                               ByVal oPlot As CSystemPlotBase, ByVal afMin() As Single, ByVal afMax() As Single)

        PlotMultiLine(enuPCDChartZone.enuChartZoneSystemPlot, anLineColor, anLineStyle, anLineWidth, oPlot, afMin, afMax)
    End Sub
    Public Sub PlotFullMultiLine(ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, _
                               ByVal anLineWidth() As Short, _
                               ByVal afWidth() As Single, ByVal afHeight() As Single, _
                               ByVal alColor() As Object, ByVal aoFont() As Object, _
                               ByVal atFormat() As enuTextFormat, ByVal oPlot As CSystemPlotBase, _
                               ByVal afMin() As Single, ByVal afMax() As Single)
        'full item to be plotted
        'plot long routine

        PlotMultiLine(enuPCDChartZone.enuChartZoneSystemPlot, anLineColor, anLineStyle, anLineWidth, oPlot, afMin, afMax)

        Dim n As Integer, nType As Integer
        'Strings
        For n = 0 To mnNumStrings - 1
            nType = manFontIndex(n)
            oPlot.PlotFullText(manXStr(n), mafYStr(n), masStr(n), _
                    afMin, afMax, afWidth(nType), afHeight(nType), _
                    alColor(nType), aoFont(nType), atFormat(nType))
        Next n
    End Sub

    ''' <summary>
    ''' Nothing at all is drawn if there are no lines, if oPlot or any style array is Nothing,
    ''' if the three style arrays differ in length, or if any line's style index falls outside
    ''' them.
    ''' </summary>
    Private Sub PlotMultiLine(ByVal enuChartZone As enuPCDChartZone, _
                ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, _
                ByVal anLineWidth() As Short, ByVal oPlot As CSystemPlotBase, _
                ByVal afMin() As Single, ByVal afMax() As Single)

        Dim nMaxN As Integer
        Dim afX(,) As Single
        Dim afY(,) As Single
        Dim l As Integer, j As Integer

        If mnNumLines = 0 Then Exit Sub

        'Check the arrays are integers
        Debug.Assert(TypeOf anLineColor Is Integer())
        Debug.Assert(TypeOf anLineStyle Is enuLineStyle())
        Debug.Assert(TypeOf anLineWidth Is Short())

        'Check that at least one element in the array is not Nothing
        Debug.Assert(Not anLineColor Is Nothing)
        Debug.Assert(Not anLineStyle Is Nothing)
        Debug.Assert(Not anLineWidth Is Nothing)

        'Check that all 3 arrays are the same size
        Debug.Assert((UBound(anLineColor) = UBound(anLineStyle)) And _
                     (UBound(anLineStyle) = UBound(anLineWidth)))

        'Check that the plot class has been initialized
        Debug.Assert(Not oPlot Is Nothing)

        If (oPlot Is Nothing) Or (anLineColor Is Nothing) Or _
            (anLineStyle Is Nothing) Or (anLineWidth Is Nothing) Then
            Exit Sub
        End If
        If Not ((UBound(anLineColor) = UBound(anLineStyle)) And _
                 (UBound(anLineStyle) = UBound(anLineWidth))) Then
            Exit Sub
        End If

        For l = 0 To mnNumLines - 1
            Debug.Assert((manStyleIndex(l) >= 0) And (manStyleIndex(l) <= UBound(anLineColor)))
            If Not ((manStyleIndex(l) >= 0) And (manStyleIndex(l) <= UBound(anLineColor))) Then
                Exit Sub
            End If
        Next l

        'convert to X and Y to do multi-line polyline
        For l = 0 To mnNumLines - 1
            If manNumPoints(l) > nMaxN Then nMaxN = manNumPoints(l)
        Next l
        'redim 2D arrays
        ReDim afX(mnNumLines - 1, nMaxN - 1)
        ReDim afY(mnNumLines - 1, nMaxN - 1)

        For l = 0 To mnNumLines - 1
            For j = 0 To manNumPoints(l) - 1
                afX(l, j) = manX(l)(j)
                afY(l, j) = mafY(l)(j)
            Next j
        Next l

        Try
            Select Case enuChartZone
                Case enuPCDChartZone.enuChartZonePricePlot
                    ' manBox, manNumPoints and manStyleIndex may be longer than the line count
                    ' because storage grows in blocks. mnNumLines tells the callee how many
                    ' entries are valid.
                    oPlot.PlotPriceMultiPolyLine(afX, afY, manBox, manNumPoints, manStyleIndex, mnNumLines, _
                        anLineColor, anLineStyle, anLineWidth)
                Case enuPCDChartZone.enuChartZoneSystemPlot
                    Debug.Assert(Not afMin Is Nothing And Not afMax Is Nothing)
                    oPlot.PlotFullMultiPolyLine(afX, afY, manBox, manNumPoints, manStyleIndex, mnNumLines, _
                        anLineColor, anLineStyle, anLineWidth, afMin, afMax)
            End Select
        Catch ex As Exception
            ' A plotting error is swallowed after a debug assertion, so the caller never sees
            ' it.
            Debug.Assert(False, "PlotMultiPolyLine failed")
        End Try

    End Sub

#End Region

End Class

#End Region
