' Keeps computed Single arrays in memory so a datapanel's series can be reused instead of rebuilt.
' Entries sit in three nested maps: symbol, country, exchange, symbol type and data key first,
' then periodicity and compression, then the tick values of the panel's first and last dates.
' GetData reads under a shared lock and returns a stored array only if it is fresh and its length
' matches the panel's record count; otherwise it returns Nothing. AddData takes the exclusive
' lock, creates any missing levels and stamps the entry. Exceptions for which
' FilterNativeException returns True are logged and not rethrown.
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' This class implements an in-memory data arrays cache
''' </summary>
''' <remarks></remarks>
Public Class CDataArrayCache
    ''' <summary>
    ''' Six hours. An older entry counts as a miss in GetData, but it is not removed; it stays until
    ''' AddData overwrites or clears it.
    ''' </summary>
    Private ReadOnly DATA_CACHE_EXPIRATION As System.TimeSpan = New TimeSpan(6, 0, 0)

    ''' <summary>
    ''' When True, both methods skip the lock and the maps: GetData returns Nothing for a panel with
    ''' records, and AddData stores nothing.
    ''' </summary>
    Private mbCacheDisabled As Boolean


    ''' <summary>
    ''' Innermost level, keyed by "firstTicks-lastTicks". For example, a first date of 100 ticks and
    ''' a last date of 900 ticks give "100-900".
    ''' </summary>
    Private Class DataArraysPC
        Public Data As New Dictionary(Of String, DataArrays)(StringComparer.CurrentCultureIgnoreCase)
    End Class

    ''' <summary>
    ''' One cached array with two timestamps. GetData checks only dUpdated for expiry; dDPUpdated is
    ''' stored here but is not read by GetData.
    ''' </summary>
    Private Class DataArrays
        Friend afData() As Single
        Friend dUpdated As Date
        Friend dDPUpdated As Date

        Public Function GetDataArray() As Single()
            'Purpose  : Get the data

            Return Me.afData
        End Function

        Public Function GetDataArrayLastUpdated() As Date
            Return Me.dUpdated
        End Function

        Public Function GetDataArrayDPLastUpdated() As Date
            Return Me.dDPUpdated
        End Function

        Public Sub SetDataArray(ByVal afData() As Single, ByVal dDPUpdated As Date)

            'Purpose  : Set the data

            Me.afData = afData
            ' Uses local time, which is the same clock GetData compares against.
            Me.dUpdated = System.DateTime.Now
            Me.dDPUpdated = dDPUpdated
        End Sub
    End Class

    'Symbol-Country-Exchange-Symbol Type-Data Key / Periodicity-Compression / Ticks1-Ticks2
    Private mcolDataArrays As SortedList(Of String, SortedList(Of String, DataArraysPC))


    ''' <summary>
    ''' Milliseconds to wait for either lock. On timeout an ApplicationException is thrown, and the
    ''' method's own Catch filter then handles it.
    ''' </summary>
    Private Const TIMEOUT As Integer = 10000
    ''' <summary>
    ''' Many GetData calls may read at once, while AddData excludes all readers and other writers.
    ''' The default policy does not allow recursion, so a thread holding one lock must not enter the
    ''' other.
    ''' </summary>
    Private moDataLock As New System.Threading.ReaderWriterLockSlim()

    Public Property CacheDisabled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CacheDisabled = mbCacheDisabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                '  this is where we'll report the error
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Boolean)
            mbCacheDisabled = value
        End Set
    End Property

    Public Function GetData(ByVal oDP As CNSDPBase, ByVal sDataKey As String) As Single()
        'Var		  : oDP
        'Purpose  : Get a cached Single Data Array for a datapanel


        Dim sNativeInfo As String = String.Empty
        Try
            ' The record key needs Date(0) and Date(NumRec - 1), so an empty panel returns early
            ' with a zero-length array rather than Nothing.
            If oDP.NumRec = 0 Then
                Return New Single() {}
            End If

            If mbCacheDisabled = False Then

                If moDataLock.TryEnterReadLock(TIMEOUT) = False Then
                    Throw New ApplicationException(oDP.Symbol & ";" & sDataKey & ": Data Cache Read Lock Timeout.")
                End If
                Try
                    Dim sKeySymbol As String = oDP.Symbol & "-" & oDP.Country & "-" & oDP.Exchange & "-" & CStr(oDP.SymbolType) & "-" & sDataKey
                    Dim sKeyPC As String = CStr(oDP.Periodicity) & "-" & CStr(oDP.Compression)
                    Dim sKeyRecord As String = oDP.Date(0).Ticks & "-" & oDP.Date(oDP.NumRec - 1).Ticks

                    Dim colDataArraysPC As SortedList(Of String, DataArraysPC) = Nothing
                    Dim oDataArrays As DataArrays = Nothing
                    Dim oDataArraysPC As DataArraysPC = Nothing
                    ' AndAlso stops at the first level that is missing, so the deeper lookups
                    ' never run on a Nothing map.
                    If mcolDataArrays.TryGetValue(sKeySymbol, colDataArraysPC) AndAlso
                        colDataArraysPC.TryGetValue(sKeyPC, oDataArraysPC) AndAlso
                        oDataArraysPC.Data.TryGetValue(sKeyRecord, oDataArrays) Then
                        ' An entry stored at 09:00 is served up to and including 15:00, and is a
                        ' miss after that.
                        If System.DateTime.Now.Subtract(oDataArrays.GetDataArrayLastUpdated()) <= DATA_CACHE_EXPIRATION Then
                            'double check to ensure that the data cache hasn't turned. Handle the null return anyway
                            Dim afData() As Single = oDataArrays.GetDataArray()
                            ' Two panels with the same first and last dates but a different number
                            ' of records share the same key. A length that does not match the
                            ' panel's record count is therefore treated as a miss.
                            If afData IsNot Nothing AndAlso
                             afData.Length = oDP.NumRec Then
                                Return afData
                            End If
                        End If
                    End If
                Finally
                    ' Finally releases the read lock even when the Return inside the Try leaves
                    ' early.
                    moDataLock.ExitReadLock()
                End Try
            End If

            ' A miss yields Nothing, which tells the caller to compute the data and call AddData.
            GetData = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            '  this is where we'll report the error
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub AddData(ByVal oDP As CNSDPBase, ByVal sDataKey As String, ByVal afData() As Single)
        'Var		  : oDP
        'Purpose  : Add a Single Data Array for a datapanel to the cache


        Dim sNativeInfo As String = String.Empty
        Try
            If oDP.NumRec = 0 Then
                Exit Sub
            End If

            If mbCacheDisabled = False Then
                If moDataLock.TryEnterWriteLock(TIMEOUT) = False Then
                    Throw New ApplicationException(oDP.Symbol & ";" & sDataKey & ": Data Cache Write Lock Timeout.")
                End If
                Try
                    Dim sKeySymbol As String = oDP.Symbol & "-" & oDP.Country & "-" & oDP.Exchange & "-" & CStr(oDP.SymbolType) & "-" & sDataKey
                    Dim sKeyPC As String = CStr(oDP.Periodicity) & "-" & CStr(oDP.Compression)
                    Dim sKeyRecord As String = oDP.Date(0).Ticks & "-" & oDP.Date(oDP.NumRec - 1).Ticks

                    Dim oDataArraysPC As DataArraysPC
                    Dim oDataArrays As DataArrays
                    Dim colDataArraysPC As SortedList(Of String, DataArraysPC)
                    If mcolDataArrays.TryGetValue(sKeySymbol, colDataArraysPC) Then
                        If colDataArraysPC.TryGetValue(sKeyPC, oDataArraysPC) Then

                            'Reset data cache if there's more than one or two existing entries for that stock
                            '   this is a safeguard to prevent the data cache from getting too large
                            '   as certain chart elements such as anchored vwap or 
                            '   price levels are switched.
                            If oDataArraysPC.Data.Count > 2 Then
                                oDataArraysPC.Data.Clear()
                                oDataArrays = New DataArrays()
                                oDataArraysPC.Data.Add(sKeyRecord, oDataArrays)
                            Else
                                ' If this span is already stored, its entry is reused and
                                ' overwritten in place.
                                If Not oDataArraysPC.Data.TryGetValue(sKeyRecord, oDataArrays) Then
                                    oDataArrays = New DataArrays()
                                    oDataArraysPC.Data.Add(sKeyRecord, oDataArrays)
                                End If
                            End If
                        Else
                            oDataArraysPC = New DataArraysPC()
                            oDataArrays = New DataArrays()
                            oDataArraysPC.Data.Add(sKeyRecord, oDataArrays)
                            colDataArraysPC.Add(sKeyPC, oDataArraysPC)
                        End If
                    Else
                        ' For a new symbol key, all three levels are built from the inside out and
                        ' only then linked into the outer list.
                        colDataArraysPC = New SortedList(Of String, DataArraysPC)
                        oDataArraysPC = New DataArraysPC()
                        oDataArrays = New DataArrays()
                        oDataArraysPC.Data.Add(sKeyRecord, oDataArrays)
                        colDataArraysPC.Add(sKeyPC, oDataArraysPC)
                        mcolDataArrays.Add(sKeySymbol, colDataArraysPC)
                    End If
                    ' Stores the caller's array reference, so any later change to that array shows
                    ' up in cached reads.
                    oDataArrays.SetDataArray(afData, oDP.LastUpdated)
                Finally
                    ' Released in Finally so that an exception while adding cannot leave other
                    ' threads blocked until their timeout.
                    moDataLock.ExitWriteLock()
                End Try
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            '  this is where we'll report the error
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
End Class
