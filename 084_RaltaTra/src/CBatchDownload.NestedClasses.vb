' Supports a batch download of market data with helper routines and small nested state classes.
' The helpers read a remote file size (returning -1 on failure), insert an optionable-equity type
' into a symbol-type list, pick a subscription name from a dotted file name, decide which symbol
' types allow partial downloads, and queue history requests for profile focus-list symbols with
' stale or missing data. Two nested classes derived from CNSAsyncResult carry per-operation state
' through asynchronous callbacks. CMultiBars collects bars for one symbol in a growable array that
' can be kept sorted.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports OSUtility.CInet

Partial Public Class CBatchDownload
	Implements IOmniDataBatchDownload

    ''' <summary>
    ''' Any exception from RemoteFileSize is logged and turned into -1, so callers must treat a
    ''' negative size as unknown rather than as a failure to handle.
    ''' </summary>
    Private Function GetFileSize(ByVal sURL As String) As Long
        Dim nBytesTotal As Long
        Try
            nBytesTotal = RemoteFileSize(sURL, 5)
        Catch ex As Exception
            modOTError.Log("CInet.RemoteFileSize for " & sURL & " failed: " & ex.Message)
            nBytesTotal = -1
        End Try
        GetFileSize = nBytesTotal
    End Function

    ''' <summary>
    ''' Runs only with the options module authorized, and inserts OptionableEquityV2 right after the
    ''' first Stock entry. For example, with [Index, Stock, Future] and a count of 3, Stock is at
    ''' index 1. The array grows to 4 entries, Future is copied from index 2 to 3, and index 2
    ''' becomes OptionableEquityV2, giving a count of 4.
    ''' </summary>
    Private Sub AdjustSymbolTypes(ByRef anSymbolType() As enuSymbolType, ByRef nNumSymbolTypes As Integer)
        If goSecurity.AuthorizedOptionsModule2 Then
            ' Make sure we include the options request type for the history file if we have the optn module....
            For iSymbolType As Integer = 0 To nNumSymbolTypes - 1
                If anSymbolType(iSymbolType) = enuSymbolType.enuSymbolTypeStock Then
                    ReDim Preserve anSymbolType(nNumSymbolTypes)
                    Array.Copy(anSymbolType, iSymbolType + 1, anSymbolType, iSymbolType + 2, nNumSymbolTypes - iSymbolType - 1)
                    anSymbolType(iSymbolType + 1) = enuSymbolType.enuSymbolTypeOptionableEquityV2
                    nNumSymbolTypes = nNumSymbolTypes + 1
                    ' Leaving at once handles only the first Stock entry and keeps the loop from
                    ' running on with a bound that no longer matches the array.
                    Exit Sub
                End If
            Next iSymbolType
        End If
    End Sub

    ''' <summary>
    ''' The middle part of the name is used only when there are at least three dot-separated parts.
    ''' For example, "a.b.c" gives "b", while "a.b" and "a" both give the default.
    ''' </summary>
    Private Function ParseSubscriptionName(ByVal sFileName As String, ByVal sDefaultSubscription As String) As String
        Dim asParts() As String = sFileName.Split("."c)
        If asParts.Length <= 2 Then
            ParseSubscriptionName = sDefaultSubscription
        Else
            ParseSubscriptionName = asParts(1)
        End If
    End Function

    ''' <summary>
    ''' Types not named here, such as whole-exchange downloads, return False.
    ''' </summary>
    Private Function AllowPartialBatchDownload(ByVal nSymbolType As enuSymbolType) As Boolean
        ' we don't allow partial batch downloads for downloads of an entire exchange,
        ' but we do allow partial batch downloads for equity securities
        Return (nSymbolType = enuSymbolType.enuSymbolTypeNotSet _
            OrElse nSymbolType = enuSymbolType.enuSymbolTypeStock _
            OrElse nSymbolType = enuSymbolType.enuSymbolTypeIndex)
    End Function

    ''' <summary>
    ''' colSymbols is always replaced by a new empty collection, so it comes back empty when there
    ''' is no profile database or no symbols database. Requests use the nSymbolType argument; each
    ''' row's Type only goes into the TypeSymbol used for the file name.
    ''' </summary>
    Private Sub AddSymbolHistoryRequestsforProfile(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByRef colSymbols As Specialized.StringCollection)
        colSymbols = New Specialized.StringCollection
        If goGlobals.gdbProfile IsNot Nothing Then
            Dim dbSym As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
            If Not dbSym Is Nothing Then
                Dim rs As dao.Recordset = goGlobals.gdbProfile.OpenRecordset("SELECT [Symbol],[Country],[ExchangeName],[Type] FROM [FocusList]", dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
                Try
                    Do While Not rs.EOF
                        Dim tSym As New TypeSymbol(CStr(rs.Fields("Symbol").Value), CStr(rs.Fields("Country").Value), CStr(rs.Fields("ExchangeName").Value), CInt(rs.Fields("Type").Value))
                        ' The empty Then branch skips symbols that are already downloaded in a
                        ' database updated within the last 10 days. A database updated 12 days ago
                        ' re-requests every focus-list symbol, downloaded or not.
                        If (Now().Subtract(dbSym.LastUpdatedDate()).TotalDays <= 10) AndAlso dbSym.SymbolDownloaded(tSym.sSymbol) Then
                        Else
                            goDBCD.AddFileRequest(sCountry, nSymbolType, enuFileType.enuHistory, goDBUpdates.GetHistoryFileName(tSym), "User Delete Data") ' we need to request a history download..
                            colSymbols.Add(tSym.sSymbol)
                        End If
                        rs.MoveNext()
                    Loop
                Finally
                    ' Closing in Finally frees the recordset even if a field conversion or a
                    ' request throws partway through.
                    rs.Close()
                End Try

            End If
        End If
    End Sub

    ' File server based batch download
	Partial Private Class CASyncStateDownloadDalriza
		Inherits CNSAsyncResult
        ''' <summary>
        ''' Holds the state of one file-server download as it passes through the asynchronous begin
        ''' and end calls.
        ''' </summary>
        Friend mnSymbolType As enuSymbolType
        Private moGateConn As CGatewayConn
        Private moDistrConn As CDistributionConn
        Private mnStatus As enuTransferStatus
        Friend mdProgressFraction As Double
        Friend mnProgressInitial As Integer
        Private moResult As CDistributionConn.CDownloadQuoteFilesResult
        Private msDownloadPath As String = String.Empty
        Public Sub New(ByVal nSymbolType As enuSymbolType, _
                        ByVal oGateConn As CGatewayConn, ByVal oDistrConn As CDistributionConn, _
                        ByVal dProgressFraction As Double, ByVal nProgressInitial As Integer, _
                        ByVal oCallback As AsyncCallback, ByVal oState As Object)
            ' The base class receives the state and callback in the reverse of this constructor's
            ' parameter order.
            MyBase.New(oState, oCallback)
            mnSymbolType = nSymbolType
            moGateConn = oGateConn
            moDistrConn = oDistrConn
            ' Status starts as Done until a caller sets another value through Status.
            mnStatus = enuTransferStatus.enuDone
            mdProgressFraction = dProgressFraction
            mnProgressInitial = nProgressInitial
        End Sub
        ''' <summary>
        ''' Only drops the reference to the result; the gateway and distribution connections are not
        ''' released here.
        ''' </summary>
        Public Sub Dispose()
            moResult = Nothing
        End Sub
        Public Property Result() As CDistributionConn.CDownloadQuoteFilesResult
            Get
                Return moResult
            End Get
            Set(ByVal Value As CDistributionConn.CDownloadQuoteFilesResult)
                moResult = Value
            End Set
        End Property
        Public Property Status() As enuTransferStatus
            Get
                Return mnStatus
            End Get
            Set(ByVal Value As enuTransferStatus)
                mnStatus = Value
            End Set
        End Property
        Public ReadOnly Property DownloadPath() As String
            Get
                Return msDownloadPath
            End Get
		End Property
        Public ReadOnly Property GateConn() As CGatewayConn
            Get
                Return moGateConn
            End Get
		End Property
        Public ReadOnly Property DistrConn() As CDistributionConn
			Get
                Return moDistrConn
			End Get
		End Property
	End Class

	Partial Friend Class CASyncStateHistUpdate
        Inherits CNSAsyncResult
        Private mnSymbolType As enuSymbolType
        Private mbData As Boolean
        Private mdProgressFraction As Double
        Private mdUpdateDate As Date

        ''' <summary>
        ''' All values are fixed at construction and exposed read-only, so the callback sees exactly
        ''' what the caller passed in.
        ''' </summary>
        Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, _
                        ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean, ByVal dProgressFraction As Double, _
                        ByVal dUpdateDate As Date)
            MyBase.New(oState, oCallback)
            mnSymbolType = nSymbolType
            mbData = bData
            mdProgressFraction = dProgressFraction
            mdUpdateDate = dUpdateDate
        End Sub
        Public ReadOnly Property SymbolType() As enuSymbolType
            Get
                Return mnSymbolType
            End Get
        End Property
        Public ReadOnly Property Data() As Boolean
            Get
                Return mbData
            End Get
        End Property
        Public ReadOnly Property ProgressFraction() As Double
            Get
                Return (mdProgressFraction)
            End Get
        End Property
        Public ReadOnly Property UpdateDate() As Date
			Get
                Return mdUpdateDate
			End Get
		End Property
        Public Sub Dispose()

        End Sub
    End Class

    Partial Private Class CDownloadStatus
        Public Sub New()
        End Sub
    End Class

	Partial Private Class CMultiBars
		Private mtSymbol As TypeSymbol
		Private mnCapacity As Integer
		Private mnNumBars As Integer
		Private matBars() As TypeBar
		''' <summary>
		''' nCapacity is both the initial array size and the growth step, and a capacity of 0 starts
		''' with an empty array.
		''' </summary>
		Public Sub New(ByVal tSymbol As TypeSymbol, ByVal nCapacity As Integer)
			mtSymbol = tSymbol
			mnCapacity = nCapacity
			mnNumBars = 0
            ReDim matBars(nCapacity - 1)
		End Sub
		Public ReadOnly Property Symbol() As TypeSymbol
			Get
				Return (mtSymbol)
			End Get
		End Property
        Public ReadOnly Property NumBars() As Integer
			Get
                Return (mnNumBars)
			End Get
		End Property
        ''' <summary>
        ''' Returns the whole backing array, including unused slots past NumBars, so readers must
        ''' stop at NumBars.
        ''' </summary>
        Public ReadOnly Property Bars() As TypeBar()
            Get
                Return (matBars)
            End Get
        End Property
		Public Sub AddBar(ByVal tBar As TypeBar, ByVal bSort As Boolean)
			' Growth adds nCapacity + 1 slots, since ReDim takes an upper bound. With a capacity
			' of 3, the fourth bar grows the array from 3 to 7 entries.
			If mnNumBars >= matBars.Length Then
                ReDim Preserve matBars(mnNumBars + mnCapacity)
			End If
            matBars(mnNumBars) = tBar
            mnNumBars += 1
			If bSort Then
                If mnNumBars > 0 Then
                    ' Sorts only the filled part, so the empty trailing slots never move in among
                    ' the real bars.
                    Array.Sort(Of TypeBar)(matBars, 0, mnNumBars)
                End If
			End If
		End Sub
	End Class
End Class
