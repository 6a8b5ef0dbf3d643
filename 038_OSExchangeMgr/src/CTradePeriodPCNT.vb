' Acts as a trade-period calculator for one periodicity and compression, layered on a base
' calculator that goTradePeriodMgr supplies. Session, time-zone and DST questions go to that base,
' while symbol, exchange, session counts and holidays come from the owning CTradePeriod. Once
' SetDP attaches a data provider, bar arithmetic works on the provider's records by converting
' dates to TBO values and back, reaching at most one bar past either end of the loaded records.
' Initialize must run before most queries, because it sets moTradePeriod and acquires moBasePC.
' Terminate frees the base reference and clears both, and clients in mcolNotify are notified from
' Initialize and Terminate.
Option Strict On
Option Explicit On

Imports EldeLin
Imports OSUtility

Public Class CTradePeriodPCNT
  Inherits CTradePeriodPCBase
  Implements INSTradePeriodPC

  ''' <summary>
  ''' Base calculator reference taken from the trade period manager in Initialize. It is kept across
  ''' Refresh and Reset and given back only in Terminate.
  ''' </summary>
  Private moBasePC As INSTradePeriodPC
  ''' <summary>
  ''' Owning trade period that supplies symbol, exchange, tick size, sessions and holidays. It is
  ''' Nothing after Terminate, so members that dereference it without a check will throw then.
  ''' </summary>
  Private moTradePeriod As CTradePeriod
  ''' <summary>
  ''' Data provider attached through SetDP. While it is Nothing, the bar-stepping methods fall back
  ''' to the base calculator.
  ''' </summary>
  Private moDP As COTDPBase

  ''' <summary>
  ''' Stores all settings first, then acquires a base reference only if none is held yet. This lets
  ''' Refresh and Reset call back in without taking a second reference that Terminate would also
  ''' have to free.
  ''' </summary>
  Friend Overrides Sub Initialize(ByVal oTradePeriod As CTradePeriod, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short)
    moTradePeriod = oTradePeriod
    mnPeriodicity = nPeriodicity
    mnCompression = nCompression
    mnBasePeriodicity = nBasePeriodicity
    mnBaseCompression = nBaseCompression
    If moBasePC Is Nothing Then
      ' A base periodicity of -100 is refused before any reference is requested, so a failed call
      ' leaves no reference to release.
      If nBasePeriodicity = -100 Then Throw New ApplicationException("Invalid base PC: " & nBasePeriodicity.ToString)
      moBasePC = goTradePeriodMgr.GetReference(Nothing, oTradePeriod.Country, oTradePeriod.Exchange, nBasePeriodicity, nBaseCompression, moTradePeriod.CalculatedTimeZone, Nothing)
    End If
    ' Clients are notified only after the new settings are stored, so the periodicity and
    ' compression passed to them are the current ones.
    NotifyClients(ITradePeriodNotify.enuTradePeriodChangedType.enuTradePeriod_ObjectChanged)
  End Sub

  ''' <summary>
  ''' Clients are told first, while the base and trade period are still set, so they can still query
  ''' this object during the notification. Afterwards Initialize or Refresh must run again before
  ''' the object is usable.
  ''' </summary>
  Friend Overrides Sub Terminate()
    NotifyClients(ITradePeriodNotify.enuTradePeriodChangedType.enuTradePeriod_ObjectUsage)
    If moBasePC IsNot Nothing Then CType(goTradePeriodMgr, CTradePeriodMgr).FreeReference(moBasePC, Nothing)
    moBasePC = Nothing
    moTradePeriod = Nothing
  End Sub

  ''' <summary>
  ''' Terminate runs first, while mcolNotify still exists, because Terminate notifies clients.
  ''' NotifyClients must not be called after this, since a For Each over Nothing throws.
  ''' </summary>
  Friend Overrides Sub Destroy()
    Terminate()
    mcolNotify = Nothing
    mlRefCount = 0
  End Sub

  ''' <summary>
  ''' Re-initializes with the current trade period. After Terminate, both moTradePeriod and moBasePC
  ''' are Nothing, so this would dereference Nothing while fetching a new base; use Refresh with a
  ''' trade period instead.
  ''' </summary>
  Friend Overrides Sub Reset()
    Refresh(moTradePeriod)
  End Sub

  ''' <summary>
  ''' Swaps in a new trade period and reapplies the stored periodicity and compression. The base
  ''' already held is kept because Initialize only fetches one when none exists.
  ''' </summary>
  Friend Overrides Sub Refresh(ByVal oTradePeriod As CTradePeriod)
    moTradePeriod = oTradePeriod
    Initialize(moTradePeriod, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression)
  End Sub

  ''' <summary>
  ''' Returns Nothing when the object was never initialized or has been terminated, unlike the
  ''' interface Country_PC, which dereferences moTradePeriod directly.
  ''' </summary>
  Friend Overrides ReadOnly Property Country() As String
    Get
      If moTradePeriod Is Nothing Then Return Nothing
      Return moTradePeriod.Country
    End Get
  End Property

  Friend Overrides ReadOnly Property Exchange() As String
    Get
      If moTradePeriod Is Nothing Then Return Nothing
      Return moTradePeriod.Exchange
    End Get
  End Property

  Friend Overrides ReadOnly Property CalculatedTimeZone() As enuNSTimeZone
    Get
      Return moTradePeriod.CalculatedTimeZone
    End Get
  End Property

  ''' <summary>
  ''' Passes Me together with the current periodicity and compression to each client, and skips
  ''' entries that are Nothing.
  ''' </summary>
  Friend Sub NotifyClients(ByVal nMessage As ITradePeriodNotify.enuTradePeriodChangedType)
    Dim oClient As ITradePeriodNotify

    For Each oClient In mcolNotify
      If oClient IsNot Nothing Then
        oClient.NotifyChange(Me, nMessage, mnPeriodicity, mnCompression)
      End If
    Next oClient
  End Sub


  ''' <summary>
  ''' The interface members in this group are Private, so they can be reached only through
  ''' INSTradePeriodPC. They read straight from moTradePeriod with no Nothing check.
  ''' </summary>
  Private ReadOnly Property Symbol_PC As String Implements INSTradePeriodPC.Symbol
    Get
      Return moTradePeriod.Symbol
    End Get
  End Property

  Private ReadOnly Property Country_PC As String Implements INSTradePeriodPC.Country
    Get
      Return moTradePeriod.Country
    End Get
  End Property

  Private ReadOnly Property Exchange_PC As String Implements INSTradePeriodPC.Exchange
    Get
      Return moTradePeriod.Exchange
    End Get
  End Property

  Private ReadOnly Property Periodicity_PC As enuPeriodicity Implements INSTradePeriodPC.Periodicity
    Get
      Return mnPeriodicity
    End Get
  End Property

  Private ReadOnly Property Compression_PC As Short Implements INSTradePeriodPC.Compression
    Get
      Return mnCompression
    End Get
  End Property

  ''' <summary>
  ''' The exception filter runs FilterNativeException before the stack unwinds, so it can capture
  ''' exception pointers and fill sNativeInfo. Only when it returns True is the exception caught and
  ''' logged, and the getter then returns the type's default value. Otherwise the exception
  ''' propagates to the caller. Every wrapped member below follows this same pattern.
  ''' </summary>
  Public ReadOnly Property BasePeriodicity() As enuPeriodicity Implements INSTradePeriodPC.BasePeriodicity
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return mnBasePeriodicity
      Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
      End Try
    End Get
  End Property

  Public ReadOnly Property BaseCompression() As Short Implements INSTradePeriodPC.BaseCompression
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return mnBaseCompression
      Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
      End Try
    End Get
  End Property

  Private ReadOnly Property Offset_PC As Integer Implements INSTradePeriodPC.Offset
    Get
      Return mnOffset
    End Get
  End Property

  ''' <summary>
  ''' Taken from the trade period rather than from the base calculator.
  ''' </summary>
  Public ReadOnly Property TickSize As Double Implements INSTradePeriodPC.TickSize
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return moTradePeriod.TickSize
      Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
      End Try
    End Get
  End Property

  Public ReadOnly Property PriceModifier As Double Implements INSTradePeriodPC.PriceModifier
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return moTradePeriod.PriceModifier
      Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
      End Try
    End Get
  End Property

  Private ReadOnly Property AllSessions_PC As Boolean Implements INSTradePeriodPC.AllSessions
    Get
      Return moTradePeriod.AllSessions
    End Get
  End Property

  ''' <summary>
  ''' CShort raises an overflow error if the trade period reports more than 32767 sessions.
  ''' </summary>
  Private ReadOnly Property NumSessions_PC As Short Implements INSTradePeriodPC.NumSessions
    Get
      Return CShort(moTradePeriod.NumSessions)
    End Get
  End Property

  Private ReadOnly Property NumDailySessions_PC As Short Implements INSTradePeriodPC.NumDailySessions
    Get
      Return CShort(moTradePeriod.NumDailySessions)
    End Get
  End Property

  Private ReadOnly Property TimeZone_PC As enuNSTimeZone Implements INSTradePeriodPC.TimeZone
    Get
      Return moTradePeriod.TimeZone.Id
    End Get
  End Property

  ''' <summary>
  ''' Both time-zone conversions and IsDuringDST delegate to the base with no filter wrapper, so any
  ''' exception reaches the caller directly.
  ''' </summary>
  Private Function DateTZExchangeToLocal_PC(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZExchangeToLocal
    Return moBasePC.DateTZExchangeToLocal(dDate, bUseDST)
  End Function

  Private Function DateTZLocalToExchange_PC(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZLocalToExchange
    Return moBasePC.DateTZLocalToExchange(dDate, bUseDST)
  End Function

  Public ReadOnly Property HasOvernightSessions() As Boolean Implements INSTradePeriodPC.HasOvernightSessions
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return moTradePeriod.HasOvernightSessions
      Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Attaching a provider switches ConvertDateToTBO, ConvertTBOToDate and the stepping methods to
  ''' record lookup. Passing Nothing restores the fallback to the base.
  ''' </summary>
  Private Sub SetDP_PC(ByVal oDP As COTDPBase) Implements INSTradePeriodPC.SetDP
    moDP = oDP
  End Sub

  Private Function IsDuringDST_PC(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsDuringDST
    Return moBasePC.IsDuringDST(dDate)
  End Function

  ''' <summary>
  ''' Holidays come from the trade period, whereas InSession and the session boundaries below come
  ''' from the base calculator.
  ''' </summary>
  Public Function IsHoliday(dDate As Date) As Boolean Implements INSTradePeriodPC.IsHoliday
    Dim sNativeInfo As String = String.Empty
    Try
      Return moTradePeriod.IsHoliday(dDate)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  Public Function InSession(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.InSession
    Dim sNativeInfo As String = String.Empty
    Try
      Return moBasePC.InSession(dDate)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  Public Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean Implements INSTradePeriodPC.AdjustDailyDate
    Dim sNativeInfo As String = String.Empty
    Try
      Return moBasePC.AdjustDailyDate(dDate, bLocalTime, dAdjustDate)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  Public Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date Implements INSTradePeriodPC.AdjustDateDST
    Dim sNativeInfo As String = String.Empty
    Try
      Return moBasePC.AdjustDateDST(dDate, bReverse)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  Private ReadOnly Property SessionOpen_PC(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionOpen
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return moBasePC.SessionOpen(dWeekDate, nSession)
      Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
      End Try
    End Get
  End Property

  Private ReadOnly Property SessionClose_PC(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionClose
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return moBasePC.SessionClose(dWeekDate, nSession)
      Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
      End Try
    End Get
  End Property

  Private ReadOnly Property SessionNumber_PC(ByVal dDate As Date) As Short Implements INSTradePeriodPC.SessionNumber
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return moBasePC.SessionNumber(dDate)
      Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
      End Try
    End Get
  End Property

  Public ReadOnly Property NumBarsPerYear() As Integer Implements INSTradePeriodPC.NumBarsPerYear
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return moBasePC.NumBarsPerYear
      Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Returns 0 when there is no provider or it has no records. Suppose the records hold TBOs 100 to
  ''' 149 (NumRec 50). A date earlier than the first record gives 99 and a date later than the last
  ''' gives 150, however far outside it lies. Any date matched to an inner record gives that
  ''' record's TBO.
  ''' </summary>
  Public Function ConvertDateToTBO(ByVal dDate As Date) As Integer Implements INSTradePeriodPC.ConvertDateToTBO
    Dim sNativeInfo As String = String.Empty
    Try
      Dim lIndex As Integer

      If moDP Is Nothing Then Return 0
      If moDP.NumRec = 0 Then Return 0
      lIndex = moDP.FindRecordByDate(dDate)
      ' A negative index means no record was found, so the date is placed one bar before the first
      ' record or one bar after the last.
      If lIndex < 0 Then
        If dDate < moDP.Date(0) Then
          Return moDP.TBO(0) - 1
        Else
          Return moDP.TBO(moDP.NumRec - 1) + 1
        End If
      ElseIf lIndex = 0 AndAlso dDate < moDP.Date(0) Then
        Return moDP.TBO(0) - 1
      ElseIf lIndex = moDP.NumRec - 1 AndAlso dDate > moDP.Date(moDP.NumRec - 1) Then
        Return moDP.TBO(moDP.NumRec - 1) + 1
      Else
        Return moDP.TBO(lIndex)
      End If
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Without records, the result is the base's trade date for the current time, whatever lTBO is.
  ''' With TBOs 100 to 149, both 90 and 99 map to the base's previous trade date before the first
  ''' record's date. Both 150 and 200 map to the next trade date after the last record's date.
  ''' </summary>
  Public Function ConvertTBOToDate(ByVal lTBO As Integer) As Date Implements INSTradePeriodPC.ConvertTBOToDate
    Dim sNativeInfo As String = String.Empty
    Try
      Dim lIndex As Integer

      If moDP Is Nothing Then Return moBasePC.MakeTradeDate(Now)
      If moDP.NumRec = 0 Then Return moBasePC.MakeTradeDate(Now)
      lIndex = moDP.FindRecordByTBO(lTBO)
      If lIndex < 0 Then
        If lTBO < moDP.TBO(0) Then
          Return moBasePC.PrevTradeDate(moDP.Date(0))
        Else
          Return moBasePC.NextTradeDate(moDP.Date(moDP.NumRec - 1))
        End If
      ElseIf lIndex = 0 AndAlso lTBO < moDP.TBO(0) Then
        Return moBasePC.PrevTradeDate(moDP.Date(0))
      ElseIf lIndex = moDP.NumRec - 1 AndAlso lTBO > moDP.TBO(moDP.NumRec - 1) Then
        Return moBasePC.NextTradeDate(moDP.Date(moDP.NumRec - 1))
      Else
        Return moDP.Date(lIndex)
      End If
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Snaps a date to the date of its matching record by converting it to a TBO and back. With no
  ''' provider the date is returned unchanged, unlike the stepping methods, which ask the base. With
  ''' a provider but no records, ConvertDateToTBO gives 0, and the result is the base's trade date
  ''' for the current time.
  ''' </summary>
  Public Function MakeTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeTradeDate
    Dim sNativeInfo As String = String.Empty
    Try
      If moDP Is Nothing Then Return dDate
      Return ConvertTBOToDate(ConvertDateToTBO(dDate))
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' With records holding TBOs 100 to 149, a date on TBO 120 plus 5 bars gives the date of TBO 125.
  ''' A target of 160 gives the base's next trade date after the last record, so stepping never goes
  ''' more than one bar past the loaded data.
  ''' </summary>
  Public Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date Implements INSTradePeriodPC.DateBarsAfter
    Dim sNativeInfo As String = String.Empty
    Try
      If moDP Is Nothing Then Return moBasePC.DateBarsAfter(dDate, lNumBars)
      Return ConvertTBOToDate(ConvertDateToTBO(dDate) + lNumBars)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' One TBO forward. Past the last record the result comes from the base's next trade date after
  ''' the last record's date.
  ''' </summary>
  Public Function NextTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.NextTradeDate
    Dim sNativeInfo As String = String.Empty
    Try
      If moDP Is Nothing Then Return moBasePC.NextTradeDate(dDate)
      Return ConvertTBOToDate(ConvertDateToTBO(dDate) + 1)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' One TBO back. Before the first record the result comes from the base's previous trade date
  ''' before the first record's date.
  ''' </summary>
  Public Function PrevTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.PrevTradeDate
    Dim sNativeInfo As String = String.Empty
    Try
      If moDP Is Nothing Then Return moBasePC.PrevTradeDate(dDate)
      Return ConvertTBOToDate(ConvertDateToTBO(dDate) - 1)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Difference of the two TBOs, so the result is negative when dDate2 precedes dDate1. With TBOs
  ''' 100 to 149, a dDate1 on 110 and a dDate2 far past the end give 150 - 110 = 40. Without a
  ''' provider, both TBOs are 0 and the result is 0.
  ''' </summary>
  Public Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer Implements INSTradePeriodPC.NumTradeBarsBetween
    Dim sNativeInfo As String = String.Empty
    Try
      Dim lDate1TBO As Integer

      lDate1TBO = ConvertDateToTBO(dDate1)
      Return ConvertDateToTBO(dDate2) - lDate1TBO
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Open and close dates come from the base calculator and ignore the loaded records.
  ''' </summary>
  Public Function MakeOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeOpenDate
    Dim sNativeInfo As String = String.Empty
    Try
      Return moBasePC.MakeOpenDate(dDate)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  Public Function MakeCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeCloseDate
    Dim sNativeInfo As String = String.Empty
    Try
      Return moBasePC.MakeCloseDate(dDate)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  Private Function MakeBarOpenDate_PC(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarOpenDate
    Return moBasePC.MakeBarOpenDate(dDate)
  End Function

  Private Function MakeBarCloseDate_PC(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarCloseDate
    Return moBasePC.MakeBarCloseDate(dDate)
  End Function

  ''' <summary>
  ''' The bounds come from the base calculator alone, not from the first and last records of the
  ''' provider.
  ''' </summary>
  Public Sub GetDateBounds(ByRef dMinDate As Date, ByRef dMaxDate As Date) Implements INSTradePeriodPC.GetDateBounds
    Dim sNativeInfo As String = String.Empty
    Try
      moBasePC.GetDateBounds(dMinDate, dMaxDate)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' A date from the first record's date up to, but not including, the last record's date is
  ''' accepted directly. For example, with records spanning the 1st to the 10th, the 10th itself is
  ''' referred to the base, as is any date when no records are loaded.
  ''' </summary>
  Public Function IsValidDate(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsValidDate
    Dim sNativeInfo As String = String.Empty
    Try
      If moDP IsNot Nothing AndAlso moDP.NumRec > 0 Then
        If dDate >= moDP.Date(0) AndAlso dDate < moDP.Date(moDP.NumRec - 1) Then Return True
      End If
      Return moBasePC.IsValidDate(dDate)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Accepts any date unchanged and advances the caller's lTBO by exactly one, so repeated calls
  ''' number successive dates consecutively.
  ''' </summary>
  Public Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean Implements INSTradePeriodPC.ValidateDate
    Dim sNativeInfo As String = String.Empty
    Try
      dValidDate = dDate
      lTBO += 1
      Return True
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' The trade period fills both arrays, and its return value is passed back unchanged as the
  ''' result.
  ''' </summary>
  Public Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer Implements INSTradePeriodPC.GetHolidays
    Dim sNativeInfo As String = String.Empty
    Try
      Return moTradePeriod.GetHolidays(adHolidayStart, adHolidayEnd)
    Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
    End Try
  End Function

End Class
